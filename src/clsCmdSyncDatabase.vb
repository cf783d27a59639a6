Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework

''' <summary>
''' A button command on the toolbar
''' </summary>
<ComClass(clsCmdSyncDatabase.ClassId, clsCmdSyncDatabase.InterfaceId, clsCmdSyncDatabase.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdSyncDatabase")> _
Public NotInheritable Class clsCmdSyncDatabase
    Inherits BaseCommand

#Region "Variables"
    ''' <summary>
    ''' Class-level Dim is Private. It is set from the hook in OnCreate, and OnClick uses it for the
    ''' form and the owner window, so OnClick assumes OnCreate ran with a non-null hook.
    ''' </summary>
    Dim m_pApp As IApplication
#End Region

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "A7C81DF0-1A12-426A-BB39-6520E53DBA89"
    Public Const InterfaceId As String = "8CFE27C2-CB70-40E9-8F05-03CDBC1B089F"
    Public Const EventsId As String = "CEACC97F-4FD7-49E0-B570-171354020A0B"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registered in both the ArcCatalog (Gx) and ArcMap (Mx) command categories, matching the
        ' two host types OnCreate enables. Unregistration must remove both.
        GxCommands.Register(regKey)
        MxCommands.Register(regKey)
    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        GxCommands.Unregister(regKey)
        MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

#Region "Class definitions"
    Public Sub New()
        MyBase.New()

        'Category
        m_category = "HEM"  'localizable text 
        'define button properties here
        m_caption = "Batch Synchronize Events"  'localizable text 
        m_message = "Batch Synchronize Events"  'localizable text 
        m_toolTip = "Batch Synchronize Events"  'localizable text 
        m_name = "HEM_Sync_Database"   'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        Try
            Dim bitmapResourceName As String = "imgHEMSyncEventsDB.bmp"
            ' The name must match an embedded resource next to this type. If it is missing, Bitmap
            ' throws ArgumentException and the button is left without an image instead of failing
            ' construction.
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As ArgumentException
            m_bitmap = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' obtain instance of my global variable so I can use the application definition
            m_pApp = CType(hook, IApplication) 'Application object is hook
            ' Publishes the application to the shared module as well as keeping the local
            ' reference.
            mdlShared.GetHEMApp = m_pApp
            'Disable if it is not ArcMap
            If TypeOf hook Is ESRI.ArcGIS.CatalogUI.IGxApplication Then
                m_enabled = True
            ElseIf TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                ' Any other host keeps the command disabled.
                m_enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            Dim frmSyncEvents As New frmSyncDatabase
            frmSyncEvents.Application = CType(Me.m_pApp, IApplication)
            ' Shown modeless with the application's main window as owner, so ArcGIS stays usable
            ' while it is open. Every click creates a new window instance.
            frmSyncEvents.Show(New Win32Window(CType(Me.m_pApp, IApplication).hWnd))
        Catch COMExcept As COMException
            showErrorMessage(True, COMExcept, "COM Error.", Nothing)
        Catch excep As Exception
            showErrorMessage(True, excep, "HEM Error", Nothing)
        End Try
    End Sub

#End Region
End Class
