Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' Batch import of features into HEM events.
''' </summary>
''' <remarks>The features of a point, line or polygon layer (all, or the selected ones) become events
''' of a target event class of the same shape, with no prompts while it runs: ImportQCIsOn and
''' BatchDownOn are on, so MakeFlag drops an unresolved tie and SolveNHDTrace an empty path instead
''' of asking. A point is placed by MakeFlag and CreateHEMEvent; a line by flags at its two ends and
''' the "Find Path" trace between them (SolveNHDTrace); a polygon becomes the part of the waterbody
''' it overlaps most. A feature that cannot be placed makes no event and is listed in the report.
''' Each event gets the import QC fields (ApplicationTable.ByImport without the base fields, added to
''' the target when it lacks them) for the review in Import QC: HEMIMPSUCC 1, HEMIMPAPPROVED 0,
''' HEMCAC the flowline candidates within the tolerance (the larger count of a line's two ends, the
''' waterbodies a polygon overlaps), HEMDIST1/HEMDIST2 how far the event's start/end lies from the
''' source's point/start/end, HEMMAXDIST the largest distance of a source vertex from the events,
''' HEMLENGTHPERCCHANGE and HEMAREAPERCCHANGE the change of length/area against the source in
''' percent, HEMLINKFIELD the source's link field value (its OID without a link). Distances are in
''' map units. All events go into one edit operation.</remarks>
Public Class frmImportToEvents

    ''' <summary>
    ''' Caption of the message boxes and of the progress bar; the missing-route message uses "HEM
    ''' Error" instead.
    ''' </summary>
    Private Const m_sTitle As String = "HEM: Import to Events"
    ''' <summary>
    ''' ImportToEvents finds the extension with this CLSID and uses it as the IEditor whose edit
    ''' state gates the run and whose single operation wraps every event created.
    ''' </summary>
    Private Const EDITOR_CLSID As String = "{F8842F20-BB23-11D0-802B-0000F8037368}"

    ''' <summary>
    ''' Must be set before the form loads: loading, the target list and the import all read its
    ''' Document, and it is also assigned to GetHEMApp.
    ''' </summary>
    Public Property Application As IApplication

    ''' <summary>
    ''' Set at the start of each import from the map's ROUTE class. PlaceFlag and CountCandidates
    ''' read it, so they only work after ImportToEvents has set it.
    ''' </summary>
    Private m_pFeatureClass_Route As IFeatureClass

    ''' <summary>What one source feature (or one vertex of a multipoint) gave: its events and QC values.</summary>
    Private Class ImportResult
        ''' <summary>
        ''' An empty list means the placement failed. ImportToEvents counts the result as imported
        ''' only when this holds at least one feature, and WriteQCValues runs only then.
        ''' </summary>
        Public Events As New List(Of IFeature)
        ''' <summary>
        ''' Written into the failure report after the source OID.
        ''' </summary>
        Public FailReason As String = ""
        ''' <summary>
        ''' Goes to HEMCAC. It counts flowlines near the point or ends for points and lines, and
        ''' waterbodies with a positive overlap for polygons.
        ''' </summary>
        Public Candidates As Integer = 0
        ''' <summary>
        ''' The four values are Objects so that an uncomputed value stays DBNull and SetValue writes
        ''' a null. For example, a point result never sets Dist2, so its HEMDIST2 is null.
        ''' </summary>
        Public Dist1 As Object = DBNull.Value
        Public Dist2 As Object = DBNull.Value
        Public LengthPercChange As Object = DBNull.Value
        Public AreaPercChange As Object = DBNull.Value
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Form events"
    ''' <summary>
    ''' Seeds the tolerance from the document and fills the source list with every valid layer the
    ''' UID query returns, except polylines whose browse name ends in "Flowline".
    ''' </summary>
    Private Sub frmImportToEvents_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            GetHEMApp = Application
            Dim pMxDoc As IMxDocument = Application.Document
            ' This is only a default; ImportToEvents parses whatever the box holds when Import is
            ' clicked.
            txtTolerance.Text = CStr(pMxDoc.SearchTolerance)
            ' The True argument makes the enumeration recurse into group layers; each layer
            ' returned is cast to IFeatureLayer below.
            Dim pEnumLayer As IEnumLayer = pMxDoc.FocusMap.Layers(New UID With {.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"}, True)
            pEnumLayer.Reset()
            Dim pLayer As ILayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                ' Invalid layers are skipped because their FeatureClass is not available.
                If pLayer.Valid Then
                    Dim pFeatureClass As IFeatureClass = CType(pLayer, IFeatureLayer).FeatureClass
                    ' The flowlines are the route, not a source.
                    If pFeatureClass.ShapeType <> esriGeometryType.esriGeometryPolyline OrElse Not CType(pFeatureClass, IDataset).BrowseName.EndsWith("Flowline") Then
                        ' The combo item keeps the layer object itself;
                        ' cboSource_SelectedIndexChanged and ImportToEvents cast it back to
                        ' IFeatureLayer.
                        cboSource.Items.Add(New ObjectComboItem(pLayer, pLayer.Name))
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop
        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the event classes the source fits: editable layers of the edit workspace with a
    ''' Permanent_Identifier, not NHD, of the source's shape (a multipoint goes to points).
    ''' </summary>
    Private Sub cboSource_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSource.SelectedIndexChanged
        Try
            cboTarget.Items.Clear()
            ' The target list is cleared first, so clearing the source leaves no stale targets.
            If cboSource.SelectedItem Is Nothing Then Exit Sub
            Dim pFeatureLayer As IFeatureLayer = CType(cboSource.SelectedItem, ObjectComboItem).Object
            Dim pFeatureSelection As IFeatureSelection = pFeatureLayer
            ' Checks "selected only" when the layer has a selection; ImportToEvents reads this to
            ' search the selection set instead of the whole class.
            chkSelected.Checked = pFeatureSelection.SelectionSet.Count > 0
            Dim eShapeType As esriGeometryType = pFeatureLayer.FeatureClass.ShapeType
            ' Multipoints are matched against point classes, because ImportToEvents turns each
            ' vertex into a point event.
            If eShapeType = esriGeometryType.esriGeometryMultipoint Then eShapeType = esriGeometryType.esriGeometryPoint

            Dim pMxDoc As IMxDocument = Application.Document
            Dim pEnumLayer As IEnumLayer = pMxDoc.FocusMap.Layers(New UID With {.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"}, True)
            pEnumLayer.Reset()
            Dim pLayer As ILayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                ' The source is excluded by comparing layer objects, so only that exact layer is
                ' skipped.
                If pLayer.Valid AndAlso pLayer IsNot pFeatureLayer Then
                    Dim pFeatureClass As IFeatureClass = CType(pLayer, IFeatureLayer).FeatureClass
                    ' Every condition must hold: the same shape type, in the edit workspace, a
                    ' Permanent_Identifier field, and a browse name that IsNHDLayer rejects.
                    If pFeatureClass.ShapeType = eShapeType AndAlso IsInEditworkspace(pFeatureClass) AndAlso _
                        pFeatureClass.FindField(ehem_FieldName.PERMANENT_IDENTIFIER.ToString) > -1 AndAlso _
                        Not IsNHDLayer(CType(pFeatureClass, IDataset).BrowseName) Then
                        ' The target item holds the feature class, not the layer, so the import
                        ' writes straight to the class.
                        cboTarget.Items.Add(New ObjectComboItem(pFeatureClass, CType(pFeatureClass, IDataset).BrowseName))
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop
            ' A single candidate is selected automatically; with several, the user must choose.
            If cboTarget.Items.Count = 1 Then cboTarget.SelectedIndex = 0
        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        ' Errors from ImportToEvents, including those rethrown after the edit operation is
        ' aborted, surface here as a message.
        Try
            ImportToEvents()
        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub
#End Region

#Region "Import"
    Private Sub ImportToEvents()
        ' The checks below run in order and each exits without changing data: edit session, both
        ' choices made, then a valid tolerance.
        Dim pEditor As IEditor = Application.FindExtensionByCLSID(New UID With {.Value = EDITOR_CLSID})
        If pEditor.EditState <> esriEditState.esriStateEditing Then
            MsgBox("Start editing before importing.", MsgBoxStyle.Information, m_sTitle)
            Exit Sub
        End If
        If cboSource.SelectedItem Is Nothing OrElse cboTarget.SelectedItem Is Nothing Then
            MsgBox("Choose a source layer and a target event featureclass.", MsgBoxStyle.Information, m_sTitle)
            Exit Sub
        End If
        Dim dTolerance As Double
        ' TryParse uses the current culture. Zero, negative or non-numeric text such as "0" or
        ' "-5" is rejected.
        If Not Double.TryParse(txtTolerance.Text, dTolerance) OrElse dTolerance <= 0 Then
            MsgBox("The search tolerance must be a number above 0.", MsgBoxStyle.Information, m_sTitle)
            Exit Sub
        End If
        Dim pFeatureLayer As IFeatureLayer = CType(cboSource.SelectedItem, ObjectComboItem).Object
        Dim pFeatureClass_Target As IFeatureClass = CType(cboTarget.SelectedItem, ObjectComboItem).Object
        Dim sTarget As String = cboTarget.SelectedItem.ToString

        GetHEMApp = Application
        ' The route class supplies the flowlines for flags and candidate counts; its workspace
        ' becomes the shared RouteWorkspace.
        m_pFeatureClass_Route = GetFCFromTOC("ROUTE", "", Application, False)
        If m_pFeatureClass_Route Is Nothing Then
            MsgBox("No route featureclass (Flowline) found in map document.", MsgBoxStyle.Information, "HEM Error")
            Exit Sub
        End If
        RouteWorkspace = CType(m_pFeatureClass_Route, IDataset).Workspace

        ' The QC fields are added before the target's ApplicationTable is built, so its field
        ' indexes include them. A failure to add them ends the run before any feature is read.
        If Not AddImportFields(pFeatureClass_Target) Then Exit Sub
        Dim pAppTable_Target As New ApplicationTable(CType(pFeatureClass_Target, ITable))
        Dim pAppTable_Source As New ApplicationTable(CType(pFeatureLayer.FeatureClass, ITable))

        ' The link field and the source ID setup are asked before the run, not during it.
        Dim pFormLinkFields As New frmLinkFields
        pFormLinkFields.FromLinkFC = pFeatureLayer.FeatureClass
        pFormLinkFields.ToLinkFC = pFeatureClass_Target
        pFormLinkFields.ShowDialog(New Win32Window(Application.hWnd))
        pFormLinkFields.Dispose()
        ' Stopping here leaves both the schema change above and the data as they are; no event has
        ' been created yet.
        If pFormLinkFields.StopImport Then Exit Sub
        Dim pAppField_LinkSource As ApplicationField = Nothing
        Dim pAppField_LinkTarget As ApplicationField = Nothing
        ' If the link field choice is cancelled, both link fields stay Nothing. HEMLINKFIELD then
        ' gets the source OID and CalcLinkField is skipped.
        If Not pFormLinkFields.LinkFieldCancelled Then
            pAppField_LinkSource = pAppTable_Source.Field(pFormLinkFields.FromLinkField)
            pAppField_LinkTarget = pAppTable_Target.Field(pFormLinkFields.ToLinkField)
        End If
        ' The source feature ID table is asked for once per run, only if it is calculated, the
        ' target has SOURCE_FEATUREID, and it is not set yet.
        If CalcSrcFeatID AndAlso pAppTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 AndAlso Not SrcFeatIdIsSet Then
            Dim pFormSrcFeatIDTab As New frmGetSrcFeatIDTab
            pFormSrcFeatIDTab.ShowDialog(New Win32Window(Application.hWnd))
            pFormSrcFeatIDTab.Dispose()
        End If

        ' The features are read first: the count sizes the progress bar, and no cursor stays open
        ' on a source that may be in the edited workspace.
        Dim pFeatures As New List(Of IFeature)
        Dim pFeatureCursor As IFeatureCursor = Nothing
        If chkSelected.Checked Then
            ' A Nothing filter returns every selected feature.
            CType(pFeatureLayer, IFeatureSelection).SelectionSet.Search(Nothing, False, pFeatureCursor)
        Else
            pFeatureCursor = pFeatureLayer.FeatureClass.Search(Nothing, False)
        End If
        Dim pFeature As IFeature = pFeatureCursor.NextFeature
        Do Until pFeature Is Nothing
            pFeatures.Add(pFeature)
            pFeature = pFeatureCursor.NextFeature
        Loop
        ' The cursor is released as soon as the list is filled.
        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatureCursor)

        Dim pMap As IMap = CType(Application.Document, IMxDocument).FocusMap
        Dim iImported As Integer = 0
        Dim iFailed As Integer = 0
        Dim iEvents As Integer = 0
        Dim sFailReport As String = ""
        Dim bCanceled As Boolean = False
        ' The previous QC flag is kept so it can be restored in Finally. BatchDownOn is simply
        ' reset to False there.
        Dim bImportQCWasOn As Boolean = ImportQCIsOn
        ImportQCIsOn = True
        BatchDownOn = True
        ' The bar's maximum is the number of source features. A multipoint advances it once,
        ' however many vertices it has.
        ESRIProgressBar.ShowProgressBar(m_sTitle, String.Format("Importing {0} feature(s) into {1}...", pFeatures.Count, sTarget), 0, pFeatures.Count, True)
        Try
            ' All events share one edit operation. On an exception it is aborted, so every event
            ' of this run is undone, and the error is rethrown. A cancel leaves the loop normally,
            ' so the events placed before the cancel are kept.
            pEditor.StartOperation()
            Try
                For Each pFeature In pFeatures
                    ' Continue() turns False once the user cancels in the progress dialog.
                    If Not ESRIProgressBar.Instance.Continue() Then
                        bCanceled = True
                        Exit For
                    End If
                    Dim pResults As New List(Of ImportResult)
                    ' A null or empty shape yields one failed result and no QC write.
                    If pFeature.Shape Is Nothing OrElse pFeature.Shape.IsEmpty Then
                        pResults.Add(New ImportResult With {.FailReason = "Empty shape"})
                    Else
                        ' ShapeCopy lets projecting leave the source geometry alone. Projecting
                        ' into the map's spatial reference puts the tolerance, distances, lengths
                        ' and areas in map units.
                        Dim pShape As IGeometry = pFeature.ShapeCopy
                        pShape.Project(pMap.SpatialReference)
                        ' Points, multipoints and polylines each have their own branch; every
                        ' other shape goes to ImportArea.
                        If TypeOf pShape Is IPoint Then
                            pResults.Add(ImportPoint(pShape, pFeatureClass_Target, pAppTable_Target, dTolerance))
                        ElseIf TypeOf pShape Is IMultipoint Then
                            ' Each vertex of a multipoint becomes its own point event.
                            Dim pPointCollection As IPointCollection = pShape
                            For i As Integer = 0 To pPointCollection.PointCount - 1
                                Dim pPoint As IPoint = pPointCollection.Point(i)
                                ' Each vertex gets the multipoint's spatial reference before
                                ' placement, as ImportLine does for a line's ends.
                                pPoint.SpatialReference = pShape.SpatialReference
                                pResults.Add(ImportPoint(pPoint, pFeatureClass_Target, pAppTable_Target, dTolerance))
                            Next
                        ElseIf TypeOf pShape Is IPolyline Then
                            pResults.Add(ImportLine(pShape, pFeatureClass_Target, pAppTable_Target, dTolerance))
                        Else
                            pResults.Add(ImportArea(pShape, pFeatureClass_Target, pAppTable_Target))
                        End If
                        ' QC values are written only onto results that produced events.
                        For Each pResult In pResults
                            If pResult.Events.Count > 0 Then
                                WriteQCValues(pResult, pShape, pFeature, pAppTable_Source, pAppTable_Target, pAppField_LinkSource, pAppField_LinkTarget)
                            End If
                        Next
                    End If
                    ' Counts are per result, not per feature. For example, a multipoint of 3
                    ' vertices with 2 placed adds 2 to imported, 1 to failed, and one report line
                    ' with that OID.
                    For Each pResult In pResults
                        If pResult.Events.Count > 0 Then
                            iImported += 1
                            iEvents += pResult.Events.Count
                        Else
                            iFailed += 1
                            sFailReport &= String.Format("  From OID: {0}  {1}{2}", pFeature.OID, pResult.FailReason, vbCrLf)
                        End If
                    Next
                    ESRIProgressBar.Instance.Increment(String.Format("{0} imported, {1} failed", iImported, iFailed))
                Next
                ' Reached after a finished loop or a cancel; this commits the whole run as one
                ' undoable operation.
                pEditor.StopOperation("HEM: Import to Events")
            Catch ex As Exception
                pEditor.AbortOperation()
                Throw
            End Try
        Finally
            ' Runs after success, cancel or error: the progress bar is closed, the flags are
            ' reset, and network flags from the last line are removed.
            ESRIProgressBar.HideProgressBar()
            ImportQCIsOn = bImportQCWasOn
            BatchDownOn = False
            ClearElements()
            Dim pNetworkFlags As INetworkAnalysisExtFlags = Application.FindExtensionByName("Utility Network Analyst")
            If pNetworkFlags IsNot Nothing Then pNetworkFlags.ClearFlags()
        End Try

        ' Feature Count is the number of source features read. Imported and failed count results,
        ' so for multipoints they can sum to more than that.
        txtResults.Text = String.Format("Import to Events Results{0}{0}From Featurelayer: {1}{0}To Featureclass: {2}{0}Feature Count: {3}{0}{0}" & _
                                        "Successfully imported: {4} ({5} event(s)){0}{0}Failed to import: {6}{0}{7}{8}", _
                                        vbCrLf, pFeatureLayer.Name, sTarget, pFeatures.Count, iImported, iEvents, iFailed, sFailReport, _
                                        If(bCanceled, vbCrLf & "Canceled before the last feature." & vbCrLf, ""))
        CType(pMap, IActiveView).Refresh()
    End Sub

    ''' <summary>
    ''' Adds to the target the import QC fields it lacks (HEMLINKFIELD text, HEMIMPSUCC,
    ''' HEMIMPAPPROVED and HEMCAC small integers, the rest doubles). False, with a message, when a
    ''' field cannot be added, for example while the geodatabase holds a schema lock.
    ''' </summary>
    Private Function AddImportFields(ByVal pFeatureClass_Target As IFeatureClass) As Boolean
        Dim pAppTable As New ApplicationTable(CType(pFeatureClass_Target, ITable))
        Dim sMissing As New List(Of String)
        ' Missing non-base fields are collected first, so the message can list all of them even if
        ' the first AddField fails.
        For Each pAppField As ApplicationField In pAppTable.ByImport
            If Not pAppField.Base AndAlso pAppField.Index < 0 Then sMissing.Add(pAppField.Name)
        Next
        For Each sName As String In sMissing
            Try
                Dim eType As esriFieldType = esriFieldType.esriFieldTypeDouble
                ' Option Compare Text makes these name comparisons case-insensitive.
                If sName = ehem_FieldName.HEMLINKFIELD.ToString Then
                    eType = esriFieldType.esriFieldTypeString
                ElseIf sName = ehem_FieldName.HEMIMPSUCC.ToString OrElse sName = ehem_FieldName.HEMIMPAPPROVED.ToString OrElse sName = ehem_FieldName.HEMCAC.ToString Then
                    eType = esriFieldType.esriFieldTypeSmallInteger
                End If
                ' Strings get length 100; the other types pass 0.
                pFeatureClass_Target.AddField(MakeField(sName, eType, True, If(eType = esriFieldType.esriFieldTypeString, 100, 0)))
            Catch ex As Exception
                logError(ex, "Import to Events: AddField " & sName)
                MsgBox(String.Format("The import QC fields could not be added to {0}: {1}.{2}Add them (or stop editing and try again).", _
                                     CType(pFeatureClass_Target, IDataset).BrowseName, String.Join(", ", sMissing), vbCrLf), MsgBoxStyle.Information, m_sTitle)
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>A point event at the flag MakeFlag puts on the flowline nearest the point.</summary>
    Private Function ImportPoint(ByVal pPoint As IPoint, ByVal pFeatureClass_Target As IFeatureClass, ByVal pAppTable_Target As ApplicationTable, ByVal dTolerance As Double) As ImportResult
        Dim pResult As New ImportResult
        ' The count is made separately from MakeFlag, over the same tolerance envelope, so it is
        ' available even when placement fails.
        pResult.Candidates = CountCandidates(pPoint, dTolerance)
        Dim pFlag As clsEMFlag = PlaceFlag(pPoint, dTolerance, 0)
        If pFlag Is Nothing Then
            ' The reason depends on the count. With 0 candidates nothing was near; with 1 or more,
            ' MakeFlag still gave no flag, as with a dropped tie.
            pResult.FailReason = If(pResult.Candidates = 0, "No flowline within the tolerance", "No single flowline location")
            Return pResult
        End If
        ' Distance in map units from the projected source point to the flag on the flowline.
        pResult.Dist1 = CType(pPoint, IProximityOperator).ReturnDistance(pFlag.Geometry)
        ' CreateHEMEvent returns the new event's Permanent_Identifier; an empty string means no
        ' event was made.
        Dim sPermID As String = CreateHEMEvent(pFlag.Geometry, pFeatureClass_Target, "POINT", pFlag, Nothing, pAppTable_Target)
        If String.IsNullOrEmpty(sPermID) Then
            pResult.FailReason = "Event not created"
            Return pResult
        End If
        Dim pQueryFilter As IQueryFilter = New QueryFilter
        ' The new event is fetched back by its identifier so WriteQCValues can write to it. Only
        ' the first match is used.
        pQueryFilter.WhereClause = String.Format("{0} = '{1}'", ehem_FieldName.PERMANENT_IDENTIFIER.ToString, sPermID)
        Dim pFeatureCursor As IFeatureCursor = pFeatureClass_Target.Search(pQueryFilter, False)
        Dim pFeature As IFeature = pFeatureCursor.NextFeature
        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatureCursor)
        ' If nothing matches, Events stays empty, so the result counts as failed.
        If pFeature IsNot Nothing Then pResult.Events.Add(pFeature)
        Return pResult
    End Function

    ''' <summary>
    ''' Line events along the network path ("Find Path") between flags at the line's two ends: one
    ''' per reach in a single-route class, one with its _M rows in a multi-route class.
    ''' </summary>
    Private Function ImportLine(ByVal pPolyline As IPolyline, ByVal pFeatureClass_Target As IFeatureClass, ByVal pAppTable_Target As ApplicationTable, ByVal dTolerance As Double) As ImportResult
        Dim pResult As New ImportResult
        Dim pPoint_From As IPoint = pPolyline.FromPoint
        Dim pPoint_To As IPoint = pPolyline.ToPoint
        ' The end points are given the polyline's spatial reference before the distance and flag
        ' calls use them.
        pPoint_From.SpatialReference = pPolyline.SpatialReference
        pPoint_To.SpatialReference = pPolyline.SpatialReference
        ' The larger count of the two ends is kept. For example, 1 candidate at the start and 3 at
        ' the end gives 3.
        pResult.Candidates = Math.Max(CountCandidates(pPoint_From, dTolerance), CountCandidates(pPoint_To, dTolerance))
        ' Symbol 1 marks the start flag and 2 the end flag (ImportPoint uses 0). The end is only
        ' tried once the start is placed.
        Dim pFlag_Start As clsEMFlag = PlaceFlag(pPoint_From, dTolerance, 1)
        If pFlag_Start Is Nothing Then
            pResult.FailReason = "No flowline location at its start"
            Return pResult
        End If
        Dim pFlag_End As clsEMFlag = PlaceFlag(pPoint_To, dTolerance, 2)
        If pFlag_End Is Nothing Then
            pResult.FailReason = "No flowline location at its end"
            Return pResult
        End If
        pResult.Dist1 = CType(pPoint_From, IProximityOperator).ReturnDistance(pFlag_Start.Geometry)
        pResult.Dist2 = CType(pPoint_To, IProximityOperator).ReturnDistance(pFlag_End.Geometry)

        ' The two flags are set as the shared start and end line flags before the trace and
        ' CreateHEMEvent run.
        StartLineFlag = pFlag_Start
        EndLineFlag = pFlag_End
        Dim pNetworkFlags As INetworkAnalysisExtFlags = Application.FindExtensionByName("Utility Network Analyst")
        ' Clearing first leaves exactly this line's two edge flags for the trace, not those of the
        ' previous feature.
        pNetworkFlags.ClearFlags()
        pNetworkFlags.AddEdgeFlag(pFlag_Start)
        pNetworkFlags.AddEdgeFlag(pFlag_End)
        Dim pPath As IPolyline = SolveNHDTrace(1)
        If pPath Is Nothing Then
            pResult.FailReason = "No network path between its ends"
            Return pResult
        End If

        ' Both shared holders are reset so events left from the previous feature cannot be picked
        ' up; CreateHEMEvent fills them.
        NewHEMFeat = Nothing
        NewHemFeatArray = New ArrayClass
        Dim sPermID As String = CreateHEMEvent(pPath, pFeatureClass_Target, "LINE", pFlag_Start, pFlag_End, pAppTable_Target)
        ' For a multi-route target, the _M rows are written and the single NewHEMFeat is the
        ' event. Otherwise each element of the array is one event; an empty identifier also falls
        ' through to the array, which then yields nothing.
        If Not String.IsNullOrEmpty(sPermID) AndAlso IsMultiEvent(pFeatureClass_Target) Then
            UpdateMultiRouteEvtTab(pFeatureClass_Target, sPermID)
            If NewHEMFeat IsNot Nothing Then pResult.Events.Add(NewHEMFeat)
        Else
            For i As Integer = 0 To NewHemFeatArray.Count - 1
                pResult.Events.Add(NewHemFeatArray.Element(i))
            Next
        End If
        If pResult.Events.Count = 0 Then pResult.FailReason = "Event not created"
        Return pResult
    End Function

    ''' <summary>
    ''' An area event of the part of the waterbody the polygon overlaps most, with the waterbody's
    ''' reach code.
    ''' </summary>
    Private Function ImportArea(ByVal pPolygon As IPolygon, ByVal pFeatureClass_Target As IFeatureClass, ByVal pAppTable_Target As ApplicationTable) As ImportResult
        Dim pResult As New ImportResult
        Dim pLayer_Waterbody As IFeatureLayer = GetWBLayer()
        If pLayer_Waterbody Is Nothing Then
            pResult.FailReason = "No waterbody layer"
            Return pResult
        End If
        ' Intersects finds every waterbody touching the polygon; the loop below keeps the one with
        ' the largest 2D overlap.
        Dim pSpatialFilter As ISpatialFilter = New SpatialFilter
        pSpatialFilter.Geometry = pPolygon
        pSpatialFilter.GeometryField = pLayer_Waterbody.FeatureClass.ShapeFieldName
        pSpatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
        Dim pShape_Best As IGeometry = Nothing
        Dim pWaterbody_Best As IFeature = Nothing
        Dim dArea_Best As Double = 0
        Dim pFeatureCursor As IFeatureCursor = pLayer_Waterbody.FeatureClass.Search(pSpatialFilter, False)
        Dim pWaterbody As IFeature = pFeatureCursor.NextFeature
        Do Until pWaterbody Is Nothing
            ' The 2D intersection is the part of the waterbody the event would cover.
            Dim pShape As IGeometry = CType(pPolygon, ITopologicalOperator).Intersect(pWaterbody.Shape, esriGeometryDimension.esriGeometry2Dimension)
            Dim dArea As Double = If(pShape.IsEmpty, 0, CType(pShape, IArea).Area)
            ' Waterbodies that only touch have zero overlap area, so they are neither counted nor
            ' chosen.
            If dArea > 0 Then pResult.Candidates += 1
            ' Strictly greater, so on equal areas the first waterbody found wins. For example,
            ' overlaps of 40 and 60 choose the 60 one, with Candidates 2.
            If dArea > dArea_Best Then
                dArea_Best = dArea
                pShape_Best = pShape
                pWaterbody_Best = pWaterbody
            End If
            pWaterbody = pFeatureCursor.NextFeature
        Loop
        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatureCursor)
        ' Still Nothing when no overlap was above zero.
        If pWaterbody_Best Is Nothing Then
            pResult.FailReason = "No underlying waterbody"
            Return pResult
        End If
        Dim iReachCode As Integer = pWaterbody_Best.Fields.FindField(ehem_FieldName.REACHCODE.ToString)
        ' A missing field or a null value gives "", and the value is trimmed, so an all-blank code
        ' also counts as empty.
        Dim sReachCode As String = If(iReachCode > -1 AndAlso Not IsDBNull(pWaterbody_Best.Value(iReachCode)), CStr(pWaterbody_Best.Value(iReachCode)).Trim, "")
        If sReachCode = "" Then
            If Not AllowNullBlankReach Then
                pResult.FailReason = "Null reachcode"
                Return pResult
            End If
            ' When blank reach codes are allowed, a single space is written rather than an empty
            ' string.
            sReachCode = " "
        End If
        ' Unlike points and lines, this asks for the source feature ID on each polygon while the
        ' run is going.
        If CalcSrcFeatID AndAlso pAppTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
            Dim pFormSrcFeatID As New frmSrcFeatID
            pFormSrcFeatID.ShowDialog(New Win32Window(Application.hWnd))
            pFormSrcFeatID.Dispose()
        End If
        MakeAware(pShape_Best, False, False)
        ' The feature is created and stored directly inside the run's edit operation, not through
        ' CreateHEMEvent.
        Dim pFeature As IFeature = pFeatureClass_Target.CreateFeature
        pFeature.Shape = pShape_Best
        If pAppTable_Target.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then pFeature.Value(pAppTable_Target.FieldIndex(ehem_FieldName.REACHCODE)) = sReachCode
        CalcAttributes(pFeature, sReachCode, "", pAppTable_Target)
        pFeature.Store()
        pResult.Events.Add(pFeature)
        ' Since the overlap lies inside the source polygon, this is normally zero or negative. For
        ' example, a source of 100 with an overlap of 60 gives -40. A zero-area source leaves
        ' DBNull.
        Dim dArea_Source As Double = CType(pPolygon, IArea).Area
        If dArea_Source > 0 Then pResult.AreaPercChange = (dArea_Best - dArea_Source) / dArea_Source * 100
        Return pResult
    End Function

    ''' <summary>
    ''' Writes the QC values, the source's attributes of the base import fields the placement does not
    ''' set, and the link field onto the events of one result.
    ''' </summary>
    Private Sub WriteQCValues(ByVal pResult As ImportResult, ByVal pShape_Source As IGeometry, ByVal pFeature_Source As IFeature, _
                              ByVal pAppTable_Source As ApplicationTable, ByVal pAppTable_Target As ApplicationTable, _
                              ByVal pAppField_LinkSource As ApplicationField, ByVal pAppField_LinkTarget As ApplicationField)
        ' The largest distance of a source vertex from the nearest of the events.
        Dim dMaxDist As Double = 0
        ' Points (no point collection) and multipoint vertices use their placement distance Dist1,
        ' or 0 when it is null. Lines and polygons measure every source vertex.
        Dim pPointCollection As IPointCollection = TryCast(pShape_Source, IPointCollection)
        If pPointCollection Is Nothing OrElse TypeOf pShape_Source Is IMultipoint Then
            dMaxDist = If(IsDBNull(pResult.Dist1), 0, CDbl(pResult.Dist1))
        Else
            For i As Integer = 0 To pPointCollection.PointCount - 1
                ' Starts at MaxValue; the caller guarantees at least one event, so it is always
                ' replaced. For example, vertices 0, 2 and 5 from the nearest event give
                ' HEMMAXDIST 5.
                Dim dMin As Double = Double.MaxValue
                For Each pEvent As IFeature In pResult.Events
                    dMin = Math.Min(dMin, CType(pEvent.Shape, IProximityOperator).ReturnDistance(pPointCollection.Point(i)))
                Next
                dMaxDist = Math.Max(dMaxDist, dMin)
            Next
        End If
        ' Summed over all events, since a single-route line gives one event per reach. For
        ' example, a source of 200 and events totalling 250 give +25. Other shapes keep DBNull.
        If TypeOf pShape_Source Is IPolyline AndAlso CType(pShape_Source, IPolyline).Length > 0 Then
            Dim dLength As Double = 0
            For Each pEvent As IFeature In pResult.Events
                dLength += CType(pEvent.Shape, IPolyline).Length
            Next
            pResult.LengthPercChange = (dLength - CType(pShape_Source, IPolyline).Length) / CType(pShape_Source, IPolyline).Length * 100
        End If
        ' The OID is used unless a link field was chosen and the source has a non-null value in
        ' it.
        Dim sLinkValue As String = CStr(pFeature_Source.OID)
        If pAppField_LinkSource IsNot Nothing AndAlso Not IsDBNull(pFeature_Source.Value(pAppField_LinkSource.Index)) Then
            sLinkValue = CStr(pFeature_Source.Value(pAppField_LinkSource.Index))
        End If

        For Each pEvent As IFeature In pResult.Events
            ' Base import fields the placement leaves alone are carried over from the source.
            For Each pAppField As ApplicationField In pAppTable_Target.ByImportAndBase
                ' Fields the target lacks are skipped; the placement fields come from the flowline
                ' or waterbody and are never overwritten.
                If pAppField.Index < 0 Then Continue For
                Select Case pAppField.FieldName
                    Case ehem_FieldName.REACHCODE, ehem_FieldName.REACHRESOLUTION, ehem_FieldName.MEASURE, ehem_FieldName.FMEASURE, ehem_FieldName.TMEASURE
                        Continue For
                    Case ehem_FieldName.SOURCE_FEATUREID
                        ' A calculated source feature ID is left to the placement code; otherwise
                        ' it is copied like any other field.
                        If CalcSrcFeatID Then Continue For
                End Select
                Dim iSource As Integer = pAppTable_Source.FieldIndex(pAppField.Name)
                ' Values are matched by field name; a null in the source leaves the event's value
                ' unchanged.
                If iSource > -1 AndAlso Not IsDBNull(pFeature_Source.Value(iSource)) Then pEvent.Value(pAppField.Index) = pFeature_Source.Value(iSource)
            Next
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMIMPSUCC, 1)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMIMPAPPROVED, 0)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMCAC, pResult.Candidates)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMDIST1, pResult.Dist1)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMDIST2, pResult.Dist2)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMMAXDIST, dMaxDist)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMLENGTHPERCCHANGE, pResult.LengthPercChange)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMAREAPERCCHANGE, pResult.AreaPercChange)
            SetValue(pEvent, pAppTable_Target, ehem_FieldName.HEMLINKFIELD, sLinkValue)
            ' CalcLinkField runs only when both link fields were chosen in frmLinkFields.
            If pAppField_LinkSource IsNot Nothing AndAlso pAppField_LinkTarget IsNot Nothing Then
                CalcLinkField(pFeature_Source, pEvent, pAppField_LinkSource, pAppField_LinkTarget)
            End If
            ' Stored once per event, after every value is set.
            pEvent.Store()
        Next
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>A flag on the flowline at the point (MakeFlag), with its measure; Nothing when none or a tie.</summary>
    Private Function PlaceFlag(ByVal pPoint As IPoint, ByVal dTolerance As Double, ByVal iSymbol As Integer) As clsEMFlag
        ' MakeFlag searches the route class within the tolerance. Nothing passes through
        ' unchanged, which ImportPoint and ImportLine report as failures.
        Dim pFlag As clsEMFlag = MakeFlag(m_pFeatureClass_Route, pPoint, dTolerance, Application, iSymbol, -1)
        If pFlag Is Nothing Then Return Nothing
        ' The flag's measure is copied from the M value of its point on the flowline.
        pFlag.GetPointMeas = CType(pFlag.Geometry, IPoint).M
        Return pFlag
    End Function

    ''' <summary>The flowline candidates MakeFlag chooses from at this point.</summary>
    Private Function CountCandidates(ByVal pPoint As IPoint, ByVal dTolerance As Double) As Integer
        Dim pEnvelope As IEnvelope = pPoint.Envelope
        ' With asRatio False the envelope grows by the tolerance on each side. For example, a
        ' point at (10, 10) with tolerance 2 searches from 8 to 12 in X and Y.
        pEnvelope.Expand(dTolerance, dTolerance, False)
        Dim pCandidates As New Microsoft.VisualBasic.Collection
        ' The result is however many candidates QueryCandidates adds to the collection.
        QueryCandidates(pEnvelope, m_pFeatureClass_Route, pCandidates)
        Return pCandidates.Count
    End Function

    Private Shared Sub SetValue(ByVal pFeature As IFeature, ByVal pAppTable As ApplicationTable, ByVal eField As ehem_FieldName, ByVal vValue As Object)
        ' A field the target lacks is skipped silently, so every QC write works on targets without
        ' some of them.
        Dim iIndex As Integer = pAppTable.FieldIndex(eField)
        If iIndex > -1 Then pFeature.Value(iIndex) = vValue
    End Sub
#End Region

End Class
