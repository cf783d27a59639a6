Option Compare Text
Option Explicit On

Imports System.Collections.Generic
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriLocation
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Reflection
Imports System.Data.SqlClient
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports System.Data
Imports ESRI.ArcGIS.ArcCatalog

Partial Public Module mdlShared

#Region "Properties"

#End Region

#Region "AreaEvents"

    ''' <summary>
    ''' Runs once a new area polygon has been sketched. It sets the ReachCode, fills in identifiers
    ''' and, if enabled, checks that the polygon lies inside a waterbody. Returns False when the
    ''' feature was deleted, validation failed or an error occurred. Every edit is grouped into one
    ''' edit operation, labelled with sMOD.
    ''' </summary>
    Public Function ProcessNewAreaEvent(ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal pEditor2 As IEditor3) As Boolean
        Dim sMOD As String = "HEM: Process New Area Event"

        Dim sRch As String
        Dim bStartEdit As Boolean
        Dim pAV As IActiveView
        Dim pWBFeat As IFeature = Nothing
        Dim pCmdItem As ICommandItem

        Dim pWBFClass As IFeatureClass
        Dim pWBDSet As IDataset
        Dim pWE As IWorkspaceEdit2

        bStartEdit = False
        pWE = pEditor2.EditWorkspace
        Try
            'Get activeview for map document
            pAV = GetAV()

            'Get waterbody featureclass from TOC
            pWBFClass = GetFCFromTOC("NHDWATERBODY", "", Nothing, False)
            If pWBFClass Is Nothing Then
                MsgBox("No waterbody featureclass found in map document.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "HEM Error")
                Return False
            End If

            pWBDSet = pWBFClass
            RouteWorkspace = pWBDSet.Workspace

            'Set reachcode value for this new area polygon
            ' ********* Create Area Event - Small Waterbody *********
            If EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then
                'Get reachcode value for this new area polygon
                sRch = Candidate.Route

            ElseIf EditTask.cboEditTask.SelectedItem = "Update Area Event" Then
                ' ********* Update Area Event *********
                'If user selected a Waterbody, then check to see if feature is within that waterbody
                If ChangeWaterbody = True Then
                    sRch = Candidate.Route
                Else
                    'If no waterbody selected by user, get the reachcode of the selected event
                    sRch = Candidate_EventSelect.Route
                End If

                ' An empty reachcode on update falls back to the waterbody the user picked;
                ' otherwise the waterbody is looked up from the reachcode.
                If sRch Is Nothing OrElse String.IsNullOrEmpty(sRch.Trim) Then
                    pWBFeat = Candidate.Feature
                Else
                    'Find waterbody feature for given reachcode
                    pWBFeat = GetWBFeatByReach(sRch)
                End If
            End If

            ' An operation is started only if none is open, so the caller's operation is never
            ' nested. bStartEdit records that this method owns the operation, so the Finally block
            ' stops only an operation it started.
            If pWE.IsInEditOperation = False Then
                pEditor2.StartOperation
                bStartEdit = True
            End If

            'Assign reachcode value to new event or delete
            If Not AllowNullBlankReach Then
                'Verify that reachcode is not null or blank
                If sRch Is Nothing OrElse String.IsNullOrEmpty(sRch.Trim) Then
                    'If no reachcode, delete feature
                    sMOD = "delete record with null or blank reachcode"
                    MsgBox("Null or Blank values for Reachcode are not permitted." & vbCr &
                           "Use 'Edit Tools>Options' to adjust Area Event validation rules.", MsgBoxStyle.Information, "HEM: Area Events")

                    ' The delete happens inside the open operation. The Finally block then stops
                    ' that operation under the label "delete record with null or blank reachcode".
                    pFeature.Delete()
                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, pAV.Extent)
                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, pAV.Extent)
                    Return False
                End If
            End If

            'Set ReachCode for the new area event.  This takes priority over the waterbody selection tool.
            If pFeature.Fields.FindField("ReachCode") > -1 Then
                ' A Nothing reachcode is written as an empty string, so the field never receives a
                ' null from this line.
                pFeature.Value(pFeature.Fields.FindField("ReachCode")) = If(sRch IsNot Nothing, sRch, "")
            End If

            'Calculate Source_FeatureID values if applicable
            If CalcSrcFeatID = True And pFeature.Fields.FindField("Source_FeatureID") > -1 Then
                Dim fSrcID As New frmSrcFeatID
                fSrcID.ShowDialog(New Win32Window(m_pApp.hWnd))
                fSrcID.Dispose()
            End If

            Dim sNewID As String
            'If the new area feature is the original result from a Waterbody Split/Merge operation(GP tool) or is
            '   a new feature created with the Create Area Event - Partial Waterbody
            If (EditTask.cboEditTask.SelectedItem <> "Update Area Event") Then
                'Calculate new PermID  value
                sNewID = CalcAttributes(pFeature, sRch, "", Nothing)
            End If

            'Precalculate ID values so that QC tool check at end of editing session will behave as expected
            pFeature.Store()
            ' Clears the selection state so the next sketch must start from a fresh event
            ' selection.
            SelEventComplete = False

            ' ********* Create Area Event - Small Waterbody *********
            If EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then
                If ValidateAreaEvents = True Then
                    If Not ValidateAreaEvent(pFeature, Candidate.Feature) Then
                        If metadataSessionOn = True Then
                            'update metadata dictionary to delete feature from stack
                            If pFeature.Fields.FindField("Permanent_Identifier") > -1 Then
                                RemoveIDFromFeat2Meta(CStr(pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier")) & ""))
                            End If
                        End If
                        'Delete feature if user chooses to delete
                        Dim p As New PointEvents
                        p.DeleteEvent(GetHEMApp, pFeature)
                        p = Nothing
                        Return False
                    End If
                End If

                ' ********* Update Area Event *********
            ElseIf EditTask.cboEditTask.SelectedItem = "Update Area Event" Then
                'Validate new area event
                If ValidateAreaEvents = True Then
                    'Check to see if new polygon is within an existing waterbody feature
                    If ValidateAreaEvent(pFeature, pWBFeat) = True Then
                        'Copy original area attributes to new area feature
                        'Does not copy REACHSMDATE, AreaSqKM, and LengthKM values
                        sNewID = UpdateAttributes(pFeature, m_pOrigAreaFeat, "UPDATE", Nothing)
                        'Delete original area event
                        Dim p As New PointEvents
                        ' The original event is deleted only after its attributes have been copied
                        ' to the new feature. Reversing the order would lose the values
                        ' UpdateAttributes reads.
                        p.DeleteEvent(GetHEMApp, m_pOrigAreaFeat)
                    Else
                        'delete new feature and select original event in map
                        If metadataSessionOn = True Then
                            'update metadata dictionary to delete feature from stack
                            If pFeature.Fields.FindField("Permanent_Identifier") > -1 Then
                                RemoveIDFromFeat2Meta(CStr(pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier")) & ""))
                            End If
                        End If
                        'Delete feature if user chooses to delete
                        Dim p As New PointEvents
                        p.DeleteEvent(GetHEMApp, pFeature)
                        ' After a rejected update, the new feature is gone and the user is
                        ' returned to the event selection tool. The operation is still stopped in
                        ' Finally.
                        pCmdItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                        Application.CurrentTool = pCmdItem
                        Return False
                    End If
                Else
                    'Copy original area attributes to new area feature
                    sNewID = UpdateAttributes(pFeature, m_pOrigAreaFeat, "UPDATE", Nothing)
                    'Delete original area event
                    Dim p As New PointEvents
                    p.DeleteEvent(GetHEMApp, m_pOrigAreaFeat)
                End If

                'Update reachcode for this area event
                If ChangeWaterbody = True Then
                    If pFeature.Fields.FindField("REACHCODE") > -1 Then pFeature.Value(pFeature.Fields.FindField("REACHCODE")) = sRch
                    If pFeature.Fields.FindField("REACHSMDATE") > -1 Then
                        Dim vSMDate As Object
                        vSMDate = GetReachSMDate(RouteWorkspace, sRch)
                        If vSMDate Is Nothing Then vSMDate = DBNull.Value
                        ' A missing date and Date.MinValue both count as no date.
                        If vSMDate IsNot DBNull.Value AndAlso Not Date.Equals(Convert.ToDateTime(vSMDate), Date.MinValue) Then
                            pFeature.Value(pFeature.Fields.FindField("ReachSMDate")) = vSMDate
                        Else
                            If pFeature.Fields.Field(pFeature.Fields.FindField("ReachSMDate")).IsNullable Then
                                pFeature.Value(pFeature.Fields.FindField("ReachSMDate")) = DBNull.Value
                            Else
                                ' CDate(Nothing) gives the default Date, 1/1/0001 12:00 AM. That
                                ' is the only value a non-nullable date field can take here.
                                pFeature.Value(pFeature.Fields.FindField("ReachSMDate")) = CDate(Nothing)
                            End If
                        End If
                    End If
                End If
                pFeature.Store()

                ' Reset so the next update uses the selected event's own reachcode unless the user
                ' picks a waterbody again.
                ChangeWaterbody = False

                'Check to see if HEM sync tool is currently running.  If so, refresh grid
                If Not Dialog_SyncEvents Is Nothing Then
                    Dialog_SyncEvents.RefreshGridRow()
                End If

                'Check to see if QA/QC DialogTool is currently running.  If so, refresh grid
                If Not Dialog_QAQC Is Nothing Then
                    If pFeature.Fields.FindField("SyncApproved") > 0 Then
                        pFeature.Value(pFeature.Fields.FindField("SyncApproved")) = 1
                        pFeature.Store()
                    End If
                    ' NewOIDs holds these OIDs only for the grid refresh and is emptied straight
                    ' afterwards.
                    Dialog_QAQC.NewOIDs.Add(CStr(pFeature.OID))
                    Dialog_QAQC.NewOIDs.Add(CStr(m_pOrigAreaFeat.OID)) ' drops the row of the deleted original
                    Dialog_QAQC.UpdateDataGrid()
                    Dialog_QAQC.NewOIDs.RemoveAll()
                End If

                'Check to see if Import2Events QC DockWindowTool is currently running.  If so, refresh grid
                If Not Dialog_ImportToEventsQC Is Nothing Then
                    If pFeature.Fields.FindField("HEMImpApproved") > 0 Then
                        pFeature.Value(pFeature.Fields.FindField("HEMImpApproved")) = 1
                        pFeature.Store()
                    End If
                    Dialog_ImportToEventsQC.NewOIDs.Add(CStr(pFeature.OID))
                    Dialog_ImportToEventsQC.NewOIDs.Add(CStr(m_pOrigAreaFeat.OID))
                    Dialog_ImportToEventsQC.UpdateDataGrid()
                    Dialog_ImportToEventsQC.NewOIDs.RemoveAll()
                End If
            End If

            'Zoom to newly created event
            Dim sDefExpr As String = String.Format("Permanent_Identifier = '{0}'", sNewID)
            ' Clears the old selection highlight before the new feature is selected.
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            'Zoom to new feature in map
            SelectNewFeature(sDefExpr, (pFeature.Class))
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            'Reset to select tool
            If EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then
                'Just refresh the 'new area polygon'
            Else
                pCmdItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                Application.CurrentTool = pCmdItem
            End If
        Catch eArgExcept As COMException
            ' On error sMOD is blanked and an operation started here is aborted, discarding its edits.
            ' Finally then finds no open operation to stop.
            If bStartEdit Then
                sMOD = ""
                pEditor2.AbortOperation()
            End If
            SelEventComplete = False
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
            Return False
        Catch eArgExcept As Exception
            If bStartEdit Then
                sMOD = ""
                pEditor2.AbortOperation()
            End If
            showErrorMessage(True, eArgExcept, "HEM Error", Nothing)
            SelEventComplete = False
            Return False
        Finally
            If bStartEdit Then
                If pWE.IsInEditOperation Then pEditor2.StopOperation(sMOD)
            End If
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Keeps the selected event in m_pOrigAreaFeat for the update path of ProcessNewAreaEvent, then
    ''' switches to the sketch tool. With no selected event it does nothing.
    ''' </summary>
    Public Sub UpdateAreaEvent()
        Dim pCmdItem As ICommandItem

        Try
            If Candidate_EventSelect Is Nothing Then
                Exit Try
            Else
                m_pOrigAreaFeat = Candidate_EventSelect.Feature
                UpdateAreaEventClass = CType(m_pOrigAreaFeat.Class, IFeatureClass)
                SelEventComplete = True
                'Set Sketch tool
                pCmdItem = Application.Document.CommandBars.Find("HEM_Event_Sketch_Tool_10", False, False)
                Application.CurrentTool = pCmdItem
            End If

        Catch eArgExcept As COMException
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
        Catch eArgExcept As Exception
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Returns True when the new shape lies within pWBFeat, or when the user accepts it in
    ''' frmValidateArea. Returns False when the layer is missing, no waterbody intersects, pWBFeat
    ''' is Nothing, or an error occurs.
    ''' </summary>
    Public Function ValidateAreaEvent(ByVal pNewFeat As ESRI.ArcGIS.Geodatabase.IFeature, ByVal pWBFeat As ESRI.ArcGIS.Geodatabase.IFeature,
                                      Optional ByVal bAuto As Boolean = False) As Boolean
        'Validates area events by checking if new event occurs within a waterbody feature
        'MOD: Added additional Optional parameter = bAuto.  This basically tells tool if it was called from the AreaEventAuto.xlate
        '   event.

        Dim pWBFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pWBFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pWBFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pNewFCls As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pSpFilt As ESRI.ArcGIS.Geodatabase.ISpatialFilter
        Dim pWBFSelect As ESRI.ArcGIS.Geodatabase.IFeature = Nothing
        Dim pNewRelOp As ESRI.ArcGIS.Geometry.IRelationalOperator
        Dim bValidate As Boolean = True

        Try

            'Get NHDWATERBODY layer from TOC
            pWBFLayer = GetWBLayer()
            If pWBFLayer Is Nothing Then
                MsgBox("Could not find NHDWATERBODY layer in TOC.", MsgBoxStyle.Information, "HEM: Validate Area Event")
                Return False
            End If

            pWBFClass = pWBFLayer.FeatureClass
            pNewFCls = pNewFeat.Class

            pSpFilt = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            With pSpFilt
                .Geometry = pNewFeat.ShapeCopy
                ' The filter names the new feature class's shape field but searches the waterbody
                ' class, so both classes must use the same shape field name.
                .GeometryField = pNewFCls.ShapeFieldName
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End With

            ' Any one intersecting waterbody is enough for this existence check. The containment
            ' test below uses pWBFeat, not pWBFSelect.
            Using pComReleaser As New ESRI.ArcGIS.ADF.ComReleaser
                ' A non-recycling cursor keeps pWBFSelect valid after the cursor is released at
                ' End Using.
                pWBFCursor = pWBFClass.Search(pSpFilt, False)
                pComReleaser.ManageLifetime(pWBFCursor)
                pWBFSelect = pWBFCursor.NextFeature
            End Using

            'Check if null.  If yes, then feature does not lie within a single waterbody feature
            'If no, then feature lies within the same waterbody feature.
            If pWBFSelect Is Nothing Then

                MsgBox("New Area Event is not within an existing Waterbody feature." & vbCrLf,
                    MsgBoxStyle.OkOnly)

                Return False
            Else
                'Check to see if reachcode for selected waterbody, or event is null, or empty
                If pWBFeat Is Nothing Then
                    MsgBox("No waterbody found for this reachcode.", MsgBoxStyle.Information, "HEM: Validate Area Event")
                    ' Resets the waterbody choice so a later update does not reuse a reachcode
                    ' that has no waterbody.
                    ChangeWaterbody = False
                    Return False
                Else
                    Dim fVal As New frmValidateArea
                    pNewRelOp = pNewFeat.ShapeCopy

                    If pNewRelOp.Within(pWBFeat.ShapeCopy) Then
                        'Do nothing...New feature lies inside a waterbody
                    Else
                        With fVal
                            .NewFeat = pNewFeat
                            .WBFeat = pWBFeat
                            .InputAuto = bAuto
                            .ShowDialog(New Win32Window(m_pApp.hWnd))
                            .Dispose()
                            bValidate = .SuccessfulValidation
                        End With
                    End If
                End If

                Return bValidate
            End If

        Catch eArgExcept As COMException
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
            Return False
        Catch eArgExcept As Exception
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
            Return False
        Finally
            ' The feature taken from the cursor is released here on every path, including the
            ' early returns.
            If pWBFSelect IsNot Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pWBFSelect)
        End Try
    End Function

    ''' <summary>
    ''' Makes every feature layer outside EditWorkspace unselectable during editing.
    ''' ResetSelectableLayers later restores them.
    ''' </summary>
    Public Sub SetSelectableLayers()
        Const sMOD As String = "'SetSelectableLayers'"

        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As IMap
        Dim pEnumLayer As IEnumLayer
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pUID As UID
        Dim pDSet As IDataset

        Try
            pUID = New UID
            pMxDoc = GetHEMApp.Document
            pMap = pMxDoc.FocusMap

            pUID.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
            ' True makes the search recurse into group layers. Each returned layer is used as an
            ' IFeatureLayer below.
            pEnumLayer = pMap.Layers(pUID, True)
            pFLayer = pEnumLayer.Next
            Do Until pFLayer Is Nothing
                ' Invalid layers are skipped, so their FeatureClass is never read.
                If pFLayer.Valid Then
                    pDSet = pFLayer.FeatureClass
                    ' This is a reference comparison of workspace objects, not of their paths.
                    If pDSet.Workspace IsNot EditWorkspace Then
                        'If target layer is not in the current HEM edit workspace, especially from the GO workspace; set the layer from being selected
                        If pFLayer.Selectable = True Then
                            ' Only layers that were selectable are recorded, so a reset never
                            ' turns on a layer the user had switched off. A repeated call adds
                            ' nothing, because the layers are already unselectable.
                            ResetSelectableLayerArray.Add(pFLayer)
                        End If
                        pFLayer.Selectable = False
                    End If
                End If
                pFLayer = pEnumLayer.Next
            Loop

            pMxDoc.UpdateContents()
        Catch eArgExcept As COMException
            showErrorMessage(True, eArgExcept, "COM Error.")
        Catch eArgExcept As Exception
            showErrorMessage(True, eArgExcept, , sMOD)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Turns selection back on for each recorded layer. Errors are swallowed, so a failing layer
    ''' stops the loop silently.
    ''' </summary>
    Public Sub ResetSelectableLayers()
        Const sMOD As String = "'ResetSelectableLayers'"

        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim iLoop As Integer = 0

        Try

            For iLoop = 0 To ResetSelectableLayerArray.Count - 1
                pFLayer = ResetSelectableLayerArray.Element(iLoop)
                pFLayer.Selectable = True
            Next
        Catch eArgExcept As Exception
            'Do nothing.  No error handling code need...simply continue

        End Try

    End Sub
    ''' <summary>
    ''' After a split, every piece still carries the source ReachCode and Permanent_Identifier. This
    ''' query therefore finds all pieces and outlines each in red for the user to accept. Any error
    ''' counts as rejection.
    ''' </summary>
    Public Function AcceptAreaSplit(pEditor As ESRI.ArcGIS.Editor.IEditor) As Boolean
        'Purpose: Checks to see if user agrees with split result
        Dim pQFilt As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter
        Dim sRte As String
        Dim sID As String
        Dim pFeat As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim pFCls As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim iCNT As Integer = 1

        Try
            Dim mxApp = DirectCast(pEditor.Parent, ESRI.ArcGIS.Framework.IApplication)
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = DirectCast(mxApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)

            'Get values for split features
            pEditLayers = pEditor
            pFCls = pEditLayers.CurrentLayer.FeatureClass

            'Get Reachcode and PErmanent_Identifier values
            sRte = Candidate_EventSelect.Route
            sID = Candidate_EventSelect.ID

            'Query for source waterbody feature
            pQFilt.WhereClause = "ReachCode = '" & Replace(sRte, "'", "''") & "'" & " AND " &
                "Permanent_Identifier = '" & Replace(sID, "'", "''") & "'"


            'Get results from query
            pFCursor = pFCls.Search(pQFilt, False)
            pFeat = pFCursor.NextFeature
            Do Until pFeat Is Nothing
                DrawPolygon(pFeat.ShapeCopy, RGB(255, 0, 0))
                pFeat = pFCursor.NextFeature

            Loop

            If MsgBox("Accept these split geometries?", MsgBoxStyle.YesNo, "HEM: Split Event") = MsgBoxResult.No Then
                Return False
            Else
                Return True
            End If

        Catch eArgExcept As Exception
            Return False
        Finally
            ' Releasing the COM cursor frees it before the caller continues editing.
            If pFCursor IsNot Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFCursor)
            pFCursor = Nothing
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Gives every piece found by the source ReachCode and Permanent_Identifier its own new GUID,
    ''' used as both ID and Permanent_Identifier. Once this runs, no feature keeps the source
    ''' identifier.
    ''' </summary>
    Public Sub UpdateSplitAreaEvents(pEditor As ESRI.ArcGIS.Editor.IEditor)
        'Purpose: Adds a unique Permanent_Identifier to a split area event
        '   SPIT_PermanentID, FID
        Dim pQFilt As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter
        Dim sRte As String
        Dim sID As String
        Dim pFeat As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim pFCls As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim iCNT As Integer = 1
        Dim mxApp = DirectCast(pEditor.Parent, ESRI.ArcGIS.Framework.IApplication)
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = DirectCast(mxApp.Document,
            ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Dim pWE As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit2 = DirectCast(pEditor.EditWorkspace,
                ESRI.ArcGIS.Geodatabase.IWorkspaceEdit2)
        Dim bStartEdit As Boolean = False
        Dim sMSG As String

        Try
            'Get values for split features
            sMSG = String.Format("Feature Split  {0}: {1}{2}{2}Split Results:{2}", Candidate_EventSelect.Feature.Class.OIDFieldName, Candidate_EventSelect.Feature.OID, vbCr)
            pEditLayers = pEditor
            pFCls = pEditLayers.CurrentLayer.FeatureClass
            sRte = Candidate_EventSelect.Route
            sID = Candidate_EventSelect.ID

            'Query for source waterbody feature
            pQFilt.WhereClause = "ReachCode = '" & Replace(sRte, "'", "''") & "'" & " AND " & "Permanent_Identifier = '" & Replace(sID, "'", "''") & "'"
            ' The cursor is opened before the identifiers are changed. Features already rewritten
            ' do not stop the loop from reaching the rest.
            pFCursor = pFCls.Search(pQFilt, False)

            If pWE.IsInEditOperation Then
                'Do nothing
            Else
                pEditor.StartOperation()
                bStartEdit = True
            End If


            pFeat = pFCursor.NextFeature
            Do Until pFeat Is Nothing
                'Get next unique ID value
                sID = GetNewGuid()

                'Calculate revised ID values
                CalcIDValues(sID)

                'Assign new unique ID to polygon feature
                If pFeat.Fields.FindField("ID") > -1 Then pFeat.Value(pFeat.Fields.FindField("ID")) = sID
                If pFeat.Fields.FindField("Permanent_Identifier") > -1 Then pFeat.Value(pFeat.Fields.FindField("Permanent_Identifier")) = sID

                'Assign new event date
                pFeat.Value(pFeat.Fields.FindField("EventDate")) = Now
                ' EventDate must exist. Otherwise FindField returns -1, the assignment throws, and
                ' the operation is aborted.
                pFeat.Store()

                'Update MSG Box
                sMSG = sMSG & String.Format("   {0}. Reachcode: {1}  PermID: {2}{3}", iCNT, sRte, UCase(sID), vbCrLf)
                ' Numbers the pieces from 1 in the summary; for example, a split into two lists
                ' pieces 1 and 2.
                iCNT = iCNT + 1

                ' Each feature from the non-recycling cursor is a separate COM object, so it is
                ' released before the next one is fetched.
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeat)
                pFeat = pFCursor.NextFeature
            Loop

            SelEventComplete = False
            ' Cleared so a second split cannot reuse the old source identifiers.
            Candidate_EventSelect = Nothing
            'Reset selectable layers
            ResetSelectableLayers()

            pMxDoc.UpdateContents()
            MsgBox(sMSG, MsgBoxStyle.Information, "HEM: Split Event")


        Catch eArgExcept As COMException
            ' After an abort no operation is open, so the StopOperation in Finally is skipped.
            If bStartEdit Then pEditor.AbortOperation()
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
        Catch eArgExcept As Exception
            If bStartEdit Then pEditor.AbortOperation()
            showErrorMessage(True, eArgExcept, "HEM Error", Nothing)
        Finally
            If (bStartEdit = True) Then
                If (pWE.IsInEditOperation = True) Then
                    pEditor.StopOperation("Split Area Event")
                End If
            End If
            If pFCursor IsNot Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFCursor)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first waterbody with this reachcode, or Nothing when none matches or on error.
    ''' Quotes are doubled so the reachcode cannot end the string literal early. If GetWBLayer
    ''' returns Nothing, the next line throws and the error is shown.
    ''' </summary>
    Public Function GetWBFeatByReach(ByVal sRch As String) As ESRI.ArcGIS.Geodatabase.IFeature
        'Purpose: Finds a NHD waterbody feature that matches a given reachcode
        Dim pWBFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pWBFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pWBFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pQFilt As ESRI.ArcGIS.Geodatabase.IQueryFilter

        pQFilt = New ESRI.ArcGIS.Geodatabase.QueryFilter

        Try
            'Get waterbody featureclass from TOC
            pWBFLayer = GetWBLayer()
            pWBFClass = pWBFLayer.FeatureClass
            If pWBFClass Is Nothing Then Return Nothing

            'Query for waterbody_ID for polygon feature using reachcode and locationname
            pQFilt.WhereClause = "ReachCode = '" & Replace(sRch, "'", "''") & "'"
            pWBFCursor = pWBFClass.Search(pQFilt, False)
            pFeature = pWBFCursor.NextFeature
            If pFeature Is Nothing Then Return Nothing
            Return pFeature


        Catch eArgExcept As COMException
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
            Return Nothing
        Catch eArgExcept As Exception
            showErrorMessage(True, eArgExcept, "HEM Error", Nothing)
            Return Nothing
        Finally
            pWBFClass = Nothing
            pWBFLayer = Nothing
            If pWBFCursor IsNot Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pWBFCursor)
            pWBFCursor = Nothing
            pFeature = Nothing
            ' The return value is already set before Finally runs, so clearing pFeature here does
            ' not affect what the caller receives.
            GC.Collect()
        End Try
    End Function
    ''' <summary>
    ''' Returns the one waterbody intersecting pInGeom. When there are several, the user chooses one
    ''' through SelEvents. Returns Nothing when none matches, the user picks nothing, or on error.
    ''' </summary>
    Public Function GetWBFeatByShape(pInGeom As ESRI.ArcGIS.Geometry.IGeometry) As ESRI.ArcGIS.Geodatabase.IFeature
        'Purpose: check if a waterbody feature by shape
        'Returns: NHD waterbody feature. Otherwise, return nothing
        '   2013.09.23: Modified process so that spatial selection highlights waterbody features that a new waterbody
        '   falls within
        Dim pSpFilt As ESRI.ArcGIS.Geodatabase.ISpatialFilter
        Dim pWBFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pWBFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pWBFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pWBFeat As IFeature
        Dim pSet As ESRI.ArcGIS.esriSystem.ISet

        Try
            'Reset waterbody candidate variable
            Candidate = Nothing

            pSet = New ESRI.ArcGIS.esriSystem.SetClass
            pSpFilt = New ESRI.ArcGIS.Geodatabase.SpatialFilterClass

            'Get waterbody featureclass from TOC
            pWBFLayer = GetWBLayer()
            pWBFClass = pWBFLayer.FeatureClass

            With pSpFilt
                .Geometry = pInGeom
                ' The shape field is assumed to be named SHAPE in the waterbody class.
                .GeometryField = "SHAPE"
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            End With

            pWBFCursor = pWBFClass.Search(pSpFilt, False)
            pWBFeat = pWBFCursor.NextFeature

            If pWBFeat Is Nothing Then
                Return Nothing
            Else
                'return the process to get the feature for only 1 waterbody candidate
                If pWBFClass.FeatureCount(pSpFilt) = 1 Then
                    Return pWBFeat
                End If

                ' The loop starts with the feature already read, so the first intersecting
                ' waterbody is included in the set.
                Do Until pWBFeat Is Nothing
                    pSet.Add(pWBFeat)
                    pWBFeat = pWBFCursor.NextFeature
                Loop

                'Return candidate based on feature selection in Map
                SelEvents(pSet)
                SelEventComplete = False
                If Candidate Is Nothing Then Return Nothing
                If Candidate.Feature IsNot Nothing Then
                    Return Candidate.Feature
                Else
                    Return Nothing
                End If
            End If


        Catch eArgExcept As COMException
            showErrorMessage(True, eArgExcept, "COM Error.", Nothing)
            Return Nothing
        Catch eArgExcept As Exception
            showErrorMessage(True, eArgExcept, "HEM Error", Nothing)
            Return Nothing
        Finally
            If pWBFCursor IsNot Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pWBFCursor)
        End Try
    End Function
#End Region


End Module
