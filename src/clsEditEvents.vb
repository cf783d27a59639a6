#Region "Imports"
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
#End Region

<ComClass(clsEditEvents.ClassId, clsEditEvents.InterfaceId, clsEditEvents.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsEditEvents")> _
Partial Public Class clsEditEvents
    Implements IExtension
#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Registering in the editor extensions category makes the Editor load this class and pass
    ''' itself to Startup.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.EditorExtensions.Register(regKey)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.EditorExtensions.Unregister(regKey)
    End Sub
#End Region

#Region "GUIDs"
    ''' <summary>
    ''' These GUIDs identify the COM class and interfaces in the registry; changing them leaves
    ''' earlier registrations pointing at a class that no longer exists.
    ''' </summary>
    Public Const ClassId As String = "B7806A98-CBBD-423B-8679-870CB7CA3E90"
    Public Const InterfaceId As String = "B2D7D7B1-B9C4-4794-9896-ECE7DEF889BF"
    Public Const EventsId As String = "9FEB29B0-56FB-4F6E-A0B2-E91C2871D140"
#End Region

#Region "Class Instance Declarations"
    Private WithEvents EditorEvents As Editor
    Private WithEvents EditorEvents2 As Editor
#End Region

#Region "Class Variables"
    Private _bIgnoreEvents As Boolean
    Private _bIsHEM As Boolean
    Private _bNewStart As Boolean
    Private _bSaved As Boolean
    Private _pApplication As ESRI.ArcGIS.Framework.IApplication
    Private _pEditor As ESRI.ArcGIS.Editor.IEditor

#End Region

    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub

    Private Sub Initialize()
        IgnoreEvents = False
    End Sub

    Private Property IgnoreEvents() As Boolean
        Get
            IgnoreEvents = _bIgnoreEvents
        End Get
        Set(ByVal value As Boolean)
            _bIgnoreEvents = value
        End Set
    End Property

    Private Property IsHEM() As Boolean
        Get
            IsHEM = _bIsHEM
        End Get
        Set(ByVal value As Boolean)
            _bIsHEM = value
        End Set
    End Property

    ' Used to tell the Editor Extension name.
    ReadOnly Property Name() As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
        Get
            ' This is the name under which the Editor lists this extension.
            Return "HEM"
        End Get
    End Property

    Public Sub Startup(ByRef initializationData As Object) Implements IExtension.Startup
        Try

            ' Startup does nothing unless it receives the editor; any other initialization data is
            ' ignored.
            If initializationData Is Nothing Then Return
            If TypeOf initializationData Is IEditor Then
                'Set Editor variable
                _pEditor = DirectCast(initializationData, IEditor)

                'Set Application variable
                If TypeOf _pEditor.Parent Is IMxApplication Then
                    _pApplication = _pEditor.Parent
                    Application = _pApplication
                End If

                ' Assigning the WithEvents field hooks the handlers below; Shutdown sets it to
                ' Nothing, which unhooks them.
                EditorEvents = DirectCast(_pEditor, Editor)
                _bSaved = False ' initializes to never happen
                ' True so that the first OnStartEditing runs the full setup.
                _bNewStart = True
                _bIsHEM = False

                SetupEvents()
            End If

        Catch comExc As System.Runtime.InteropServices.COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Public Sub Shutdown() Implements IExtension.Shutdown

        Try
            _pApplication = Nothing
            _pEditor = Nothing
            EditorEvents = Nothing
            EditorEvents2 = Nothing

        Catch 'Ignore Errors
        End Try

    End Sub

#Region "Editor Events"
    'Track edit features

    Private Sub EditorEvents_OnCreateFeature(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject) Handles EditorEvents.OnCreateFeature       'Hooks onto event to "newly" create features only.
        If TypeOf obj Is IFeature Then
            ' Only the most recently created feature is kept; each new one replaces the last.
            NewHEMFeat = obj
        End If
    End Sub

    Private Sub EditorEvents_OnChangeFeature(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject) Handles EditorEvents.OnChangeFeature
        Try
            If IgnoreEvents = True Then Exit Sub
            If TypeOf obj Is IFeature Then
                'Prevent recursive firing of event
                IgnoreEvents = True
                Dim pRow As IRow = obj      'Cast to IRow (synonymous with IFeature)
                If pRow Is Nothing Then
                    Throw New NullReferenceException("Could not obtain the row. Error at clsEditEvents.vb::EditorEvents_OnChangeFeature.")
                End If
                Dim PFIDVal As String

                Dim iEventDate As Integer = pRow.Fields.FindField("EventDate")
                ' FindField returns -1 when the field is absent; such tables are left unchanged.
                If Not (iEventDate = -1) Then       'EventDate is in the table.
                    pRow.Value(pRow.Fields.FindField("EventDate")) = Now
                    pRow.Store()
                    If metadataSessionOn = True Then
                        PFIDVal = pRow.Value(pRow.Fields.FindField("Permanent_Identifier")).ToString
                        ' Rows with an empty Permanent_Identifier are not recorded in metadata.
                        If Not String.IsNullOrEmpty(PFIDVal) Then
                            CalcFeatureToMeta(PFIDVal)
                        End If
                    End If
                End If
                IgnoreEvents = False
            End If
        Catch ex As Exception
            IgnoreEvents = False
            Throw
        End Try
    End Sub

    Private Sub EditorEvents_OnStartEditing() Handles EditorEvents.OnStartEditing
        ' Setup runs only after Startup or after a stop that was not a save-and-continue;
        ' otherwise the running session state is kept.
        If Not _bNewStart Then Exit Sub
        'Initialize other application settings our arrays, dictionaries, lists, etc.
        LoadEditTasks()
        LoadEditTargets("POINT")
        HemObjectsDict = New clsHEMObjectsDict
        GetHEMApp = _pApplication
        EditWorkspace = _pEditor.EditWorkspace
        SrcFeatIdIsSet = False
        CalcSrcFeatID = False 'Current default setting
        _bNewStart = False
        ReachSMDateTableErrorShown = False
        metadataSessionOn = False
        ' Remote database workspaces get the reset settings above but no tracking table, helper
        ' commands or layer change.
        If EditWorkspace.Type = ESRI.ArcGIS.Geodatabase.esriWorkspaceType.esriRemoteDatabaseWorkspace Then Exit Sub
        Dim tHEMtrack As ITable  'This object doesn't used a Reach Table.
        tHEMtrack = GetHEMTrackTable(EditWorkspace, Nothing, False)
        ' Without a tracking table, no helper command is started and no layer is made selectable.
        If tHEMtrack Is Nothing Then
            Exit Sub
        Else
            'Turn on commands and toolbars.
            'First turn on the SrcFeatID if desired.
            Dim pCmdItemSFID As ICommandItem
            Dim pCmdItemMeta As ICommandItem
            Dim pUID As UID
            If ToggleSrcFtrAutoStart = True Then
                If Not ImportQCIsOn Then
                    pUID = New UID
                    pUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsCmdSetSrcFeatID"
                    pCmdItemSFID = _pApplication.Document.CommandBars.Find(pUID, False, False) 'This is the HEM tools menu item
                    If Not pCmdItemSFID Is Nothing Then
                        ' OnStopEditing executes this same command again while CalcSrcFeatID is
                        ' true, to shut it down.
                        pCmdItemSFID.Execute()
                    End If
                End If
            End If

            If MetadataAutoStart And Not ImportQCIsOn Then
                pUID = New UID
                pUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds"
                pUID.SubType = 1
                pCmdItemMeta = _pApplication.Document.CommandBars.Find(pUID, False, False) 'This is the HEM tools menu item
                If Not pCmdItemMeta Is Nothing Then
                    ' OnStopEditing executes this same command again while metadataSessionOn is
                    ' true, to shut it down.
                    pCmdItemMeta.Execute()
                End If
            End If
            'Now make sure the correct layer is Selectable
            Dim pCurrLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim sEditTargetName As String
            Dim pEditLayers As IEditLayers
            sEditTargetName = GetEditTarget()
            ' A named edit target takes precedence; the current edit layer is used only when no
            ' target name is set.
            If Not String.IsNullOrEmpty(sEditTargetName) Then
                Dim pMxDoc As IMxDocument = Application.Document
                pCurrLayer = GetMapLayer(pMxDoc.FocusMap, sEditTargetName)
            Else
                'Make active editlayer selectable.
                pEditLayers = _pEditor
                pCurrLayer = pEditLayers.CurrentLayer
            End If
            If Not (pCurrLayer Is Nothing) Then pCurrLayer.Selectable = True
        End If
    End Sub

    Private Sub EditorEvents_OnStopEditing(ByVal Save As Boolean) Handles EditorEvents.OnStopEditing
        'Shutdown tasks for CalcSrcFeatID
        If _bSaved Then                                 'Save Edits and Continue editing
            _bSaved = False
        Else
            ' A real stop makes the next OnStartEditing run the full setup again.
            _bNewStart = True                           'If tasks were triggered, prepare for new start of edit task.
            _bIsHEM = False
            ReachSMDateTableErrorShown = False
            If CalcSrcFeatID Then                       'Tasks to shutdown CalcSrcFeatID command
                Dim pCmdItemSFID As ICommandItem
                Dim pUID As UID
                pUID = New UID
                pUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsCmdSetSrcFeatID"
                pCmdItemSFID = _pApplication.Document.CommandBars.Find(pUID, False, False) 'This is the HEM tools menu item
                If Not pCmdItemSFID Is Nothing Then
                    pCmdItemSFID.Execute()
                End If
            End If
            If metadataSessionOn Then      'Tasks to shutdown Metadata
                Dim pCmdItemMeta As ICommandItem
                Dim pUID As UID
                pUID = New UID
                pUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds"
                pUID.SubType = 1
                pCmdItemMeta = _pApplication.Document.CommandBars.Find(pUID, False, False) 'This is the HEM tools menu item
                If Not pCmdItemMeta Is Nothing Then
                    pCmdItemMeta.Execute()
                End If
            End If
        End If

        'Clear the HEM objects dictionary.
        If Not HemObjectsDict Is Nothing Then
            Try
                Call HemObjectsDict.RemoveAll()
            Catch
                'Don't care if there is an error, what matters is that the dictionary registry is set to Nothing
            End Try
            ' Set to Nothing even if RemoveAll failed, so no stale dictionary outlives the
            ' session.
            HemObjectsDict = Nothing
        End If
    End Sub
#End Region

#Region "General Subs and Functions"
    ''' <summary>
    ''' Hooks the editor's save event, so that OnStopEditing knows the edits were saved.
    ''' </summary>
    Private Sub SetupEvents()
        EditorEvents2 = DirectCast(_pEditor, Editor)
        AddHandler EditorEvents2.OnSaveEdits, AddressOf OnSaveEdits
    End Sub
    Private Sub OnSaveEdits()
        'Set bSaved to True in the Save button Sub
        Try
            _bSaved = True
        Catch
            'Ignore Errors
        End Try

    End Sub
#End Region

End Class
