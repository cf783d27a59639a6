Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' The event engine: creates, modifies, measures, splits, merges, copies and deletes events at the
''' clicked location or for the chosen candidates. A click becomes a flag on the nearest flowline
''' (MakeFlag); a line runs along the network between a start flag (a plain click, kept in
''' StartLineFlag) and an end flag (a Shift+click, EndLineFlag), found by the Utility Network
''' Analyst's "Find Path" (SolveNHDTrace). Each member reports its errors and returns; the callers
''' read the outcome from the shared state (Candidate_EventSelect.SuccessfulEdit,
''' SyncEvent.SuccessfulPreview, PreviewPolyline, NewHEMFeat, NewHemFeatArray).
''' </summary>
Public Class PointEvents

    ' Class ID of the editor extension, as the rest of the project looks it up.
    Private Const EDITOR_CLSID As String = "{F8842F20-BB23-11D0-802B-0000F8037368}"

#Region "Create"
    ''' <summary>
    ''' Creates an event in the target class at the clicked location. iType: 0 a point event; 1 the
    ''' start of a line (flag only); 2 the end of a line, which traces the path from the start and
    ''' writes the line event (plus its _M rows in a multi-route class); 3 and 4 one event per reach
    ''' upstream or downstream of the click. dMeasure -1 snaps to the click; otherwise it is the
    ''' measure on the reach found there.
    ''' </summary>
    Public Sub CreateEvent(ByVal x As Double, ByVal y As Double, ByVal sTarget As String, ByVal pApp As IApplication, ByVal iType As Integer, ByVal dMeasure As Double)
        Try
            GetHEMApp = pApp
            Dim pFeatureClass_Event As IFeatureClass = GetTargetClass(sTarget, pApp, If(iType = 0, esriGeometryType.esriGeometryPoint, esriGeometryType.esriGeometryPolyline))
            If pFeatureClass_Event Is Nothing Then Exit Sub
            Dim pAppTable_Event As New ApplicationTable(pFeatureClass_Event)

            Select Case iType
                Case 0
                    Dim pFlag As clsEMFlag = PlaceFlag(pApp, x, y, 0, dMeasure)
                    If pFlag Is Nothing Then Exit Sub
                    ShowFlags(pApp, pFlag)
                    CreateHEMEvent(pFlag.Geometry, pFeatureClass_Event, "POINT", pFlag, Nothing, pAppTable_Event)

                Case 1
                    StartPath(pApp, x, y, dMeasure)

                Case 2
                    Dim pPath As IPolyline = TracePath(pApp, x, y, dMeasure)
                    If pPath Is Nothing Then Exit Sub
                    Dim sPermID As String = CreateHEMEvent(pPath, pFeatureClass_Event, "LINE", StartLineFlag, EndLineFlag, pAppTable_Event)
                    If Not String.IsNullOrEmpty(sPermID) AndAlso IsMultiEvent(pFeatureClass_Event) Then UpdateMultiRouteEvtTab(pFeatureClass_Event, sPermID)

                Case 3, 4
                    If Not StartPath(pApp, x, y, dMeasure) Then Exit Sub
                    ' SolveNHDTrace 2 traces upstream, 3 downstream.
                    If SolveNHDTrace(iType - 1) Is Nothing Then Exit Sub
                    CreateMultipleEvents(GetFinalReachColl, pFeatureClass_Event, StartLineFlag)
            End Select

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Makes a line event of the whole reach at the click: the reach's flowlines become the route
    ''' layer's selection and Import Selected Flowlines writes the event without its report. On the
    ''' Update Line Event task it rewrites the selected event instead and sets its SuccessfulEdit.
    ''' </summary>
    Public Sub CreateWholeReachLineEvent(ByVal x As Double, ByVal y As Double, ByVal sTarget As String, ByVal pApp As IApplication)
        Try
            GetHEMApp = pApp
            ' The reach is picked by the same candidate rules as a flag.
            Dim pFlag As clsEMFlag = PlaceFlag(pApp, x, y, 1)
            If pFlag Is Nothing Then Exit Sub
            Dim pFeatureSelection As IFeatureSelection = GetLayerFromTOC("ROUTE", "", pApp)
            If pFeatureSelection Is Nothing Then
                MsgBox("No NHDFlowline layer found in map document.", MsgBoxStyle.Information, "HEM: Create Line Event")
                Exit Sub
            End If
            Dim pQueryFilter As IQueryFilter = New QueryFilter
            pQueryFilter.WhereClause = String.Format("{0} = '{1}'", ehem_FieldName.REACHCODE.ToString, pFlag.Route.Replace("'", "''"))
            pFeatureSelection.SelectFeatures(pQueryFilter, esriSelectionResultEnum.esriSelectionResultNew, False)

            Dim bUpdate As Boolean = EditTask IsNot Nothing AndAlso EditTask.cboEditTask.SelectedItem = "Update Line Event" AndAlso Candidate_EventSelect IsNot Nothing
            If bUpdate Then Candidate_EventSelect.SuccessfulEdit = False
            SuppressOutputReports = True
            UpdateWholeReachFeature = bUpdate
            Try
                Dim pImport As New clsCmdImportSelFlowlines
                pImport.OnCreate(pApp)
                pImport.OnClick()
            Finally
                SuppressOutputReports = False
                UpdateWholeReachFeature = False
            End Try
            If bUpdate AndAlso Candidate_EventSelect.SuccessfulEdit Then SelEventComplete = False

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an area event in the target class from the waterbody in mdlShared.Candidate: its
    ''' shape and ReachCode. A blank ReachCode is refused unless the options allow it.
    ''' </summary>
    Public Sub CreateEntireAreaEvent(ByVal pApp As IApplication, ByVal sTarget As String)
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            GetHEMApp = pApp
            If Candidate Is Nothing OrElse Candidate.Feature Is Nothing Then Exit Sub
            Dim pFeatureClass_Event As IFeatureClass = GetTargetClass(sTarget, pApp, esriGeometryType.esriGeometryPolygon)
            If pFeatureClass_Event Is Nothing Then Exit Sub
            Dim sReachCode As String = Trim(Candidate.Route)
            If Not AllowNullBlankReach AndAlso sReachCode = "" Then
                MsgBox("Null or Blank values for Reachcode are not permitted." & vbCr & _
                       "Use 'Edit Tools>Options' to adjust Area Event validation rules.", MsgBoxStyle.Information, "HEM: Area Events")
                Exit Sub
            End If
            If CalcSrcFeatID AndAlso pFeatureClass_Event.Fields.FindField("Source_FeatureID") > -1 Then
                Dim frm As New frmSrcFeatID
                frm.ShowDialog(New Win32Window(pApp.hWnd))
                frm.Dispose()
            End If

            Dim pShape As IGeometry = Candidate.Feature.ShapeCopy
            MakeAware(pShape)
            Simplify(pShape)
            bOperation = StartOperation(pApp, pEditor)
            Dim pFeature As IFeature = pFeatureClass_Event.CreateFeature
            pFeature.Shape = pShape
            SetFieldValue(pFeature, "ReachCode", sReachCode)
            Dim sPermID As String = CalcAttributes(pFeature, sReachCode, "", Nothing)
            pFeature.Store()
            If bOperation Then pEditor.StopOperation("Create Area Event - Entire Waterbody")
            bOperation = False

            pApp.StatusBar.Message(0) = String.Format("Created area event {0} for Reachcode {1}", sPermID, sReachCode)
            SelectNewFeature(PermIDClause({sPermID}), pFeatureClass_Event)

        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Modify"
    ''' <summary>
    ''' Moves the event in Candidate_EventSelect to the click. iType: 0 a point event; 1 the new
    ''' start of a line event (flag only; SuccessfulEdit tells whether a flowline was found); 2 its
    ''' new end, which traces the path from the start and rewrites the event through UpdateHEMEvent
    ''' (and its _M rows). SuccessfulEdit is True when the event was rewritten.
    ''' </summary>
    Public Sub ModifyEvent(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer)
        Try
            GetHEMApp = pApp
            If Candidate_EventSelect Is Nothing OrElse Candidate_EventSelect.Feature Is Nothing Then
                MsgBox("No event selected to update.", MsgBoxStyle.Information, "HEM: Update Event")
                Exit Sub
            End If
            Candidate_EventSelect.SuccessfulEdit = False
            Dim pFeature As IFeature = Candidate_EventSelect.Feature
            Dim pFeatureClass_Event As IFeatureClass = pFeature.Class
            Dim sPermID As String = Nothing

            Select Case iType
                Case 0
                    Dim pFlag As clsEMFlag = PlaceFlag(pApp, x, y, 0)
                    If pFlag Is Nothing Then Exit Sub
                    ShowFlags(pApp, pFlag)
                    sPermID = UpdateHEMEvent(pFeature, pFlag.Geometry, "POINT", pFlag)
                Case 1
                    Candidate_EventSelect.SuccessfulEdit = StartPath(pApp, x, y)
                    Exit Sub
                Case 2
                    Dim pPath As IPolyline = TracePath(pApp, x, y)
                    If pPath Is Nothing Then Exit Sub
                    ' A single-route class gets new rows per reach and loses the original feature.
                    sPermID = UpdateHEMEvent(pFeature, pPath, "LINE", StartLineFlag, EndLineFlag)
                    If Not String.IsNullOrEmpty(sPermID) AndAlso IsMultiEvent(pFeatureClass_Event) Then UpdateMultiRouteEvtTab(pFeatureClass_Event, sPermID)
            End Select

            If Not String.IsNullOrEmpty(sPermID) Then
                Candidate_EventSelect.SuccessfulEdit = True
                ' The next update starts from a new selection.
                SelEventComplete = False
                'Check to see if HEM sync tool is currently running.  If so, refresh grid
                If Not Dialog_SyncEvents Is Nothing Then Dialog_SyncEvents.RefreshGridRow()
            End If

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Traces the path a line event would take without writing it, for the synchronize dialog:
    ''' iType 1 sets the start flag, 2 the end flag and traces. Sets pSyncEvent.SuccessfulPreview and
    ''' leaves StartLineFlag, EndLineFlag and PreviewPolyline for UpdateHEMEvent on Accept.
    ''' </summary>
    Public Sub PreviewEvent(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer, ByVal pSyncEvent As SyncEvent)
        Try
            GetHEMApp = pApp
            pSyncEvent.SuccessfulPreview = False
            If iType = 1 Then
                PreviewPolyline = Nothing
                pSyncEvent.SuccessfulPreview = StartPath(pApp, x, y)
            Else
                PreviewPolyline = TracePath(pApp, x, y)
                pSyncEvent.SuccessfulPreview = PreviewPolyline IsNot Nothing
            End If
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the single-route line event in Candidate_EventSelect at the click into two events
    ''' (each with a new Permanent_Identifier, the other attributes kept) and deletes it. The click
    ''' must fall on the event's reach strictly between its measures.
    ''' </summary>
    Public Sub SplitEvent(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer)
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            GetHEMApp = pApp
            If Candidate_EventSelect Is Nothing OrElse Candidate_EventSelect.Feature Is Nothing Then
                MsgBox("No event selected to split.", MsgBoxStyle.Information, "HEM: Split Event")
                Exit Sub
            End If
            Dim pFeature As IFeature = Candidate_EventSelect.Feature
            Dim pFeatureClass As IFeatureClass = pFeature.Class
            If IsMultiEvent(pFeatureClass) Then
                MsgBox("Only single-route line events can be split.", MsgBoxStyle.Information, "HEM: Split Event")
                Exit Sub
            End If
            Dim pFlag As clsEMFlag = PlaceFlag(pApp, x, y, 2)
            If pFlag Is Nothing Then Exit Sub
            ShowFlags(pApp, pFlag)

            Dim sReachCode As String = FieldValue(pFeature, "ReachCode") & ""
            Dim dFrom As Double = CDbl(FieldValue(pFeature, "FMeasure"))
            Dim dTo As Double = CDbl(FieldValue(pFeature, "TMeasure"))
            If dFrom > dTo Then
                Dim dHold As Double = dFrom : dFrom = dTo : dTo = dHold
            End If
            Dim dMeasure As Double = pFlag.GetPointMeas
            If pFlag.Route <> sReachCode OrElse dMeasure <= dFrom OrElse dMeasure >= dTo Then
                MsgBox("The split point must lie on the selected event, between its ends.", MsgBoxStyle.Information, "HEM: Split Event")
                Exit Sub
            End If

            Dim pFeatureClass_Route As IFeatureClass = GetFCFromTOC("ROUTE", "", pApp, False)
            Dim sMsg As String = String.Format("Feature Split  {0}: {1}{2}{2}Split Results:{2}", pFeatureClass.OIDFieldName, pFeature.OID, vbCr)
            Dim sPermIDs As New List(Of String)
            bOperation = StartOperation(pApp, pEditor)
            For i As Integer = 1 To 2
                Dim dF As Double = If(i = 1, dFrom, dMeasure)
                Dim dT As Double = If(i = 1, dMeasure, dTo)
                ' Each piece is the reach between its measures, so shape and measures agree.
                Dim pPiece As IGeometry = GetRouteGeom(pFeatureClass_Route, sReachCode, ehem_FieldName.REACHCODE.ToString, dF, dT)
                If pPiece Is Nothing Then Throw New ApplicationException(String.Format("Reachcode {0} could not be located from measure {1} to {2}.", sReachCode, dF, dT))
                MakeAware(pPiece)
                Simplify(pPiece)
                Dim pNew As IFeature = pFeatureClass.CreateFeature
                pNew.Shape = pPiece
                SetFieldValue(pNew, "ReachCode", sReachCode)
                SetFieldValue(pNew, "FMeasure", dF)
                SetFieldValue(pNew, "TMeasure", dT)
                ' The new identifier is set first: a split keeps the one the new feature has.
                Dim sPermID As String = CalcAttributes(pNew, sReachCode, "", Nothing)
                UpdateAttributes(pNew, pFeature, "SPLIT")
                pNew.Store()
                sPermIDs.Add(sPermID)
                OutLineCurrFeat(pPiece, "SPLIT", i)
                sMsg &= String.Format("   {0}. Reachcode: {1}  Measures: {2} - {3}  PermID: {4}{5}", i, sReachCode, dF, dT, sPermID, vbCrLf)
            Next
            DeleteEvent(pApp, pFeature)
            If bOperation Then pEditor.StopOperation("Split Line Event")
            bOperation = False

            ' Cleared so a second click cannot split the deleted event again.
            Candidate_EventSelect = Nothing
            SelEventComplete = False
            SelectNewFeature(PermIDClause(sPermIDs), pFeatureClass)
            MsgBox(sMsg, MsgBoxStyle.Information, "HEM: Split Event")

        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Merges two touching line or area events of one class into a new event; the user picks in
    ''' frmSelAtts whose attributes (and Permanent_Identifier) it keeps. A single-route line or an
    ''' area needs both on one reach; a single-route line spans both measure ranges, a multi-route
    ''' line runs from the from end of the upstream piece to the to end of the other and gathers
    ''' both sets of _M rows. Called by frmCandidates for EVENT_MERGE.
    ''' </summary>
    Friend Sub MergeEvents(ByVal pApp As IApplication, ByVal pFeature1 As IFeature, ByVal pFeature2 As IFeature)
        Const TITLE As String = "HEM: Merge Events"
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            GetHEMApp = pApp
            Dim pFeatureClass As IFeatureClass = pFeature1.Class
            Dim pShape1 As IGeometry = pFeature1.ShapeCopy
            Dim pShape2 As IGeometry = pFeature2.ShapeCopy
            Dim bLine As Boolean = pShape1.GeometryType = esriGeometryType.esriGeometryPolyline
            Dim bMulti As Boolean = bLine AndAlso IsMultiEvent(pFeatureClass)

            If CType(pFeatureClass, IDataset).Name <> CType(pFeature2.Class, IDataset).Name OrElse pShape1.GeometryType = esriGeometryType.esriGeometryPoint Then
                MsgBox("Only two line or two area events of the same event class can be merged.", MsgBoxStyle.Information, TITLE)
                Exit Sub
            End If
            If CType(pShape1, IRelationalOperator).Disjoint(pShape2) Then
                MsgBox("The two events do not touch. Only adjacent events can be merged.", MsgBoxStyle.Information, TITLE)
                Exit Sub
            End If
            If Not bMulti AndAlso (FieldValue(pFeature1, "ReachCode") & "") <> (FieldValue(pFeature2, "ReachCode") & "") Then
                MsgBox("The two events lie on different reaches and cannot be merged.", MsgBoxStyle.Information, TITLE)
                Exit Sub
            End If

            Dim frm As New frmSelAtts With {.Feature1 = pFeature1, .Feature2 = pFeature2}
            frm.ShowDialog(New Win32Window(pApp.hWnd))
            frm.Dispose()
            If Not frm.m_bOK Then Exit Sub
            Dim pKeep As IFeature = frm.SelectedFeat
            Dim pOther As IFeature = If(pKeep Is pFeature1, pFeature2, pFeature1)

            bOperation = StartOperation(pApp, pEditor)
            Dim pShape As IGeometry = CType(pShape1, ITopologicalOperator).Union(pShape2)
            MakeAware(pShape)
            Simplify(pShape)
            Dim pNew As IFeature = pFeatureClass.CreateFeature
            pNew.Shape = pShape
            If bMulti Then
                ' The piece whose to end meets the other's from end comes first.
                Dim pFirst As IFeature = pFeature1, pLast As IFeature = pFeature2
                Dim pLine1 As IPolyline = pShape1, pLine2 As IPolyline = pShape2
                If CType(pLine2.ToPoint, IProximityOperator).ReturnDistance(pLine1.FromPoint) < CType(pLine1.ToPoint, IProximityOperator).ReturnDistance(pLine2.FromPoint) Then
                    pFirst = pFeature2 : pLast = pFeature1
                End If
                SetFieldValue(pNew, "FReachCode", FieldValue(pFirst, "FReachCode"))
                SetFieldValue(pNew, "FMeasure", FieldValue(pFirst, "FMeasure"))
                SetFieldValue(pNew, "TReachCode", FieldValue(pLast, "TReachCode"))
                SetFieldValue(pNew, "TMeasure", FieldValue(pLast, "TMeasure"))
            ElseIf bLine Then
                SetFieldValue(pNew, "ReachCode", FieldValue(pKeep, "ReachCode"))
                SetFieldValue(pNew, "FMeasure", Math.Min(CDbl(FieldValue(pFeature1, "FMeasure")), CDbl(FieldValue(pFeature2, "FMeasure"))))
                SetFieldValue(pNew, "TMeasure", Math.Max(CDbl(FieldValue(pFeature1, "TMeasure")), CDbl(FieldValue(pFeature2, "TMeasure"))))
            End If
            ' MERGE keeps the chosen event's identifier and attributes.
            Dim sPermID As String = UpdateAttributes(pNew, pKeep, "MERGE")
            pNew.Store()

            If bMulti Then
                ' The other event's _M rows now belong to the merged event.
                Dim pMTab As ITable = GetMTabForEvtFC(pFeatureClass)
                If pMTab IsNot Nothing Then
                    For Each pRow As IRow In GetRows(pMTab, PermIDClause({FieldValue(pOther, "Permanent_Identifier") & ""}))
                        SetFieldValue(pRow, "Permanent_Identifier", sPermID)
                        pRow.Store()
                    Next
                End If
            End If
            ' Not DeleteEvent: the _M rows stay with the merged event.
            pFeature1.Delete()
            pFeature2.Delete()
            If bOperation Then pEditor.StopOperation("Merge Events")
            bOperation = False

            Candidate_EventSelect = Nothing
            SelEventComplete = False
            OutLineCurrFeat(pShape, "MERGE")
            SelectNewFeature(PermIDClause({sPermID}), pFeatureClass)
            pApp.StatusBar.Message(0) = "Merged events into " & sPermID

        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Measure"
    ''' <summary>
    ''' Measures the distance along the network between two clicks: iType 1 sets the start, 2 the
    ''' end, traces the path and shows its length in frmMeasureResults. The length is in the map's
    ''' unit (feet, else meters); in decimal degrees it comes from the flowlines' LengthKM.
    ''' </summary>
    Public Sub MeasureEvent(ByVal x As Double, ByVal y As Double, ByVal sTarget As String, ByVal pApp As IApplication, ByVal iType As Integer)
        Try
            GetHEMApp = pApp
            If iType = 1 Then
                StartPath(pApp, x, y)
                Exit Sub
            End If
            If TracePath(pApp, x, y) Is Nothing Then Exit Sub

            Dim pMap As IMap = CType(pApp.Document, IMxDocument).FocusMap
            Dim bKm As Boolean = pMap.MapUnits = esriUnits.esriDecimalDegrees
            Dim dLength As Double = 0
            For Each pLink As clsLink In PathLinks()
                dLength += LinkLength(pLink, bKm)
            Next
            Dim sUOM As String = "METER"
            If bKm Then
                dLength *= 1000
            ElseIf pMap.MapUnits = esriUnits.esriFeet Then
                sUOM = "FOOT"
            End If
            pApp.StatusBar.Message(0) = String.Format("Measured length: {0} {1}", Math.Round(dLength, 5), sUOM)
            Dim frm As New frmMeasureResults(sUOM, dLength)
            frm.ShowDialog(New Win32Window(pApp.hWnd))
            frm.Dispose()

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the point dDistance along the network from a start click: iType 1 sets the start; 2
    ''' traces the path from it toward the Shift+click and marks the point reached with a "GOX"
    ''' element, reporting its ReachCode and measure. The distance is in map units (meters when the
    ''' map is in decimal degrees); a path shorter than it marks its end.
    ''' </summary>
    Public Sub GoXDistance(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer, ByVal dDistance As Double)
        Try
            GetHEMApp = pApp
            If iType = 1 Then
                StartPath(pApp, x, y)
                Exit Sub
            End If
            If TracePath(pApp, x, y) Is Nothing Then Exit Sub

            Dim pMxDoc As IMxDocument = pApp.Document
            Dim bKm As Boolean = pMxDoc.FocusMap.MapUnits = esriUnits.esriDecimalDegrees
            Dim dLeft As Double = If(bKm, dDistance / 1000, dDistance)
            Dim dLength As Double = 0
            Dim bForward As Boolean = True
            Dim pLink As clsLink = Nothing
            Dim pLinks As List(Of clsLink) = PathLinks()
            Dim pAt As IProximityOperator = StartLineFlag.Geometry
            ' The links are walked in path order: each next one has an end where the last one ended.
            Do While pLinks.Count > 0
                Dim dNearest As Double = Double.MaxValue
                For Each pNext As clsLink In pLinks
                    Dim dFrom As Double = pAt.ReturnDistance(pNext.Polyline.FromPoint)
                    Dim dTo As Double = pAt.ReturnDistance(pNext.Polyline.ToPoint)
                    If Math.Min(dFrom, dTo) < dNearest Then
                        dNearest = Math.Min(dFrom, dTo)
                        pLink = pNext
                        bForward = dFrom <= dTo
                    End If
                Next
                pLinks.Remove(pLink)
                dLength = LinkLength(pLink, bKm)
                If dLeft <= dLength OrElse pLinks.Count = 0 Then Exit Do
                dLeft -= dLength
                pAt = If(bForward, pLink.Polyline.ToPoint, pLink.Polyline.FromPoint)
            Loop
            If pLink Is Nothing Then Exit Sub

            Dim bShort As Boolean = dLeft > dLength
            Dim dRatio As Double = If(dLength > 0, Math.Min(dLeft / dLength, 1), 0)
            If Not bForward Then dRatio = 1 - dRatio
            Dim pPoint As IPoint = New Point
            pLink.Polyline.QueryPoint(esriSegmentExtension.esriNoExtension, dRatio, True, pPoint)
            ' CalcNHD orients every link from its low to its high measure.
            Dim dMeasure As Double = Math.Round(pLink.FMeasure + dRatio * (pLink.TMeasure - pLink.FMeasure), 5)

            Dim pElement As IElement = New MarkerElement
            CType(pElement, IMarkerElement).Symbol = MakeMarkerSym(2)
            pElement.Geometry = pPoint
            CType(pElement, IElementProperties).Name = "GOX"
            CType(pMxDoc.FocusMap, IGraphicsContainer).AddElement(pElement, 0)
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)

            Dim sMsg As String = String.Format("Reachcode: {0}{1}Measure: {2}", pLink.ReachCode, vbCr, dMeasure)
            If bShort Then sMsg = "The path to the clicked point is shorter than the distance; its end is marked." & vbCr & vbCr & sMsg
            pApp.StatusBar.Message(0) = String.Format("Go X Distance: Reachcode {0}, Measure {1}", pLink.ReachCode, dMeasure)
            MsgBox(sMsg, MsgBoxStyle.Information, "HEM: Go X Distance")

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Copy and Delete"
    ''' <summary>
    ''' Deletes pFeature, or the event in Candidate_EventSelect when pFeature is Nothing, with the
    ''' _M rows of a multi-route line event. Joins an edit operation already open.
    ''' </summary>
    Public Sub DeleteEvent(ByVal pApp As IApplication, ByVal pFeature As IFeature)
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            If pApp IsNot Nothing Then GetHEMApp = pApp
            If pFeature Is Nothing AndAlso Candidate_EventSelect IsNot Nothing Then pFeature = Candidate_EventSelect.Feature
            If pFeature Is Nothing Then Exit Sub
            bOperation = StartOperation(GetHEMApp, pEditor)
            Dim pFeatureClass As IFeatureClass = pFeature.Class
            If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline AndAlso IsMultiEvent(pFeatureClass) Then
                Dim pMTab As ITable = GetMTabForEvtFC(pFeatureClass)
                Dim sPermID As String = FieldValue(pFeature, "Permanent_Identifier") & ""
                If pMTab IsNot Nothing AndAlso sPermID.Trim <> "" Then
                    Dim pQueryFilter As IQueryFilter = New QueryFilter
                    pQueryFilter.WhereClause = PermIDClause({sPermID})
                    pMTab.DeleteSearchedRows(pQueryFilter)
                End If
            End If
            pFeature.Delete()
            If bOperation Then pEditor.StopOperation("Delete HEM Event")
            bOperation = False
            GetAV().PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)

        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>Deletes the events of the candidates (clsCandidate) in one edit operation.</summary>
    Public Sub DeleteEventMultiple(ByVal pApp As IApplication, ByVal pCollection As Collection)
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            GetHEMApp = pApp
            Dim iCount As Integer = 0
            bOperation = StartOperation(pApp, pEditor)
            For Each pCandidate As clsCandidate In pCollection
                ' A candidate without a feature is skipped: DeleteEvent would take the selected event.
                If pCandidate.Feature Is Nothing Then Continue For
                If Candidate_EventSelect IsNot Nothing AndAlso Candidate_EventSelect.Feature Is pCandidate.Feature Then Candidate_EventSelect = Nothing
                DeleteEvent(pApp, pCandidate.Feature)
                iCount += 1
            Next
            If bOperation Then pEditor.StopOperation("Delete HEM Events")
            bOperation = False

            SelEventComplete = False
            Dim pMxDoc As IMxDocument = pApp.Document
            pMxDoc.FocusMap.ClearSelection()
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            pApp.StatusBar.Message(0) = String.Format("Deleted {0} event(s).", iCount)

        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the events of the candidates into the target class, each with a new
    ''' Permanent_Identifier; a multi-route target gets _M rows from the source's _M rows, or from
    ''' the source's own ReachCode and measures. Candidates of another shape type are skipped.
    ''' </summary>
    Public Sub CopyEventMultiple(ByVal sTarget As String, ByVal pCollection As Collection, ByVal pApp As IApplication)
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            GetHEMApp = pApp
            Dim pFeatureClass_Target As IFeatureClass = GetFCFromTOC("EVENT", sTarget, pApp, True)
            If pFeatureClass_Target Is Nothing Then
                MsgBox("No target event featureclass found in map document.", MsgBoxStyle.Information, "HEM: Copy Event")
                Exit Sub
            End If
            Dim pMTab_Target As ITable = Nothing
            If pFeatureClass_Target.ShapeType = esriGeometryType.esriGeometryPolyline AndAlso IsMultiEvent(pFeatureClass_Target) Then pMTab_Target = GetMTabForEvtFC(pFeatureClass_Target)

            Dim sPermIDs As New List(Of String)
            bOperation = StartOperation(pApp, pEditor)
            For Each pCandidate As clsCandidate In pCollection
                Dim pFeature As IFeature = pCandidate.Feature
                If pFeature Is Nothing OrElse pFeature.Shape.GeometryType <> pFeatureClass_Target.ShapeType Then Continue For
                Dim pShape As IGeometry = pFeature.ShapeCopy
                MakeAware(pShape)
                Dim pNew As IFeature = pFeatureClass_Target.CreateFeature
                pNew.Shape = pShape
                Dim sPermID As String = UpdateAttributes(pNew, pFeature, "COPY")
                pNew.Store()
                sPermIDs.Add(sPermID)

                If pMTab_Target IsNot Nothing Then
                    Dim pFeatureClass_Source As IFeatureClass = pFeature.Class
                    Dim pRows As New List(Of IRow)
                    If IsMultiEvent(pFeatureClass_Source) Then
                        pRows = GetRows(GetMTabForEvtFC(pFeatureClass_Source), PermIDClause({FieldValue(pFeature, "Permanent_Identifier") & ""}))
                    Else
                        pRows.Add(pFeature)
                    End If
                    For Each pRow As IRow In pRows
                        Dim pNewRow As IRow = pMTab_Target.CreateRow
                        SetFieldValue(pNewRow, "ReachCode", FieldValue(pRow, "ReachCode"))
                        SetFieldValue(pNewRow, "FMeasure", FieldValue(pRow, "FMeasure"))
                        SetFieldValue(pNewRow, "TMeasure", FieldValue(pRow, "TMeasure"))
                        CalcAttributes(pNewRow, FieldValue(pRow, "ReachCode") & "", sPermID, Nothing)
                        pNewRow.Store()
                    Next
                End If
            Next
            If bOperation Then pEditor.StopOperation("Copy HEM Events")
            bOperation = False

            pApp.StatusBar.Message(0) = String.Format("Copied {0} of {1} event(s) to {2}.", sPermIDs.Count, pCollection.Count, sTarget)
            If sPermIDs.Count > 0 Then SelectNewFeature(PermIDClause(sPermIDs), pFeatureClass_Target)

        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>The target event class by name, or Nothing with a message when missing or of another shape.</summary>
    Private Function GetTargetClass(ByVal sTarget As String, ByVal pApp As IApplication, ByVal eShapeType As esriGeometryType) As IFeatureClass
        Dim pFeatureClass As IFeatureClass = GetFCFromTOC("EVENT", sTarget, pApp, True)
        If pFeatureClass Is Nothing Then
            MsgBox("No target event featureclass found in map document.", MsgBoxStyle.Information, "HEM Tool Error")
        ElseIf pFeatureClass.ShapeType <> eShapeType Then
            MsgBox(String.Format("Target event featureclass {0} does not fit this task.", sTarget), MsgBoxStyle.Information, "HEM Tool Error")
            Return Nothing
        End If
        Return pFeatureClass
    End Function

    ''' <summary>
    ''' A flag on the flowline at the click (MakeFlag: candidates within the search tolerance and
    ''' the route location options); iSymbol picks its marker (0 yellow, 1 green, 2 red). Nothing
    ''' when no flowline is found. Its measure is set from its point.
    ''' </summary>
    Private Function PlaceFlag(ByVal pApp As IApplication, ByVal x As Double, ByVal y As Double, ByVal iSymbol As Integer, Optional ByVal dMeasure As Double = -1) As clsEMFlag
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pFeatureClass_Route As IFeatureClass = GetFCFromTOC("ROUTE", "", pApp, False)
        If pFeatureClass_Route Is Nothing Then
            If Not BatchDownOn Then MsgBox("No flowline layer found in map document.", MsgBoxStyle.Information, "HEM Tool Error")
            Return Nothing
        End If
        Dim pPoint As IPoint = New Point
        pPoint.X = x
        pPoint.Y = y
        pPoint.SpatialReference = pMxDoc.FocusMap.SpatialReference
        Dim pFlag As clsEMFlag = MakeFlag(pFeatureClass_Route, pPoint, pMxDoc.SearchTolerance, pApp, iSymbol, dMeasure)
        If pFlag Is Nothing Then
            pApp.StatusBar.Message(0) = "No flowline found at this location."
            Return Nothing
        End If
        ' Draw records the measure as well, but only when the flag is drawn.
        pFlag.GetPointMeas = CType(pFlag.Geometry, IPoint).M
        Return pFlag
    End Function

    ''' <summary>Makes these flags the Utility Network Analyst's only flags and draws them with their measures.</summary>
    Private Sub ShowFlags(ByVal pApp As IApplication, ByVal ParamArray pFlags() As clsEMFlag)
        Dim pNetworkFlags As INetworkAnalysisExtFlags = pApp.FindExtensionByName("Utility Network Analyst")
        If pNetworkFlags IsNot Nothing Then pNetworkFlags.ClearFlags()
        Dim pActiveView As IActiveView = GetAV()
        pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
        For Each pFlag As clsEMFlag In pFlags
            If pNetworkFlags IsNot Nothing Then pNetworkFlags.AddEdgeFlag(pFlag)
            Try
                Dim pDisplay As IScreenDisplay = pActiveView.ScreenDisplay
                pDisplay.StartDrawing(pDisplay.hDC, esriScreenCache.esriNoScreenCache)
                CType(pFlag, IFeatureDraw).Draw(CType(0, esriDrawPhase), pDisplay, Nothing, False, Nothing, esriDrawStyle.esriDSInvalid)
                pDisplay.FinishDrawing()
            Catch ex As Exception
                ' Drawing is only feedback; the flag is in place.
                logError(ex)
            End Try
        Next
    End Sub

    ''' <summary>Clears the last trace and sets StartLineFlag at the click; False when no flowline is there.</summary>
    Private Function StartPath(ByVal pApp As IApplication, ByVal x As Double, ByVal y As Double, Optional ByVal dMeasure As Double = -1) As Boolean
        ClearElements()
        EndLineFlag = Nothing
        StartLineFlag = PlaceFlag(pApp, x, y, 1, dMeasure)
        If StartLineFlag Is Nothing Then Return False
        ShowFlags(pApp, StartLineFlag)
        Return True
    End Function

    ''' <summary>
    ''' Sets EndLineFlag at the click and traces the path from StartLineFlag ("Find Path"), leaving
    ''' its reaches and links in GetFinalReachColl and GetFinalLinkColl. Nothing when no path.
    ''' </summary>
    Private Function TracePath(ByVal pApp As IApplication, ByVal x As Double, ByVal y As Double, Optional ByVal dMeasure As Double = -1) As IPolyline
        If StartLineFlag Is Nothing Then
            MsgBox("Click the start point first; Shift+click sets the end point.", MsgBoxStyle.Information, "HEM Event Tool")
            Return Nothing
        End If
        EndLineFlag = PlaceFlag(pApp, x, y, 2, dMeasure)
        If EndLineFlag Is Nothing Then Return Nothing
        ' A repeated Shift+click traces again from the same start.
        ClearElements()
        ShowFlags(pApp, StartLineFlag, EndLineFlag)
        Return SolveNHDTrace(1)
    End Function

    ''' <summary>The links of the last trace, without the slivers MergeReaches leaves out.</summary>
    Private Function PathLinks() As List(Of clsLink)
        Dim pLinks As New List(Of clsLink)
        For Each pLink As clsLink In GetFinalLinkColl
            If Not pLink.GeometryFudged Then pLinks.Add(pLink)
        Next
        Return pLinks
    End Function

    ''' <summary>
    ''' A link's length in map units, or in kilometers from its flowline's LengthKM (its share of the
    ''' flowline by length); 0 when LengthKM is missing.
    ''' </summary>
    Private Function LinkLength(ByVal pLink As clsLink, ByVal bKm As Boolean) As Double
        Dim dLength As Double = pLink.Polyline.Length
        If Not bKm Then Return dLength
        Dim vLengthKM As Object = FieldValue(pLink.Feature, "LengthKM")
        Dim dFeatureLength As Double = CType(pLink.Feature.Shape, ICurve).Length
        If IsDBNull(vLengthKM) OrElse dFeatureLength <= 0 Then Return 0
        Return CDbl(vLengthKM) * dLength / dFeatureLength
    End Function

    ''' <summary>Starts an edit operation unless one is open; True when this call started it.</summary>
    Private Function StartOperation(ByVal pApp As IApplication, ByRef pEditor As IEditor) As Boolean
        pEditor = pApp.FindExtensionByCLSID(New UID With {.Value = EDITOR_CLSID})
        Dim pWorkspaceEdit As IWorkspaceEdit2 = pEditor.EditWorkspace
        If pWorkspaceEdit.IsInEditOperation Then Return False
        pEditor.StartOperation()
        Return True
    End Function

    ''' <summary>The rows of pTable that meet sWhereClause.</summary>
    Private Shared Function GetRows(ByVal pTable As ITable, ByVal sWhereClause As String) As List(Of IRow)
        Dim pRows As New List(Of IRow)
        Dim pQueryFilter As IQueryFilter = New QueryFilter
        pQueryFilter.WhereClause = sWhereClause
        Dim pCursor As ICursor = pTable.Search(pQueryFilter, False)
        Dim pRow As IRow = pCursor.NextRow
        Do Until pRow Is Nothing
            pRows.Add(pRow)
            pRow = pCursor.NextRow
        Loop
        Return pRows
    End Function

    ''' <summary>"Permanent_Identifier IN ('a','b')" with the quotes of each ID doubled.</summary>
    Private Shared Function PermIDClause(ByVal sPermIDs As IEnumerable(Of String)) As String
        Return String.Format("Permanent_Identifier IN ('{0}')", String.Join("','", sPermIDs.Select(Function(s) If(s, "").Replace("'", "''"))))
    End Function

    ''' <summary>The value of a field by name; DBNull when the row has no such field.</summary>
    Private Shared Function FieldValue(ByVal pRow As IRow, ByVal sFieldName As String) As Object
        Dim iField As Integer = pRow.Fields.FindField(sFieldName)
        If iField < 0 Then Return DBNull.Value
        Return pRow.Value(iField)
    End Function

    ''' <summary>Sets a field by name when the row has it.</summary>
    Private Shared Sub SetFieldValue(ByVal pRow As IRow, ByVal sFieldName As String, ByVal vValue As Object)
        Dim iField As Integer = pRow.Fields.FindField(sFieldName)
        If iField > -1 Then pRow.Value(iField) = vValue
    End Sub
#End Region

End Class
