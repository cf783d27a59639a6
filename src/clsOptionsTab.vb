Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework

''' <summary>
''' Summary description for clsOptionsTab.
''' </summary>
<ComClass(clsOptionsTab.ClassId, clsOptionsTab.InterfaceId, clsOptionsTab.EventsId), ProgId("VELVATEC.EVVALIN.DORDEZO.clsOptionsTab")> _
Public NotInheritable Class clsOptionsTab
    Inherits BaseCommand

    Private m_application As IApplication

    #Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "AD4E34BE-6248-4275-8243-BF52C4D184B0"
    Public Const InterfaceId As String = "C5577F30-F9CD-41B9-931D-74720A9AB637"
    Public Const EventsId As String = "5D720E9E-C67C-49CC-A29B-C8A3DC6F381B"
    #End Region

    #Region "COM Registration Function(s)"
    ''' <summary>
    ''' These run when the assembly is registered or unregistered for COM. ComVisible(False) keeps
    ''' them off the COM interface.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call.
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call.
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces emit literal braces, so the type GUID becomes the
        ' "HKEY_CLASSES_ROOT\CLSID\{...}" key that MxCommands registers in the ArcMap commands
        ' category.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)

    End Sub

    #End Region

    Public Sub New()
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "Options" 'localizable text 
        MyBase.m_message = "HEM Options" 'localizable text
        MyBase.m_toolTip = "HEM Options" 'localizable text 
        ' m_name identifies the command and must stay fixed and unique. The caption, message and
        ' tooltip are display text only.
        MyBase.m_name = "HEM_Options" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        Try
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    #Region "Overriden Class Methods"

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' A missing hook leaves m_application unset and the enabled state unchanged.
        If hook Is Nothing Then
            Exit Sub
        End If

        ' The cast runs before the ArcMap check, so a hook that is not an IApplication throws here
        ' rather than just disabling the command.
        m_application = CType(hook, IApplication)

        'Disable if it is not ArcMap
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pfrmOptionsTab As New frmOptionsTab
        ' The dialog is owned by the application's main window through its hWnd, so it stays above
        ' ArcMap and blocks it until closed.
        pfrmOptionsTab.ShowDialog(New Win32Window(m_application.hWnd))
        pfrmOptionsTab.Dispose()

    End Sub

    #End Region
End Class
