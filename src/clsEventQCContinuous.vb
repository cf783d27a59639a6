' Checks continuous line events for gaps, overlaps and routes with no events, and runs as a
' command in ArcMap or ArcCatalog. OnClick gathers a workspace, the continuous events listed in
' HEM_EVENT_TABLES, a route featureclass and an output folder, then creates a timestamped file
' geodatabase and a summary text file. Route measures go to RouteAsEvt and are rolled up per reach
' code into UniRtAsEvt. Each chosen event featureclass then passes through RunContEventQC, which
' builds its QC, _sum and _err tables by comparing summed lengths per reach code. OnCreate must
' run first, because the application and its type are held in fields that the later steps read.
Option Compare Text

Imports VELVATEC.EVVALIN.DORDEZO.DataObjects
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports System.IO
Imports System.Convert

''' <summary>
''' Exposed to COM under the three GUID constants below. ArcGIS creates it as a command through
''' BaseCommand, which reads the m_ fields set in the constructor.
''' </summary>
<ComClass(clsEventQCContinuous.ClassId, clsEventQCContinuous.InterfaceId, clsEventQCContinuous.EventsId), _
ProgId("VELVATEC.EVVALIN.DORDEZO.clsEventQCContinuous")> _
Public Class clsEventQCContinuous
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs are the COM identity of the command. Changing any of them gives the class a new
    ''' COM identity, which then has to be registered again.
    ''' </summary>
    Public Const ClassId As String = "D49CA5E7-F5B2-4A93-AFEA-67DCADC3A44F"
    Public Const InterfaceId As String = "45D883AD-F267-4061-9931-95EEA19FDA8D"
    Public Const EventsId As String = "7B03B932-961E-41E1-A6B1-67E68FBC57DC"
#End Region

#Region "Entity Classes"
    ''' <summary>
    ''' Represents the names of the event tables the tool is working with, 
    ''' NOT the actual event tables.
    ''' NOTE: Consider if these have a string representation equal to the actual event table name
    ''' </summary>
    Public Enum eusgs_ConEvent_Tables
        ''' <summary>
        ''' ToString of these members is used as the literal table name of the route tables built in
        ''' the scratch geodatabase. RouteAsEvt holds one row per route feature and UniRtAsEvt holds
        ''' one row per reach code.
        ''' </summary>
        RouteAsEvt = 1
        UniRtAsEvt = 2
    End Enum

    ''' <summary>
    ''' Picks the field layout in CreateTable. RouteAsEvent uses GetRouteEventTableFields and QC
    ''' uses GetTableFields. None matches neither case, so the field list stays Nothing.
    ''' </summary>
    Public Enum eusgs_ConEvent_TableTypes
        None = 1
        RouteAsEvent = 2
        QC = 3
    End Enum

    ''' <summary>
    ''' The member names match the last three characters of the _err and _sum table names.
    ''' GetTableFields parses them with GetEnumValue, so renaming a member changes which tables get
    ''' which layout.
    ''' </summary>
    Public Enum eusgs_ConEvent_TableSuffix
        None = 1
        err = 2
        sum = 3
    End Enum

    ''' <summary>
    ''' Chooses the validator in ValidateDatabasePath. None makes that function return False.
    ''' </summary>
    Public Enum eusgs_ESRIDatabaseType
        None = 1
        FileGeodatabase = 2
        PersonalGeodatabase = 3
    End Enum

    ''' <summary>
    ''' ToString of these members is the text written to ERROR_TYPE in the _err tables, and
    ''' PopulateSrcFeatID filters on the literal 'OVERLAPS'. The names must therefore stay as they
    ''' are. ERROR_TYPE is created ten characters long, and all three names fit.
    ''' </summary>
    Public Enum eusgs_ErrorTypes
        None = 1
        GAPS = 2
        NOEVENTS = 3
        OVERLAPS = 4
    End Enum

    ''' <summary>
    ''' Only the member names matter here, because their ToString values are used as field names
    ''' when tables are built and read. Each name must match the field it stands for. The numbers
    ''' counting up from None = 1 are not used by this class.
    ''' </summary>
    Public Enum eusgs_ConEvent_Fields
        None = 1
        COMMENTS
        ERROR_TYPE
        F_MEAS
        FTDIFF
        MDIFF
        OBJECTID
        Permanent_Identifier
        ReachCode
        Repaired
        SrcFeatIds
        T_MEAS
    End Enum
#End Region

#Region "Constants and Global Variables"
    ''' <summary>
    ''' Global Variables
    ''' </summary>
    ''' <remarks></remarks>
    Private m_pApp As IApplication
    ''' <summary>
    ''' m_pApp and m_pAppType are set once in OnCreate. Later methods branch on m_pAppType being
    ''' "ArcMap" or "ArcCatalog", and Option Compare Text makes that comparison ignore case. If
    ''' neither value was set, the field stays Nothing and OnClick exits before any table is opened.
    ''' </summary>
    Private m_pAppType As String
    ''' <summary>
    ''' Full path of the summary text file for the current run, set by CreateSummaryTextFile in
    ''' OnClick. The QC steps reached from OnClick append to this path, so they must run only after
    ''' it is set.
    ''' </summary>
    Private m_pSumTxt As String
#End Region

