' Adds an ArcMap button that opens the form for importing features into HEM events. When the
' assembly is registered for COM, the class's CLSID is filed under ArcMap's command category so
' ArcMap can list it. ArcMap then builds the command and calls OnCreate, which keeps the
' application and enables the command only under ArcMap. Each OnClick uses that saved application
' to give a new modeless form its owner window.
Imports System.Drawing
Imports System.Runtime.InteropServices

<ComClass("5FED4BFA-7B6A-462F-B302-AF9F34936ABC", "784F91C9-621A-438E-9068-711DE272A9B3", "F0E26B65-7565-4273-850D-1D5F9F9A8D00"), ProgId("VELVATEC.EVVALIN.DORDEZO.clsImportToEvents")> _
Public NotInheritable Class clsImportToEvents
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    Private m_application As ESRI.ArcGIS.Framework.IApplication

    ''' <summary>
    ''' These are copies of the GUIDs in the ComClass attribute above, so keep both in step when
    ''' either changes.
    ''' </summary>
    Public Const ClassId As String = "5FED4BFA-7B6A-462F-B302-AF9F34936ABC"
    Public Const InterfaceId As String = "784F91C9-621A-438E-9068-711DE272A9B3"
    Public Const EventsId As String = "F0E26B65-7565-4273-850D-1D5F9F9A8D00"


#Region "Component Category Registration"
    ''' <summary>
    ''' Runs when the assembly is registered for COM; UnregisterFunction below removes the same key
    ''' from the category.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces escape to literal braces, and a Guid formats as lowercase hex, so
        ' this class gives HKEY_CLASSES_ROOT\CLSID\{5fed4bfa-7b6a-462f-b302-af9f34936abc}.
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
        MyBase.m_caption = "Import to Events "
        MyBase.m_message = "Import features to HEM Events."
        MyBase.m_toolTip = "Import features to HEM Events."
        MyBase.m_name = "HEM_Import_To_Events" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        Try
            Dim bitmapResourceName As String = "imgHEMImportToEvents.bmp"
            ' This constructor reads an embedded resource found through the type's namespace. If
            ' the image is missing, the exception is only traced and the command is still created,
            ' without an icon.
            MyBase.m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' With no hook, m_application stays Nothing, so a later OnClick fails inside its Try and
        ' is reported through showErrorMessage.
        If hook Is Nothing Then
            Exit Sub
        End If

        'Save the Application variable
        m_application = CType(hook, ESRI.ArcGIS.Framework.IApplication)

        ' The cast above runs first, so the hook must be an IApplication even when it is not
        ' ArcMap.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then

            'Enable the command when a document is available in ArcMap
            m_enabled = True

            Dim uid As New ESRI.ArcGIS.esriSystem.UID
            uid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}" 'Editor

            Call m_application.FindExtensionByCLSID(uid)

        Else

            'Disable this command if it is hosted in another tool bar
            m_enabled = False
        End If
    End Sub

    Public Overrides Sub OnClick()
        Try
            Dim pfrmImportToEvents As frmImportToEvents = New frmImportToEvents
            pfrmImportToEvents.Application = m_application

            ' A new form is built on every click, so several can be open at once. ArcMap's window
            ' handle is passed as the owner of each modeless form.
            pfrmImportToEvents.Show(New Win32Window(m_application.hWnd))
        Catch ex As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            Call showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

End Class
