Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' Batch synchronization of events with the hydrography network.
''' </summary>
''' <remarks>Runs from ArcMap or ArcCatalog on one workspace: the database selected in ArcCatalog, or in ArcMap the
''' workspace (or the layer) selected in the table of contents, else the one being edited. The user picks a version
''' (frmSelVer) and event classes of HEM_EVENT_TABLES (frmSelEventTabs). An event is stale when NHDReachCodeMaintenance
''' has a later ReachSMDate for its reach (for a multi-route class, for one of its rows in the "_M" table) than the
''' event carries, or the event has none. Each stale event is placed anew on the network as it is now: a point on the
''' nearest flowline (clsSyncPoint.SyncPointToTarget) or, for POINTSONPOINTS, on the nearest NHDPoint; a line from its
''' two end points snapped the same way (clsSyncPolyline.GetNewPolyline: along one reach, or traced through NHDFlow
''' across reaches); an area as its overlap with the waterbody it overlaps most (clsSyncPolygon.SyncPolygon). Targets
''' are searched within the search tolerance. The event then gets its new shape, reach, measures and reach date, and the
''' sync QC fields (ApplicationTable.BySync without the base fields, added to the class when it lacks them) for the
''' review in Batch Synchronize QA/QC (frmQAQC):
''' SYNCSTATUS "Matched" or "Unable to Match", SYNCSUCC 1 or 0, SYNCAPPROVED 0,
''' SYNCSCORE1 / SYNCSCORE2 the metres the point (a line's start / end) moved,
''' SYNCDISTANCE the larger of the two, SYNCPERCCHANGE the change of a line's length or an area's size in percent,
''' SYNCCAC the area's coefficient of areal correspondence (overlap / union of old and new area),
''' SYNCCLASS "SAME REACH", "NEW REACH", "MULTIPLE REACHES" (a line that now crosses reaches: a single-route class
''' keeps its old shape for review) or "NO MATCH", SYNCORIGID the event's Permanent_Identifier before the sync.
''' An event that cannot be placed keeps shape, reach and date. LAST_SYNC_DATE of each class's HEM_EVENT_TABLES row
''' is set to the time of the run. All edits go into one edit operation of the workspace (of the edit session when
''' ArcMap is editing it).</remarks>
Public Class frmSyncDatabase

    Private Const m_sTitle As String = "HEM: Sync Database"
    Private Const EDITOR_CLSID As String = "{F8842F20-BB23-11D0-802B-0000F8037368}"
    Private Const STATUS_MATCHED As String = "Matched"
    Private Const STATUS_UNMATCHED As String = "Unable to Match"

    Private m_pApp As IApplication
    Private m_pWorkspace As IWorkspace

    ' Network classes of the workspace being synchronized.
    Private m_pFeatureClass_Flowline As IFeatureClass
    Private m_pFeatureClass_NHDPoint As IFeatureClass
    Private m_pFeatureClass_Waterbody As IFeatureClass
    Private m_pTable_Maintenance As ITable
    Private m_pTable_NhdFlow As ITable
    Private m_pAppTable_Flowline As ApplicationTable
    Private m_pAppTable_NHDPoint As ApplicationTable
    Private m_pList_Maintenance As List(Of ReachcodeItem)
    Private m_dTolerance As Double

    ''' <summary>What the sync of one event gave.</summary>
    Private Class SyncResult
        Public Success As Boolean = False
        Public SyncClass As String = "NO MATCH"
        Public Score1 As Object = DBNull.Value
        Public Score2 As Object = DBNull.Value
        Public Distance As Object = DBNull.Value
        Public PercChange As Object = DBNull.Value
        Public CAC As Object = DBNull.Value
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Application() As IApplication
        Get
            Return m_pApp
        End Get
        Set(ByVal value As IApplication)
            m_pApp = value
        End Set
    End Property

#Region "Form events"
    Private Sub frmSyncDatabase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_pWorkspace = FindWorkspace()
            If m_pWorkspace Is Nothing Then
                lblWorkspace.Text = "Workspace: none. Select a database (ArcCatalog) or a workspace in the Table of Contents (ArcMap)."
                cmdSync.Enabled = False
                Exit Sub
            End If
            lblWorkspace.Text = "Workspace: " & m_pWorkspace.PathName
            Dim pFeatureClass As IFeatureClass = GetFCByName("NHDFlowline", m_pWorkspace)
            ' A tolerance of about 50 m: degrees for geographic data, map units (metres) otherwise.
            If pFeatureClass IsNot Nothing AndAlso TypeOf CType(pFeatureClass, IGeoDataset).SpatialReference Is IGeographicCoordinateSystem Then
                txtTolerance.Text = "0.0005"
            Else
                txtTolerance.Text = "50"
            End If
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSync.Click
        Try
            If Not Double.TryParse(txtTolerance.Text, m_dTolerance) OrElse m_dTolerance <= 0 Then
                MsgBox("Enter a search tolerance greater than 0.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If

            ' One version of a versioned database.
            Dim pWorkspace As IWorkspace = m_pWorkspace
            If TypeOf pWorkspace Is IVersionedWorkspace Then
                Dim pSelVer As New frmSelVer
                pSelVer.EnumVer = CType(pWorkspace, IVersionedWorkspace).Versions
                pSelVer.ShowDialog(Me)
                pSelVer.Dispose()
                If String.IsNullOrEmpty(pSelVer.SelVer) Then Exit Sub
                pWorkspace = CType(pWorkspace, IVersionedWorkspace).FindVersion(pSelVer.SelVer)
            End If

            ' The event classes of HEM_EVENT_TABLES, with their type and route mode.
            Dim pTable_Track As ITable = GetHEMTrackTable(CType(pWorkspace, IFeatureWorkspace), Nothing, False)
            If pTable_Track Is Nothing Then
                MsgBox("No HEM_EVENT_TABLES found for this workspace.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            Dim pColl_Names As New Collection
            Dim pDict_Types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim pDict_Multi As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
            Dim pCursor As ICursor = pTable_Track.Search(Nothing, False)
            Dim pRow As IRow = pCursor.NextRow
            Do Until pRow Is Nothing
                Dim sName As String = CStr(pRow.Value(pRow.Fields.FindField(ehem_FieldName.EVENT_NAME.ToString)))
                If GetFCByName(sName, pWorkspace) IsNot Nothing AndAlso Not pDict_Types.ContainsKey(sName) Then
                    pColl_Names.Add(sName)
                    pDict_Types(sName) = UCase(CStr(pRow.Value(pRow.Fields.FindField(ehem_FieldName.EVENT_TYPE.ToString))))
                    pDict_Multi(sName) = CStr(pRow.Value(pRow.Fields.FindField(ehem_FieldName.MULTIROUTE_YN.ToString))) = "Y"
                End If
                pRow = pCursor.NextRow
            Loop
            If pColl_Names.Count = 0 Then
                MsgBox("HEM_EVENT_TABLES lists no event class of this workspace.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            Collection_EditFeatureClasses = Nothing
            Dim pSelEvtTabs As New frmSelEventTabs(pColl_Names, "Select Event Featureclasses for Batch Synchronization:")
            pSelEvtTabs.ShowDialog(Me)
            pSelEvtTabs.Dispose()
            If Collection_EditFeatureClasses Is Nothing OrElse Collection_EditFeatureClasses.Count = 0 Then Exit Sub
            Dim pList_Names As New List(Of String)
            For Each sName As String In Collection_EditFeatureClasses
                pList_Names.Add(sName)
            Next

            If Not OpenNetwork(pWorkspace) Then Exit Sub
            SyncEventClasses(pWorkspace, pTable_Track, pList_Names, pDict_Types, pDict_Multi)

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Batch sync"
    ''' <summary>
    ''' The network classes and NHDReachCodeMaintenance (into m_pList_Maintenance, latest date of a reach first). False,
    ''' with a message, when the flowlines or the maintenance table are missing.
    ''' </summary>
    Private Function OpenNetwork(ByVal pWorkspace As IWorkspace) As Boolean
        m_pFeatureClass_Flowline = GetFCByName("NHDFlowline", pWorkspace)
        m_pFeatureClass_NHDPoint = GetFCByName("NHDPoint", pWorkspace)
        m_pFeatureClass_Waterbody = GetFCByName("NHDWaterbody", pWorkspace)
        m_pTable_Maintenance = GetTableByName2("NHDReachCodeMaintenance", pWorkspace, "", False)
        m_pTable_NhdFlow = GetTableByName2("NHDFlow", pWorkspace, "", False)
        If m_pFeatureClass_Flowline Is Nothing OrElse m_pTable_Maintenance Is Nothing Then
            MsgBox("The workspace needs NHDFlowline and NHDReachCodeMaintenance.", MsgBoxStyle.Information, m_sTitle)
            Return False
        End If
        m_pAppTable_Flowline = New ApplicationTable(CType(m_pFeatureClass_Flowline, ITable))
        If m_pFeatureClass_NHDPoint IsNot Nothing Then m_pAppTable_NHDPoint = New ApplicationTable(CType(m_pFeatureClass_NHDPoint, ITable))

        m_pList_Maintenance = New List(Of ReachcodeItem)
        Dim pCursor As ICursor = m_pTable_Maintenance.Search(Nothing, False)
        Dim pRow As IRow = pCursor.NextRow
        Dim iReach As Integer = pRow.Fields.FindField(ehem_FieldName.REACHCODE.ToString)
        Dim iDate As Integer = pRow.Fields.FindField(ehem_FieldName.REACHSMDATE.ToString)
        Dim iPermID As Integer = pRow.Fields.FindField(ehem_FieldName.PERMANENT_IDENTIFIER.ToString)
        Do Until pRow Is Nothing
            Dim oItem As New ReachcodeItem(pRow.OID)
            oItem.ReachCode = CStr(pRow.Value(iReach))
            If Not IsDBNull(pRow.Value(iDate)) Then oItem.ReachSMDate = CDate(pRow.Value(iDate))
            If iPermID > -1 AndAlso Not IsDBNull(pRow.Value(iPermID)) Then oItem.PermID = CStr(pRow.Value(iPermID))
            m_pList_Maintenance.Add(oItem)
            pRow = pCursor.NextRow
        Loop
        ' The date lookups take the first item of a reach, so the latest date must come first.
        m_pList_Maintenance = m_pList_Maintenance.OrderByDescending(Function(x) If(x.ReachSMDate, Date.MinValue)).ToList()
        Return True
    End Function

    Private Sub SyncEventClasses(ByVal pWorkspace As IWorkspace, ByVal pTable_Track As ITable, ByVal pList_Names As List(Of String), _
                                 ByVal pDict_Types As Dictionary(Of String, String), ByVal pDict_Multi As Dictionary(Of String, Boolean))
        ' The QC fields come first: a schema change cannot be part of the edit operation.
        For Each sName As String In pList_Names
            If Not AddSyncFields(GetFCByName(sName, pWorkspace)) Then Exit Sub
        Next

        ' The stale events of each class.
        Dim pDict_Stale As New Dictionary(Of String, List(Of IFeature))
        Dim iTotal As Integer = 0
        For Each sName As String In pList_Names
            pDict_Stale(sName) = FindStaleEvents(pWorkspace, GetFCByName(sName, pWorkspace), pDict_Multi(sName))
            iTotal += pDict_Stale(sName).Count
        Next

        Dim pWSEdit As IWorkspaceEdit = CType(pWorkspace, IWorkspaceEdit)
        Dim bStartedEditing As Boolean = False
        Dim bCanceled As Boolean = False
        Dim sReport As New System.Text.StringBuilder
        Dim bWasSyncQC As Boolean = SyncQCIsOn
        SyncQCIsOn = True
        ESRIProgressBar.ShowProgressBar(m_sTitle, String.Format("Synchronizing {0} event(s)...", iTotal), 0, Math.Max(iTotal, 1), True)
        Try
            If Not pWSEdit.IsBeingEdited Then
                pWSEdit.StartEditing(False)
                bStartedEditing = True
            End If
            pWSEdit.StartEditOperation()
            Dim dtNow As Date = Now
            For Each sName As String In pList_Names
                Dim pFeatureClass As IFeatureClass = GetFCByName(sName, pWorkspace)
                Dim pAppTable As New ApplicationTable(CType(pFeatureClass, ITable))
                Dim iMatched As Integer = 0
                Dim iFailed As Integer = 0
                For Each pFeature As IFeature In pDict_Stale(sName)
                    If Not ESRIProgressBar.Instance.Continue() Then
                        bCanceled = True
                        Exit For
                    End If
                    Dim pResult As SyncResult = SyncOneEvent(pFeature, pAppTable, pDict_Types(sName), pDict_Multi(sName))
                    If pResult.Success Then iMatched += 1 Else iFailed += 1
                    ESRIProgressBar.Instance.Increment(String.Format("{0}: {1} matched, {2} unable to match", sName, iMatched, iFailed))
                Next
                SetLastSyncDate(pTable_Track, sName, dtNow)
                sReport.AppendFormat("{0}: {1} stale event(s), {2} matched, {3} unable to match{4}", sName, pDict_Stale(sName).Count, iMatched, iFailed, vbCrLf)
                If bCanceled Then Exit For
            Next
            pWSEdit.StopEditOperation()
            If bStartedEditing Then pWSEdit.StopEditing(True)
        Catch ex As Exception
            If CType(pWSEdit, IWorkspaceEdit2).IsInEditOperation Then pWSEdit.AbortEditOperation()
            If bStartedEditing AndAlso pWSEdit.IsBeingEdited Then pWSEdit.StopEditing(False)
            Throw
        Finally
            ESRIProgressBar.HideProgressBar()
            SyncQCIsOn = bWasSyncQC
        End Try

        If bCanceled Then sReport.AppendLine("Canceled before the last event.")
        sReport.AppendLine("Review the results with Batch Synchronize QA/QC.")
        txtReport.Text = sReport.ToString
        If TypeOf m_pApp Is IMxApplication Then CType(CType(m_pApp.Document, IMxDocument).ActiveView, IActiveView).Refresh()
    End Sub

    ''' <summary>
    ''' Adds to the event class the sync QC fields it lacks (SYNCSTATUS and SYNCCLASS text, SYNCORIGID text of 40,
    ''' SYNCSUCC and SYNCAPPROVED small integers, the rest doubles). False, with a message, when one cannot be added.
    ''' </summary>
    Private Function AddSyncFields(ByVal pFeatureClass As IFeatureClass) As Boolean
        Dim pAppTable As New ApplicationTable(CType(pFeatureClass, ITable))
        Dim sMissing As New List(Of String)
        For Each pAppField As ApplicationField In pAppTable.BySync
            If Not pAppField.Base AndAlso pAppField.Index < 0 Then sMissing.Add(pAppField.Name)
        Next
        For Each sName As String In sMissing
            Try
                Dim eType As esriFieldType = esriFieldType.esriFieldTypeDouble
                Dim iLength As Integer = 0
                If sName = ehem_FieldName.SYNCSTATUS.ToString OrElse sName = ehem_FieldName.SYNCCLASS.ToString Then
                    eType = esriFieldType.esriFieldTypeString
                    iLength = 50
                ElseIf sName = ehem_FieldName.SYNCORIGID.ToString Then
                    eType = esriFieldType.esriFieldTypeString
                    iLength = 40
                ElseIf sName = ehem_FieldName.SYNCSUCC.ToString OrElse sName = ehem_FieldName.SYNCAPPROVED.ToString Then
                    eType = esriFieldType.esriFieldTypeSmallInteger
                End If
                pFeatureClass.AddField(MakeField(sName, eType, True, iLength))
            Catch ex As Exception
                logError(ex, "Sync Database: AddField " & sName)
                MsgBox(String.Format("The sync QC fields could not be added to {0}: {1}.{2}Add them (or stop editing and try again).", _
                                     CType(pFeatureClass, IDataset).BrowseName, String.Join(", ", sMissing), vbCrLf), MsgBoxStyle.Information, m_sTitle)
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' The events whose reach has a later maintenance date than the event's ReachSMDate (or that have none); for a
    ''' multi-route class, those with such a row in the "_M" table.
    ''' </summary>
    Private Function FindStaleEvents(ByVal pWorkspace As IWorkspace, ByVal pFeatureClass As IFeatureClass, ByVal bMulti As Boolean) As List(Of IFeature)
        Dim pList As New List(Of IFeature)
        Dim pSet_StaleIDs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If bMulti Then
            Dim pTable_M As ITable = GetTableByName2(CType(pFeatureClass, IDataset).Name & "_M", pWorkspace, "", False)
            If pTable_M Is Nothing Then Return pList
            Dim pCursor_M As ICursor = pTable_M.Search(Nothing, False)
            Dim pRow As IRow = pCursor_M.NextRow
            Do Until pRow Is Nothing
                If IsStale(pRow.Value(pRow.Fields.FindField("ReachCode")), pRow.Value(pRow.Fields.FindField("ReachSMDate"))) Then
                    pSet_StaleIDs.Add(CStr(pRow.Value(pRow.Fields.FindField("Permanent_Identifier"))))
                End If
                pRow = pCursor_M.NextRow
            Loop
        End If
        Dim pCursor As IFeatureCursor = pFeatureClass.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            If bMulti Then
                If pSet_StaleIDs.Contains(CStr(pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier")))) Then pList.Add(pFeature)
            ElseIf IsStale(pFeature.Value(pFeature.Fields.FindField("ReachCode")), pFeature.Value(pFeature.Fields.FindField("ReachSMDate"))) Then
                pList.Add(pFeature)
            End If
            pFeature = pCursor.NextFeature
        Loop
        Return pList
    End Function

    Private Function IsStale(ByVal vReach As Object, ByVal vDate As Object) As Boolean
        If IsDBNull(vReach) Then Return False
        Dim sReach As String = CStr(vReach)
        Dim oItem As ReachcodeItem = m_pList_Maintenance.Find(Function(x) String.Equals(x.ReachCode, sReach, StringComparison.OrdinalIgnoreCase))
        If oItem Is Nothing OrElse Not oItem.ReachSMDate.HasValue Then Return False
        If IsDBNull(vDate) OrElse vDate Is Nothing Then Return True
        Return CDate(vDate) < oItem.ReachSMDate.Value
    End Function

    ''' <summary>Places one event anew and writes its sync fields.</summary>
    Private Function SyncOneEvent(ByVal pFeature As IFeature, ByVal pAppTable As ApplicationTable, ByVal sType As String, ByVal bMulti As Boolean) As SyncResult
        Dim pResult As New SyncResult
        Dim sPermID As String = CStr(pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier")))
        Select Case pFeature.Shape.GeometryType
            Case esriGeometryType.esriGeometryPoint
                pResult = SyncPointEvent(pFeature, sType)
            Case esriGeometryType.esriGeometryPolyline
                pResult = SyncLineEvent(pFeature, bMulti)
            Case esriGeometryType.esriGeometryPolygon
                pResult = SyncAreaEvent(pFeature)
        End Select

        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCSTATUS, If(pResult.Success, STATUS_MATCHED, STATUS_UNMATCHED))
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCSUCC, If(pResult.Success, 1, 0))
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCAPPROVED, 0)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCSCORE1, pResult.Score1)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCSCORE2, pResult.Score2)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCDISTANCE, pResult.Distance)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCPERCCHANGE, pResult.PercChange)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCCAC, pResult.CAC)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCCLASS, pResult.SyncClass)
        SetValue(pFeature, pAppTable, ehem_FieldName.SYNCORIGID, sPermID)
        If pResult.Success Then SetValue(pFeature, pAppTable, ehem_FieldName.EVENTDATE, Now)
        pFeature.Store()
        Return pResult
    End Function

    ''' <summary>A point event on the nearest flowline (NHDPoint for POINTSONPOINTS) within the tolerance.</summary>
    Private Function SyncPointEvent(ByVal pFeature As IFeature, ByVal sType As String) As SyncResult
        Dim pResult As New SyncResult
        Dim sReach As String = CStr(pFeature.Value(pFeature.Fields.FindField("ReachCode")))
        Dim dMeasure As Double = 0
        If pFeature.Fields.FindField("Measure") > -1 AndAlso Not IsDBNull(pFeature.Value(pFeature.Fields.FindField("Measure"))) Then dMeasure = CDbl(pFeature.Value(pFeature.Fields.FindField("Measure")))
        Dim pSyncPoint As clsSyncPoint
        If sType = "POINTSONPOINTS" Then
            If m_pFeatureClass_NHDPoint Is Nothing Then Return pResult
            pSyncPoint = NewSyncPoint(CType(pFeature.ShapeCopy, IPoint), sReach, dMeasure, m_pFeatureClass_NHDPoint)
            If pSyncPoint.TargetArray.Count = 0 OrElse Not pSyncPoint.SyncPointToTargetNHDPoint(m_pAppTable_NHDPoint) Then Return pResult
        Else
            pSyncPoint = NewSyncPoint(CType(pFeature.ShapeCopy, IPoint), sReach, dMeasure, m_pFeatureClass_Flowline)
            If pSyncPoint.TargetArray.Count = 0 OrElse Not pSyncPoint.SyncPointToTarget(m_pAppTable_Flowline, m_pList_Maintenance) Then Return pResult
        End If

        pFeature.Shape = pSyncPoint.ClosestPoint
        pFeature.Value(pFeature.Fields.FindField("ReachCode")) = pSyncPoint.NewReach
        If pFeature.Fields.FindField("Measure") > -1 Then pFeature.Value(pFeature.Fields.FindField("Measure")) = pSyncPoint.NewMeasure
        SetReachDate(pFeature, pSyncPoint.NewReach)
        pResult.Success = True
        pResult.SyncClass = If(pSyncPoint.NewReach = sReach, "SAME REACH", "NEW REACH")
        pResult.Score1 = pSyncPoint.ClosestDistance
        pResult.Distance = pSyncPoint.ClosestDistance
        Return pResult
    End Function

    ''' <summary>
    ''' A line event between its two end points snapped to the flowlines: along one reach, or traced through NHDFlow
    ''' across reaches (a multi-route class then gets one "_M" row per reach).
    ''' </summary>
    Private Function SyncLineEvent(ByVal pFeature As IFeature, ByVal bMulti As Boolean) As SyncResult
        Dim pResult As New SyncResult
        Dim pPolyline As IPolyline = CType(pFeature.ShapeCopy, IPolyline)
        Dim sPermID As String = CStr(pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier")))
        Dim sFromReach As String, sToReach As String
        Dim dFromM As Double = -1, dToM As Double = -1
        If bMulti Then
            sFromReach = CStr(pFeature.Value(pFeature.Fields.FindField("FReachCode")))
            sToReach = CStr(pFeature.Value(pFeature.Fields.FindField("TReachCode")))
        Else
            sFromReach = CStr(pFeature.Value(pFeature.Fields.FindField("ReachCode")))
            sToReach = sFromReach
            dFromM = CDbl(pFeature.Value(pFeature.Fields.FindField("FMeasure")))
            dToM = CDbl(pFeature.Value(pFeature.Fields.FindField("TMeasure")))
        End If
        Dim pFromPoint As clsSyncPoint = NewSyncPoint(pPolyline.FromPoint, sFromReach, dFromM, m_pFeatureClass_Flowline)
        Dim pToPoint As clsSyncPoint = NewSyncPoint(pPolyline.ToPoint, sToReach, dToM, m_pFeatureClass_Flowline)
        If pFromPoint.TargetArray.Count = 0 OrElse pToPoint.TargetArray.Count = 0 Then Return pResult
        If Not pFromPoint.SyncPointToTarget(m_pAppTable_Flowline, m_pList_Maintenance) Then Return pResult
        If Not pToPoint.SyncPointToTarget(m_pAppTable_Flowline, m_pList_Maintenance) Then Return pResult
        pResult.Score1 = pFromPoint.ClosestDistance
        pResult.Score2 = pToPoint.ClosestDistance
        ' Across reaches only a trace through NHDFlow can join the two points.
        If pFromPoint.NewReach <> pToPoint.NewReach AndAlso m_pTable_NhdFlow Is Nothing Then Return pResult

        Dim pSyncPolyline As New clsSyncPolyline
        pSyncPolyline.FromSyncPoint = pFromPoint
        pSyncPolyline.ToSyncPoint = pToPoint
        pSyncPolyline.OrigEvtPolyline = pPolyline
        pSyncPolyline.OrigID = sPermID
        pSyncPolyline.FlowlineFC = m_pFeatureClass_Flowline
        pSyncPolyline.NewSyncPolylineColl = New Collection
        pSyncPolyline.GetNewPolyline()

        ' The pieces of the new line, one per reach.
        Dim pPieces As New List(Of clsSyncPolyline)
        If Not pSyncPolyline.CrossesMultipleRchs Then
            If pSyncPolyline.NewPolyline Is Nothing Then Return pResult
            ' On one reach FMeasure is kept at or below TMeasure, as the interactive update stores it.
            pSyncPolyline.FromM = Math.Min(pFromPoint.NewMeasure, pToPoint.NewMeasure)
            pSyncPolyline.ToM = Math.Max(pFromPoint.NewMeasure, pToPoint.NewMeasure)
            pPieces.Add(pSyncPolyline)
        Else
            For Each pPiece As clsSyncPolyline In pSyncPolyline.NewSyncPolylineColl
                If pPiece.NewPolyline IsNot Nothing Then pPieces.Add(pPiece)
            Next
            If pPieces.Count = 0 Then Return pResult
        End If
        pResult.Distance = pSyncPolyline.MaxDistance
        pResult.PercChange = pSyncPolyline.PercentLengthChange
        If pPieces.Count > 1 AndAlso Not bMulti Then
            ' A single-route event holds one reach: it keeps its shape for the review.
            pResult.SyncClass = "MULTIPLE REACHES"
            Return pResult
        End If

        Dim pNewShape As IPolyline = pPieces(0).NewPolyline
        For i As Integer = 1 To pPieces.Count - 1
            pNewShape = CType(CType(pNewShape, ITopologicalOperator).Union(pPieces(i).NewPolyline), IPolyline)
        Next
        pFeature.Shape = pNewShape
        If bMulti Then
            pFeature.Value(pFeature.Fields.FindField("FReachCode")) = pFromPoint.NewReach
            pFeature.Value(pFeature.Fields.FindField("TReachCode")) = pToPoint.NewReach
            WriteMultiRouteRows(CType(pFeature.Class, IFeatureClass), sPermID, pPieces)
        Else
            pFeature.Value(pFeature.Fields.FindField("ReachCode")) = pFromPoint.NewReach
            pFeature.Value(pFeature.Fields.FindField("FMeasure")) = Math.Min(pFromPoint.NewMeasure, pToPoint.NewMeasure)
            pFeature.Value(pFeature.Fields.FindField("TMeasure")) = Math.Max(pFromPoint.NewMeasure, pToPoint.NewMeasure)
            SetReachDate(pFeature, pFromPoint.NewReach)
        End If
        pResult.Success = True
        If pPieces.Count > 1 Then
            pResult.SyncClass = "MULTIPLE REACHES"
        Else
            pResult.SyncClass = If(pFromPoint.NewReach = sFromReach, "SAME REACH", "NEW REACH")
        End If
        Return pResult
    End Function

    ''' <summary>An area event becomes its overlap with the waterbody it overlaps most.</summary>
    Private Function SyncAreaEvent(ByVal pFeature As IFeature) As SyncResult
        Dim pResult As New SyncResult
        If m_pFeatureClass_Waterbody Is Nothing Then Return pResult
        Dim sReach As String = CStr(pFeature.Value(pFeature.Fields.FindField("ReachCode")))
        Dim pSyncPolygon As New clsSyncPolygon
        pSyncPolygon.InPolygon = CType(pFeature.ShapeCopy, IPolygon)
        pSyncPolygon.WaterbodyFC = m_pFeatureClass_Waterbody
        pSyncPolygon.TargetArray = FeaturesNear(m_pFeatureClass_Waterbody, pFeature.ShapeCopy, 0)
        If pSyncPolygon.TargetArray.Count = 0 OrElse Not pSyncPolygon.SyncPolygon() Then Return pResult

        pFeature.Shape = pSyncPolygon.NewPolygon
        pFeature.Value(pFeature.Fields.FindField("ReachCode")) = pSyncPolygon.NewReach
        SetReachDate(pFeature, pSyncPolygon.NewReach)
        pResult.Success = True
        pResult.SyncClass = If(pSyncPolygon.NewReach = sReach, "SAME REACH", "NEW REACH")
        pResult.PercChange = pSyncPolygon.PercentAreaChange
        pResult.CAC = pSyncPolygon.CAC
        Return pResult
    End Function
#End Region

#Region "Helpers"
    ''' <summary>ArcCatalog: the selected database. ArcMap: the workspace or layer selected in the table of contents, else the edit workspace.</summary>
    Private Function FindWorkspace() As IWorkspace
        If TypeOf m_pApp Is IGxApplication Then
            Dim pGxObject As IGxObject = CType(m_pApp, IGxApplication).SelectedObject
            If TypeOf pGxObject Is IGxDatabase Then Return CType(pGxObject, IGxDatabase).Workspace
        ElseIf TypeOf m_pApp Is IMxApplication Then
            Dim pMxDoc As IMxDocument = CType(m_pApp.Document, IMxDocument)
            If TypeOf pMxDoc.SelectedItem Is IWorkspace Then Return CType(pMxDoc.SelectedItem, IWorkspace)
            If TypeOf pMxDoc.SelectedItem Is IFeatureLayer Then
                Dim pFeatureLayer As IFeatureLayer = CType(pMxDoc.SelectedItem, IFeatureLayer)
                If pFeatureLayer.Valid Then Return CType(pFeatureLayer.FeatureClass, IDataset).Workspace
            End If
            Dim pUID As New UID
            pUID.Value = EDITOR_CLSID
            Dim pEditor As IEditor = CType(m_pApp.FindExtensionByCLSID(pUID), IEditor)
            If pEditor IsNot Nothing AndAlso pEditor.EditState = esriEditState.esriStateEditing Then Return pEditor.EditWorkspace
        End If
        Return Nothing
    End Function

    ''' <summary>A sync point at pPoint with the features of pFeatureClass within the tolerance as targets.</summary>
    Private Function NewSyncPoint(ByVal pPoint As IPoint, ByVal sReach As String, ByVal dMeasure As Double, ByVal pFeatureClass As IFeatureClass) As clsSyncPoint
        Dim pSyncPoint As New clsSyncPoint
        pSyncPoint.InPoint = pPoint
        pSyncPoint.SearchTol = m_dTolerance
        pSyncPoint.OrigReach = sReach
        pSyncPoint.OrigMeasure = dMeasure
        pSyncPoint.ReachSMDateTab = m_pTable_Maintenance
        pSyncPoint.TargetArray = FeaturesNear(pFeatureClass, pPoint, m_dTolerance)
        Return pSyncPoint
    End Function

    ''' <summary>The features of pFeatureClass that intersect pGeometry's envelope grown by dTolerance (the geometry itself when 0).</summary>
    Private Shared Function FeaturesNear(ByVal pFeatureClass As IFeatureClass, ByVal pGeometry As IGeometry, ByVal dTolerance As Double) As IArray
        Dim pSpatialFilter As ISpatialFilter = New SpatialFilter
        If dTolerance > 0 Then
            Dim pEnvelope As IEnvelope = pGeometry.Envelope
            pEnvelope.Expand(dTolerance, dTolerance, False)
            pSpatialFilter.Geometry = pEnvelope
        Else
            pSpatialFilter.Geometry = pGeometry
        End If
        pSpatialFilter.GeometryField = pFeatureClass.ShapeFieldName
        pSpatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
        Dim pArray As IArray = New ESRI.ArcGIS.esriSystem.Array
        Dim pCursor As IFeatureCursor = pFeatureClass.Search(pSpatialFilter, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            pArray.Add(pFeature)
            pFeature = pCursor.NextFeature
        Loop
        Return pArray
    End Function

    ''' <summary>ReachSMDate of the event: the reach's latest maintenance date, or null without one.</summary>
    Private Sub SetReachDate(ByVal pRow As IRow, ByVal sReach As String)
        Dim iField As Integer = pRow.Fields.FindField("ReachSMDate")
        If iField < 0 Then Exit Sub
        Dim oItem As ReachcodeItem = m_pList_Maintenance.Find(Function(x) String.Equals(x.ReachCode, sReach, StringComparison.OrdinalIgnoreCase))
        If oItem Is Nothing OrElse Not oItem.ReachSMDate.HasValue Then
            pRow.Value(iField) = DBNull.Value
        Else
            pRow.Value(iField) = oItem.ReachSMDate.Value
        End If
    End Sub

    ''' <summary>Replaces the "_M" rows of a multi-route event by one row per piece.</summary>
    Private Sub WriteMultiRouteRows(ByVal pFeatureClass As IFeatureClass, ByVal sPermID As String, ByVal pPieces As List(Of clsSyncPolyline))
        Dim pDataset As IDataset = CType(pFeatureClass, IDataset)
        Dim pTable_M As ITable = GetTableByName2(pDataset.Name & "_M", pDataset.Workspace, "", False)
        If pTable_M Is Nothing Then Exit Sub
        Dim pQF As IQueryFilter = New QueryFilter
        pQF.WhereClause = "Permanent_Identifier = '" & Replace(sPermID, "'", "''") & "'"
        pTable_M.DeleteSearchedRows(pQF)
        For Each pPiece As clsSyncPolyline In pPieces
            Dim pRow As IRow = pTable_M.CreateRow
            pRow.Value(pRow.Fields.FindField("ReachCode")) = pPiece.NewReach
            pRow.Value(pRow.Fields.FindField("FMeasure")) = pPiece.FromM
            pRow.Value(pRow.Fields.FindField("TMeasure")) = pPiece.ToM
            pRow.Value(pRow.Fields.FindField("Permanent_Identifier")) = sPermID
            SetReachDate(pRow, pPiece.NewReach)
            pRow.Store()
        Next
    End Sub

    Private Shared Sub SetLastSyncDate(ByVal pTable_Track As ITable, ByVal sName As String, ByVal dtSync As Date)
        Dim pQF As IQueryFilter = New QueryFilter
        pQF.WhereClause = ehem_FieldName.EVENT_NAME.ToString & " = '" & Replace(sName, "'", "''") & "'"
        Dim pCursor As ICursor = pTable_Track.Search(pQF, False)
        Dim pRow As IRow = pCursor.NextRow
        Do Until pRow Is Nothing
            pRow.Value(pRow.Fields.FindField(ehem_FieldName.LAST_SYNC_DATE.ToString)) = dtSync
            pRow.Store()
            pRow = pCursor.NextRow
        Loop
    End Sub

    Private Shared Sub SetValue(ByVal pFeature As IFeature, ByVal pAppTable As ApplicationTable, ByVal eField As ehem_FieldName, ByVal vValue As Object)
        Dim iIndex As Integer = pAppTable.FieldIndex(eField)
        If iIndex > -1 Then pFeature.Value(iIndex) = vValue
    End Sub
#End Region

End Class