#Region "Standard ArcGIS Methods"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' BaseCommand reads these fields to build the button: the category groups it, and the
        ' caption, message and tooltip are its visible text.
        MyBase.m_category = "PNW HEM Tools"
        MyBase.m_caption = "Check Continuous Events"
        MyBase.m_message = "Check Continuous Events"
        MyBase.m_toolTip = "Check Continuous Events"
        MyBase.m_name = "clsEventQCContinous"
        Try
            ' The bitmap is an embedded resource looked up relative to this type. If it is absent,
            ' the Bitmap constructor throws ArgumentException and the command is shown without an
            ' image.
            Dim bitmapResourceName As String = "imgEventQCContinuous.bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
        Catch ex As ArgumentException
            MyBase.m_bitmap = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Enabled only after OnCreate has stored an application hook. It does not check for a
    ''' selection; the checks for a selected database or workspace happen in OnClick.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                If m_pApp Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As COMException
                showErrorMessage(True, ex, "COM Error.", Nothing)
            Catch ex As Exception
                showErrorMessage(True, ex, "HEM Error", Nothing)
            Finally

            End Try
        End Get
    End Property

    ''' <summary>
    ''' ArcGIS Override Sub for OnCreate
    ''' </summary>
    ''' <param name="hook"></param>
    ''' <remarks></remarks>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If (Not hook Is Nothing) Then
            ' Only a hook that passes this type check is kept. m_pAppType is then decided by which
            ' of the two application interfaces the hook also supports.
            If TypeOf hook Is ESRI.ArcGIS.ArcCatalog.Application Then
                'init global hook to application
                m_pApp = hook
                'determine if this is ArcMap or ArcCatalog
                If TypeOf m_pApp Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    m_pAppType = "ArcMap"
                ElseIf TypeOf m_pApp Is ESRI.ArcGIS.CatalogUI.IGxApplication Then
                    m_pAppType = "ArcCatalog"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ArcGIS Override Sub for OnClick
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub OnClick()
        ' Drives the run in a fixed order. It chooses the workspace (and a version), picks the
        ' event featureclasses, the route featureclass and the output folder, and in ArcMap
        ' selects the related events. It then creates the scratch geodatabase and summary file,
        ' exports and summarizes the routes, and runs the event QC once per chosen featureclass.
        ' An early Exit Sub before CreateScratchWS leaves no output. An exit after it leaves a
        ' partly built geodatabase.
        Dim pRTEvtTab As ITable
        Dim pUniRtTab As ITable
        Dim pSelEvtTabs As frmSelEventTabs
        Dim pEditFCs As Collection
        Dim pQCEvtTab As ITable
        Dim pRTFC_FlowLine As IFeatureClass
        Dim pUID As New UID
        Dim pWorkspace As IWorkspace = Nothing
        Dim pMap As IMap = Nothing

        Try
            'set the UID to the Layers Extension(Change it to the UID for your own)
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            'Pass the hook and the handle to the functions module.
            GetHEMApp = m_pApp
            'Determine which application of ArcMap or ArcCatalog tool is being run from
            If m_pAppType = "ArcCatalog" Then
                Dim pGxApp As IGxApplication = m_pApp
                Dim pGxObj As IGxObject = pGxApp.SelectedObject
                ' Any catalog item other than a database, such as a featureclass or a folder,
                ' stops the command with a message.
                If TypeOf pGxObj Is IGxDatabase Then
                    Dim pGxDB As IGxDatabase
                    pGxDB = pGxObj
                    pWorkspace = pGxDB.Workspace
                Else
                    MsgBox("Must select a database.", vbOKOnly + vbInformation, "HEM Event QC")
                    Exit Sub
                End If
                ' Enterprise (remote) workspaces must be versioned. The user then picks one
                ' version, and the workspace is swapped for that version before anything is read.
                If pWorkspace.Type = esriWorkspaceType.esriRemoteDatabaseWorkspace Then
                    'make sure the workspace is versioned.
                    If Not TypeOf pWorkspace Is IVersionedWorkspace Then
                        MsgBox("Workspace is not versioned.", vbOKOnly + vbInformation, "HEM Event QC")
                        Exit Sub
                    End If
                    ' Every version name is loaded into pColl so the selection form can list them.
                    Dim pColl As New Collection
                    'create an enum cursor for all the versions.
                    Dim pVersWS As IVersionedWorkspace
                    pVersWS = pWorkspace
                    Dim pEnumVer As IEnumVersionInfo
                    pEnumVer = pVersWS.Versions
                    'bind the cursor to a version
                    pEnumVer.Reset()
                    Dim pVerInfo As IVersionInfo
                    ' Versions are read until Next returns Nothing. The Reset above makes the walk
                    ' start at the first version.
                    pVerInfo = pEnumVer.Next
                    'Load versions into arraylist 
                    Do While Not pVerInfo Is Nothing
                        pColl.Add(pVerInfo.VersionName)
                        pVerInfo = pEnumVer.Next
                    Loop
                    ' The same selection form is reused for versions. Select-all and clear-all are
                    ' turned off and the list allows a single pick, so
                    ' Collection_EditFeatureClasses(1) below is the chosen version.
                    pSelEvtTabs = New frmSelEventTabs(pColl, "Select Version to QC")
                    pSelEvtTabs.clstEvtFC.Items.Clear()
                    'At present, only one version can be used because the tool is designed
                    'as if there is one workspace (db) per tile of one product in the NHD.
                    pSelEvtTabs.cmdSelectAll.Enabled = False
                    pSelEvtTabs.cmdClearAll.Enabled = False
                    pSelEvtTabs.clstEvtFC.SelectionMode = SelectionMode.One
                    'Set this global Collection to Nothing and use it below to determine
                    'if the form was closed in the normal manner.
                    Collection_EditFeatureClasses = Nothing
                    ' The form is modal and owned by the application window, so the run waits here
                    ' until the user closes it.
                    pSelEvtTabs.ShowDialog(New Win32Window(m_pApp.hWnd))
                    pSelEvtTabs.Dispose()
                    'Abort if user clicks on the form's X
                    If Collection_EditFeatureClasses Is Nothing Then Exit Sub
                    'Use the SDE.Default version from the form and set the workspace to it.
                    pWorkspace = pVersWS.FindVersion(Collection_EditFeatureClasses(1))
                End If
            ElseIf m_pAppType = "ArcMap" Then
                ' In ArcMap the workspace comes from the item selected in the table of contents.
                ' The focus map is kept for the layer searches below.
                Dim pMxDoc As IMxDocument = m_pApp.Document
                pMap = pMxDoc.FocusMap
                Dim pCurObj As Object = pMxDoc.SelectedItem
                'Validate that a workspace is selected in TOC.
                If TypeOf pCurObj Is IWorkspace Then
                    pWorkspace = pCurObj
                Else
                    MsgBox("Must select a workspace from the Table of Contents.", vbOKOnly + vbInformation, "HEM Event QC")
                    Exit Sub
                End If
            End If
            ' pEditFCs starts empty and collects event featureclass names from HEM_EVENT_TABLES.
            ' It is later replaced by the user's choice from the form.
            pEditFCs = New Collection
            Dim pQFilter As IQueryFilter = New QueryFilterClass
            ' pBaseName is the owner name passed to GetTableByName2 so that HEM_EVENT_TABLES is
            ' found under the right owner. It stays empty for non-enterprise workspaces.
            Dim pBaseName As String = ""

            If m_pAppType = "ArcCatalog" Then
                'If the pWorkspace is versioned use that, otherwise use the SDE default version.
                If TypeOf pWorkspace Is IRemoteDatabaseWorkspace Then
                    ' For an enterprise connection in ArcCatalog, the connected user is taken as
                    ' the owner.
                    Dim pDBInfo As IDatabaseConnectionInfo = pWorkspace
                    pBaseName = pDBInfo.ConnectedUser
                Else
                    'Being pre-existing code, assign emptystring to pBaseName if not Sde.
                    pBaseName = ""
                End If
            ElseIf m_pAppType = "ArcMap" Then
                If TypeOf pWorkspace Is IRemoteDatabaseWorkspace Then
                    Dim pEvtDS As IDataset = Nothing
                    ' Walks the map's layers looking for a valid feature layer whose featureclass
                    ' lives in the selected workspace. That layer's qualified name supplies the
                    ' owner.
                    Dim pLayers As IEnumLayer = pMap.Layers(pUID, True)
                    pLayers.Reset()
                    Dim pLayer As IFeatureLayer = pLayers.Next
                    Do While Not pLayer Is Nothing
                        If pLayer.Valid Then
                            pEvtDS = pLayer.FeatureClass
                            ' The loop stops at the first layer backed by this same workspace
                            ' object, and pEvtDS then holds that layer's dataset.
                            If pEvtDS.Workspace Is pWorkspace Then Exit Do
                        End If
                        pLayer = pLayers.Next
                    Loop
                    'Parse out owner name to be used for HEM_EVENT_TABLES
                    Dim pSQLSyntax As ISQLSyntax
                    Dim pCDSName As String
                    Dim pConfKeyWord As String
                    Dim pCDSInstance As String
                    pSQLSyntax = pEvtDS.Workspace
                    pCDSName = pEvtDS.Name
                    pConfKeyWord = String.Empty
                    pCDSInstance = String.Empty
                    ' ParseTableName splits the qualified dataset name into database, owner and
                    ' table parts. Only the owner part, written into pBaseName, is used
                    ' afterwards.
                    pSQLSyntax.ParseTableName(pCDSName, pConfKeyWord, pBaseName, pCDSInstance)
                Else
                    pBaseName = String.Empty
                End If
            Else
                Exit Sub
            End If
            'Get the HEM_EVENT_TABLES table to acquire continuous event featureclass names.
            pQCEvtTab = GetTableByName2("HEM_EVENT_TABLES", pWorkspace, pBaseName, False)
            ' Without HEM_EVENT_TABLES there is no list of continuous events, so the run stops.
            If pQCEvtTab Is Nothing Then
                MsgBox("No HEM_EVENT_TABLES found for this workspace.", vbCritical + vbOKOnly, "HEM Event QC")
                Exit Sub
            Else
                ' Only rows flagged as continuous are read. The loop below keeps just those whose
                ' EVENT_TYPE is LINE.
                pQFilter.WhereClause = "CONTINUOUS_YN = 'Y'"
            End If

            ' The ComReleaser frees the search cursor when the block ends, even if reading a row
            ' throws.
            Using comReleaser As New ComReleaser
                Dim pEvtTabCur As ICursor = pQCEvtTab.Search(pQFilter, False)
                comReleaser.ManageLifetime(pEvtTabCur)
                Dim pEvtTabRow As IRow = pEvtTabCur.NextRow
                Do While Not pEvtTabRow Is Nothing
                    ' EVENT_TYPE and EVENT_NAME are converted to strings. A null in either field
                    ' fails that conversion and ends the run through the catch blocks.
                    Dim pEvtType As String = pEvtTabRow.Value(pEvtTabRow.Fields.FindField("EVENT_TYPE"))
                    Dim pEvtName As String = pEvtTabRow.Value(pEvtTabRow.Fields.FindField("EVENT_NAME"))
                    ' EVENT_TYPE is upper-cased before the test, so line, Line and LINE all pass.
                    ' Other event types are skipped.
                    If UCase(pEvtType) = "LINE" Then
                        ' In ArcMap a name is offered only when a matching layer is in the map.
                        If m_pAppType = "ArcMap" Then
                            ' Make sure it is a flowline event featureclass that is added to Map
                            ' and then populating the pEditFCs collection
                            Using comreleaser2 As New ComReleaser
                                Dim pLayer As IFeatureLayer
                                Dim pLayers As IEnumLayer = pMap.Layers(pUID, True)
                                comreleaser2.ManageLifetime(pLayers)
                                pLayers.Reset()
                                pLayer = pLayers.Next
                                    Do While Not pLayer Is Nothing
                                        If pLayer.Valid Then
                                        ' A multi event featureclass counts only when its
                                        ' <BrowseName>_M standalone table is also loaded, because
                                        ' the later selection and export work on that table.
                                        If IsMultiEvent(pLayer.FeatureClass) Then
                                            Dim pDataset As IDataset
                                            pDataset = pLayer.FeatureClass
                                            Dim pSATab As IStandaloneTable
                                            pSATab = GetSATByName(pDataset.BrowseName & "_M", pMap)
                                            If Not pSATab Is Nothing Then
                                                ' Names are compared after CleanUpTabName strips the
                                                ' database and owner qualifiers, so an alias like
                                                ' db.owner.Name matches an EVENT_NAME of Name.
                                                ' Matching layers are made selectable so that
                                                ' SelectEvtsByLoc can set their selection.
                                                If UCase(CleanUpTabName(pLayer.FeatureClass.AliasName)) = UCase(pEvtName) Then
                                                    pLayer.Selectable = True
                                                    pEditFCs.Add(pEvtName)
                                                End If
                                            End If
                                        Else
                                            If UCase(CleanUpTabName(pLayer.FeatureClass.AliasName)) = UCase(pEvtName) Then
                                                pLayer.Selectable = True
                                                pEditFCs.Add(pEvtName)
                                            End If
                                        End If
                                        End If
                                        pLayer = pLayers.Next
                                    Loop
                            End Using
                        Else
                            ' ArcCatalog has no layers to check, so every LINE event name is
                            ' offered.
                            pEditFCs.Add(pEvtName)
                        End If
                    End If
                    ' Each row is released as soon as it has been read, since only the cursor is
                    ' managed by the ComReleaser.
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pEvtTabRow)
                    pEvtTabRow = pEvtTabCur.NextRow
                Loop
            End Using

            ' The second form lists the candidate names. Collection_EditFeatureClasses is emptied
            ' first so that a version picked in the earlier form is not read back as an event
            ' featureclass.
            pSelEvtTabs = New frmSelEventTabs(pEditFCs, "Select Event Featureclasses for Continuous Event QC:")
            'Use a global collection to hold user's selection in the form, then set global collection to empty before calling form.
            If Not Collection_EditFeatureClasses Is Nothing Then Collection_EditFeatureClasses.Clear()
            pSelEvtTabs.ShowDialog(New Win32Window(m_pApp.hWnd))
            pSelEvtTabs.Dispose()
            'Use collection of user selected continuous event featureclasses to check.
            pEditFCs = Collection_EditFeatureClasses
            ' Stops if the form was closed without choosing, or if nothing was ticked.
            If pEditFCs Is Nothing Then Exit Sub
            If pEditFCs.Count <= 0 Then Exit Sub
            'Get Route Featureclass for use in selecting by location in ArcMap.
            pRTFC_FlowLine = GetRouteFC()
            ' GetRouteFC shows its own dialog or message, and a Nothing result means the user
            ' cancelled or no route was found. An empty route featureclass is refused because
            ' there would be no route lengths to compare the events against.
            If pRTFC_FlowLine Is Nothing Then Exit Sub
            If pRTFC_FlowLine.FeatureCount(Nothing) = 0 Then
                MsgBox("No rows in selected Flowline dataset. Check Continuous will not be run.", vbOKOnly + vbInformation, "HEM: Check Continuous")
                Exit Sub
            End If

            ' pDir only seeds the folder dialog. For enterprise workspaces it stays empty and the
            ' dialog opens at the desktop.
            Dim pDir As String = ""
            'Get the folder of workspace that is not a file geodatabase
            If pWorkspace.Type <> esriWorkspaceType.esriRemoteDatabaseWorkspace Then
                ' A directory workspace uses its own path. Otherwise every "\<name>" is removed
                ' from the path, so a path ending in \<name> gives its parent folder.
                If pWorkspace.IsDirectory Then
                    pDir = pWorkspace.PathName
                Else
                    Dim pWSDs As IDataset
                    pWSDs = pWorkspace
                    pDir = pWorkspace.PathName
                    pDir = Replace(pDir, "\" & pWSDs.Name, "", 1, -1, CompareMethod.Text)
                End If
            End If

            ' The chosen folder receives both the scratch geodatabase and the summary text file.
            ' Cancelling ends the run with nothing written.
            Dim pFolderDialog As New FolderBrowserDialog
            With pFolderDialog
                .RootFolder = Environment.SpecialFolder.Desktop
                ' SelectedPath is preset only when pDir is an existing folder; otherwise the
                ' dialog opens at the desktop root.
                If Directory.Exists(pDir) Then .SelectedPath = pDir
                .Description = "Select Directory for HEM QC Output"
                'The Rootfolder property expects either a string with Full PathName or a Specialfolder Enumerated Property value.
                If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    pDir = .SelectedPath
                Else
                    Exit Sub
                End If
            End With

            ' DoEvents lets the closed dialog repaint before the long, blocking work starts.
            ' pBegTime is the start point for the total time written at the end.
            System.Windows.Forms.Application.DoEvents()
            Dim pBegTime As Date = Now
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            'Call routine to select by location on the route event layer in TOC
            'Based on the features in the pRTFC_ContEvt selected in the map
            Dim pSelByLoc As Boolean = False
            ' Only ArcMap has layer selections to update. SelectEvtsByLoc replaces each chosen
            ' event layer's selection with the events on the reach codes of the selected routes,
            ' and ExportToEvtQC later exports exactly those selections.
            If m_pAppType = "ArcMap" Then
                pSelByLoc = SelectEvtsByLoc(pRTFC_FlowLine, pEditFCs, pWorkspace)
                If pSelByLoc = False Then Exit Sub
            End If

            ' The yyMMddhhmmss stamp names both outputs, so a stamp S gives HEMContEvtQC_S.gdb and
            ' HEMContEvtQC_S.txt in the same folder.
            Dim pDateStr As String = Format(Now, "yyMMddhhmmss")
            Dim pQCName As String = "HEMContEvtQC_" & pDateStr
            Dim pQCWSPath As String

            'Create the scratch workspace            
            CreateScratchWS(pDir, pQCName)

            'Create the summary textfile
            'Creates the summary textfile in directory that contained the selected featureclass
            m_pSumTxt = CreateSummaryTextFile(pDir, pDateStr)
            ' CreateSummaryTextFile returns Nothing when it cannot write. In VB, Nothing compares
            ' equal to an empty string, so this check stops the run in that case.
            If m_pSumTxt = "" Then Exit Sub

            ' pQCWSPath includes the .gdb extension. ExportToEvtQC below is given the path without
            ' it and appends .gdb itself for the route summary.
            pQCWSPath = pDir & "\" & pQCName & ".gdb"
            ' RouteAsEvt is created with the route layout. ExportToEvtQC fills it with one row per
            ' route feature and then builds UniRtAsEvt from it.
            pRTEvtTab = CreateQCEvtTab(pQCWSPath, eusgs_ConEvent_Tables.RouteAsEvt.ToString)
            'Export all the Routes in the input collection to the RouteAsEvent QC table
            ExportToEvtQC(pRTFC_FlowLine, pRTEvtTab, pDir & "\" & pQCName, "ROUTE")

            'Call routine to populate MDIFF field with calculated field
            CalcMDiff(eusgs_ConEvent_Tables.RouteAsEvt.ToString, pQCWSPath)

            'Register the unique routes table
            pUniRtTab = RegisterNewTable(pQCWSPath, eusgs_ConEvent_Tables.UniRtAsEvt.ToString)
            ' UniRtAsEvt is the per-reach route summary that every event comparison reads, so the
            ' run cannot go on without it.
            If pUniRtTab Is Nothing Then Exit Sub

            'Build indexes for the unique routes table
            Dim pEvtDatSet As IDataset
            ' pEvtWSPath is the scratch geodatabase, taken from the table just opened there. Each
            ' RunContEventQC call writes its tables into it.
            Dim pEvtWSPath As IWorkspace
            pEvtDatSet = pUniRtTab
            pEvtWSPath = pEvtDatSet.Workspace

            ' Unique = 0 asks BuildIndexes for a unique ReachCode index. That holds here because
            ' UniRtAsEvt has one row per reach code.
            BuildIndexes(pUniRtTab, 0)

            'Write Route InputFC and Event InputWorkspace to Summary Textfile
            pEvtDatSet = pRTFC_FlowLine
            ' The header lists the route featureclass, the event workspace path when it has one,
            ' and each chosen featureclass, all before any per-featureclass results.
            AddToSummaryTextFile("", m_pSumTxt)
            AddToSummaryTextFile("ROUTE FEATURECLASS FOR QC: ", m_pSumTxt)
            AddToSummaryTextFile(vbTab & pEvtDatSet.Workspace.PathName & "  " & pEvtDatSet.BrowseName, m_pSumTxt)
            pEvtDatSet = Nothing

            ' An empty PathName leaves out the event workspace lines.
            If Not pWorkspace.PathName = "" Then
                AddToSummaryTextFile("", m_pSumTxt)
                AddToSummaryTextFile("EVENT WORKSPACE FOR QC: ", m_pSumTxt)
                AddToSummaryTextFile(vbTab & pWorkspace.PathName, m_pSumTxt)
            End If

            AddToSummaryTextFile("", m_pSumTxt)
            AddToSummaryTextFile("EVENT FEATURECLASSES FOR QC: ", m_pSumTxt)

            ' VB Collection indexes start at 1, which sets the loop bounds.
            For pCntr As Integer = 1 To pEditFCs.Count
                AddToSummaryTextFile(vbTab & pEditFCs(pCntr), m_pSumTxt)
            Next

            AddToSummaryTextFile("", m_pSumTxt)
            AddToSummaryTextFile("", m_pSumTxt)

            ' Each chosen featureclass is checked in turn, framed by start and finish lines with
            ' times. A failure in one is reported by RunContEventQC's own catch blocks, and the
            ' loop moves on to the next.
            For pCntr As Integer = 1 To pEditFCs.Count
                'Write to the summary textfile
                AddToSummaryTextFile("----------------------------------------------------------------------------", m_pSumTxt)
                AddToSummaryTextFile("START GAP/OVERLAP QC FOR: " & pEditFCs(pCntr) & "  " & Now, m_pSumTxt)
                AddToSummaryTextFile("", m_pSumTxt)
                ' CStr turns the Collection item, an Object, into the name. pWorkspace is where
                ' the events are read from, and pEvtWSPath is the scratch geodatabase where the QC
                ' tables go.
                Call RunContEventQC(CStr(pEditFCs(pCntr)), pWorkspace, pEvtWSPath)
                AddToSummaryTextFile("", m_pSumTxt)
                AddToSummaryTextFile("FINISHED GAP/OVERLAP QC FOR: " & pEditFCs(pCntr) & "  " & Now, m_pSumTxt)
                AddToSummaryTextFile("----------------------------------------------------------------------------", m_pSumTxt)
                AddToSummaryTextFile("", m_pSumTxt)
                AddToSummaryTextFile("", m_pSumTxt)

            Next

            ' Elapsed seconds are turned into minutes rounded to two places; for example, 150
            ' seconds gives 2.5.
            AddToSummaryTextFile("Total Time: " & Math.Round(DateDiff(DateInterval.Second, pBegTime, Now) / 60, 2) & " Minutes", m_pSumTxt)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("Finished Continuous Event QC Routine." & vbNewLine & _
                   "Output textfile: " & m_pSumTxt & vbNewLine & _
                   "Output database: " & pDir & "\" & pQCName & ".gdb" & vbNewLine & _
                   "Total Time:  " & Math.Round(DateDiff(DateInterval.Second, pBegTime, Now) / 60, 2) & " Minutes", vbOKOnly + vbInformation, "HEM Continuous Event QC")

        Catch ex As COMException
            ' The wait cursor is reset before the error message is shown, so the application does
            ' not stay in its busy state.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

#End Region

#Region "Main Event Routine"

    ''' <summary>
    ''' Selects the event features related to the selected routes.
    ''' </summary>
    ''' <param name="pRtFC"></param>
    ''' <param name="pEvtColl"></param>
    ''' <param name="pEvtWS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectEvtsByLoc(ByVal pRtFC As IFeatureClass, _
                                     ByVal pEvtColl As Collection, _
                                     ByVal pEvtWS As IWorkspace) As Boolean
        ' Returns False, which stops OnClick, when the route subset cannot be built, when a multi
        ' event has no _M table in the map, or when anything throws. Routes and events are matched
        ' by reach code value through an in-memory relationship, not by geometry.
        Dim pEvtFC As IFeatureClass
        Try
            Dim pFCurs As IFeatureCursor
            Dim pSpatFilt As ISpatialFilter
            Dim pEvtName As String
            Dim icntr As Integer

            Dim pGeomColl As IGeometryCollection
            Dim pFeature As IFeature
            Dim pRow As IRow
            Dim pTabSel As ITableSelection
            Dim pFeatureSel As IFeatureSelection
            Dim pSatTab As IStandaloneTable
            Dim pEvtDS As IDataset
            Dim pRTRelClass As IRelationshipClass
            Dim pRelSet As ISet

            pSpatFilt = New SpatialFilter
            pGeomColl = New GeometryBag
            Dim pMxDoc As IMxDocument
            Dim pMap As IMap
            pMxDoc = m_pApp.Document
            pMap = pMxDoc.FocusMap

            ' A memory relationship class links routes to events one-to-many on reach code without
            ' changing either dataset.
            Dim pMemRCFact As IMemoryRelationshipClassFactory
            pMemRCFact = New MemoryRelationshipClassFactory
            Dim pSet As ISet
            pSet = New ESRI.ArcGIS.esriSystem.SetClass
            'Set the spatial filter and cursor to all the features in the pRouteSubset.
            pFCurs = GetRtSubset(pRtFC)
            ' GetRtSubset returns Nothing when no matching route layer is found, when more than
            ' 4000 routes are selected, or on an error.
            If pFCurs Is Nothing Then
                SelectEvtsByLoc = False
                Exit Function
            End If
            ' The route features go into an ISet, the input form that GetObjectsRelatedToObjectSet
            ' takes.
            pFeature = pFCurs.NextFeature
            Do While Not pFeature Is Nothing
                pSet.Add(pFeature)
                pFeature = pFCurs.NextFeature
            Loop
            ' Reset rewinds the set so that the relationship class reads it from the start.
            pSet.Reset()
            'Using the objects selected in the flowline layers, find all
            'the EVT features that have the same line work
            'Changes to EVT selection set is reflected in the map.
            For icntr = 1 To pEvtColl.Count
                pEvtName = pEvtColl(icntr)
                ' The event featureclass is opened by name from the event workspace. For a multi
                ' event, the relationship targets its _M standalone table in the map instead.
                pEvtFC = GetFCByName(pEvtName, pEvtWS)
                pEvtDS = pEvtFC
                If IsMultiEvent(pEvtFC) Then
                    'Open ARCMAP Route2Event Relationship For Flowline and use the rc in the
                    'evt _M standalone tables because multi rc's MUST be in _M tabs.
                    pSatTab = GetSATByName(pEvtDS.BrowseName & "_M", pMap)
                    If pSatTab Is Nothing Then
                        SelectEvtsByLoc = False
                        Exit Function
                    End If
                    pEvtName = pSatTab.Name
                    ' For a multi event, the route ReachCode is related to the REACHCODE column of
                    ' the _M table, and the related rows become that table's selection.
                    pRTRelClass = pMemRCFact.Open("Route2Event", pRtFC, "ReachCode", pSatTab.Table, "REACHCODE", "forward", "backward", esriRelCardinality.esriRelCardinalityOneToMany)
                    pRelSet = pRTRelClass.GetObjectsRelatedToObjectSet(pSet)
                    If pRelSet.Count > 0 Then
                        pRelSet.Reset()
                        pTabSel = pSatTab
                        ' The old table selection is cleared and the change is announced before
                        ' rows are added, so only rows on the selected routes' reach codes end up
                        ' selected.
                        pTabSel.Clear()
                        pTabSel.SelectionChanged()
                        pRow = pRelSet.Next
                        Do While Not pRow Is Nothing
                            pTabSel.AddRow(pRow)
                            pRow = pRelSet.Next
                        Loop
                        pTabSel.SelectionChanged()
                    End If
                Else
                    'Open ARCMAP Route2Event Relationship For Flowline and use the rc in the evt featureclasses.
                    pRTRelClass = pMemRCFact.Open("Route2Event", pRtFC, "REACHCODE", pEvtFC, "REACHCODE", "forward", "backward", esriRelCardinality.esriRelCardinalityOneToMany)
                    ' For a single event, the related features replace the selection of the event
                    ' layer that FindSelSet finds.
                    pRelSet = pRTRelClass.GetObjectsRelatedToObjectSet(pSet)
                    If pRelSet.Count > 0 Then
                        pRelSet.Reset()
                        pFeatureSel = FindSelSet(pEvtName)
                        pFeatureSel.Clear()
                        pFeatureSel.SelectionChanged()
                        pFeature = pRelSet.Next
                        Do While Not pFeature Is Nothing
                            pFeatureSel.Add(pFeature)
                            pFeature = pRelSet.Next
                        Loop
                        pFeatureSel.SelectionChanged()
                    End If
                End If
            Next
            ' True is returned only after every chosen event has been processed.
            SelectEvtsByLoc = True

        Catch ex As COMException
            Call showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            Call showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Gets the route featureclass to run the QC against.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRouteFC() As IFeatureClass
        ' In ArcCatalog the user browses, in a single-select dialog filtered to routes, for a
        ' route featureclass. In ArcMap it comes from GetFCFromTOC. Returns Nothing when the user
        ' cancels, nothing is found or an error occurs, and OnClick then stops.
        Try
            Dim pGxObject As IGxObject = Nothing
            Dim pFeatClass As IFeatureClass = Nothing
            Dim pGxDialog As IGxDialog
            Dim pGxRouteFilter As IGxObjectFilter
            Dim pGxDataset As IGxDataset
            Dim pDataset As IDataset
            Dim pGxObjEnum As ESRI.ArcGIS.Catalog.IEnumGxObject = Nothing

            pGxDialog = New GxDialog
            pGxRouteFilter = New GxFilterRouteClass

            Dim dlg As New FolderBrowserDialog

            If m_pAppType = "ArcCatalog" Then
                pGxDialog.ObjectFilter = pGxRouteFilter
                pGxDialog.Title = "Select Route Featureclass for HEM Continuous Event QC"
                pGxDialog.Name = "HEM Continuous Event QC"
                pGxDialog.AllowMultiSelect = False

                ' DoModalOpen returns False on cancel and leaves pGxObject as Nothing, which ends
                ' the function with no result.
                If pGxDialog.DoModalOpen(0, pGxObjEnum) Then
                    pGxObject = pGxObjEnum.Next
                End If
                If pGxObject Is Nothing Then Return Nothing
                pGxDataset = pGxObject
                pDataset = pGxDataset.Dataset
                pFeatClass = pDataset
            ElseIf m_pAppType = "ArcMap" Then
                'Get the orig flowline and associated reach code layer for which to
                'capture all user selected streamlines.  This layer is used at the
                'end of the HEM process to add the continuous events data to the
                'reachcode layer.
                'Flowline and reach code layers must be in the table of contents and be named "Flowline" and "Reach Code" respectively.
                pFeatClass = GetFCFromTOC("ROUTE", "", m_pApp, False)
                If pFeatClass Is Nothing Then
                    MsgBox("No Route featureclass found in the current Table of Contents.", vbOKOnly + vbInformation, "HEM Error")
                    Exit Function
                End If
            End If
            If pFeatClass Is Nothing Then Exit Function
            Return pFeatClass

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Runs the gap/overlap QC for one event featureclass.
    ''' </summary>
    ''' <param name="pEvtFCName"></param>
    ''' <param name="pEvtWS"></param>
    ''' <param name="pQCWS"></param>
    ''' <remarks></remarks>
    Private Sub RunContEventQC(ByVal pEvtFCName As String, _
                               ByVal pEvtWS As IWorkspace, _
                               ByVal pQCWS As IWorkspace)
        ' Builds, in the scratch geodatabase, a copy of one event featureclass's measures, its
        ' per-reach summary and its error table. Each step relies on the one before it. The QC
        ' table must be filled before MDIFF is recomputed, the _sum table must exist before
        ' FindContErrors reads it, and the _err table must exist before errors are inserted.
        Try
            Dim pFeatWrksp As IFeatureWorkspace = pEvtWS

            'Get event featureclass and event table within its alias if multi.
            Dim pEvtFC As IFeatureClass

            pEvtFC = GetFCByName(pEvtFCName, pEvtWS)
            If pEvtFC Is Nothing Then Exit Sub
            ' An empty event featureclass is noted in the summary and skipped, so no QC tables are
            ' made for it.
            If pEvtFC.FeatureCount(Nothing) = 0 Then
                AddToSummaryTextFile(vbTab & "*** No features in event featureclass: " & pEvtFCName, m_pSumTxt)
                Exit Sub
            End If
            Dim pEvtTab As ITable
            Dim bIsMulti As Boolean = IsMultiEvent(pEvtFC)
            Dim pBaseEvtTab As ITable
            Dim pBaseTabName As String
            Dim pQCTabName As String

            ' A multi event keeps its measures in the <alias>_M table, while single events are
            ' read straight from the featureclass.
            If bIsMulti = True Then
                Dim pEvtDatSet As IDataset = pEvtFC
                Dim pSQLSyntax As ISQLSyntax = pEvtDatSet.Workspace
                Dim pName As String = pEvtDatSet.Name
                Dim pDbName As String = ""
                Dim pOwner As String = ""
                Dim pTable As String = ""
                pSQLSyntax.ParseTableName(pName, pDbName, pOwner, pTable)
                ' The _M table is looked up under the same owner as the featureclass, which is
                ' parsed from the featureclass's qualified name.
                pBaseEvtTab = GetTableByName2(pEvtFC.AliasName & "_M", pEvtWS, pOwner, False)
                pBaseTabName = pEvtFC.AliasName & "_M"
            Else
                pBaseEvtTab = pEvtFC
                pBaseTabName = pEvtFC.AliasName
            End If
            ' The cleaned base name names the QC table and, with _sum and _err added, its
            ' companion tables; for example, db.owner.Name_M becomes Name_M.
            pBaseTabName = CleanUpTabName(pBaseTabName)
            pQCTabName = pQCWS.PathName
            ' pQCWS.PathName is the scratch .gdb path. The QC table gets the event layout because
            ' its name has no _sum or _err ending.
            pEvtTab = CreateQCEvtTab(pQCTabName, pBaseTabName)
            ' The QC table can hold many rows per reach code, so its ReachCode index is not
            ' unique.
            BuildIndexes(pEvtTab, 1)
            ' The _M table or the featureclass itself is exported. In ArcMap only its current
            ' selection goes in.
            ExportToEvtQC(pBaseEvtTab, pEvtTab, pQCWS.PathName, "EVENT")
            RegisterNewTable(pQCWS.PathName, pBaseTabName)
            ' MDIFF is recomputed as |T_MEAS - F_MEAS| for every row. This also turns the -9999
            ' placeholder rows into a length of 0.
            CalcMDiff(pBaseTabName, pQCWS.PathName)
            ' The _sum table rolls the QC rows up to one row per reach code, with the smallest
            ' F_MEAS, the largest T_MEAS and the total MDIFF.
            CreateEvtSumTab(pBaseTabName, pQCWS.PathName)
            RegisterNewTable(pQCWS.PathName, pBaseTabName & "_sum")
            ' The _err table is created empty here and filled by FindContErrors.
            CreateEvtErrTab(pBaseTabName, pQCWS.PathName)
            ' FindContErrors compares the _sum totals with UniRtAsEvt and writes the result rows
            ' to <base>_err.
            FindContErrors(pQCWS.PathName, pBaseTabName & "_sum")
            ' Runs last because it updates the OVERLAPS rows that FindContErrors has just
            ' inserted.
            PopulateSrcFeatID(pQCWS, pBaseTabName)

            AddToSummaryTextFile("", m_pSumTxt)

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Creates &lt;name&gt;_err, or opens it if that name already exists, with the error layout
    ''' that GetTableFields picks from the err suffix.
    ''' </summary>
    Private Sub CreateEvtErrTab(ByVal sTableName As String, _
                                ByVal sGDBPath As String)
        Try
            Dim sErrTabName As String = String.Format("{0}_err", sTableName)
            Dim pTable As ITable = CreateTable(sGDBPath, sErrTabName, eusgs_ConEvent_TableTypes.QC)
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one _err row per error item inside an edit session that holds an exclusive schema
    ''' lock, and echoes each item to the summary. Rows are flushed every ROWCOMMIT inserts and once
    ''' at the end, so 2500 items flush at 1000, at 2000 and then for the last 500. Any failure
    ''' stops editing without saving, which discards this batch. The lock is returned to shared in
    ''' every case.
    ''' </summary>
    Private Sub UpdateErrTab(ByVal sGDBPath As String, _
                             ByVal sTabName As String, _
                             ByVal pList_ReachcodeERRORs As List(Of ReachErrorItem))
        Const ROWCOMMIT As Integer = 1000
        Const LOADMSG As String = "...processing {0} of {1}"
        Dim pEditWorkspace As IWorkspaceEdit = Nothing
        Dim pRowBuf As IRowBuffer
        Dim pInsCur As ICursor
        Dim pSchemaLocked As ISchemaLock = Nothing
        Dim pTable As ITable
        Dim pWS As IWorkspace
        Dim pFWS As IFeatureWorkspace
        Dim iIdx_Reachcode As Integer
        Dim iIdx_ErrType As Integer
        Dim iIdx_Comment As Integer
        Dim iIdx_Repaired As Integer
        Dim pDataset As IDataset
        Dim pBarProp As ESRIProgressBar = ESRIProgressBar.Instance
        Dim iRecCntr As Integer
        Dim sErrTabName As String

        Try
            pWS = GetESRIWorkspace(sGDBPath)
            pFWS = pWS
            sErrTabName = String.Format("{0}_err", sTabName)
            pTable = pFWS.OpenTable(sErrTabName)
            pEditWorkspace = pWS
            pSchemaLocked = pTable

            ' The exclusive lock keeps the table's schema from being changed by others while rows
            ' go in.
            pSchemaLocked.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)

            ' StartEditing(False) opens the session without undo/redo, and a single edit operation
            ' wraps all the inserts.
            pEditWorkspace.StartEditing(False)
            pEditWorkspace.StartEditOperation()

            ' A buffered insert cursor (True) holds rows in memory until Flush is called.
            pInsCur = pTable.Insert(True)

            Using comReleaser As New ComReleaser
                comReleaser.ManageLifetime(pInsCur)
                iIdx_Reachcode = GetFieldIndex(pTable, eusgs_ConEvent_Fields.ReachCode.ToString)
                iIdx_ErrType = GetFieldIndex(pTable, eusgs_ConEvent_Fields.ERROR_TYPE.ToString)
                iIdx_Comment = GetFieldIndex(pTable, eusgs_ConEvent_Fields.COMMENTS.ToString)
                iIdx_Repaired = GetFieldIndex(pTable, eusgs_ConEvent_Fields.Repaired.ToString)
                iRecCntr = 0

                ' The progress bar runs from 0 to Count - 1 and is stepped once per item.
                ESRIProgressBar.ShowProgressBar("Check Continuous Event", "Populating data for error table...", 0, pList_ReachcodeERRORs.Count - 1, False)
                For Each oErrorItem As ReachErrorItem In pList_ReachcodeERRORs
                    pRowBuf = pTable.CreateRowBuffer()
                    pRowBuf.Value(iIdx_Reachcode) = oErrorItem.Reachcode
                    pRowBuf.Value(iIdx_ErrType) = oErrorItem.ErrorType
                    ' Repaired starts at 0 for every new error row. COMMENTS is written only when
                    ' the item has a comment, and stays null otherwise.
                    pRowBuf.Value(iIdx_Repaired) = 0
                    If (String.IsNullOrEmpty(oErrorItem.Comment) = False) Then
                        pRowBuf.Value(iIdx_Comment) = oErrorItem.Comment
                    End If

                    pInsCur.InsertRow(pRowBuf)
                    Dim sSummMsg As String = String.Format("ReachCode: {0} has {1}.", oErrorItem.Reachcode, oErrorItem.ErrorType)
                    AddToSummaryTextFile(vbTab & sSummMsg, m_pSumTxt)
                    iRecCntr += 1
                    pBarProp.Increment(String.Format(LOADMSG, iRecCntr, pList_ReachcodeERRORs.Count), True)

                    If (iRecCntr > 0) AndAlso (iRecCntr Mod ROWCOMMIT = 0) Then
                        pInsCur.Flush()
                    End If

                    ReleaseObject(pRowBuf)
                Next

                pInsCur.Flush()

            End Using

            ' Stopping the operation and then calling StopEditing(True) saves every inserted row
            ' at once.
            pEditWorkspace.StopEditOperation()
            pEditWorkspace.StopEditing(True)

        Catch ex As COMException
            If pEditWorkspace IsNot Nothing Then
                pEditWorkspace.StopEditing(False)
            End If
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If pEditWorkspace IsNot Nothing Then
                pEditWorkspace.StopEditing(False)
            End If
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            ' The lock is returned to shared whether or not the inserts succeeded.
            If pSchemaLocked IsNot Nothing Then
                pSchemaLocked.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
            End If
            ESRIProgressBar.HideProgressBar()
        End Try

    End Sub

    ''' <summary>
    ''' Compares the event measures with the unique routes and writes the errors found.
    ''' </summary>
    ''' <param name="sGDBPath"></param>
    ''' <param name="sEvtTabName"></param>
    ''' <remarks></remarks>
    Private Sub FindContErrors(ByVal sGDBPath As String, ByVal sEvtTabName As String)
        ' Compares per-reach length totals. Route totals come from UniRtAsEvt and event totals
        ' from the given _sum table, and the error list that GetReachErrors builds is written to
        ' the matching _err table.
        Try
            ' sEvtTabName arrives as <base>_sum. Dropping its last four characters gives <base>,
            ' so Name_sum becomes Name and the errors go to Name_err.
            Dim sUnqRoutesTab As String = eusgs_ConEvent_Tables.UniRtAsEvt.ToString
            Dim sQCTableName As String

            'Get the table names to insert data to
            sQCTableName = sEvtTabName.Substring(0, sEvtTabName.Length - 4)

            'Get the table of unsplit routes and the event summary table
            'Open and use it as a read-only cursor 
            Dim pUnSplitRouteTable As ITable = GetESRITable(sGDBPath, sUnqRoutesTab)
            ' Each dictionary maps a reach code to its MDIFF rounded to 13 decimals. GetESRITable
            ' returns Nothing if a table will not open, and this lookup then throws into the catch
            ' blocks.
            Dim pDict_UnSplitRoutes As Dictionary(Of String, Double) = GetReachCodeAndMDIFF(pUnSplitRouteTable)

            Dim pEvtTable As ITable = GetESRITable(sGDBPath, sEvtTabName)
            Dim pDict_Evt As Dictionary(Of String, Double) = GetReachCodeAndMDIFF(pEvtTable)

            ' sQCTableName, not the _sum name, is passed so that gap measures are read from the
            ' per-event QC rows.
            Dim pList_ReachcodeERRORs As List(Of ReachErrorItem) = GetReachErrors(pDict_UnSplitRoutes, pDict_Evt, sQCTableName, sGDBPath)
            UpdateErrTab(sGDBPath, sQCTableName, pList_ReachcodeERRORs)

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Builds the COMMENTS text for a GAPS error. It reads the reach's extent from UniRtAsEvt,
    ''' walks the QC rows for that reach ordered by F_MEAS, and lists each uncovered interval as
    ''' (from-to). A route of 0 to 100 with events 10-40 and 50-100 gives (0-10) (40-50). Fixed
    ''' texts are returned for a missing route, for a row with -9999 measures, and when no interval
    ''' is found.
    ''' </summary>
    Private Function FindGapMeas(ByVal pBaseEvtTab As String, ByVal pReach As String, ByVal pWSPath As String) As String
        Try
            Dim pWorkspaceFact As IWorkspaceFactory
            Dim pFeatWks As IFeatureWorkspace
            Dim pEvtTab As ITable
            Dim pTableSort As ITableSort
            Dim pQueryF As IQueryFilter
            Dim pCursor As ICursor
            Dim pRow As IRow
            Dim pFMeas As Double
            Dim pTMeas As Double
            Dim pPrivateFMeas As Double
            Dim pPrivateTMeas As Double
            Dim pRowCntr As Long
            Dim pCntr As Object = 1
            Dim pGapMeas As String
            Dim pRtFrMeas As Double
            Dim pRtToMeas As Double

            pWorkspaceFact = New FileGDBWorkspaceFactory
            ' pWSPath is the scratch file geodatabase, so a file geodatabase factory is used
            ' directly.
            pFeatWks = pWorkspaceFact.OpenFromFile(pWSPath, 0)
            pEvtTab = pFeatWks.OpenTable(pBaseEvtTab)

            'Find the min and max measures on the underlying route
            pRtFrMeas = -1
            pRtToMeas = -1
            ' GetRtMeas returns -1 when UniRtAsEvt has no row for the reach, and the check below
            ' turns that into a message.
            pRtFrMeas = GetRtMeas(pFeatWks, pReach, "F_MEAS")
            pRtToMeas = GetRtMeas(pFeatWks, pReach, "T_MEAS")

            'Convert the measures from (-)dddmm.mmmm or (-)ddmm.mmmm to #.the sigdigits of orignal data
            'Eliminates data precision issues for gap id
            pRtFrMeas = CDbl(Format(pRtFrMeas, "#.0000000000000"))
            pRtToMeas = CDbl(Format(pRtToMeas, "#.0000000000000"))

            ' Rounding leaves -1 as -1, so a missing route is still detected after the values are
            ' reformatted.
            If pRtFrMeas = -1 Or pRtToMeas = -1 Then Return "Route not found for this reach."

            'Create and load tablesort object
            pTableSort = New TableSort
            pQueryF = New QueryFilter
            ' Quotes inside the reach code are doubled so the value stays inside the SQL string.
            pQueryF.WhereClause = "ReachCode = '" & Replace(pReach, "'", "''") & "'"
            ' The row count identifies the last sorted row, which is where the gap at the end of
            ' the route is checked.
            pRowCntr = pEvtTab.RowCount(pQueryF)

            With pTableSort
                .Fields = "F_MEAS"
                .Ascending("F_MEAS") = True
                .QueryFilter = pQueryF
                .Table = pEvtTab
            End With
            ' TableSort orders only the rows for this reach, by ascending F_MEAS, so adjacent rows
            ' can be compared in order.
            pTableSort.Sort(Nothing)
            pCursor = pTableSort.Rows

            pRow = pCursor.NextRow
            Do While Not pRow Is Nothing
                pFMeas = CDbl(pRow.Value(pRow.Fields.FindField("F_MEAS")))
                pTMeas = CDbl(pRow.Value(pRow.Fields.FindField("T_MEAS")))

                ' Each row's measures are rounded the same way as the route's, so equal ends
                ' compare equal.
                pFMeas = CDbl(Format(pFMeas, "#.0000000000000"))
                pTMeas = CDbl(Format(pTMeas, "#.0000000000000"))

                ' Rows exported with null measures carry -9999. Their gap cannot be measured, so
                ' the whole reach gets this text.
                If pFMeas = -9999 Or pTMeas = -9999 Then
                    Return "NaN MEASURES"
                End If

                'Check for a gap at beginning of route and at the end of the route
                If pCntr = 1 Then
                    ' On the first row, a gap is any stretch between the route start and this
                    ' row's F_MEAS.
                    If pRtFrMeas < pFMeas Then pGapMeas = "(" & pRtFrMeas & "-" & pFMeas & ") "
                Else
                    ' Later rows are compared with the previous row's T_MEAS. A row that starts
                    ' after it leaves a gap between the two.
                    If pFMeas > pPrivateTMeas Then pGapMeas = pGapMeas & "(" & pPrivateTMeas & "-" & pFMeas & ") "
                End If

                ' On the last row, any stretch between its T_MEAS and the route end is a gap.
                If pCntr = pRowCntr Then
                    If pTMeas < pRtToMeas Then pGapMeas = pGapMeas & "(" & pTMeas & "-" & pRtToMeas & ")"
                End If

                pPrivateFMeas = pFMeas
                pPrivateTMeas = pTMeas
                ' pCntr counts rows from 1 so that it can be matched against pRowCntr to find the
                ' last row.
                pCntr = pCntr + 1
                pRow = pCursor.NextRow
            Loop

            ' pGapMeas is assigned only when a gap is found, and Trim of Nothing gives an empty
            ' string, so a reach with no interval found gets this text.
            If Trim(pGapMeas) = "" Then
                pGapMeas = "UNDERLYING ROUTE ERROR"
            End If

            Return pGapMeas

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads one measure column, F_MEAS or T_MEAS as named by pType, from the first UniRtAsEvt row
    ''' for the reach. Returns -1 when there is no such row and 0 when an error is shown.
    ''' </summary>
    Private Function GetRtMeas(ByVal pFWS As IFeatureWorkspace, _
                               ByVal pRch As String, _
                               ByVal pType As String) As Double
        Try
            Dim pTab As ITable
            Dim pQF As IQueryFilter = New QueryFilterClass

            pTab = pFWS.OpenTable(eusgs_ConEvent_Tables.UniRtAsEvt.ToString)
            pQF.WhereClause = "ReachCode = '" & Replace(pRch, "'", "''") & "'"
            Dim pCursor As ICursor = pTab.Search(pQF, False)
            Dim pRow As IRow = pCursor.NextRow
            If pRow Is Nothing Then Return -1
            Return CDbl(pRow.Value(pRow.Fields.FindField(pType)))
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return 0
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return 0
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Creates &lt;name&gt;_sum and fills it with one row per reach code aggregated from the QC
    ''' table &lt;name&gt;, with the smallest F_MEAS, the largest T_MEAS and the summed MDIFF. If
    ''' &lt;name&gt;_sum already exists, CreateTable opens it and the rows are added to it.
    ''' </summary>
    Private Function CreateEvtSumTab(ByVal sTableName As String, _
                                     ByVal sGDBPath As String) As ITable
        Dim pUniRtTab As ITable
        Dim pSumTab As ITable

        Try
            Dim sUnqRtsTabName As String
            Dim sEvtSumTabName As String
            Dim pWS As IWorkspace
            Dim pFWS As IFeatureWorkspace
            Dim pList_RouteAsEvt As List(Of RouteAsEvtItem)

            sUnqRtsTabName = sTableName
            sEvtSumTabName = String.Format("{0}_sum", sTableName)
            pWS = GetESRIWorkspace(sGDBPath)
            pFWS = pWS
            pSumTab = CreateTable(sGDBPath, sEvtSumTabName, eusgs_ConEvent_TableTypes.QC)
            ' sUnqRtsTabName holds the event QC table name <name>, which is the source of the
            ' rollup.
            pUniRtTab = pFWS.OpenTable(sUnqRtsTabName)
            'Get unique reach data
            pList_RouteAsEvt = GetUniqueRouteAsEventData(pUniRtTab)
            'Load the unique reach data into the QC table
            PopulateData(pWS, pSumTab, pList_RouteAsEvt)

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Opens the named table in the geodatabase at sGDBPath and rewrites its MDIFF column through
    ''' UpdateMDIFFValues.
    ''' </summary>
    Private Sub CalcMDiff(ByVal sTabName As String, ByVal sGDBPath As String)
        Try
            Dim pFWS As IFeatureWorkspace
            Dim pEvtTab As ITable
            Dim pWksp As IWorkspace

            pWksp = GetESRIWorkspace(sGDBPath)
            pFWS = pWksp
            pEvtTab = pFWS.OpenTable(sTabName)
            UpdateMDIFFValues(pWksp, pEvtTab)

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="pOC"></param>
    ''' <param name="pRtEvtTab"></param>
    ''' <param name="pQCWSPath"></param>
    ''' <param name="pType"></param>
    ''' <param name="pEvtColl"></param>
    ''' <returns></returns>
    ''' <remarks>Export all the data to the QC event table or the route table.</remarks>
    Private Function ExportToEvtQC(ByVal pOC As IObjectClass, _
                                   ByVal pRtEvtTab As ITable, _
                                   ByVal pQCWSPath As String, _
                                   ByVal pType As String, _
                                   Optional ByVal pEvtColl As Collection = Nothing) As Object
        ' Copies routes or events into a QC table as ReachCode, F_MEAS, T_MEAS and MDIFF rows,
        ' with progress shown in a cancellable dialog. In ArcCatalog every feature or row is read;
        ' in ArcMap only the current selection is read. For ROUTE it also builds UniRtAsEvt
        ' afterwards from the filled RouteAsEvt table.
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap = Nothing
        Dim pRTFC As IFeatureClass = Nothing
        Dim pEvtName As String = ""
        Dim pReachCode As String
        Dim pEvtTab As ITable = Nothing
        Dim pTabSel As ITableSelection
        Dim pFeatSel As IFeatureSelection
        Dim pCurs As ICursor = Nothing
        Dim pCursor As IFeatureCursor = Nothing
        Dim pRow As IRow
        Dim pFeature As IFeature
        Dim pProgDlgFact As IProgressDialogFactory
        Dim pStepPrg As IStepProgressor
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pTrkCan As ITrackCancel
        Dim pQCRtRowBuf As IRowBuffer
        Dim pQCEvtRowBuf As IRowBuffer
        Dim pFromMp As Double
        Dim pToMP As Double
        Dim pInsCur As ICursor
        Dim pID As String
        Dim pMColl As IMCollection
        Dim pPolyline As IPolyline
        Dim pSelSet As ISelectionSet = Nothing
        Dim pSelRCs As String
        Dim pEvtFeatCl As IFeatureClass = Nothing
        Dim pEvtFeatWS As IFeatureWorkspace

        Dim pSubsetFilt As IQueryFilter = New QueryFilter
        Try
            Dim pCntr As Long
            Dim pLineCntr As Long = 1

            'Open the workspace
            If m_pAppType = "ArcMap" Then
                pMxDoc = m_pApp.Document
                pMap = pMxDoc.FocusMap
            End If

            'Set progress dialog properties            
            pTrkCan = New CancelTracker
            pProgDlgFact = New ProgressDialogFactory
            ' The dialog is owned by the application window, so it stays above that window.
            pProgDlg = pProgDlgFact.Create(pTrkCan, m_pApp.hWnd)
            pProgDlg.CancelEnabled = True
            pProgDlg.Title = "HEM Continuous Event QC"
            pStepPrg = pProgDlg
            ' The step range comes from the count of what will be read: all features in
            ' ArcCatalog, or the route layer's current selection in ArcMap.
            If pType = "ROUTE" Then
                pRTFC = pOC
                If m_pAppType = "ArcCatalog" Then
                    pCntr = pRTFC.FeatureCount(Nothing)
                ElseIf m_pAppType = "ArcMap" Then
                    pTabSel = FindSelSet(pOC.AliasName)
                    pCntr = pTabSel.SelectionSet.Count
                End If
                pProgDlg.Description = "Exporting Route Featureclass to QC Workspace"
            ElseIf pType = "EVENT" Then
                If m_pAppType = "ArcCatalog" Then
                    pEvtTab = pOC
                    pCntr = pEvtTab.RowCount(Nothing)
                    pProgDlg.Description = "Exporting Event Featureclass to QC Workspace"
                ElseIf m_pAppType = "ArcMap" Then
                    pEvtTab = pOC
                    ' An alias ending in _M marks a multi event table, whose selection lives on
                    ' the standalone table in the map. Other events use their layer's selection.
                    ' If there is no such table or no selection set, the function returns without
                    ' exporting.
                    If UCase(Right(pOC.AliasName, 2)) = "_M" Then
                        Dim pSATab As IStandaloneTable
                        pSATab = GetSATByName(pOC.AliasName, pMap)
                        If pSATab Is Nothing Then Exit Function
                        pTabSel = pSATab
                    Else
                        pTabSel = FindSelSet(pOC.AliasName)
                    End If
                    pSelSet = pTabSel.SelectionSet
                    If pSelSet Is Nothing Then Exit Function
                    pCntr = pSelSet.Count
                    pProgDlg.Description = "Exporting Event Featureclass to QC Workspace"
                End If
            End If
            'Set step properties
            pStepPrg.MinRange = 0
            pStepPrg.MaxRange = pCntr
            pStepPrg.StepValue = 1
            'Give the system event time to load dialog            
            System.Windows.Forms.Application.DoEvents()
            Dim pEvtCntr As Long = 0
            'Sleep for a half second
            System.Threading.Thread.Sleep(500)

            If pType = "ROUTE" Then
                ' The insert cursor is buffered (True), so rows are written on Flush. The single
                ' Flush after the loop commits them.
                pInsCur = pRtEvtTab.Insert(True)
                'Create the search cursor to open a feature for all the selected features
                If m_pAppType = "ArcCatalog" Then
                    ' A Nothing filter reads every route feature.
                    pCursor = pRTFC.Search(Nothing, False)
                ElseIf m_pAppType = "ArcMap" Then
                    ' GetRtSubset also widens the layer selection to every feature of each
                    ' selected reach code. A Nothing result ends the export with the dialog
                    ' hidden.
                    pCursor = GetRtSubset(pRTFC)
                    If pCursor Is Nothing Then
                        pProgDlg.HideDialog()
                        pTrkCan = Nothing
                        pStepPrg = Nothing
                        pProgDlg = Nothing
                        Exit Function
                    End If
                End If

                pFeature = pCursor.NextFeature

                Do While Not pFeature Is Nothing
                    ' ShapeCopy gives a separate polyline whose M range supplies the route
                    ' measures.
                    pPolyline = pFeature.ShapeCopy
                    'Get the REACHCODE and MEASURES for the route table
                    If Not IsDBNull(pFeature.Value(pFeature.Fields.FindField("REACHCODE"))) Then
                        pReachCode = pFeature.Value(pFeature.Fields.FindField("REACHCODE"))
                    Else
                        ' A null REACHCODE is stored as a single space so the row can still be
                        ' written.
                        pReachCode = " "
                    End If
                    pMColl = pPolyline
                    ' The smallest M becomes F_MEAS and the largest becomes T_MEAS, whatever the
                    ' digitized direction. A route with M running from 100 down to 0 is stored as
                    ' 0 to 100 with MDIFF 100.
                    pToMP = pMColl.MMin
                    pFromMp = pMColl.MMax

                    ' NaN in either M bound means the route has no usable measures. Such routes
                    ' are only listed in the summary, under a header written once per call, and
                    ' get no row.
                    If CStr(pToMP) = "NaN" Or CStr(pFromMp) = "NaN" Then
                        If pLineCntr = 1 Then
                            AddToSummaryTextFile("ROUTE ERRORS FOR:  " & pRTFC.AliasName, m_pSumTxt)
                        End If
                        AddToSummaryTextFile(vbTab & "Route Reach " & pReachCode & " has NULL for measures.", m_pSumTxt)
                        pLineCntr = pLineCntr + 1
                    Else
                        pQCRtRowBuf = pRtEvtTab.CreateRowBuffer

                        pQCRtRowBuf.Value(pQCRtRowBuf.Fields.FindField("REACHCODE")) = pReachCode
                        pQCRtRowBuf.Value(pQCRtRowBuf.Fields.FindField("F_MEAS")) = pToMP
                        pQCRtRowBuf.Value(pQCRtRowBuf.Fields.FindField("T_MEAS")) = pFromMp
                        pQCRtRowBuf.Value(pQCRtRowBuf.Fields.FindField("MDIFF")) = Math.Abs(pFromMp - pToMP)
                        pInsCur.InsertRow(pQCRtRowBuf)
                        ReleaseObject(pQCRtRowBuf)
                    End If
                    pStepPrg.Step()
                    pEvtCntr = pEvtCntr + 1
                    pStepPrg.Message = "Processing Route " & pEvtCntr & " of " & pCntr
                    pFeature = pCursor.NextFeature
                Loop

                pInsCur.Flush()

            ElseIf pType = "EVENT" Then
                'Determine if the event featureclass being dealt with is a multi
                'Use the base table not the standalone table or its cursor.
                'Insert edit is made in the base evt table not the standalone table
                Dim bIsMulti As Boolean

                ' For a multi event the _M table is read, but source feature ids come from the
                ' event featureclass. Its name is the browse name with trailing '_' and 'M'
                ' characters trimmed. If it will not open, the ids stay blank.
                If UCase(Right(pOC.AliasName, 2)) = "_M" Then
                    bIsMulti = True
                    If m_pAppType = "ArcMap" Then
                        pSelRCs = GetReachQueryStr(pSelSet, "EVENT")
                    End If
                    Dim pDataSet As IDataset
                    pDataSet = pEvtTab
                    pEvtFeatWS = pDataSet.Workspace
                    'Open the Event FC of the multirouting table
                    Try
                        pEvtFeatCl = pEvtFeatWS.OpenFeatureClass(pDataSet.BrowseName.TrimEnd("_M".ToCharArray))
                    Catch ex As Exception
                    End Try
                Else
                    bIsMulti = False
                End If

                ' ArcMap exports only the selected rows set up earlier; ArcCatalog exports every
                ' row.
                If m_pAppType = "ArcMap" Then
                    'Add the selected REACHCODES to the scrubbed reachcode field for the selected rows
                    'Add the route level id field to the selected rows
                    pSelSet.Search(Nothing, False, pCurs)
                ElseIf m_pAppType = "ArcCatalog" Then
                    pCurs = pEvtTab.Search(Nothing, False)
                End If

                pInsCur = pRtEvtTab.Insert(True)
                pRow = pCurs.NextRow

                Do While Not pRow Is Nothing
                    'Get the REACHCODE and MEASURES for the event table
                    pReachCode = pRow.Value(pRow.Fields.FindField("REACHCODE"))
                    ' A null measure is read as NaN, which the NULL branch below reports.
                    pToMP = If(IsDBNull(pRow.Value(pRow.Fields.FindField("FMEASURE"))), Double.NaN, pRow.Value(pRow.Fields.FindField("FMEASURE")))
                    pFromMp = If(IsDBNull(pRow.Value(pRow.Fields.FindField("TMEASURE"))), Double.NaN, pRow.Value(pRow.Fields.FindField("TMEASURE")))
                    pID = pRow.Value(pRow.Fields.FindField("Permanent_Identifier"))
                    pEvtName = ""
                    ' Multi events look up SOURCE_FEATUREID on the featureclass row with the same
                    ' Permanent_Identifier. Single events read it from the row itself when the
                    ' column exists. Either way, a missing or null value leaves SrcFeatIDs null.
                    If bIsMulti = True Then
                        Try
                            If Not pEvtFeatCl Is Nothing Then pEvtName = GetSrcFeatIDbyID(pEvtFeatCl, pID)
                        Catch ex As Exception

                        End Try
                    Else
                        If pRow.Fields.FindField("SOURCE_FEATUREID") > -1 Then
                            If IsDBNull((pRow.Value(pRow.Fields.FindField("SOURCE_FEATUREID")))) Then
                                pEvtName = ""
                            Else
                                pEvtName = pRow.Value(pRow.Fields.FindField("SOURCE_FEATUREID"))
                            End If
                        Else
                            pEvtName = ""
                        End If
                    End If
                    ' Rows with both measures are inserted as measured, swapped if needed so that
                    ' F_MEAS is the smaller: F 80 and T 20 become F_MEAS 20, T_MEAS 80, MDIFF 60.
                    If Not (Double.IsNaN(pToMP) Or Double.IsNaN(pFromMp)) Then
                        Dim pTemp As Double
                        'Added this operation based on CO evt line with from and to mp measures switched
                        If pToMP > pFromMp Then
                            pTemp = pToMP
                            pToMP = pFromMp
                            pFromMp = pTemp
                        End If
                        pQCEvtRowBuf = pRtEvtTab.CreateRowBuffer
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("ReachCode")) = pReachCode
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("F_MEAS")) = pToMP
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("T_MEAS")) = pFromMp
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("MDIFF")) = Math.Abs(pFromMp - pToMP)
                        If Not String.IsNullOrEmpty(pEvtName) Then
                            pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("SrcFeatIDs")) = pEvtName
                        End If
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("Permanent_Identifier")) = pID

                        pInsCur.InsertRow(pQCEvtRowBuf)
                    Else
                        ' Rows with a null measure are still exported, with -9999 in both measures
                        ' and in MDIFF. The reach is then present for the comparison, and
                        ' FindGapMeas can report it.
                        AddToSummaryTextFile(vbTab & "Event Reach " & pReachCode & " has NULL for measures.", m_pSumTxt)

                        pQCEvtRowBuf = pRtEvtTab.CreateRowBuffer
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("ReachCode")) = pReachCode
                        'set the from and to mp to -9999 to flat-line
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("F_MEAS")) = -9999
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("T_MEAS")) = -9999
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("MDIFF")) = -9999
                        If Not String.IsNullOrEmpty(pEvtName) Then
                            pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("SrcFeatIDs")) = pEvtName
                        End If
                        pQCEvtRowBuf.Value(pQCEvtRowBuf.Fields.FindField("Permanent_Identifier")) = pID
                        pInsCur.InsertRow(pQCEvtRowBuf)
                    End If
                    pStepPrg.Step()
                    pEvtCntr = pEvtCntr + 1
                    pStepPrg.Message = "Processing Event " & pEvtCntr & " of " & pCntr
                    pRow = pCurs.NextRow
                Loop
                pInsCur.Flush()
            End If

            ' The dialog is hidden before the route summary is built.
            pProgDlg.HideDialog()
            pTrkCan = Nothing
            pStepPrg = Nothing
            pProgDlg = Nothing

            'Give the system a half second to clear out
            System.Threading.Thread.Sleep(500)

            'Summarize the route data into the unique routes table
            If pType = "ROUTE" Then
                ' pQCWSPath comes without its extension, so .gdb is appended here to open the
                ' scratch geodatabase.
                SummRtsViaSQL(pQCWSPath & ".gdb")
            End If

        Catch ex As COMException
            pProgDlg.HideDialog()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            pProgDlg.HideDialog()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns SOURCE_FEATUREID from the first featureclass row whose Permanent_Identifier equals
    ''' sID. Returns an empty string when there is no such row, no such column, a null value or any
    ''' error. The forced collection in Finally lets the dropped cursor's COM wrapper be collected.
    ''' </summary>
    Private Function GetSrcFeatIDbyID(ByVal pEvtFC As IFeatureClass, ByVal sID As String) As String

        Dim pCursor As ICursor
        Dim pRow As IRow
        Dim sSrcFeatID As String = ""
        Dim pQFilter As IQueryFilter = New QueryFilter

        Try

            pQFilter.WhereClause = "Permanent_Identifier = '" & Replace(sID, "'", "''") & "'"
            pCursor = pEvtFC.Search(pQFilter, False)
            pRow = pCursor.NextRow
            If Not pRow Is Nothing Then
                If pRow.Fields.FindField("SOURCE_FEATUREID") > -1 Then
                    If Not IsDBNull(pRow.Value(pRow.Fields.FindField("SOURCE_FEATUREID"))) Then
                        sSrcFeatID = pRow.Value(pRow.Fields.FindField("SOURCE_FEATUREID"))
                        Return sSrcFeatID
                    Else
                        pRow = pCursor.NextRow
                    End If
                Else
                    pRow = pCursor.NextRow
                End If
            End If
            Return sSrcFeatID
        Catch ex As COMException
            Return ""
        Catch ex As Exception
            Return ""
        Finally
            pCursor = Nothing
            pRow = Nothing
            pQFilter = Nothing
            System.GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Fills SrcFeatIDs on the OVERLAPS rows of &lt;name&gt;_err with the source ids found on that
    ''' reach in the QC table &lt;name&gt;, and writes one summary line per overlapping reach. If
    ''' either table cannot be opened, or any later step fails, it returns with no message.
    ''' </summary>
    Private Sub PopulateSrcFeatID(ByVal pFWS As IFeatureWorkspace, _
                                  ByVal sEvtTabName As String)
        Try
            'Here we create the data that should be placed into the scrubbed reachcode - SrcFeatIDs' field for those records that we have identified as errors
            Dim pUpdateQF As IQueryFilter
            pUpdateQF = New QueryFilterClass
            Dim pQC_EventTab As ITable
            Dim pEventTab As ITable
            Dim pCursor As ICursor
            Dim pUpdateRow As IRow
            Dim pConcatSrcFeatID As String = ""
            Dim pReachCode As String = ""

            If Right(sEvtTabName, 2).ToUpper = "_M" Then
                sEvtTabName = sEvtTabName.TrimEnd("_"c)
            End If

            Try
                pEventTab = pFWS.OpenTable(sEvtTabName)
                pQC_EventTab = pFWS.OpenTable(sEvtTabName & "_err")
            Catch ex As Exception

                Exit Sub
            End Try
            ' Only overlaps get source ids; GAPS and NOEVENTS rows keep theirs null.
            pUpdateQF.WhereClause = "ERROR_TYPE = 'OVERLAPS'"

            ' An update cursor lets each error row be changed in place as it is read.
            pCursor = pQC_EventTab.Update(pUpdateQF, False)

            'Loop through the records in the select set and updated the evt_sum.evt table
            pUpdateRow = pCursor.NextRow
            Do While Not pUpdateRow Is Nothing
                ' Each OVERLAPS row's reach code drives a lookup of all QC rows on that reach.
                pReachCode = pUpdateRow.Value(pUpdateRow.Fields.FindField("ReachCode"))
                pConcatSrcFeatID = GetConcatSrcFeatID(pReachCode, pEventTab)
                pUpdateRow.Value(pUpdateRow.Fields.FindField("SrcFeatIDs")) = pConcatSrcFeatID
                pCursor.UpdateRow(pUpdateRow)
                If pEventTab.Fields.FindField("SOURCE_FEATUREID") > -1 Then
                    AddToSummaryTextFile(vbTab & "ReachCode: " & pReachCode & "  has OVERLAPS.   Source_FeatureIDs: " & pConcatSrcFeatID, m_pSumTxt)
                Else
                    AddToSummaryTextFile(vbTab & "ReachCode: " & pReachCode & "  has OVERLAPS.", m_pSumTxt)
                End If

                pUpdateRow = pCursor.NextRow
            Loop
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Joins the non-blank SrcFeatIDs of all rows on the reach into one comma-separated string,
    ''' skipping an id already present as ' id, '. Ids A then B build 'A, B, ', and the trailing
    ''' separators are trimmed to give 'A, B'. Any error gives an empty string.
    ''' </summary>
    Private Function GetConcatSrcFeatID(ByVal sRch As String, _
                                        ByVal pEvtTab As ITable) As String

        Dim pSelQF As IQueryFilter = New QueryFilter
        Dim pCursor As ICursor
        Dim pRow As IRow
        Dim pSrcFeatID As String = ""
        Dim pConcatSrcFeatID As String = ""

        Try
            pSelQF.WhereClause = "Reachcode = '" & Replace(sRch, "'", "''") & "'"
            pCursor = pEvtTab.Search(pSelQF, False)
            pRow = pCursor.NextRow

            Do While Not pRow Is Nothing
                ' Null and blank SrcFeatIDs are skipped, so rows without a source id add nothing.
                If Not IsDBNull(pRow.Value(pRow.Fields.FindField("SrcFeatIDs"))) Then
                    pSrcFeatID = pRow.Value(pRow.Fields.FindField("SrcFeatIDs"))
                    If Not pSrcFeatID.Trim = "" Then
                        If pConcatSrcFeatID.Contains(" " & pSrcFeatID & ", ") = False Then
                            pConcatSrcFeatID = pConcatSrcFeatID & pSrcFeatID & ", "
                        End If
                    End If
                End If
                pRow = pCursor.NextRow
            Loop

            If pConcatSrcFeatID.Length > 2 Then pConcatSrcFeatID = pConcatSrcFeatID.TrimEnd(", ".ToCharArray)
            If pConcatSrcFeatID.Length > 2 Then pConcatSrcFeatID = pConcatSrcFeatID.TrimStart(", ".ToCharArray)

            Return pConcatSrcFeatID

        Catch ex As COMException
            Return ""
        Catch ex As Exception
            Return ""
        Finally
            pSelQF = Nothing
            pRow = Nothing
            pCursor = Nothing
            System.GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' This subroutine extracts a route subset from a flowline layer in the TOC.
    ''' </summary>
    ''' <param name="pRtFC">Flowline FC to use in the end of HEM Reachcode FC, if applicable.</param>
    ''' <returns>Object containing features extracted from flowline layer in TOC</returns>
    ''' <remarks></remarks>
    Private Function GetRtSubset(ByVal pRtFC As IFeatureClass) As IFeatureCursor
        ' Finds the map layer that shows the route featureclass, widens its selection to every
        ' feature that shares a selected reach code, and returns a cursor over that selection.
        ' Selecting one of three features on reach R1 yields all three. More than 4000 selected
        ' features are refused, and having no matching layer also gives Nothing.
        Dim pCursor As IFeatureCursor = Nothing
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFeatSel As IFeatureSelection
        Dim pLayer As IFeatureLayer
        Dim pFeature As IFeature

        Try
            Dim pSelRCs As String
            Dim pQryFilt As IQueryFilter = New QueryFilter
            Dim pID As New UID
            pID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pMxDoc = m_pApp.Document
            pMap = pMxDoc.FocusMap

            Dim pEnumLayer As IEnumLayer

            ' True makes the layer walk include layers nested in group layers.
            pEnumLayer = pMap.Layers(pID, True)
            pEnumLayer.Reset()

            pLayer = pEnumLayer.Next
            Do While Not pLayer Is Nothing
                ' The layer and the route featureclass are matched by alias name, ignoring case,
                ' and the first match is used.
                If UCase(pRtFC.AliasName) = UCase(pLayer.FeatureClass.AliasName) Then
                    pFeatSel = pLayer
                    pSelRCs = GetReachQueryStr(pFeatSel.SelectionSet, "ROUTE")

                    ' The limit is checked against the user's own selection, before it is widened
                    ' by reach code.
                    If pFeatSel.SelectionSet.Count > 4000 Then
                        MsgBox("Must select less than 4000 features." & vbNewLine & _
                               "Number of currently selected features:  " & pFeatSel.SelectionSet.Count, 64, "Continuous Event QC")
                        pCursor = Nothing
                        Exit Function
                    End If
                    pQryFilt.WhereClause = pSelRCs

                    ' Add mode keeps the original selection and joins it with the features matched
                    ' by the reach-code list.
                    pFeatSel.SelectFeatures(pQryFilt, esriSelectionResultEnum.esriSelectionResultAdd, False)
                    pFeatSel.SelectionChanged()
                    ' Searching the selection set with no filter returns a cursor over all of it,
                    ' including the added features.
                    pFeatSel.SelectionSet.Search(Nothing, False, pCursor)
                    Return pCursor
                End If

                pLayer = pEnumLayer.Next
            Loop

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Builds a ReachCode IN (...) where clause from a selection set.
    ''' </summary>
    ''' <param name="pSelSet"></param>
    ''' <param name="pType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetReachQueryStr(ByVal pSelSet As ISelectionSet, Optional ByVal pType As String = "") As String
        ' Builds a SQL IN list of the REACHCODE values in the selection, doubling embedded quotes,
        ' so reaches R1 and R2 give ReachCode IN ('R1', 'R2'). An empty selection gives an empty
        ' string. A reach code that occurs more than once appears that many times in the list.
        Dim strValue As String
        Try
            Dim strSQLRC As String
            Dim pCursor As ICursor = Nothing
            Dim pRow As IRow

            strSQLRC = "ReachCode IN ("
            pSelSet.Search(Nothing, False, pCursor)
            pRow = pCursor.NextRow
            If pRow Is Nothing Then
                strSQLRC = ""
                Return strSQLRC
            End If
            Do While Not pRow Is Nothing
                If pType = "ROUTE" Then
                    If Not IsDBNull(pRow.Value(pRow.Fields.FindField("REACHCODE"))) Then
                        strValue = pRow.Value(pRow.Fields.FindField("REACHCODE"))
                    End If
                ElseIf pType = "EVENT" Then
                    strValue = pRow.Value(pRow.Fields.FindField("REACHCODE"))
                End If
                strSQLRC = strSQLRC + "'" + Replace(strValue, "'", "''") + "', "
                pRow = pCursor.NextRow
            Loop
            ' Dropping the last two characters removes the trailing comma and space before the
            ' closing parenthesis is added.
            strSQLRC = Left(strSQLRC, Len(strSQLRC) - 2)
            strSQLRC = strSQLRC + ")"
            Return strSQLRC

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Finds the layer selection for an event table name.
    ''' </summary>
    ''' <param name="pTabName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindSelSet(ByVal pTabName As String) As ITableSelection
        ' Returns the selection of the first feature layer whose featureclass alias, without
        ' database and owner qualifiers, equals pTabName compared the same way. A name ending in
        ' _M is not matched against layers and gives Nothing.
        Try

            Dim pMap As IMap
            Dim pTabSel As ITableSelection
            Dim pFeatWksp2 As IFeatureWorkspace
            Dim pAppName As String

            'Open Selection Set
            Dim pID2 As New UID
            'set the UID to the Layers Extension(Change it to the UID for your own)
            pID2.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            Dim pMxDoc As IMxDocument
            pMxDoc = m_pApp.Document
            pMap = pMxDoc.FocusMap
            If UCase(Right(pTabName, 2)) = "_M" Then
                pAppName = UCase(Left(pTabName, Len(pTabName) - 2))
            Else
                pAppName = UCase(pTabName)
                Dim pEnumLayer As IEnumLayer
                pEnumLayer = pMap.Layers(pID2, True)
                pEnumLayer.Reset()
                Dim pFeatLayer As IFeatureLayer
                pFeatLayer = pEnumLayer.Next
                Do While Not pFeatLayer Is Nothing
                    If UCase(CleanUpTabName(pAppName)) = UCase(CleanUpTabName(pFeatLayer.FeatureClass.AliasName)) Then
                        pTabSel = pFeatLayer
                        Return pTabSel
                    End If
                    pFeatLayer = pEnumLayer.Next
                Loop
            End If
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Summarizes the route table into the unique routes table.
    ''' </summary>
    ''' <param name="sGDBPath"></param>
    ''' <remarks></remarks>
    Private Sub SummRtsViaSQL(ByVal sGDBPath As String)
        ' Creates UniRtAsEvt and fills it with one row per reach code from RouteAsEvt: the lowest
        ' F_MEAS, the highest T_MEAS, the summed MDIFF, and FTDIFF = T_MEAS - F_MEAS. Features
        ' 0-40 and 50-100 on one reach give F 0, T 100, MDIFF 90 and FTDIFF 100.
        Try
            Dim sRtAsEvtName As String
            Dim sUnqRtsName As String

            sRtAsEvtName = eusgs_ConEvent_Tables.RouteAsEvt.ToString
            sUnqRtsName = eusgs_ConEvent_Tables.UniRtAsEvt.ToString

            Dim pWS As IWorkspace
            Dim pWS2 As IWorkspace2
            Dim pFWS As IFeatureWorkspace
            Dim pUniqRtTab As ITable
            Dim pAsEvtTable As ITable
            Dim pList_RouteAsEvt As List(Of RouteAsEvtItem)

            pWS = GetESRIWorkspace(sGDBPath)
            pWS2 = pWS
            pFWS = pWS
            ' CreateTable with the RouteAsEvent type gives UniRtAsEvt its FTDIFF column.
            pUniqRtTab = CreateTable(sGDBPath, sUnqRtsName, eusgs_ConEvent_TableTypes.RouteAsEvent)
            pAsEvtTable = pFWS.OpenTable(sRtAsEvtName)

            'Get unique reach data
            pList_RouteAsEvt = GetUniqueRouteAsEventData(pAsEvtTable)
            'Load the unique reach data into the QC table
            PopulateData(pWS, pUniqRtTab, pList_RouteAsEvt)
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

#End Region

#Region "File Processing Functions"

    ''' <summary>
    ''' RouteAsEvt gets the route layout, and any other name gets the QC layout, which
    ''' GetTableFields picks from the name's ending. Option Compare Text makes the name comparison
    ''' ignore case.
    ''' </summary>
    Private Function CreateQCEvtTab(ByVal sGDBPath As String, ByVal sTableName As String) As ITable
        Try
            Select Case sTableName
                Case eusgs_ConEvent_Tables.RouteAsEvt.ToString
                    Return CreateTable(sGDBPath, sTableName, eusgs_ConEvent_TableTypes.RouteAsEvent)
            End Select
            Return CreateTable(sGDBPath, sTableName, eusgs_ConEvent_TableTypes.QC)

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Removes the database and owner qualifiers from a table name.
    ''' </summary>
    Private Function CleanUpTabName(ByVal pName As String) As String
        ' Drops up to two dot-separated prefixes: db.owner.Table and owner.Table both become
        ' Table, and a name with no dot is returned unchanged.
        Try
            Dim iPos As Integer = InStr(pName, ".")
            If iPos > 0 Then
                pName = Right(pName, pName.Length - iPos)
                iPos = InStr(pName, ".")
                If iPos > 0 Then pName = Right(pName, pName.Length - iPos)
            End If
            Return pName

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Creates a new file geodatabase named pDBName in the folder pDBPath and opens it. On failure
    ''' it shows the error and returns Nothing. OnClick reopens the geodatabase by path later, so it
    ''' does not keep this result.
    ''' </summary>
    Private Function CreateScratchWS(ByVal pDBPath As String, ByVal pDBName As String) As IWorkspace
        Dim pScratchWS As IWorkspace = Nothing
        Try
            Dim tFactoryType As Type = GetType(ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass)
            Dim pWSFactory As IWorkspaceFactory = CType(Activator.CreateInstance(tFactoryType), IWorkspaceFactory)
            ' Create makes the geodatabase on disk, and opening the returned name object yields
            ' the workspace.
            Dim pWSName As IWorkspaceName = pWSFactory.Create(pDBPath, pDBName, Nothing, 0)
            Dim pName As IName = pWSName
            pScratchWS = pName.Open()

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
        Return pScratchWS
    End Function

    ''' <summary>
    ''' Adds a descending index named hemidx_2 on ReachCode. Unique = 0 makes the index unique; any
    ''' other value does not. A table without ReachCode is left unchanged, and a failure to add the
    ''' index is shown to the user, not thrown.
    ''' </summary>
    Private Sub BuildIndexes(ByVal pTab As ITable, Optional ByVal Unique As Integer = 0)
        Try
            Dim pFieldsEdit As IFieldsEdit
            Dim pIndexEdit As IIndexEdit
            Dim iFld As Long = pTab.Fields.FindField("ReachCode")
            If Not iFld = -1 Then
                pFieldsEdit = New FieldsClass
                pFieldsEdit.AddField(pTab.Fields.Field(CInt(iFld)))
                pIndexEdit = New IndexClass
                pIndexEdit.Name = "hemidx_2"
                pIndexEdit.Fields = pFieldsEdit
                If Unique = 0 Then
                    pIndexEdit.IsUnique = True
                Else
                    pIndexEdit.IsUnique = False
                End If
                pIndexEdit.IsAscending = False
                pTab.AddIndex(pIndexEdit)
            End If

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Compacts the geodatabase, then registers the table as an object class with an ObjectID
    ''' field. Returns the table, or Nothing when it is not found or an error is shown.
    ''' </summary>
    Private Function RegisterNewTable(ByVal sGDBPath As String, ByVal sTabName As String) As ITable
        Try
            Dim pFWS As IFeatureWorkspace
            Dim pWS As IWorkspace = GetESRIWorkspace(sGDBPath)
            pFWS = pWS
            Dim pTable As ITable
            Dim pObjClass As IObjectClass
            Dim pClassSchemaEdit As IClassSchemaEdit
            Dim pSchemaLock As ISchemaLock
            Dim pDBCompact As IDatabaseCompact = pWS
            pDBCompact.Compact()
            pTable = GetTableByName2(sTabName, pWS, "", False)
            If Not pTable Is Nothing Then
                pObjClass = pTable
                pClassSchemaEdit = pObjClass
                pSchemaLock = pTable
                ' Registration changes the schema, so it needs the exclusive lock. The lock is
                ' lowered to shared right after.
                pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)
                pClassSchemaEdit.RegisterAsObjectClass("ObjectID", "defaults")
                pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
                Return pTable
            End If
            Return Nothing

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Opens the named event featureclass, writes a heading for it to the summary file at pSumPath,
    ''' and lists each route feature's reach code together with its M range.
    ''' </summary>
    Private Sub RunContinuousEvtQC(ByVal pWorkspace As IWorkspace, _
                                   ByVal pEvtFCName As String, _
                                   ByVal pSumPath As String, _
                                   ByVal pRtFC As IFeatureClass)
        Dim bIsMulti As Boolean
        Dim pEvtTab As ITable
        Dim pDataset As IDataset
        Dim pFWS As IFeatureWorkspace
        Dim pEvtFC As IFeatureClass
        Dim pMColl As IMCollection
        Dim pFCursor As IFeatureCursor
        Dim pQF As IQueryFilter
        Dim sReach As String
        Dim pQF2 As IQueryFilter
        Dim pProgDlgFact As IProgressDialogFactory
        Dim pStepPrg As IStepProgressor
        Dim pProgDlg As IProgressDialog2
        Dim pTrkCan As ITrackCancel

        Try
            pFWS = pWorkspace
            pEvtFC = pFWS.OpenFeatureClass(pEvtFCName)
            If pEvtFC Is Nothing Then
                AddToSummaryTextFile("No event featureclass found in workspace: " & pEvtFCName, pSumPath)
                Exit Sub
            End If
            bIsMulti = IsMultiEvent(pEvtFC)
            Dim pCntr As Long
            Dim pValue As Object
            Dim pEnum As IEnumerator
            Dim pDataStats As IDataStatistics
            Dim bMore As Boolean
            Dim pRchCursor As IFeatureCursor
            Dim pFeature As IFeature
            Dim dMMax As Double

            If bIsMulti Then
                pDataset = pEvtFC
                Dim pSQLSyntax As ISQLSyntax = pDataset.Workspace
                Dim pName As String = pDataset.Name
                Dim pDbName As String = ""
                Dim pOwner As String = ""
                Dim pTable As String = ""
                pSQLSyntax.ParseTableName(pName, pDbName, pOwner, pTable)
                pEvtTab = GetTableByName2(pEvtFC.AliasName & "_M", pDataset.Workspace, pOwner, False)
            End If
            AddToSummaryTextFile("CONTINUOUS EVENT QC: " & pEvtFCName, pSumPath)
            pQF = New QueryFilter
            pQF2 = New QueryFilter

            'Set progress dialog properties
            pTrkCan = New CancelTracker
            pProgDlgFact = New ProgressDialogFactory
            pProgDlg = pProgDlgFact.Create(pTrkCan, m_pApp.hWnd)
            pProgDlg.CancelEnabled = True
            pProgDlg.Description = "Event Featureclass: " & pEvtFC.AliasName
            pProgDlg.Title = "HEM Continuous Event QC"
            pStepPrg = pProgDlg
            pStepPrg.MinRange = 0
            pStepPrg.StepValue = 1
            pCntr = 0

            pFCursor = pRtFC.Search(Nothing, False)
            pFeature = pFCursor.NextFeature
            Do While Not pFeature Is Nothing
                sReach = CStr(pFeature.Value(pFeature.Fields.FindField("ReachCode")))
                pMColl = pFeature.ShapeCopy
                AddToSummaryTextFile("Reach: " & sReach & " Min: " & pMColl.MMin & "  Max: " & pMColl.MMax, pSumPath)
                pFeature = pFCursor.NextFeature
            Loop

            bMore = True
            pDataStats = New DataStatistics
            pFCursor = pRtFC.Search(Nothing, False)
            pDataStats.Cursor = pFCursor
            pDataStats.Field = "ReachCode"
            pEnum = pDataStats.UniqueValues
            pStepPrg.MaxRange = pDataStats.UniqueValueCount
            pStepPrg.Message = "Checking Route " & pCntr & " of " & pDataStats.UniqueValueCount
            pEnum.Reset()
            Do
                pValue = pEnum.Current
                sReach = CStr(pValue)
                dMMax = 0
                pQF.WhereClause = "ReachCode = '" & Replace(sReach, "'", "''") & "'"
                pRchCursor = pRtFC.Search(pQF, False)
                pFeature = pRchCursor.NextFeature
                Do While Not pFeature Is Nothing
                    pMColl = pFeature.ShapeCopy
                    If dMMax < pMColl.MMax Then dMMax = pMColl.MMax
                    pFeature = pRchCursor.NextFeature
                Loop
                AddToSummaryTextFile("Reach: " & sReach & " MMax: " & dMMax, pSumPath)
                System.GC.Collect()
                pStepPrg.Step()
                pCntr = pCntr + 1
                pStepPrg.Message = "Processing Route " & pCntr & " of " & pDataStats.UniqueValueCount
                bMore = pEnum.MoveNext
                If Not bMore Then Exit Do
            Loop

            pProgDlg.HideDialog()
            pTrkCan = Nothing
            pStepPrg = Nothing
            pProgDlg = Nothing

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Creates HEMContEvtQC_&lt;stamp&gt;.txt in the folder, with a header naming both outputs, and
    ''' returns its full path. Any failure returns Nothing. StreamWriter overwrites an existing file
    ''' of the same name.
    ''' </summary>
    Private Function CreateSummaryTextFile(ByVal pFoldPath As String, ByVal pDateStr As String) As String
        Dim sFileName As String = "HEMContEvtQC_" & pDateStr & ".txt"
        Try
            Dim pWriter As New StreamWriter(pFoldPath & "\" & sFileName)
            pWriter.WriteLine("NHD Continuous Event QC")
            pWriter.WriteLine(Now)
            pWriter.WriteLine("")
            pWriter.WriteLine("Output Database: " & pFoldPath & "\HEMContEvtQC_" & pDateStr & ".gdb")
            pWriter.WriteLine("Output Textfile: " & pFoldPath & "\HEMContEvtQC_" & pDateStr & ".txt")
            pWriter.WriteLine("")
            pWriter.WriteLine("")
            pWriter.Close()
            Return pFoldPath & "\" & sFileName
        Catch ex As Exception
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Opens the file for append, writes one line and closes it on every call, so lines already
    ''' written are kept if a later step fails. Errors are not caught here and reach the caller's
    ''' catch blocks.
    ''' </summary>
    Private Sub AddToSummaryTextFile(ByVal pStr As String, ByVal pTxtPath As String)
        Dim pWriter As StreamWriter = System.IO.File.AppendText(pTxtPath)
        pWriter.WriteLine(pStr)
        pWriter.Close()
    End Sub

    ''' <summary>
    ''' Opens the path as a file geodatabase when it opens as one, and otherwise as a personal
    ''' geodatabase; the personal check's result does not change that choice. Errors from opening
    ''' are rethrown to the caller.
    ''' </summary>
    Public Shared Function GetESRIWorkspace(ByVal sPath_Workspace As String) As IWorkspace
        Dim pWorkspaceFactory As IWorkspaceFactory = Nothing
        Dim pNewWorkspace As IWorkspace = Nothing

        Try
            ' ValidateFileGDB actually opens the path, so a valid file geodatabase is opened
            ' twice: once to test it and once below.
            If ValidateDatabasePath(sPath_Workspace, eusgs_ESRIDatabaseType.FileGeodatabase) Then
                pWorkspaceFactory = New FileGDBWorkspaceFactory
            Else
                ValidateDatabasePath(sPath_Workspace, eusgs_ESRIDatabaseType.PersonalGeodatabase)
                pWorkspaceFactory = New AccessWorkspaceFactory
            End If

            If pWorkspaceFactory IsNot Nothing Then
                pNewWorkspace = pWorkspaceFactory.OpenFromFile(sPath_Workspace, 0)
            End If

        Catch ex As Exception
            pNewWorkspace = Nothing
            Throw
        End Try
        Return pNewWorkspace
    End Function

    ''' <summary>
    ''' Sends the path to the validator for the given type; None or any other value gives False.
    ''' </summary>
    Public Shared Function ValidateDatabasePath(sPath As String, pDatabaseType As eusgs_ESRIDatabaseType) As Boolean
        Select Case pDatabaseType
            Case eusgs_ESRIDatabaseType.PersonalGeodatabase
                Return ValidatePersonalGDB(sPath)

            Case eusgs_ESRIDatabaseType.FileGeodatabase
                Return ValidateFileGDB(sPath)

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Tests a path by trying to open it with a personal geodatabase factory: True when it opens,
    ''' False on any exception. The factory is fully released afterwards through DisposeObject.
    ''' </summary>
    Private Shared Function ValidatePersonalGDB(sPath As String) As Boolean
        Dim pWorkspaceFactory As IWorkspaceFactory2 = Nothing

        Try
            Dim tFactoryType As Type = GetType(ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactoryClass)
            Dim obj As Object = Activator.CreateInstance(tFactoryType)

            pWorkspaceFactory = TryCast(obj, IWorkspaceFactory2)

            pWorkspaceFactory.OpenFromFile(sPath, 0)

            Return True

        Catch ex As Exception
            Return False

        Finally
            If pWorkspaceFactory IsNot Nothing Then
                DisposeObject(pWorkspaceFactory)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same test as ValidatePersonalGDB, done with a file geodatabase factory.
    ''' </summary>
    Public Shared Function ValidateFileGDB(sPath As String) As Boolean
        Dim pWorkspaceFactory As IWorkspaceFactory2 = Nothing

        Try
            Dim tFactoryType As Type = GetType(ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass)
            Dim obj As Object = Activator.CreateInstance(tFactoryType)

            pWorkspaceFactory = TryCast(obj, IWorkspaceFactory2)

            pWorkspaceFactory.OpenFromFile(sPath, 0)

            Return True

        Catch
            Return False

        Finally
            If pWorkspaceFactory IsNot Nothing Then
                DisposeObject(pWorkspaceFactory)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Releases one reference on a COM object. Nothing is ignored, an ArgumentException (thrown for
    ''' a value that is not a COM object) is swallowed, and any other failure is wrapped in an
    ''' ApplicationException.
    ''' </summary>
    Public Shared Sub ReleaseObject(ByVal pCOMObj As Object)

        Try
            If pCOMObj IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(pCOMObj)
            End If
        Catch ex As System.Exception
            If TypeOf ex Is ArgumentException = False Then
                Throw New ApplicationException("Unable to release object.", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Calls Dispose when the object supports it, then releases the COM wrapper repeatedly until
    ''' its reference count reaches 0 or a release throws. Every reference counted on this wrapper
    ''' is therefore dropped.
    ''' </summary>
    Public Shared Sub DisposeObject(ByVal pCOMObj As Object)
        Dim pRemainingRefCount As Integer

        If pCOMObj IsNot Nothing AndAlso TypeOf pCOMObj Is IDisposable Then
            Try
                CType(pCOMObj, IDisposable).Dispose()

            Catch
            End Try
        End If

        If pCOMObj IsNot Nothing Then
            Do
                Try
                    pRemainingRefCount = System.Runtime.InteropServices.Marshal.ReleaseComObject(pCOMObj)

                Catch
                    Exit Do
                End Try

            Loop While pRemainingRefCount > 0
        End If
    End Sub

    Private Function GetUniqueRouteAsEventData(ByVal pTable As ITable) As List(Of RouteAsEvtItem)
        Dim pListRouteAsEventItem As New List(Of RouteAsEvtItem)
        Dim pCur As ICursor

        Try
            Dim sFldName As String
            Dim iFld_RchCode As Integer
            Dim iFld_FMeas As Integer
            Dim iFld_TMeas As Integer
            Dim iFld_MDIFF As Integer

            'Get Field Indexes
            sFldName = eusgs_ConEvent_Fields.ReachCode.ToString
            iFld_RchCode = pTable.Fields.FindField(sFldName)
            ' Each required column is checked first, so a missing field fails before any row is
            ' read.
            If iFld_RchCode < 0 Then
                Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
            End If

            sFldName = eusgs_ConEvent_Fields.F_MEAS.ToString
            iFld_FMeas = pTable.Fields.FindField(sFldName)
            If iFld_FMeas < 0 Then
                Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
            End If

            sFldName = eusgs_ConEvent_Fields.T_MEAS.ToString
            iFld_TMeas = pTable.Fields.FindField(sFldName)
            If iFld_TMeas < 0 Then
                Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
            End If

            sFldName = eusgs_ConEvent_Fields.MDIFF.ToString
            iFld_MDIFF = pTable.Fields.FindField(sFldName)
            If iFld_MDIFF < 0 Then
                Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
            End If

            'Get the data
            pCur = pTable.Search(Nothing, False)
            Using comReleaser As New ComReleaser
                comReleaser.ManageLifetime(pCur)
                Dim pRoute As IRow = pCur.NextRow
                Do While Not pRoute Is Nothing
                    Dim sRchKey As String
                    sRchKey = pRoute.Value(iFld_RchCode).ToString()

                    Dim dFMeas As Double = Convert.ToDouble(pRoute.Value(iFld_FMeas))
                    Dim dTMeas As Double = Convert.ToDouble(pRoute.Value(iFld_TMeas))
                    Dim dMDIFF As Double = Convert.ToDouble(pRoute.Value(iFld_MDIFF))

                    ' The lookup is a linear search by exact, case-sensitive reach code, so reach
                    ' codes that differ only in case become separate items.
                    Dim pRouteAsEventItem As RouteAsEvtItem = pListRouteAsEventItem.Find(Function(x) x.ReachCode.Equals(sRchKey))
                    If pRouteAsEventItem Is Nothing Then
                        pRouteAsEventItem = New RouteAsEvtItem
                        pRouteAsEventItem.ReachCode = sRchKey
                        pRouteAsEventItem.F_MEAS = dFMeas
                        pRouteAsEventItem.T_MEAS = dTMeas
                        pRouteAsEventItem.MDIFF = dMDIFF
                        pListRouteAsEventItem.Add(pRouteAsEventItem)
                    Else
                        If pRouteAsEventItem.F_MEAS > dFMeas Then
                            pRouteAsEventItem.F_MEAS = dFMeas
                        End If
                        If pRouteAsEventItem.T_MEAS < dTMeas Then
                            pRouteAsEventItem.T_MEAS = dTMeas
                        End If
                        pRouteAsEventItem.MDIFF += dMDIFF
                    End If

                    pRoute = pCur.NextRow
                Loop
                ReleaseObject(pRoute)
            End Using
        Catch ex As Exception
            pListRouteAsEventItem.Clear()
            Throw New ApplicationException("Failed at clsEventQCContinuous.vb::GetUniqueRouteAsEventData", ex)
        Finally

        End Try
        Return pListRouteAsEventItem
    End Function

    ''' <summary>
    ''' Inserts one row per item inside an edit session with an exclusive schema lock, flushing
    ''' every 1000 rows and once at the end. FTDIFF, the T_MEAS minus F_MEAS span, is written only
    ''' when the table is named UniRtAsEvt. A missing field throws before any insert. On failure,
    ''' editing stops without saving and the error is rethrown; the lock always returns to shared.
    ''' </summary>
    Private Sub PopulateData(ByVal pWorkspace As IWorkspace, ByVal pTable As ITable, ByVal pList_RouteAsEvtItem As List(Of RouteAsEvtItem))
        Const ROWCOMMIT As Integer = 1000
        Dim pEditWorkspace As IWorkspaceEdit = Nothing
        Dim pRowBuf As IRowBuffer
        Dim pInsCur As ICursor
        Dim pSchemaLocked As ISchemaLock = Nothing
        Dim pDataset As IDataset
        Dim sTableName As String

        Try
            pDataset = pTable
            sTableName = pDataset.Name
            pEditWorkspace = pWorkspace
            pSchemaLocked = pTable

            pSchemaLocked.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)

            pEditWorkspace.StartEditing(False)
            pEditWorkspace.StartEditOperation()

            pInsCur = pTable.Insert(True)

            Using comReleaser As New ComReleaser
                comReleaser.ManageLifetime(pInsCur)

                Dim sFldname As String = "ReachCode"
                Dim iFld_RchCode As Integer = pTable.Fields.FindField(sFldname)
                If iFld_RchCode < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldname))
                End If

                sFldname = "F_MEAS"
                Dim iFld_FMeas As Integer = pTable.Fields.FindField(sFldname)
                If iFld_FMeas < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldname))
                End If

                sFldname = "T_MEAS"
                Dim iFld_TMeas As Integer = pTable.Fields.FindField(sFldname)
                If iFld_TMeas < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldname))
                End If

                sFldname = "MDIFF"
                Dim iFld_MDIFF As Integer = pTable.Fields.FindField(sFldname)
                If iFld_MDIFF < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldname))
                End If

                Dim iFld_FTDIFF As Integer = -1

                ' The table name decides whether FTDIFF is required, and upper-casing makes that
                ' check ignore case.
                Select Case sTableName.ToUpper
                    Case "UNIRTASEVT"
                        sFldname = "FTDIFF"
                        iFld_FTDIFF = pTable.Fields.FindField(sFldname)
                        If iFld_FTDIFF < 0 Then
                            Throw New ApplicationException(String.Format("Field {0} not found.", sFldname))
                        End If
                End Select

                Dim iRowCount As Integer = 0

                For Each oRouteAsEventItem As RouteAsEvtItem In pList_RouteAsEvtItem
                    pRowBuf = pTable.CreateRowBuffer()

                    pRowBuf.Value(iFld_RchCode) = oRouteAsEventItem.ReachCode
                    pRowBuf.Value(iFld_FMeas) = oRouteAsEventItem.F_MEAS
                    pRowBuf.Value(iFld_TMeas) = oRouteAsEventItem.T_MEAS
                    pRowBuf.Value(iFld_MDIFF) = oRouteAsEventItem.MDIFF

                    Select Case sTableName.ToUpper
                        Case "UNIRTASEVT"
                            pRowBuf.Value(iFld_FTDIFF) = oRouteAsEventItem.T_MEAS - oRouteAsEventItem.F_MEAS
                    End Select

                    pInsCur.InsertRow(pRowBuf)

                    iRowCount += 1

                    ' With ROWCOMMIT at 1000, rows 1000, 2000 and so on trigger a flush, and the
                    ' final Flush after the loop writes the remainder.
                    If (iRowCount > 0) AndAlso (iRowCount Mod ROWCOMMIT = 0) Then
                        pInsCur.Flush()
                    End If

                    ReleaseObject(pRowBuf)
                Next

                pInsCur.Flush()

            End Using

            pEditWorkspace.StopEditOperation()
            pEditWorkspace.StopEditing(True)

        Catch ex As Exception
            If pEditWorkspace IsNot Nothing Then
                pEditWorkspace.StopEditing(False)
            End If
            Throw
        Finally
            If pSchemaLocked IsNot Nothing Then
                pSchemaLocked.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
            End If
        End Try
    End Sub

    Private Sub UpdateMDIFFValues(ByVal pWorkspace As IWorkspace, ByVal pTable As ITable)
        Dim pCur As ICursor
        Dim pEditWorkspace As IWorkspaceEdit = Nothing
        Dim pSchemaLocked As ISchemaLock = Nothing

        Try
            pEditWorkspace = pWorkspace
            pSchemaLocked = pTable

            pSchemaLocked.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)

            pEditWorkspace.StartEditing(False)
            pEditWorkspace.StartEditOperation()

            pCur = pTable.Search(Nothing, False)
            Using comReleaser As New ComReleaser
                comReleaser.ManageLifetime(pCur)

                Dim sFldName As String = "F_MEAS"
                Dim iFld_FMeas As Integer = pTable.Fields.FindField(sFldName)
                If iFld_FMeas < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
                End If

                sFldName = "T_MEAS"
                Dim iFld_TMeas As Integer = pTable.Fields.FindField(sFldName)
                If iFld_TMeas < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
                End If

                sFldName = "MDIFF"
                Dim iFld_MDIFF As Integer = pTable.Fields.FindField(sFldName)
                If iFld_MDIFF < 0 Then
                    Throw New ApplicationException(String.Format("Field {0} not found.", sFldName))
                End If

                Dim pRoute As IRow = pCur.NextRow
                Dim dTMeas As Double
                Dim dFMeas As Double
                Do While Not pRoute Is Nothing
                    dTMeas = Convert.ToDouble(pRoute.Value(iFld_TMeas))
                    dFMeas = Convert.ToDouble(pRoute.Value(iFld_FMeas))
                    pRoute.Value(iFld_MDIFF) = Math.Abs(dTMeas - dFMeas)
                    ' Store writes each row back through the edit session as it is visited.
                    pRoute.Store()

                    ReleaseObject(pRoute)

                    pRoute = pCur.NextRow
                Loop

            End Using

            pEditWorkspace.StopEditOperation()
            pEditWorkspace.StopEditing(True)

        Catch ex As Exception
            If pEditWorkspace IsNot Nothing Then
                pEditWorkspace.StopEditing(False)
            End If
            Throw
        Finally
            If pSchemaLocked IsNot Nothing Then
                pSchemaLocked.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Maps each reach code to its MDIFF rounded to 13 decimals, keeping the first row when a reach
    ''' code repeats. The rounding lets totals that differ only by floating-point noise compare
    ''' equal later; for example, 90.00000000000001 becomes 90.
    ''' </summary>
    Private Function GetReachCodeAndMDIFF(ByVal pTable As ITable) As Dictionary(Of String, Double)
        Dim pDictReturn As New Dictionary(Of String, Double)

        Try
            Dim sFldname As String = eusgs_ConEvent_Fields.ReachCode.ToString
            Dim iFld_Reachcode As Integer = GetFieldIndex(pTable, sFldname)
            sFldname = eusgs_ConEvent_Fields.MDIFF.ToString
            Dim iFld_MDIFF As Integer = GetFieldIndex(pTable, sFldname)

            Using comReleaser As New ComReleaser
                ' A recycling cursor is enough here, because each row's values are copied out
                ' before the next row is fetched.
                Dim pCur As ICursor = pTable.Search(Nothing, True)
                comReleaser.ManageLifetime(pCur)
                Dim pRow As IRow = pCur.NextRow
                Do While Not pRow Is Nothing
                    Dim sReachCode As String = (pRow.Value(iFld_Reachcode)).ToString
                    Dim dMdiff As Double = CDbl(Format(Convert.ToDouble(pRow.Value(iFld_MDIFF)), "#.0000000000000"))

                    If Not pDictReturn.ContainsKey(sReachCode) Then
                        pDictReturn.Add(sReachCode, dMdiff)
                    End If

                    pRow = pCur.NextRow
                Loop
                ReleaseObject(pRow)
            End Using

        Catch ex As Exception
            Throw
        End Try
        Return pDictReturn
    End Function

    ''' <summary>
    ''' Works like FindField, but throws an ApplicationException naming the field instead of
    ''' returning -1.
    ''' </summary>
    Private Function GetFieldIndex(pTable As ITable, sFieldName As String) As Integer
        Dim iFld As Integer = pTable.Fields.FindField(sFieldName)
        If (iFld < 0) Then
            Throw New ApplicationException(String.Format("Field {0} not found.", sFieldName))
        End If
        Return iFld
    End Function

    ''' <summary>
    ''' Opens a table by name in the geodatabase at the path, and returns Nothing instead of
    ''' throwing when either one cannot be opened.
    ''' </summary>
    Private Function GetESRITable(ByVal sGDBPath As String, ByVal sTablename As String) As ITable
        Dim pTable As ITable
        Try
            Dim pWorkspace As IWorkspace = GetESRIWorkspace(sGDBPath)
            Dim pFW As IFeatureWorkspace = pWorkspace
            pTable = pFW.OpenTable(sTablename)
        Catch ex As Exception
            pTable = Nothing
        End Try
        Return pTable
    End Function

    ''' <summary>
    ''' Parses a suffix such as sum or err into the enum. Enum.Parse matches exact member names here
    ''' and throws on anything else.
    ''' </summary>
    Private Function GetEnumValue(ByVal sValue As String) As eusgs_ConEvent_TableSuffix
        Return [Enum].Parse(GetType(eusgs_ConEvent_TableSuffix), sValue)
    End Function

    ''' <summary>
    ''' Turns reach codes that have no events into NOEVENTS items, one per distinct reach code, with
    ''' the given Repaired value and an optional comment. Any error returns an empty list.
    ''' </summary>
    Private Function GetNoEventReachErrors(pList_Reachcode As List(Of String), _
                                           sErrorType As String, _
                                           iRepaired As Int16, _
                                           Optional ByVal sComment As String = Nothing) As List(Of ReachErrorItem)
        Dim pList_ErrReaches As New List(Of ReachErrorItem)
        Try
            For Each sReachcode As String In pList_Reachcode
                Dim sKey As String = sReachcode

                Dim pErrorItem As ReachErrorItem = pList_ErrReaches.Find(Function(x) x.Reachcode.Equals(sKey))
                If pErrorItem Is Nothing Then
                    pErrorItem = New ReachErrorItem(sReachcode, eusgs_ErrorTypes.NOEVENTS.ToString, iRepaired)
                    If (Not String.IsNullOrEmpty(sComment)) Then
                        pErrorItem.Comment = sComment
                    End If
                    pList_ErrReaches.Add(pErrorItem)
                End If
            Next

        Catch ex As Exception
            pList_ErrReaches.Clear()

        End Try

        Return pList_ErrReaches
    End Function

    ''' <summary>
    ''' Classifies each route reach code. A reach absent from the event totals gives NOEVENTS. A
    ''' reach present with a different total gives OVERLAPS when the event total is larger, and
    ''' GAPS, with the gap intervals from FindGapMeas as its comment, when it is smaller. Route
    ''' MDIFF 100 against event 90 is a gap of 10; against 110 it is an overlap. Any error returns
    ''' an empty list, so no error rows are written.
    ''' </summary>
    Private Function GetReachErrors(pDict_Route As Dictionary(Of String, Double), _
                                    pDict_Evt As Dictionary(Of String, Double), _
                                    sEvtTabName As String, _
                                    sGDBPath As String) As List(Of ReachErrorItem)
        Dim pList_ErrReaches As New List(Of ReachErrorItem)

        Try
            Dim pList_RouteItems As List(Of String) = pDict_Route.Keys.ToList()
            Dim pList_EvtItems As List(Of String) = pDict_Evt.Keys.ToList()
            ' Intersect and Except work on exact reach-code strings and drop duplicates.
            Dim pList_CommReaches As List(Of String) = pList_RouteItems.Intersect(pList_EvtItems).ToList()
            ' Route reaches with no event total become NOEVENTS. Reaches that only the events have
            ' appear in neither list and are not reported.
            Dim pList_NoEvents As List(Of String) = pList_RouteItems.Except(pList_EvtItems).ToList()

            'Get Routes WITHOUT EVENTS
            '-------------------------
            'Add all Routes WITHOUT EVENTS to error list
            Dim pList_NoEventRchErrors As List(Of ReachErrorItem) = GetNoEventReachErrors(pList_NoEvents, eusgs_ErrorTypes.NOEVENTS.ToString, 0)
            pList_ErrReaches.AddRange(pList_NoEventRchErrors)

            'Run check on common elements
            '----------------------------
            'Loop through the unsplit routes and create a list of errors found.
            For Each sReach As String In pList_CommReaches
                Dim sKey As String = sReach

                Dim pErrorItem As ReachErrorItem = pList_ErrReaches.Find(Function(x) x.Reachcode.Equals(sKey))
                Dim dRtMDiff As Double = pDict_Route(sReach)
                Dim dEvtMDiff As Double = pDict_Evt(sReach)
                Dim dDiff As Double = dRtMDiff - dEvtMDiff
                Dim sComment As String = Nothing
                ' Only the totals are compared, so a reach whose event lengths add up to the route
                ' length gives no error row.
                If dRtMDiff.Equals(dEvtMDiff) = False Then
                    If dDiff < 0.0 Then
                        If pErrorItem Is Nothing Then
                            'create a new pErrorItem with eusgs_ErrorTypes.OVERLAPS.ToString
                            pErrorItem = New ReachErrorItem(sReach, _
                                                            eusgs_ErrorTypes.OVERLAPS.ToString, _
                                                            0)
                            If (Not String.IsNullOrEmpty(sComment)) Then
                                pErrorItem.Comment = sComment
                            End If
                            pList_ErrReaches.Add(pErrorItem)
                        End If
                    Else
                        If pErrorItem Is Nothing Then
                            'create a new pErrorItem with eusgs_ErrorTypes.GAPS.ToString
                            sComment = FindGapMeas(sEvtTabName, sReach, sGDBPath)
                            pErrorItem = New ReachErrorItem(sReach, _
                                                            eusgs_ErrorTypes.GAPS.ToString, _
                                                            0)
                            If (Not String.IsNullOrEmpty(sComment)) Then
                                pErrorItem.Comment = sComment
                            End If
                            pList_ErrReaches.Add(pErrorItem)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            pList_ErrReaches.Clear()
        End Try
        Return pList_ErrReaches
    End Function

