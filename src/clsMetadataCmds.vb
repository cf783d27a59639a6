' Provides four ArcMap commands for HEM metadata sessions from one class through ICommandSubType.
' The framework creates one instance per subtype and calls SetSubType on each with a number from 1
' to GetCount. Every property getter then writes the protected base field for that subtype before
' returning the base value. Subtype 1 starts or stops a session and opens the session dialog.
' Subtype 2 reopens that dialog. Subtypes 3 and 4 pass the work to AssignMetadata and
' DisplayMetadata. The session flag, dialog, tables and session row are shared outside this class,
' so one subtype's clicks change what the other subtypes enable and use.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<ComClass("2EE64CB1-9735-4F45-9861-BF7CDD3D4086", "CD082A8F-3025-4BBF-9B31-F7D32E73E483", "BD862574-B0B3-4EF5-92C2-0F3CF8A768BF"), ProgId("VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds")> _
Public NotInheritable Class clsMetadataCmds
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    Implements ESRI.ArcGIS.SystemUI.ICommandSubType
    Private m_pApp As ESRI.ArcGIS.Framework.IApplication
    ''' <summary>
    ''' Stays 0 until SetSubType runs. With 0, every Select Case below matches nothing, and the
    ''' values set in the constructor and OnCreate stand.
    ''' </summary>
    Private m_SubType As Integer
    ''' <summary>
    ''' Subtype 1's caption, which OnClick switches between "Start Session" and "Stop Session".
    ''' </summary>
    Private m_sCapt As String = "Start Session"
    ''' <summary>
    ''' Only set when the hook is ArcMap. Enabled for subtype 1 and OnClick for subtypes 1–3 read
    ''' it.
    ''' </summary>
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    Public Const ClassId As String = "2EE64CB1-9735-4F45-9861-BF7CDD3D4086"
    Public Const InterfaceId As String = "CD082A8F-3025-4BBF-9B31-F7D32E73E483"
    Public Const EventsId As String = "BD862574-B0B3-4EF5-92C2-0F3CF8A768BF"


#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' The doubled braces give HKEY_CLASSES_ROOT\CLSID\{guid}, with the GUID in lowercase hex.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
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

        ' Used only when the subtype is outside 1–4, because the Name getter overwrites it for
        ' those subtypes.
        m_name = "HEM_MetadataCmds"   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
    End Sub

    Public Overrides ReadOnly Property Category As String
        Get
            ' Every subtype maps to an empty category, so the result is the same for all four.
            Select Case m_SubType
                Case 1
                    m_category = ""
                Case 2
                    m_category = ""
                Case 3
                    m_category = ""
                Case 4
                    m_category = ""
            End Select
            Return MyBase.Category
        End Get
    End Property

    Public Overrides ReadOnly Property Enabled As Boolean
        Get
            Select Case m_SubType
                Case 1
                    ' Needs m_pEditor from OnCreate; the button is live only while an edit session
                    ' is running.
                    If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                        m_enabled = True
                    Else
                        m_enabled = False
                    End If
                Case 2
                    ' Subtypes 2 and 3 follow the shared session flag that subtype 1's OnClick
                    ' sets, so they turn on only after a session is started.
                    m_enabled = metadataSessionOn
                Case 3
                    m_enabled = metadataSessionOn
                Case 4
                    m_enabled = True
            End Select
            Return MyBase.Enabled
        End Get
    End Property

    Public Overrides ReadOnly Property Bitmap As Integer
        Get
            Dim bitmapResourceName As String
            ' A fresh Bitmap is built from the embedded resource on each read, and the base
            ' property then derives the returned value from m_bitmap.
            Select Case m_SubType
                Case 1
                    bitmapResourceName = "imgHEMMetaSessON.bmp"
                    m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
                Case 2
                    bitmapResourceName = "imgHEMMetaSelSess.bmp"
                    m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
                Case 3
                    bitmapResourceName = "imgHEMAssignMetadata.bmp"
                    m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
                Case 4
                    bitmapResourceName = "imgHEMDisplayMetadata.bmp"
                    m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
            End Select
            Return MyBase.Bitmap
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get

            ' Each subtype gets its own Name, so ArcMap can tell the four commands apart even
            ' though they share one ClassId.
            Select Case m_SubType

                Case 1
                    m_name = "HEM_StartMetadata"

                Case 2
                    m_name = "HEM_SelectMetadata"

                Case 3
                    m_name = "HEM_AssignMetadataToSelected"

                Case 4
                    m_name = "HEM_DisplayMetadata"

            End Select

            Return MyBase.Name

        End Get
    End Property

    Public Overrides ReadOnly Property Tooltip As String
        Get
            Select Case m_SubType
                Case 1
                    m_toolTip = "Turn Metadata Session ON/OFF"
                Case 2
                    m_toolTip = "Select Metadata Session"
                Case 3
                    m_toolTip = "Assign Metadata session to selected HEM event features."
                Case 4
                    m_toolTip = "Display Metadata for selected HEM event features."
            End Select
            Return MyBase.Tooltip
        End Get
    End Property

    Public Overrides ReadOnly Property Message As String
        Get
            Select Case m_SubType
                Case 1
                    m_message = "Turn Metadata Session ON/OFF"
                Case 2
                    m_message = "Select Metadata Session"
                Case 3
                    m_message = "Assign Metadata session to selected HEM event features."
                Case 4
                    m_message = "Display Metadata for selected HEM event features."
            End Select
            Return MyBase.Message
        End Get
    End Property

    ''' <summary>
    ''' Reports m_checked, which only subtype 1's OnClick flips.
    ''' </summary>
    Public Overrides ReadOnly Property Checked As Boolean
        Get
            Return MyBase.Checked
        End Get
    End Property

    Public Overrides ReadOnly Property Caption As String
        Get
            Select Case m_SubType
                Case 1

                    ' Reads m_sCapt, so after a start click the caption reads "Stop Session" and
                    ' after a stop click "Start Session".
                    m_caption = m_sCapt
                Case 2
                    m_caption = "Select Session"
                Case 3
                    m_caption = "Assign Metadata to selected"
                Case 4
                    m_caption = "Display Metadata for selected"


            End Select
            Return MyBase.Caption
        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then
            Exit Sub
        End If

        'Save the Application variable
        m_pApp = CType(hook, ESRI.ArcGIS.Framework.IApplication)

        ' The cast above must succeed for any hook, and only an ArcMap hook enables the command
        ' and gets an editor reference.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            'Enable the command when a document is available in ArcMap
            m_enabled = True

            Dim pUIDp As New ESRI.ArcGIS.esriSystem.UID
            ' UID.Value accepts a ProgID as well as a GUID string, so the editor is found by its
            ' ProgID.
            pUIDp.Value = "esriEditor.Editor"
            ' Get a reference to the editor
            m_pEditor = CType(m_pApp.FindExtensionByCLSID(pUIDp), ESRI.ArcGIS.Editor.IEditor)

        Else
            'Disable this command if it is hosted in another tool bar
            m_enabled = False
        End If
    End Sub

    Public Overrides Sub OnClick()
        Select Case m_SubType

            Case 1
                ' Flipping first makes m_checked decide the branch. From the starting False, the
                ' first click starts a session and the second stops it.
                m_checked = Not m_checked
                Dim sBitmapName As String
                If m_checked Then
                    sBitmapName = "imgHEMMetaSessOFF.bmp"
                    m_sCapt = "Stop Session"
                    metadataSessionOn = True
                    ' The wait cursor covers the EditWorkspace read and is reset before the dialog
                    ' is shown or activated.
                    Cursor.Current = Cursors.WaitCursor
                    Dim pWsp As ESRI.ArcGIS.Geodatabase.IWorkspace = m_pEditor.EditWorkspace

                    ' Only one session dialog exists at a time. A second start reuses it,
                    ' refreshes its application and workspace, and brings it to the front instead
                    ' of opening another.
                    If Dialog_MetaSelSession Is Nothing Then
                        Dialog_MetaSelSession = New frmMetaSelSess

                        Dialog_MetaSelSession.Application = m_pApp
                        Dialog_MetaSelSession.EditWorkspace = pWsp
                        Cursor.Current = Cursors.Default
                        Dialog_MetaSelSession.Show(New Win32Window(m_pApp.hWnd))
                    Else
                        Dialog_MetaSelSession.Application = m_pApp
                        Dialog_MetaSelSession.EditWorkspace = pWsp
                        Cursor.Current = Cursors.Default
                        Dialog_MetaSelSession.Activate()
                    End If
                Else
                    ' Stopping clears the shared tables and the selected session row. The dialog is
                    ' closed and its reference dropped, so the next start creates a new dialog.
                    Table_FeatureToMetadata = Nothing
                    Table_Metadata = Nothing
                    Table_SourceCitation = Nothing

                    sBitmapName = "imgHEMMetaSessON.bmp"
                    m_sCapt = "Start Session"
                    metadataSessionOn = False
                    MetadataSessRow = Nothing
                    If Not Dialog_MetaSelSession Is Nothing Then Dialog_MetaSelSession.Close()
                    Dialog_MetaSelSession = Nothing
                End If

                ' When the session is on, the OFF image is shown as the next action, and the ON
                ' image after stopping. Both images load from embedded resources.
                MyBase.UpdateBitmap(New Bitmap(Me.GetType, sBitmapName))

            Case 2

                ' Unlike subtype 1, this does not touch the session flag or m_checked. It only
                ' opens or refreshes the shared dialog with the current edit workspace.
                Dim pWsp As ESRI.ArcGIS.Geodatabase.IWorkspace = m_pEditor.EditWorkspace

                If Dialog_MetaSelSession Is Nothing Then
                    Dialog_MetaSelSession = New frmMetaSelSess

                    Dialog_MetaSelSession.Application = m_pApp
                    Dialog_MetaSelSession.EditWorkspace = pWsp
                    Cursor.Current = Cursors.Default
                    Dialog_MetaSelSession.Show(New Win32Window(m_pApp.hWnd))
                Else
                    Dialog_MetaSelSession.Application = m_pApp
                    Dialog_MetaSelSession.EditWorkspace = pWsp
                    Cursor.Current = Cursors.Default
                    Dialog_MetaSelSession.Activate()
                End If

            Case 3

                ' Subtype 3 is enabled only while a session is on, and hands the editor to
                ' AssignMetadata.
                Call AssignMetadata(m_pEditor)

            Case 4

                Call DisplayMetadata()

        End Select

    End Sub

    ''' <summary>
    ''' Must match the Select Case branches 1–4 above and the subtypes that clsMetadataMenu adds. A
    ''' larger count would create instances whose getters fall through every case.
    ''' </summary>
    Public Function GetCount() As Integer Implements ESRI.ArcGIS.SystemUI.ICommandSubType.GetCount
        Return 4

    End Function

    ''' <summary>
    ''' Stores the number given by the framework; every property and OnClick select on it.
    ''' </summary>
    Public Sub SetSubType(ByVal SubType As Integer) Implements ESRI.ArcGIS.SystemUI.ICommandSubType.SetSubType
        m_SubType = SubType

    End Sub
End Class
