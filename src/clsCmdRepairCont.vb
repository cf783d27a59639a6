' An ArcMap command that opens the Repair Continuous Events dialog. The shared register and
' unregister functions add or remove the class under the MxCommands category, keyed by its CLSID.
' OnCreate stores the hook application in m_pApp. Enabled asks the shared application for the
' editor extension and reports the command as available only during an edit session. OnClick
' closes any dialog still held in the shared Dialog_RepairCont, then opens a new modeless
' frmRepairCont owned by the application window. OnClick needs OnCreate to have run first, because
' it uses m_pApp both for the form and for the owner window handle.
Imports System.Diagnostics
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices.Marshal
Imports ESRI.ArcGIS.Carto
<ComClass(clsCmdRepairCont.ClassId, clsCmdRepairCont.InterfaceId, clsCmdRepairCont.EventsId), ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdRepairCont")>
Public NotInheritable Class clsCmdRepairCont
    Inherits BaseCommand

    ''' <summary>
    ''' Host application captured in OnCreate; OnClick hands it to the dialog and reads its hWnd. It
    ''' stays Nothing if OnCreate received a Nothing hook.
    ''' </summary>
    Private m_pApp As IApplication

#Region "COM GUIDs"
    Public Const ClassId As String = "F5E76C77-A295-456F-A4CA-B9DD70E9D1E6"
    Public Const InterfaceId As String = "273AEAED-6D70-40D0-BD4A-7949B51B01E2"
    Public Const EventsId As String = "90C66CE5-98D4-45F0-A121-FB94BB723381"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM; its only work is the category registration
    ''' below.
    ''' </summary>
    <ComRegisterFunction()>
    <ComVisible(False)>
    Public Shared Sub RegisterFunction(registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call...

    End Sub

    <ComUnregisterFunction()>
    <ComVisible(False)>
    Public Shared Sub UnregisterFunction(registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call...

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(registerType As Type)
        ' The doubled braces emit literal braces, so the class GUID
        ' F5E76C77-A295-456F-A4CA-B9DD70E9D1E6 yields
        ' HKEY_CLASSES_ROOT\CLSID\{F5E76C77-A295-456F-A4CA-B9DD70E9D1E6}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        MyBase.New()

        m_category = "" 'localizable text 
        m_caption = "Repair Continuous Events"
        m_message = "Repair Continuous Events"

        m_toolTip = "Repair Continuous Events"
        m_name = "Repair_Continuous_Events"

        ' A missing or unreadable bitmap resource is only traced, so the command is still created,
        ' just without an image.
        Try
            Dim bitmapResourceName As String = "imgRepairCont.bmp"

            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    ''' <summary>
    ''' The framework polls this often. Every exception, including the one raised when no editor
    ''' extension is found, is turned into False rather than escaping.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim editorId As New UID() With {.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"}
                Dim editor As ESRI.ArcGIS.Editor.IEditor
                editor = mdlShared.Application.FindExtensionByCLSID(editorId)

                If editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then Return False

                Return True
            Catch COMExc As COMException
                Return False
            Catch exc As Exception
                Return False
            Finally
            End Try
        End Get
    End Property

    Public Overrides Sub OnCreate(hook As Object)
        If hook Is Nothing Then Return

        'Disable if it is not ArcMap
        m_pApp = CType(hook, IApplication)
        ' m_enabled records whether the host is ArcMap; a non-ArcMap hook is still stored in
        ' m_pApp.
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    Public Overrides Sub OnClick()
        Try
            ' Keeps at most one dialog open: any earlier instance is closed before the shared
            ' reference is replaced.
            If Dialog_RepairCont IsNot Nothing Then
                Dialog_RepairCont.Close()
            End If

            ' The application is set before Show, and the form is stored in the shared field so
            ' the next click can find and close it.
            Dim repairEventDlg As New frmRepairCont With {.Application = m_pApp}
            Dialog_RepairCont = repairEventDlg
            'Show the modeless form with the application window as the owner
            repairEventDlg.Show(New Win32Window(m_pApp.hWnd))

        Catch COMExc As COMException
            ' Errors are shown to the user and not rethrown, so the click always returns normally
            ' to the framework.
            showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Return
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return
        Finally

        End Try
    End Sub

End Class
