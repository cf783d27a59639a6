' Updates an existing event feature from a new geometry and start/end flag objects, writing route,
' measure, ID and date attributes inside an editor operation so the change can be undone, then
' refreshes the open QC dialogs' grids and reselects the result on the map. Points, and lines on a
' multi-route class, are edited in place. Lines on other classes are split into one inserted
' feature per reach from GetFinalReachColl, and the first piece keeps the original
' Permanent_Identifier. AddFields copies the original's editable attributes into each new buffer
' before the per-reach fields overwrite them. UpdateMultiRouteEvtTab rewrites one event's rows in
' a companion "_M" table from the same reach collection. Option Compare Text makes the string
' tests here, such as the type and route comparisons, case-insensitive.
Option Compare Text
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Math
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Catalog
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Configuration.Install
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto

Partial Public Module mdlShared

  ''' <summary>
  ''' Returns the event's ID, which is Permanent_Identifier when that field exists and otherwise ID.
  ''' It returns Nothing when a QC grid has several rows selected, or when an error is caught and
  ''' reported by showErrorMessage. "POINT" reads only pEMFlag_Start and "LINE" also reads
  ''' pEMFlag_End. Any other sType edits nothing but still refreshes the view and returns an empty
  ''' ID.
  ''' </summary>
  Public Function UpdateHEMEvent(ByVal pFeature_Update As IFeature, ByVal pGeometry_In As IGeometry, ByVal sType As String, ByVal pEMFlag_Start As clsEMFlag, Optional ByVal pEMFlag_End As clsEMFlag = Nothing) As String

    Dim sEvtID As String = vbNullString
    Dim sEventQuery As String = vbNullString
    UpdateHEMEvent = Nothing
    Dim isOpStarted As Boolean = False
    ' The event class is taken from the feature itself, so the split branch inserts its pieces
    ' into the same class as the original.
    Dim pFeatureClass_Event As IFeatureClass = pFeature_Update.Class
    Dim editorUID As New esriSystem.UID
    Try
      Dim pApp As IApplication = GetHEMApp
      'define and apply an edit operation to allow an undo to remove
      editorUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
      ' The extension returned for this CLSID is used as the editor, and its edit workspace
      ' decides below whether an edit operation is already open.
      Dim pEditor As IEditor2 = pApp.FindExtensionByCLSID(editorUID)
      Dim pWKEd As IWorkspaceEdit2 = pEditor.EditWorkspace
      ' With more than one row selected in either QC grid, the update is refused before any edit
      ' is made, leaving the return value Nothing.
      If Not Dialog_ImportToEventsQC Is Nothing Then
        If Dialog_ImportToEventsQC.dgvReview.SelectedRows.Count > 1 Then
          MsgBox("Please select a single row for update in Import Event QC interface. Multiple rows currently selected.", MsgBoxStyle.Information, "HEM: Import Events QC")
          ClearElements()
          Exit Function
        End If
      End If
      If Not Dialog_QAQC Is Nothing Then
        If Dialog_QAQC.dgvSyncEvts.SelectedRows.Count > 1 Then
          MsgBox("Please select a single row for update in Batch Sync QC interface. Multiple rows currently selected.", MsgBoxStyle.Information, "HEM: Batch Sync QC")
          ClearElements()
          Exit Function
        End If
      End If
      If sType = "POINT" Then
        Dim pPtOut As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.Point
        ' A new point is built from only the input's X, Y and spatial reference, so any Z or M
        ' values of the input do not reach the stored shape.
        Dim pPtIn As ESRI.ArcGIS.Geometry.IPoint = Clone(pGeometry_In)
        pPtOut.X = pPtIn.X
        pPtOut.Y = pPtIn.Y
        pPtOut.SpatialReference = pPtIn.SpatialReference
        pPtOut.Project(pPtIn.SpatialReference)
        Try
          ' An operation is opened only if none is running. isOpStarted records that this call
          ' owns it, so the catch blocks abort or stop only an operation opened here.
          If Not pWKEd.IsInEditOperation Then
            pEditor.StartOperation()
            isOpStarted = True
          End If
          pFeature_Update.Shape = pPtOut
          Dim sRte As String = pEMFlag_Start.Route
          ' ID and Permanent_Identifier are read in that order, so when both fields exist sEvtID
          ' ends up holding Permanent_Identifier. A blank value in either field is replaced with a
          ' new GUID.
          If pFeature_Update.Fields.FindField("ID") > -1 Then
            sEvtID = pFeature_Update.Value(pFeature_Update.Fields.FindField("ID"))
            If Trim(sEvtID) = "" Then
              sEvtID = GetNewGuid()
              pFeature_Update.Value(pFeature_Update.Fields.FindField("ID")) = sEvtID
            End If
          End If
          If pFeature_Update.Fields.FindField("Permanent_Identifier") > -1 Then
            sEvtID = pFeature_Update.Value(pFeature_Update.Fields.FindField("Permanent_Identifier"))
            If Trim(sEvtID) = "" Then
              sEvtID = GetNewGuid()
              pFeature_Update.Value(pFeature_Update.Fields.FindField("Permanent_Identifier")) = sEvtID
            End If
          End If

          If pFeature_Update.Fields.FindField("ReachCode") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("ReachCode")) = sRte
          ' Measure comes from the start flag, and EventDate is stamped with the local time of the
          ' edit.
          If pFeature_Update.Fields.FindField("Measure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("Measure")) = pEMFlag_Start.GetPointMeas
          If pFeature_Update.Fields.FindField("EventDate") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("EventDate")) = Now
          If pFeature_Update.Fields.FindField("ReachSMDate") > -1 Then
            ' A flag date that is DBNull or DateTime.MinValue counts as no date. The field then
            ' gets DBNull if it is nullable, and MinValue otherwise.
            If pEMFlag_Start.ReachSMDate IsNot System.DBNull.Value AndAlso Not Object.Equals(pEMFlag_Start.ReachSMDate, DateTime.MinValue) Then
              pFeature_Update.Value(pFeature_Update.Fields.FindField("ReachSMDate")) = pEMFlag_Start.ReachSMDate
            Else
              If pFeature_Update.Fields.Field(pFeature_Update.Fields.FindField("ReachSMDate")).IsNullable Then
                pFeature_Update.Value(pFeature_Update.Fields.FindField("ReachSMDate")) = System.DBNull.Value
              Else
                pFeature_Update.Value(pFeature_Update.Fields.FindField("ReachSMDate")) = DateTime.MinValue
              End If
            End If
          End If
          ' Approval flags are set to 1 only while the matching QC dialog is open.
          If Not Dialog_QAQC Is Nothing Then
            If pFeature_Update.Fields.FindField("SyncApproved") > 0 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("SyncApproved")) = 1
          End If
          If Not Dialog_ImportToEventsQC Is Nothing Then
            If pFeature_Update.Fields.FindField("HEMImpApproved") > 0 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("HEMImpApproved")) = 1
          End If
          If pFeature_Update.Fields.FindField("COMID") > -1 OrElse pFeature_Update.Fields.FindField("Permanent_Identifier") > -1 Then
            ' CalcIDValues receives the final sEvtID, so it has to follow the ID fields being
            ' settled above, and it runs before Store.
            CalcIDValues(sEvtID)
          End If
          pFeature_Update.Store()
        Catch COMexc As COMException
          ' For the empty-row error, an operation this call opened is stopped, keeping its edits,
          ' before rethrowing. The Finally then finds no open operation and does nothing. If no
          ' operation was opened here, control falls through to the abort and rethrow.
          If COMexc.ErrorCode = "-2147220936" Then
            '-2147220936 is empty row found error code
            ClearElements()
            If isOpStarted = True Then
              pEditor.StopOperation("")
              Throw
            End If
          End If
          ' Any other failure aborts the operation so no partial change is kept. The rethrow lands
          ' in the outer catch, which reports it and returns Nothing.
          If isOpStarted = True Then pEditor.AbortOperation()
          Throw
        Catch exc As Exception
          If isOpStarted = True Then pEditor.AbortOperation()
          Throw
        Finally
          ' Finally also runs on success and closes the operation under this undo label. The
          ' IsInEditOperation check skips it when a catch block already ended the operation.
          If isOpStarted = True AndAlso pWKEd.IsInEditOperation Then pEditor.StopOperation("Update HEM Event")
        End Try
        pApp.StatusBar.Message(0) = "Update Event " & sEvtID & " at X: " & pPtOut.X & ",  Y: " & pPtOut.Y
        'to refresh grid without requerying database
        sEventQuery = "Permanent_Identifier = '" & Replace(sEvtID, "'", "''") & "' AND Permanent_Identifier <> ' '"
        If Not Dialog_QAQC Is Nothing Then
          ' NewOIDs holds the feature's OID only for the duration of UpdateDataGrid and is emptied
          ' afterwards.
          Dialog_QAQC.NewOIDs.Add(pFeature_Update.OID)
          Dialog_QAQC.UpdateDataGrid()
          Dialog_QAQC.NewOIDs.RemoveAll()
        End If
        If Not Dialog_ImportToEventsQC Is Nothing Then
          Dialog_ImportToEventsQC.NewOIDs.Add(pFeature_Update.OID)
          Dialog_ImportToEventsQC.UpdateDataGrid()
          Dialog_ImportToEventsQC.NewOIDs.RemoveAll()
        End If
      ElseIf sType = "LINE" Then
        ' Multi-route classes store the whole line as one feature. Other classes go to the split
        ' branch, which inserts one feature per reach.
        If IsMultiEvent(pFeatureClass_Event) = True Then 'ok to update
          ' The line is cloned, simplified and has M and Z awareness turned off before it becomes
          ' the shape, so it is stored without M or Z.
          Dim pLineOrig As ESRI.ArcGIS.Geometry.IPolyline = Clone(pGeometry_In)
          pLineOrig.SpatialReference = pGeometry_In.SpatialReference
          pLineOrig.Project(pGeometry_In.SpatialReference)
          Simplify(pLineOrig)
          'begin using pLineOrig instead of pGeometry_In throughout subroutine
          Dim sRteFrom As String
          Dim sRteTo As String
          Try
            If Not pWKEd.IsInEditOperation Then
              pEditor.StartOperation()
              isOpStarted = True
            End If
            Dim pMAware As IMAware = pLineOrig
            pMAware.MAware = False
            Dim pZAware As IZAware = pLineOrig
            pZAware.ZAware = False

            sRteFrom = pEMFlag_Start.Route
            sRteTo = pEMFlag_End.Route

            pFeature_Update.Shape = pLineOrig
            If pFeature_Update.Fields.FindField("ID") > -1 Then
              sEvtID = pFeature_Update.Value(pFeature_Update.Fields.FindField("ID"))
              If Trim(sEvtID) = "" Then
                sEvtID = GetNewGuid()
                pFeature_Update.Value(pFeature_Update.Fields.FindField("ID")) = sEvtID
              End If
            End If
            If pFeature_Update.Fields.FindField("Permanent_Identifier") > -1 Then
              sEvtID = pFeature_Update.Value(pFeature_Update.Fields.FindField("Permanent_Identifier"))
              If Trim(sEvtID) = "" Then
                sEvtID = GetNewGuid()
                pFeature_Update.Value(pFeature_Update.Fields.FindField("Permanent_Identifier")) = sEvtID
              End If
            End If
            If pFeature_Update.Fields.FindField("FReachCode") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("FReachCode")) = sRteFrom
            If pFeature_Update.Fields.FindField("TReachCode") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("TReachCode")) = sRteTo
            ' Under Option Compare Text this route match is case-insensitive. On a single route
            ' the measures are ordered so that FMeasure is the smaller one: start 75 and end 20
            ' give FMeasure 20 and TMeasure 75. Across two routes the measures stay in start/end
            ' order without any comparison.
            If sRteFrom = sRteTo Then 'meas check needed
              If pEMFlag_Start.GetPointMeas > pEMFlag_End.GetPointMeas Then
                If pFeature_Update.Fields.FindField("FMeasure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("FMeasure")) = pEMFlag_End.GetPointMeas
                If pFeature_Update.Fields.FindField("TMeasure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("TMeasure")) = pEMFlag_Start.GetPointMeas
              Else
                If pFeature_Update.Fields.FindField("FMeasure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("FMeasure")) = pEMFlag_Start.GetPointMeas
                If pFeature_Update.Fields.FindField("TMeasure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("TMeasure")) = pEMFlag_End.GetPointMeas
              End If
            Else
              If pFeature_Update.Fields.FindField("FMeasure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("FMeasure")) = pEMFlag_Start.GetPointMeas
              If pFeature_Update.Fields.FindField("TMeasure") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("TMeasure")) = pEMFlag_End.GetPointMeas
            End If

            If pFeature_Update.Fields.FindField("EventDate") > -1 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("EventDate")) = Now

            ' Unlike the point branch, ID recalculation here depends only on the COMID field.
            If pFeature_Update.Fields.FindField("COMID") > -1 Then CalcIDValues(sEvtID)

            If Not Dialog_ImportToEventsQC Is Nothing Then
              If pFeature_Update.Fields.FindField("HEMImpApproved") > 0 Then pFeature_Update.Value(pFeature_Update.Fields.FindField("HEMImpApproved")) = 1
            End If

            pFeature_Update.Store()
          Catch COMexc As COMException
            If COMexc.ErrorCode = "-2147220936" Then
              '-2147220936 is empty row found error code
              'clear elements from active view that are not expected
              'suspected vertices that remain from lineprocessor tool element processing
              ClearElements()
              If isOpStarted = True Then
                pEditor.StopOperation("")
                Throw
              End If
            End If
            If isOpStarted = True Then pEditor.AbortOperation()
            Throw
          Catch exc As Exception
            If isOpStarted = True Then pEditor.AbortOperation()
            Throw
          Finally
            If isOpStarted = True AndAlso pWKEd.IsInEditOperation Then pEditor.StopOperation("Update HEM Line Event")
          End Try
          ' After a successful in-place update, the repair dialog removes its error row.
          If Not Dialog_RepairCont Is Nothing Then
            Dialog_RepairCont.RemoveErrFromGrid()
          End If
          'to refresh grid without requerying database
          If Not Dialog_ImportToEventsQC Is Nothing Then Dialog_ImportToEventsQC.NewOIDs.Add(pFeature_Update.OID)
          pApp.StatusBar.Message(0) = "Update Line Event " & sEvtID & " for Start Route ID: " & sRteFrom & " and End Route ID: " & sRteTo
          sEventQuery = "Permanent_Identifier = '" & Replace(sEvtID, "'", "''") & "' AND Permanent_Identifier <> ' '"
        Else 'not ok to update - need to provide alert and insert new records
          ' The message starts here, and each reach appends its original or new PermID inside the
          ' loop. It is shown only when more than one reach results.
          Dim sMsgInit As String = "Update Event has resulted in an event that spans multiple routes." & vbNewLine & "Since this is a Non-MultiRoute featureclass, the original ID will be maintained" & vbNewLine & "for the first route but event records for subsequent routes will have new IDs created for them." & vbNewLine & vbNewLine & "Event IDs: " & vbNewLine
          Dim pFinalRchColl As Collection = GetFinalReachColl
          Dim pReachColl As New Collection
          For i As Integer = 1 To pFinalRchColl.Count
            Dim pReach As clsReach = pFinalRchColl(i)
            ' Reaches whose measures match after rounding to 5 decimals have no M length and are
            ' dropped. For example, FMeas 10.000001 and TMeas 10.000004 both round to 10.00000,
            ' giving a difference of 0. Double.Epsilon is the smallest positive Double, so any
            ' nonzero difference passes.
            If Abs(Round(pReach.FMeas, 5) - Round(pReach.TMeas, 5)) > Double.Epsilon Then 'M length exists
              pReachColl.Add(pReach)
            End If
          Next
          ' If every reach was dropped, the unfiltered collection is kept instead, so the loop is
          ' not left with an empty filter result.
          If pReachColl.Count > 0 Then pFinalRchColl = pReachColl
          ' The query gains one Permanent_Identifier clause per inserted feature, and its trailing
          ' text is trimmed after the loop.
          sEventQuery = "Permanent_Identifier <> ' ' AND Permanent_Identifier = '"
          ' IDs are settled on the original feature before the loop, and any GUID written here
          ' reaches the inserted pieces through AddFields.
          If pFeature_Update.Fields.FindField("ID") > -1 Then
            sEvtID = pFeature_Update.Value(pFeature_Update.Fields.FindField("ID"))
            If Trim(sEvtID) = "" Then
              sEvtID = GetNewGuid()
              pFeature_Update.Value(pFeature_Update.Fields.FindField("ID")) = sEvtID
            End If
          End If
          If pFeature_Update.Fields.FindField("Permanent_Identifier") > -1 Then
            sEvtID = pFeature_Update.Value(pFeature_Update.Fields.FindField("Permanent_Identifier"))
            If Trim(sEvtID) = "" Then
              sEvtID = GetNewGuid()
              pFeature_Update.Value(pFeature_Update.Fields.FindField("Permanent_Identifier")) = sEvtID
            End If
          End If
          Dim iCnt As Integer = 0
          Dim pFCursFtrIns As IFeatureCursor = Nothing
          Try
            If Not pWKEd.IsInEditOperation Then
              pEditor.StartOperation()
              isOpStarted = True
            End If
            ' Insert(True) opens a buffered insert cursor. Buffered rows reach the table on Flush,
            ' which is called after the loop, and the cursor is released in Finally.
            pFCursFtrIns = pFeatureClass_Event.Insert(True)
            For i As Integer = 1 To pFinalRchColl.Count
              Dim pReach As clsReach = pFinalRchColl(i)
              Dim pLineOrig As ESRI.ArcGIS.Geometry.IPolyline = pReach.Geometry
              ' Each reach geometry has Z and M awareness turned off and is simplified, matching
              ' the in-place branch.
              MakeAware(pLineOrig, False, False)
              Simplify(pLineOrig)
              Dim pFtrBufEvt As IFeatureBuffer = pFeatureClass_Event.CreateFeatureBuffer
              pFtrBufEvt.Shape = pLineOrig
              ' AddFields copies the original's editable attributes first, so only the fields set
              ' afterwards differ between the pieces and the original.
              AddFields(pFtrBufEvt, pFeature_Update)
              If pFeatureClass_Event.Fields.FindField("Permanent_Identifier") > -1 Then
                ' Reach 1 keeps the original PermID and each later reach gets a new GUID. That
                ' GUID becomes sEvtID for the rest of the iteration, and after the loop the last
                ' one is the returned ID.
                If i = 1 Then
                  sMsgInit &= vbTab & "Original PermID: " & sEvtID & vbNewLine
                Else
                  sEvtID = GetNewGuid()
                  sMsgInit &= vbTab & "New PermID: " & sEvtID & vbNewLine
                End If
                ' A blank sEvtID leaves the field as AddFields copied it and calls CalcIDValues
                ' instead. Otherwise the ID is written, and CalcFeatureToMeta is called with it
                ' when a metadata session is on.
                If sEvtID.Trim = "" Then
                  CalcIDValues(sEvtID)
                Else
                  pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("Permanent_Identifier")) = sEvtID
                  If metadataSessionOn = True Then
                    CalcFeatureToMeta(sEvtID)
                  End If
                End If
              End If
              ' Route and measures come from the reach rather than from the flags, so each piece
              ' covers only its own route.
              If pFtrBufEvt.Fields.FindField("ReachCode") > -1 Then pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("ReachCode")) = pReach.ReachCode
              If pFtrBufEvt.Fields.FindField("FMeasure") > -1 Then pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("FMeasure")) = pReach.FMeas
              If pFtrBufEvt.Fields.FindField("TMeasure") > -1 Then pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("TMeasure")) = pReach.TMeas
              If pFtrBufEvt.Fields.FindField("EventDate") > -1 Then pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("EventDate")) = Now

              If pFtrBufEvt.Fields.FindField("ReachSMDate") > -1 Then
                If pReach.ReachSMDate IsNot System.DBNull.Value AndAlso Not Object.Equals(pReach.ReachSMDate, DateTime.MinValue) Then
                  pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("ReachSMDate")) = pReach.ReachSMDate
                Else
                  If pFtrBufEvt.Fields.Field(pFtrBufEvt.Fields.FindField("ReachSMDate")).IsNullable Then
                    pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("ReachSMDate")) = System.DBNull.Value
                  Else
                    pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("ReachSMDate")) = DateTime.MinValue
                  End If
                End If
              End If

              If Not Dialog_QAQC Is Nothing Then
                If pFtrBufEvt.Fields.FindField("SyncApproved") > 0 Then pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("SyncApproved")) = 1
              End If
              If Not Dialog_ImportToEventsQC Is Nothing Then
                If pFtrBufEvt.Fields.FindField("HEMImpApproved") > 0 Then pFtrBufEvt.Value(pFtrBufEvt.Fields.FindField("HEMImpApproved")) = 1
              End If

              ' InsertFeature returns the new OID, which the open QC dialogs collect for the grid
              ' refresh.
              Dim iFeatEvtOID As Integer = pFCursFtrIns.InsertFeature(pFtrBufEvt)
              If iCnt = 50 Then
                pFCursFtrIns.Flush()
                iCnt = 0
              End If
              ' Each ID is appended as "id' OR Permanent_Identifier = '", so after the loop the
              ' query ends with that 29-character tail.
              sEventQuery &= Replace(sEvtID, "'", "''") & "' OR Permanent_Identifier = '"
              If Not Dialog_QAQC Is Nothing Then
                Dialog_QAQC.NewOIDs.Add(iFeatEvtOID)
              End If
              If Not Dialog_ImportToEventsQC Is Nothing Then
                Dialog_ImportToEventsQC.NewOIDs.Add(iFeatEvtOID)
              End If
              If Not Dialog_RepairCont Is Nothing Then
                Dialog_RepairCont.RemoveErrFromGrid()
              End If
            Next

            If Not pFCursFtrIns Is Nothing Then pFCursFtrIns.Flush()
          Catch COMexc As COMException
            ' This is the same handling as in the in-place branches: the empty-row error keeps an
            ' operation this call opened, and any other error aborts it.
            If COMexc.ErrorCode = "-2147220936" Then
              '-2147220936 is empty row found error code
              'clear elements from active view that are not expected
              'suspected vertices that remain from lineprocessor tool element processing
              ClearElements()
              If isOpStarted = True Then
                pEditor.StopOperation("")
                Throw
              End If
            End If
            If isOpStarted = True Then pEditor.AbortOperation()
            Throw
          Catch exc As Exception
            If isOpStarted = True Then pEditor.AbortOperation()
            Throw
          Finally
            ' The insert cursor is released before the operation is stopped, whether or not the
            ' loop succeeded.
            If Not pFCursFtrIns Is Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFCursFtrIns)
            If isOpStarted = True AndAlso pWKEd.IsInEditOperation Then pEditor.StopOperation("Update HEM Line Event")
          End Try
          ' DeleteEvent is called only after the new pieces were flushed and the operation closed.
          Dim pEvtTools As New PointEvents
          pEvtTools.DeleteEvent(GetHEMApp, Nothing)
          ' Cutting 28 characters leaves the closing quote of the last ID, so "... = 'abc' OR
          ' Permanent_Identifier = '" becomes "... = 'abc'".
          sEventQuery = Left(sEventQuery, Len(sEventQuery) - 28)
          If pFinalRchColl.Count > 1 Then MsgBox(sMsgInit, MsgBoxStyle.Information, "HEM: Update Line Event")
        End If
        'to refresh grid without requerying database
        If Not Dialog_QAQC Is Nothing Then
          Dialog_QAQC.NewOIDs.Add(pFeature_Update.OID) ' drops the row of a deleted original
          Dialog_QAQC.UpdateDataGrid()
          Dialog_QAQC.NewOIDs.RemoveAll()
        End If
        If Not Dialog_ImportToEventsQC Is Nothing Then
          Dialog_ImportToEventsQC.NewOIDs.Add(pFeature_Update.OID)
          Dialog_ImportToEventsQC.UpdateDataGrid()
          Dialog_ImportToEventsQC.NewOIDs.RemoveAll()
        End If
      End If
      Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope = pGeometry_In.Envelope
      pEnv.Expand(2, 2, True)
      Dim pActiveView As IActiveView = GetAV()
      ' The selection is redrawn before and after SelectNewFeature, with DoEvents between so that
      ' pending messages are handled first. The final geography refresh draws the changed shapes.
      pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
      SelectNewFeature(sEventQuery, pFeatureClass_Event)
      System.Windows.Forms.Application.DoEvents()
      pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
      pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
      ' The returned ID is the original's for points and in-place lines, and the last reach's ID
      ' for split lines.
      UpdateHEMEvent = sEvtID

    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.", Nothing)

    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)

    End Try

  End Function

  ''' <summary>
  ''' Copies each editable value that is neither geometry nor OID from pFeature into the buffer
  ''' field with the same name, skipping names the buffer lacks. Errors are reported here rather
  ''' than rethrown, so the caller goes on with a partly filled buffer.
  ''' </summary>
  Public Sub AddFields(ByVal pFeatureBuffer As IFeatureBuffer, ByVal pFeature As IFeature)
    Try
      ' Define variables
      Dim pRowBuff As IRowBuffer
      Dim pFieldsNew As IFields
      Dim pFieldOld As IField
      Dim pFields As IFields
      pRowBuff = pFeatureBuffer
      pFieldsNew = pRowBuff.Fields
      Dim lIdx As Long
      pFields = pFeature.Fields
      For i As Integer = 0 To pFields.FieldCount - 1
        pFieldOld = pFields.Field(i)
        'skip geometry, OID and non-editable fields
        If Not pFieldOld.Type = esriFieldType.esriFieldTypeGeometry And _
           Not pFieldOld.Type = esriFieldType.esriFieldTypeOID And _
           pFieldOld.Editable = True Then
          ' Matching by name rather than by index lets the buffer come from a class whose field
          ' order differs.
          lIdx = pFieldsNew.FindField(pFieldOld.Name)
          If lIdx <> -1 Then
            pFeatureBuffer.Value(lIdx) = pFeature.Value(i)
          End If
        End If
      Next


    Catch ax As COMException
      showErrorMessage(True, ax, "COM Error.", Nothing)

    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)

    Finally

    End Try

  End Sub

  ''' <summary>
  ''' Deletes the rows for sEvtID in the companion table named after the event dataset's browse name
  ''' plus "_M", then creates one row per reach that has an M length. Returns True when the table is
  ''' absent or the rewrite finishes, and False when any exception is caught.
  ''' </summary>
  Public Function UpdateMultiRouteEvtTab(ByVal pFeatureClass_Event As IFeatureClass, ByVal sEvtID As String) As Boolean
    Dim pEditor As IEditor = Nothing
    Dim pWKEd As IWorkspaceEdit2 = Nothing
    UpdateMultiRouteEvtTab = False
    Dim isOpStarted As Boolean = False
    Dim editorUID As IUID = New esriSystem.UID
    Dim sCat As String = String.Empty
    Dim sSchema As String = String.Empty
    Dim sBaseName As String = String.Empty
    Try
      Dim pDataset As IDataset = pFeatureClass_Event
      Dim pWKSrc As IWorkspace = pDataset.Workspace
      Dim pSQL As ISQLSyntax = pDataset.Workspace
      Dim sFullName As String = pDataset.Name
      ' The schema parsed from the dataset's full name is passed on, so the "_M" table is looked
      ' up in the same schema as the event class.
      pSQL.ParseTableName(sFullName, sCat, sSchema, sBaseName)
      Dim pTableEvt As ITable = GetTableByName2(pDataset.BrowseName & "_M", pWKSrc, sSchema, True)
      ' A missing companion table means there is nothing to rewrite, and this counts as success.
      If pTableEvt Is Nothing Then
        UpdateMultiRouteEvtTab = True
        GoTo GetOUT
      End If
      Dim pApp As IApplication = GetHEMApp
      'define and apply an edit operation to allow an undo to remove
      editorUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
      pEditor = pApp.FindExtensionByCLSID(editorUID)
      pWKEd = pEditor.EditWorkspace
      Dim pActiveView As IActiveView = GetAV()
      Dim pQFilter As IQueryFilter = New QueryFilter
      ' Quotes in the ID are doubled so it stays a single SQL literal.
      pQFilter.WhereClause = "Permanent_Identifier = '" & Replace(sEvtID, "'", "''") & "'"
      ' The Permanent_Identifier field is checked before counting, because the filter names that
      ' field.
      If pTableEvt.Fields.FindField("Permanent_Identifier") > -1 Then
        If pTableEvt.RowCount(pQFilter) > 0 Then
          'exists so need to delete rows with event ID
          If Not pWKEd.IsInEditOperation Then
            pEditor.StartOperation()
            isOpStarted = True
          End If
          pTableEvt.DeleteSearchedRows(pQFilter)
          pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
        End If
      End If

      Dim pFinalRchColl As Collection = GetFinalReachColl

      For i As Long = 1 To pFinalRchColl.Count
        Dim pReach As clsReach = pFinalRchColl(i)
        ' This is the same zero-length test as in the split branch: a reach is skipped when its
        ' rounded measures are equal.
        If Not Abs(Round(pReach.FMeas, 5) - Round(pReach.TMeas, 5)) < Double.Epsilon Then
          'MRoute so in Event_M table based on whether M length exists
          Dim pRow As IRow = pTableEvt.CreateRow
          ' Field presence is tested on the table while the index is read from the row. Both come
          ' from the same table, so the indexes agree.
          If pTableEvt.Fields.FindField("ReachCode") > -1 Then pRow.Value(pRow.Fields.FindField("ReachCode")) = pReach.ReachCode
          If pTableEvt.Fields.FindField("FMeasure") > -1 Then pRow.Value(pRow.Fields.FindField("FMeasure")) = pReach.FMeas
          If pTableEvt.Fields.FindField("TMeasure") > -1 Then pRow.Value(pRow.Fields.FindField("TMeasure")) = pReach.TMeas
          CalcAttributes(pRow, pReach.ReachCode, sEvtID, Nothing) 'pEvtFeature:=Nothing because no metadata for table
          pRow.Store()
        End If
      Next
    Catch
      ' Any exception aborts an operation this call opened and returns False. The GoTo skips the
      ' True assignment, and Finally then finds no open operation.
      If isOpStarted = True Then pEditor.AbortOperation()
      UpdateMultiRouteEvtTab = False
      GoTo GetOUT
    Finally
      ' On success, Finally closes the operation under this undo label.
      If isOpStarted = True AndAlso pWKEd.IsInEditOperation Then pEditor.StopOperation("Delete Existing M Rows")
    End Try
    UpdateMultiRouteEvtTab = True
GetOUT:
  End Function

End Module
