' An ArcMap toggle command that turns SourceFeatureID calculation on or off through the shared
' CalcSrcFeatID and SrcFeatIdIsSet flags. Constructing the command resets CalcSrcFeatID to False.
' While calculation is off and not yet set, OnClick shows the modal frmGetSrcFeatIDTab owned by
' the application window, then copies the resulting CalcSrcFeatID into the checked state. While it
' is on, a click clears both flags and unchecks the button. Enabled needs an active edit session,
' and the class registers itself under MxCommands like the other commands.
Option Compare Text
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices.Marshal
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
<ComClass(clsCmdSetSrcFeatID.ClassId, clsCmdSetSrcFeatID.InterfaceId, clsCmdSetSrcFeatID.EventsId), ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdSetSrcFeatID")>
Public NotInheritable Class clsCmdSetSrcFeatID
    Inherits BaseCommand

    ''' <summary>
    ''' Captured in OnCreate; its hWnd owns the modal form, so OnCreate must run before OnClick.
    ''' </summary>
    Private m_pApp As IApplication
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Backs Checked. It changes only in OnClick and is always copied from CalcSrcFeatID, so the
    ''' button state follows the shared flag as of the last click.
    ''' </summary>
    Private m_bChecked As Boolean

#Region "COM GUIDs"
    Public Const ClassId As String = "AE4C36D6-2E4C-4E5F-82D3-19EDEE1DF9B1"
    Public Const InterfaceId As String = "A7321387-6DFE-4F5A-B2CC-27194B2ED56B"
    Public Const EventsId As String = "E7E39474-936E-483E-AD8C-7C513D89F611"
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
        ' Doubled braces emit literal braces around the GUID, giving
        ' HKEY_CLASSES_ROOT\CLSID\{GUID}.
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
        m_caption = "Toggle SourceFeatureID"
        m_message = "Toggle SourceFeatureID"


        m_toolTip = "SourceFeatureID"
        m_name = "SetSrcFeatID"   'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        ' Creating the command switches calculation off, which matches m_bChecked starting False.
        CalcSrcFeatID = False

        Try
            Dim bitmapResourceName As String = "imgsrcfeatid.bmp"

            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As ArgumentException
            ' Only an ArgumentException from the stream constructor clears the bitmap; other
            ' exception types escape the constructor.
            If ex.TargetSite.ToString = "Void .ctor(System.IO.Stream)" Then
                m_bitmap = Nothing
            End If
        End Try
    End Sub

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Return m_bChecked
        End Get
    End Property

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim editorId As New UID()
                editorId.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"

                'Disable if it is not an ArcMap ie:ArcCatalog
                m_pEditor = Application.FindExtensionByCLSID(editorId)
                ' The editor is found by its UID; outside an edit session the toggle is disabled.
                If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then Return False

                Return True
            Catch COMExc As COMException
                Return False
            Catch exc As Exception
                ' Every exception, including a missing editor, is reported as disabled.
                Return False
            Finally
            End Try
        End Get
    End Property

    Public Overrides Sub OnCreate(hook As Object)
        If hook Is Nothing Then Return

        'Disable if it is not ArcMap
        m_pApp = CType(hook, IApplication)
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    Public Overrides Sub OnClick()
        Try
            ' With both flags False, the click opens the form. With CalcSrcFeatID False but
            ' SrcFeatIdIsSet True, the click does nothing.
            If CalcSrcFeatID = False Then
                If SrcFeatIdIsSet = False Then
                    Dim calcSrcFeatIdForm As New frmGetSrcFeatIDTab
                    ' ShowDialog blocks until the form closes, so the next lines see whatever the
                    ' form set. The explicit Dispose is needed because a form shown with
                    ' ShowDialog is not disposed when it closes.
                    calcSrcFeatIdForm.ShowDialog(New Win32Window(m_pApp.hWnd))
                    calcSrcFeatIdForm.Dispose()
                    m_bChecked = CalcSrcFeatID
                End If
            Else
                ' Both flags are cleared, so the next click shows the form again instead of doing
                ' nothing.
                CalcSrcFeatID = False
                SrcFeatIdIsSet = False
                m_bChecked = CalcSrcFeatID
                MsgBox("Turning off SourceFeatureID interface.")
            End If

        Catch COMExc As COMException
            ' Errors are shown and not rethrown; the checked state keeps whatever value was set
            ' before the failure.
            showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Return
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return
        Finally
        End Try

    End Sub

End Class