#End Region

#Region "HEM File Geodatabase Functions"

    ''' <summary>
    ''' Resolves the field list for the layout type and creates the table, or opens it if the name
    ''' already exists. Errors are rethrown to the caller.
    ''' </summary>
    Private Function CreateTable(ByVal sGDBPath As String, ByVal sTableName As String, ByVal pTableType As eusgs_ConEvent_TableTypes) As ITable
        Dim pWorkspace As IWorkspace
        Dim pWorkSp2 As IWorkspace2
        Dim pList_FldItem As List(Of FieldItem) = Nothing

        Try
            pWorkspace = GetESRIWorkspace(sGDBPath)
            pWorkSp2 = pWorkspace

            Select Case pTableType
                Case eusgs_ConEvent_TableTypes.RouteAsEvent
                    pList_FldItem = GetRouteEventTableFields(sTableName)
                Case eusgs_ConEvent_TableTypes.QC
                    pList_FldItem = GetTableFields(sTableName)
            End Select
            Dim pFields As IFields = GetESRIFields(pList_FldItem)
            Return CreateTable(pWorkSp2, sTableName, pFields)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Opens an existing table of that name unchanged, whatever its fields, or else creates a plain
    ''' object table with the given fields. Any failure, including a Nothing workspace, gives
    ''' Nothing rather than an exception.
    ''' </summary>
    Private Function CreateTable(ByVal pWorkspace As IWorkspace2, ByVal sTableName As String, ByVal pFields As IFields) As ITable
        Dim pTable As ITable = Nothing
        Dim pFeatWorkSp As IFeatureWorkspace
        Try
            If pWorkspace Is Nothing Then
                Return Nothing
            End If

            pFeatWorkSp = pWorkspace

            If pWorkspace.NameExists(esriDatasetType.esriDTTable, sTableName) Then
                pTable = pFeatWorkSp.OpenTable(sTableName)
            Else
                Dim pObjClassUID As UID = New UID
                pObjClassUID.Value = "esriGeoDatabase.Object"
                ' The esriGeoDatabase.Object class id makes a plain object table with no feature
                ' behavior.
                pTable = pFeatWorkSp.CreateTable(sTableName, pFields, pObjClassUID, Nothing, String.Empty)
            End If
        Catch ex As Exception
            pTable = Nothing
        End Try
        Return pTable
    End Function

    ''' <summary>
    ''' Converts each FieldItem into an IField in list order, so the OBJECTID item added first
    ''' becomes the first field.
    ''' </summary>
    Private Function GetESRIFields(ByVal pFieldItems As List(Of FieldItem)) As IFields
        Dim pFieldClsDesc As IObjectClassDescription = New ObjectClassDescription
        Dim pFields As IFields = New Fields
        Dim pField As IField
        Dim pFieldsEdit As IFieldsEdit
        Try
            pFieldsEdit = pFields

            For Each hemField As FieldItem In pFieldItems
                pField = GetESRIField(hemField)
                pFieldsEdit.AddField(pField)
            Next

        Catch ex As Exception
            Throw
        End Try
        Return pFieldsEdit
    End Function

    ''' <summary>
    ''' OID and GUID fields keep the geodatabase's own nullability and default. Other fields take
    ''' theirs from the item, and only string fields get a length.
    ''' </summary>
    Private Function GetESRIField(ByVal pFieldItem As FieldItem) As IField
        Try
            Dim pField As IField
            Dim pFieldEdit As IFieldEdit

            pField = New Field
            pFieldEdit = pField

            pFieldEdit.Name = pFieldItem.Name
            pFieldEdit.Type = pFieldItem.FieldType
            pFieldEdit.AliasName = pFieldItem.AliasName

            If pFieldItem.FieldType.Equals(esriFieldType.esriFieldTypeOID) = False AndAlso _
               pFieldItem.FieldType.Equals(esriFieldType.esriFieldTypeGUID) = False Then

                pFieldEdit.IsNullable = pFieldItem.AllowNull
                If pFieldItem.DefaultValue IsNot Nothing Then
                    pFieldEdit.DefaultValue = pFieldItem.DefaultValue
                End If
            End If

            If pFieldItem.FieldType.Equals(esriFieldType.esriFieldTypeString) Then
                pFieldEdit.Length = pFieldItem.Length
            End If

            Return pField
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The route layout is OBJECTID, ReachCode (14 characters) and the three measure doubles.
    ''' RouteAsEvt adds SrcFeatIds (255) and Permanent_Identifier (40), UniRtAsEvt adds FTDIFF, and
    ''' other names get only the base fields.
    ''' </summary>
    Private Function GetRouteEventTableFields(ByVal sTableName As String) As List(Of FieldItem)
        Dim pList_FldItem As New List(Of FieldItem)
        Dim pItem As FieldItem
        Dim pName As String = String.Empty

        Try
            pName = eusgs_ConEvent_Fields.OBJECTID.ToString
            pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeOID, False)
            pList_FldItem.Add(pItem)

            pName = eusgs_ConEvent_Fields.ReachCode.ToString
            pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 14)
            pList_FldItem.Add(pItem)

            pName = eusgs_ConEvent_Fields.F_MEAS.ToString
            pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
            pList_FldItem.Add(pItem)

            pName = eusgs_ConEvent_Fields.T_MEAS.ToString
            pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
            pList_FldItem.Add(pItem)

            pName = eusgs_ConEvent_Fields.MDIFF.ToString
            pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
            pList_FldItem.Add(pItem)

            Select Case sTableName
                Case eusgs_ConEvent_Tables.RouteAsEvt.ToString
                    pName = eusgs_ConEvent_Fields.SrcFeatIds.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 255)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.Permanent_Identifier.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 40)
                    pList_FldItem.Add(pItem)

                Case eusgs_ConEvent_Tables.UniRtAsEvt.ToString
                    pName = eusgs_ConEvent_Fields.FTDIFF.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
                    pList_FldItem.Add(pItem)

                Case Else
                    'do nothing
            End Select

        Catch
            Throw
        End Try
        Return pList_FldItem
    End Function

    ''' <summary>
    ''' The QC layout is keyed on the name's last three characters: sum and err pick those layouts,
    ''' and anything else is treated as an event QC table. Name_sum gets ReachCode and the measures.
    ''' Name_err gets ReachCode, ERROR_TYPE, COMMENTS, Repaired, SrcFeatIds and
    ''' Permanent_Identifier. Name gets the measures plus SrcFeatIds and a 40-character
    ''' Permanent_Identifier. A name shorter than three characters makes Substring throw.
    ''' </summary>
    Private Function GetTableFields(ByVal sTableName As String) As List(Of FieldItem)
        Dim pList_FldItem As New List(Of FieldItem)
        Dim pItem As FieldItem
        Dim pName As String = String.Empty

        Try
            pName = eusgs_ConEvent_Fields.OBJECTID.ToString
            pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeOID, False)
            pList_FldItem.Add(pItem)

            Dim sSuffix As String = sTableName.Substring(sTableName.Length - 3)
            Dim eSuffix As eusgs_ConEvent_TableSuffix
            Select Case sSuffix
                Case eusgs_ConEvent_TableSuffix.sum.ToString, eusgs_ConEvent_TableSuffix.err.ToString
                    eSuffix = GetEnumValue(sSuffix)
                Case Else
                    eSuffix = eusgs_ConEvent_TableSuffix.None
            End Select

            Select Case eSuffix
                Case eusgs_ConEvent_TableSuffix.None, eusgs_ConEvent_TableSuffix.sum
                    pName = eusgs_ConEvent_Fields.ReachCode.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 14)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.F_MEAS.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.T_MEAS.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.MDIFF.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
                    pList_FldItem.Add(pItem)

                Case eusgs_ConEvent_TableSuffix.err
                    pName = eusgs_ConEvent_Fields.ReachCode.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 14)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.ERROR_TYPE.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 10)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.COMMENTS.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 255)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.Repaired.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeInteger, True)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.SrcFeatIds.ToString
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 255)
                    pList_FldItem.Add(pItem)

                    pName = eusgs_ConEvent_Fields.Permanent_Identifier.ToString
                    ' Unlike in the event QC table, the _err table's Permanent_Identifier is a
                    ' GUID field.
                    pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeGUID, False)
                    pList_FldItem.Add(pItem)

            End Select

            If eSuffix.Equals(eusgs_ConEvent_TableSuffix.None) Then
                'This is the event table which needs the GUID field
                pName = eusgs_ConEvent_Fields.SrcFeatIds.ToString
                pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 255)
                pList_FldItem.Add(pItem)

                pName = eusgs_ConEvent_Fields.Permanent_Identifier.ToString
                'Originally a GUID field type upon initial population of data.
                pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, Nothing, 40)
                pList_FldItem.Add(pItem)
            End If

        Catch
            Throw
        End Try
        Return pList_FldItem
    End Function

    ''' <summary>
    ''' Lists F_MEAS, T_MEAS, MDIFF and ReachCode, without an OBJECTID field.
    ''' </summary>
    Private Function GetEvtSumTableFields() As List(Of FieldItem)
        Dim pList_FldItem As New List(Of FieldItem)
        Dim pItem As FieldItem
        Dim pName As String

        pName = String.Empty

        pName = eusgs_ConEvent_Fields.F_MEAS.ToString
        pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
        pList_FldItem.Add(pItem)

        pName = eusgs_ConEvent_Fields.T_MEAS.ToString
        pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
        pList_FldItem.Add(pItem)

        pName = eusgs_ConEvent_Fields.MDIFF.ToString
        pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeDouble, True)
        pList_FldItem.Add(pItem)

        pName = eusgs_ConEvent_Fields.ReachCode.ToString
        pItem = GetFieldItem(pName, pName, esriFieldType.esriFieldTypeString, True, 14)
        pList_FldItem.Add(pItem)

        Return pList_FldItem
    End Function

    ''' <summary>
    ''' Packs the field settings into a FieldItem. The length is kept only for string fields; other
    ''' field types keep the item's default length.
    ''' </summary>
    Private Function GetFieldItem(ByVal sFieldName As String, ByVal sAliasName As String, ByVal pFieldType As esriFieldType, ByVal bAllowNull As Boolean, Optional ByVal pDefaultValue As Object = Nothing, Optional ByVal iLength As Integer = 0) As FieldItem
        Dim pItem As New FieldItem

        pItem.Name = sFieldName
        pItem.AliasName = sAliasName
        pItem.FieldType = pFieldType
        pItem.AllowNull = bAllowNull
        pItem.DefaultValue = pDefaultValue

        If pItem.FieldType.Equals(esriFieldType.esriFieldTypeString) Then
            pItem.Length = iLength
        End If

        Return pItem
    End Function

#End Region

End Class
