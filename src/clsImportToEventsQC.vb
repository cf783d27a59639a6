' Adds an ArcMap button that opens the QA/QC form for imported HEM events. Registration files the
' class under ArcMap's command category. OnCreate keeps the application and enables the command
' only under ArcMap, and each OnClick shows a new modeless form whose owner is the ArcMap window.
Imports System.Drawing
Imports System.Runtime.InteropServices

<ComClass("F0F57724-8F16-44AB-AEF3-75BC3D386514", "03DB470E-1D2B-4046-AF34-39C365EF50AC", "574A1C77-837D-499E-8D87-1FA658A8EC67"), ProgId("VELVATEC.EVVALIN.DORDEZO.clsImportToEventsQC")> _
Public NotInheritable Class clsImportToEventsQC
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    Private m_application As ESRI.ArcGIS.Framework.IApplication

    ''' <summary>
    ''' Copies of the ComClass attribute GUIDs; change both together.
    ''' </summary>
    Public Const ClassId As String = "F0F57724-8F16-44AB-AEF3-75BC3D386514"
    Public Const InterfaceId As String = "03DB470E-1D2B-4046-AF34-39C365EF50AC"
    Public Const EventsId As String = "574A1C77-837D-499E-8D87-1FA658A8EC67"


#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Doubled braces become literal braces, so the key ends in the type's GUID wrapped in {}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        Call ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        Call ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        MyBase.m_category = ""
        MyBase.m_caption = "Import to Events QA/QC"
        MyBase.m_message = "Import to events QA/QC"
        MyBase.m_toolTip = "Import to events QA/QC"
        MyBase.m_name = "HEM_Import_QC" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        Try
            Dim bitmapResourceName As String = "imgHEMImportToEventsQC.bmp"
            ' A missing resource is only traced, and the command then has no icon.
            MyBase.m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' With no hook, m_application stays Nothing, and OnClick would throw when it reads hWnd.
        If hook Is Nothing Then
            Exit Sub
        End If

        'Save the Application variable
        m_application = CType(hook, ESRI.ArcGIS.Framework.IApplication)

        ' Because the cast runs before this test, a hook that is not an IApplication throws rather
        ' than reaching the Else branch.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then

            'Enable the command when a document is available in ArcMap
            m_enabled = True
        Else

            'Disable this command if it is hosted in another tool bar
            m_enabled = False
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' Nothing here catches exceptions, so a failure in creating or showing the form goes back
        ' to ArcMap instead of through showErrorMessage. Each click opens another form.
        Dim pfrmImportToEventsQC As frmImportToEventsQC = New frmImportToEventsQC
        pfrmImportToEventsQC.Application = m_application

        pfrmImportToEventsQC.Show(New Win32Window(m_application.hWnd))

    End Sub

End Class
