Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework

<ComClass(clsCmdSyncQAQC.ClassId, clsCmdSyncQAQC.InterfaceId, clsCmdSyncQAQC.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdSyncQAQC")> _
Public NotInheritable Class clsCmdSyncQAQC
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "E72A56AC-5765-4B52-B4F1-9CC363A84973"
    Public Const InterfaceId As String = "54E94C59-D139-4D0D-83DB-0573FECB5BB2"
    Public Const EventsId As String = "052978A9-F998-4F1A-8B1D-37B47977BF4F"
#End Region

#Region "Variables"
    ''' <summary>
    ''' Set in OnCreate. OnClick relies on it for the form and for the owner window handle.
    ''' </summary>
    Private m_pApp As IApplication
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
        ' Registered only in the ArcMap (Mx) category, so the command is not offered in
        ' ArcCatalog. OnCreate likewise enables it only under ArcMap.
        MxCommands.Register(regKey)

    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Perform any initialization tasks here.  If not initializing anything, leave the constructor blank.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Category
        m_category = "HEM"  'localizable text 
        'define button properties here
        m_caption = "Batch Synchronize QA/QC"
        m_message = "QA/QC Routine for batch synchronize"
        m_toolTip = "Batch Synchronize QA/QC"
        m_name = "HEM_SYNCQAQC" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        Try
            Dim bitmapResourceName As String = "imgHEMSyncEventsQAQC.bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            ' Any failure loading the embedded bitmap is only traced, and the button is left
            ' without an image.
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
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

            'Disable if it is not ArcMap
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                ' Hosts other than ArcMap keep the command disabled.
                m_enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            Dim frmSyncEvents As New frmQAQC
            frmSyncEvents.Application = CType(Me.m_pApp, IApplication)
            ' Modeless and owned by the application window. Each click opens a separate QA/QC
            ' window.
            frmSyncEvents.Show(New Win32Window(CType(Me.m_pApp, IApplication).hWnd))
        Catch COMExcept As COMException
            showErrorMessage(True, COMExcept, "COM Error.", Nothing)
        Catch excep As Exception
            showErrorMessage(True, excep, "HEM Error", Nothing)
        End Try
    End Sub

End Class
