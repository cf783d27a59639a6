' Creates line events in a target event feature class from the selected features of a flowline
' route layer, or rewrites one existing event that was picked beforehand, while ArcMap is in an
' edit session. OnClick finds the route layer, the target event class and an optional multi table,
' then groups the selection by unique ReachCode. For each reach code it calls CreateEvtFromRtGeom,
' once for the combined geometry or once per feature, or it calls UpdateEvtFromRtGeom with the
' combined geometry. All writes happen inside one editor operation, which is aborted as a whole if
' an exception escapes. OnClick sets the fields _pFeatureClass_Event, _pTable_Multi and _bIsMulti
' before the helpers read them, and shared variables such as RouteWorkspace, NewHEMID and
' Candidate_EventSelect carry state between the helpers and other forms. The run ends with a text
' report of pass, fail and null-measure counts or, when reports are suppressed, with the last
' written event selected.
Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework


Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI

Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' The class is COM-visible so ArcMap can create it through its ProgId and the three GUIDs below,
''' and it cannot be inherited.
''' </summary>
<ComClass(clsCmdImportSelFlowlines.ClassId, clsCmdImportSelFlowlines.InterfaceId, clsCmdImportSelFlowlines.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdImportSelFlowlines")> _
Public NotInheritable Class clsCmdImportSelFlowlines
	Inherits BaseCommand

#Region "COM GUIDs"
	''' <summary>
	''' ClassId is the CLSID used in the registry key built by ArcGISCategoryRegistration, so
	''' changing it gives the command a new registry identity that earlier registrations no longer
	''' match.
	''' </summary>
	Public Const ClassId As String = "49320195-6DB9-45C6-894F-F3BE2B605149"
	Public Const InterfaceId As String = "E4A37432-51C7-4A5D-876B-202366509C0D"
	Public Const EventsId As String = "DE677A66-1FF0-45A3-A19F-F21B800D7EC5"
#End Region

#Region "COM Registration Function(s)"
	''' <summary>
	''' COM registration calls this when the assembly is registered, and ComVisible False keeps the
	''' helper off the exposed COM interface.
	''' </summary>
	<ComRegisterFunction(), ComVisibleAttribute(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisibleAttribute(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryUnregistration(registerType)
	End Sub

#Region "ArcGIS Component Category Registrar generated code"
	''' <summary>
	''' The doubled braces in the format string escape to literal braces, so a GUID g yields
	''' HKEY_CLASSES_ROOT\CLSID\{g}, and MxCommands.Register records the command's component
	''' category under that key.
	''' </summary>
	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		MxCommands.Register(regKey)

	End Sub
	''' <summary>
	''' Builds the same key as registration, so unregistering removes exactly the category entry
	''' that RegisterFunction added.
	''' </summary>
	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		MxCommands.Unregister(regKey)

	End Sub

#End Region
#End Region

	''' <summary>
	''' Event feature class chosen in the current OnClick; CreateEvtFromRtGeom creates features in
	''' it and UpdateEvtFromRtGeom selects the written event from it.
	''' </summary>
	Private _pFeatureClass_Event As IFeatureClass
	''' <summary>
	''' Multi table paired with the event class; the helpers write multi rows only while this is not
	''' Nothing.
	''' </summary>
	Private _pTable_Multi As ITable
	''' <summary>
	''' Set True whenever the event class is multi, even if no multi table was found, and it
	''' switches the helpers to the FREACHCODE and TREACHCODE fields.
	''' </summary>
	Private _bIsMulti As Boolean
	''' <summary>
	''' Hook kept from OnCreate, used for the document, the status bar, extensions and the window
	''' handle that parents dialogs.
	''' </summary>
	Private _pApplication As IApplication
	''' <summary>
	''' Editor whose state decides Enabled and whose operation brackets the import.
	''' </summary>
	Private _pEditor As IEditor

	Public Sub New()
		MyBase.New()

		m_category = ""
		m_caption = "Import Selected Flowlines"
		m_message = "Import Selected Flowlines"
		m_toolTip = "Import Selected Flowlines"
        m_name = "ImpSelFlowlines"
		' The bitmap is loaded as a resource stored beside this type; on failure the error is only
		' traced and the command runs without an icon.
		Try
            Dim bmp As String = "imgHEMImportFlowlines.bmp"
            m_bitmap = New Bitmap(Me.GetType, bmp)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try

	End Sub

	Public Overrides ReadOnly Property Enabled() As Boolean
		Get

			' Enabled only while editing; if reading the state throws, for example because
			' _pEditor was never set, no Return runs and the getter yields the Boolean default
			' False.
			Try
                If _pEditor.EditState = esriEditState.esriStateNotEditing Then Return False
				Return True
			Catch ex As COMException
				
			Catch ex As Exception
				
			Finally
				
			End Try
		End Get
	End Property
	Public Overrides Sub OnCreate(ByVal hook As Object)
		' Without a hook nothing is stored and later calls that use _pApplication cannot work.
		If hook Is Nothing Then Exit Sub
		' Late-bound assignment of the hook as the application.
		_pApplication = hook
		' Only ArcMap's application enables the command and looks up the editor; any other host
		' leaves it disabled.
		If TypeOf hook Is IMxApplication Then
			m_enabled = True

			' The extension found by this CLSID is assigned to _pEditor and used for the
			' edit-state test and the operation calls.
			Dim ptoolsUID As UID = New UIDClass
			ptoolsUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            _pEditor = _pApplication.FindExtensionByCLSID(ptoolsUID)

		Else
			m_enabled = False
		End If
	End Sub

	Public Overrides Sub OnClick()

        ' The Finally of this Try also runs on every early Exit Sub, so SrcFeatIDCancel is cleared
        ' on every exit and a cancel from the source-id dialog never carries into the next run.
        Try
            ' initialize
            Dim bHasNext As Boolean
            Dim dMeasure_From As Double
            Dim dMeasure_To As Double
            Dim dMeasure_Holder As Double
            Dim pTable_Event As ApplicationTable
            Dim pTable_Multi As ApplicationTable
            Dim pTable_Route As ApplicationTable
            Dim pTable_Update As ApplicationTable
            Dim pDStat As IDataStatistics
            Dim pDSet As IDataset
            Dim pEnumVar As IEnumerator
            Dim pFeat As IFeature
            Dim pFLayer As IFeatureLayer
            Dim pFSel As IFeatureSelection
            Dim pGetSrcFeatTab As frmGetSrcFeatIDTab
            Dim pMxDoc As IMxDocument
            Dim pPolyline_Update As IPolyline
            Dim pQFilter As IQueryFilter
            Dim pStrArray As StrArray
            Dim sReport As String
            Dim sReachcode As String
            Dim sValue As String
            Dim r As Integer
            Dim nullMeasurePt As Integer
            Dim iPass As Integer
            Dim iFail As Integer
            Dim pCurrentCursor As IFeatureCursor
            Dim pCurrentCursor2 As IFeatureCursor
            Dim pCurrentCursor3 As IFeatureCursor
            Dim pAV As IActiveView

            ' Counters and the multi flag are reset each run because fields keep their values
            ' between clicks.
            pTable_Multi = Nothing
            pQFilter = New QueryFilter
            pStrArray = New StrArray
            pMxDoc = _pApplication.Document
            pAV = pMxDoc.ActiveView
            iPass = 0
            iFail = 0
            nullMeasurePt = 0
            _bIsMulti = False
            ' The wait cursor is switched back to the default before each dialog on both the
            ' success path and the error paths.
            Cursor.Current = Cursors.WaitCursor

            ' get target route
            pFLayer = GetLayerFromTOC("ROUTE", "", Nothing)
            ' A layer flagged as ROUTE in the TOC is preferred. Only when none is found is the
            ' layer selected in the TOC used, and only that fallback goes through TestInputs.
            If pFLayer Is Nothing Then
                pFLayer = pMxDoc.SelectedLayer
                If TestInputs(pMxDoc) = False Then Exit Sub
            End If

            ' Valid is False when the layer's data source is broken.
            If pFLayer.Valid = False Then
                MsgBox("Selected Flowline layer is not valid.", vbInformation, "HEM: Import Flowlines")
                Exit Sub
            End If
            pTable_Route = New ApplicationTable(pFLayer.FeatureClass)
            pFSel = pFLayer
            ' An empty selection stops the run before any edit operation starts, so nothing is
            ' written.
            If pFSel.SelectionSet.Count = 0 Then
                MsgBox("Selected Flowline layer has no selected features for import.", vbInformation, "HEM: Import Flowlines")
                Exit Sub
            End If
            pDSet = pFLayer.FeatureClass
            ' RouteWorkspace must be set here, before either helper passes it to GetReachSMDate.
            RouteWorkspace = pDSet.Workspace

            ' get target event
            sValue = EditTarget.cboEditTarget.SelectedItem
            ' sValue holds the target name from the edit-target combo until the unique-value loop
            ' below reuses the variable.
            _pFeatureClass_Event = GetFCFromTOC("EVENT", sValue, Nothing, True)
            If _pFeatureClass_Event Is Nothing Then
                MsgBox("No target event featureclass found in map document.", vbInformation, "HEM: Import Flowlines")
                Exit Sub
            End If
            If Not _pFeatureClass_Event.ShapeType = esriGeometryType.esriGeometryPolyline Then
                MsgBox("Target event featureclass must be a Line featureclass.", vbInformation, "HEM: Import Flowlines")
                Exit Sub
            End If
            ' pDSet now refers to the event class, so the missing-MTab message below names the
            ' event's browse name followed by _M.
            pDSet = _pFeatureClass_Event
            pTable_Event = New ApplicationTable(_pFeatureClass_Event)

            'verify needed information
            If VerifyResolution(_pFeatureClass_Event, pFSel) = False Then Exit Sub

            ' Report header; vbCr breaks lines, and each doubled {0} leaves a blank line.
            sReport = String.Format("Import Flowline Results{0}{0}From Featurelayer: {1}{0}To Featureclass: {2}{0}{0}", vbCr, pFLayer.Name, sValue)

            ' Determined if target event is multi or not
            If IsMultiEvent(_pFeatureClass_Event) Then
                ' _bIsMulti becomes True even when no table is returned, so in that case new
                ' events get the from and to reach code fields but no multi row.
                _pTable_Multi = GetMTabForEvtFC(_pFeatureClass_Event, True)
                If _pTable_Multi Is Nothing Then
                    sReport = String.Format("{0}No MTab found for this event featureclass. Looking for {1}_M{2}", sReport, pDSet.BrowseName, vbCr)
                End If
                _bIsMulti = True
            End If
            If Not _pTable_Multi Is Nothing Then
                ' The wrapper exists only when the table exists; otherwise pTable_Multi stays
                ' Nothing, and the helpers touch it only after checking _pTable_Multi.
                pTable_Multi = New ApplicationTable(_pTable_Multi)
            End If

            ' Gather source feature id info if appropriate
            If CalcSrcFeatID = True Then
                ' The source-feature-id table dialog opens only when the event class has that
                ' field and no value has been set yet. Win32Window makes ArcMap's window the
                ' dialog's owner, and the form is disposed right after it closes.
                If pTable_Event.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
                    If SrcFeatIdIsSet = False Then
                        pGetSrcFeatTab = New frmGetSrcFeatIDTab
                        pGetSrcFeatTab.ShowDialog(New Win32Window(_pApplication.hWnd))
                        pGetSrcFeatTab.Dispose()
                    End If
                End If
            End If

            ' Create unique value list for matching event creation
            Using comReleaser As New ComReleaser
                ' A Nothing filter walks the whole selection, and the ComReleaser frees the cursor
                ' at End Using.
                pFSel.SelectionSet.Search(Nothing, False, pCurrentCursor)
                comReleaser.ManageLifetime(pCurrentCursor)

                ' UniqueValues collapses duplicate reach codes. For example, five selected
                ' features sharing two reach codes give two entries, so the import loop runs
                ' twice.
                pDStat = New DataStatistics
                pDStat.Field = "ReachCode"
                pDStat.Cursor = pCurrentCursor
                pEnumVar = pDStat.UniqueValues
                pEnumVar.Reset()
                bHasNext = pEnumVar.MoveNext
                While bHasNext
                    sValue = pEnumVar.Current.ToString
                    pStrArray.Add(sValue)
                    bHasNext = pEnumVar.MoveNext
                End While
            End Using

            ' for a selected event feature that will be updated instead of creating a new event feature
            If Not Candidate_EventSelect Is Nothing Then
                If Not Candidate_EventSelect.Feature Is Nothing Then
                    ' Wraps the class of the preselected event so UpdateEvtFromRtGeom can look up
                    ' its fields; it stays Nothing when there is no candidate.
                    pTable_Update = New ApplicationTable(Candidate_EventSelect.Feature.Class)
                End If
            End If

            ' The report shows both the number of unique reach codes and the number of selected
            ' features, which can differ.
            sReport = String.Format("{0}Unique Reach Count:  {1}{2}Unique Feature Count:  {3}{2}{2}", sReport, pStrArray.Count, vbCr, pFSel.SelectionSet.Count)

            'create events
            Try
                ' One edit operation spans all reach codes, so one undo reverts the import. Errors
                ' inside CreateEvtFromRtGeom are handled there and only raise iFail, while
                ' exceptions from UpdateEvtFromRtGeom reach the Catch below and abort everything.
                _pEditor.StartOperation()
                For r = 0 To pStrArray.Count - 1
                    ' Progress is shown one-based, so the first reach of 3 reads 1 of 3.
                    _pApplication.StatusBar.Message(0) = String.Format("Importing Selected Flowlines:  {0} of {1} unique Reachcodes and {2} ComIDs.", r + 1, pStrArray.Count, pFSel.SelectionSet.Count)
                    sReachcode = pStrArray.Element(r)
                    ' Apostrophes are doubled for SQL, so A'B becomes 'A''B' in the where clause.
                    pQFilter.WhereClause = String.Format("ReachCode = '{0}'", sReachcode.Replace("'", "''"))

                    Using comReleaser As New ComReleaser
                        ' Only selected features with this reach code feed GetGeomFromCur; the
                        ' cursor is released at End Using, but the returned polyline is kept.
                        pFSel.SelectionSet.Search(pQFilter, False, pCurrentCursor2)
                        comReleaser.ManageLifetime(pCurrentCursor2)
                        pPolyline_Update = GetGeomFromCur(pCurrentCursor2)
                    End Using

                    ' Measures come from the M values at the line ends and are swapped so From is
                    ' not above To; for example, From 87.2 and To 12.0 become 12.0 and 87.2.
                    dMeasure_From = pPolyline_Update.FromPoint.M
                    dMeasure_To = pPolyline_Update.ToPoint.M

                    If dMeasure_From > dMeasure_To Then
                        dMeasure_Holder = dMeasure_From
                        dMeasure_From = dMeasure_To
                        dMeasure_To = dMeasure_Holder
                    End If

                    ' A NaN M means a missing measure. Any comparison with NaN is False, so the
                    ' swap above leaves such values in place, and a geometry is counted once even
                    ' when both ends are NaN.
                    If Double.IsNaN(dMeasure_From) Then
                        nullMeasurePt += 1
                    Else
                        If Double.IsNaN(dMeasure_To) Then
                            nullMeasurePt += 1
                        End If
                    End If

                    ' create the line events
                    If TestMultiGeom(pPolyline_Update) = True Then
                        'multipart or multiple feature geometry
                        If UpdateWholeReachFeature Then
                            ' In whole-reach update mode the combined geometry rewrites the
                            ' preselected event, and this branch adds to neither iPass nor iFail.
                            UpdateEvtFromRtGeom(pPolyline_Update, sReachcode, dMeasure_From, dMeasure_To, pTable_Event, pTable_Multi, pTable_Update)
                        Else
                            ' Otherwise one new event is made for the whole reach code from the
                            ' combined geometry.
                            If CreateEvtFromRtGeom(pPolyline_Update, sReachcode, dMeasure_From, dMeasure_To, pTable_Event, pTable_Multi) Then
                                iPass += 1
                            Else
                                iFail += 1
                            End If
                        End If
                    Else
                        'single geometry
                        Using comReleaser As New ComReleaser
                            ' For single geometries the same filter is run again so each feature
                            ' becomes its own event.
                            pFSel.SelectionSet.Search(pQFilter, False, pCurrentCursor3)
                            comReleaser.ManageLifetime(pCurrentCursor3)

                            pFeat = pCurrentCursor3.NextFeature

                            Do Until pFeat Is Nothing
                                ' ShapeCopy gives a separate geometry, so the processing done in
                                ' the helper does not alter the route feature's own shape object.
                                pPolyline_Update = pFeat.ShapeCopy

                                'extract reach code
                                If pTable_Route.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then
                                    ' The reach code is read from the feature's own field and
                                    ' replaces the loop value; it is blank when the route class
                                    ' lacks the field.
                                    sReachcode = CStr(pFeat.Value(pTable_Route.FieldIndex(ehem_FieldName.REACHCODE)))
                                Else
                                    sReachcode = String.Empty
                                End If

                                ' The same swap and NaN counting rules apply per feature.
                                dMeasure_From = pPolyline_Update.FromPoint.M
                                dMeasure_To = pPolyline_Update.ToPoint.M

                                If dMeasure_From > dMeasure_To Then
                                    dMeasure_Holder = dMeasure_From
                                    dMeasure_From = dMeasure_To
                                    dMeasure_To = dMeasure_Holder
                                End If

                                If Double.IsNaN(dMeasure_From) Then
                                    nullMeasurePt += 1
                                Else
                                    If Double.IsNaN(dMeasure_To) Then
                                        nullMeasurePt += 1
                                    End If
                                End If

                                ' In whole-reach update mode this path only counts null measures
                                ' and writes nothing.
                                If UpdateWholeReachFeature = False Then
                                    'create the line event
                                    If CreateEvtFromRtGeom(pPolyline_Update, sReachcode, dMeasure_From, dMeasure_To, pTable_Event, pTable_Multi) Then
                                        iPass += 1
                                    Else
                                        iFail += 1
                                    End If
                                End If

                                ' Each feature is released before the next is fetched, so COM
                                ' references do not pile up over a large selection.
                                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeat)
                                pFeat = pCurrentCursor3.NextFeature
                            Loop
                        End Using
                    End If

                Next r
                ' The operation name given here is what the edit session shows for undo.
                _pEditor.StopOperation("Import of Selected Flowlines")
            Catch ex As Exception
                ' Aborting rolls back every edit of this run; the wrapped exception then reaches
                ' the outer Catch Exception, which shows it.
                _pEditor.AbortOperation()
                Throw New ApplicationException("error during import of selected flowlines", ex)
            End Try

            'refresh active view
            GetAV.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, GetAV.Extent)

            ' The final counts are appended to the header built earlier.
            sReport = sReport & "Successfully Imported Flowlines:  " & iPass & vbCr & "Failed to Import Flowlines:  " & iFail & vbCr & "Flowlines with Null Measures:  " & nullMeasurePt

            Cursor.Current = Cursors.Default
            ' The report is shown in a modal dialog owned by ArcMap's window and disposed after it
            ' closes.
            If SuppressOutputReports = False Then
                Dim pTextReport As New frmTextReport
                pTextReport.Application = _pApplication
                pTextReport.txtTextReport.Text = sReport
                pTextReport.Text = "HEM: Import Flowlines Report"
                pTextReport.ShowDialog(New Win32Window(_pApplication.hWnd))
                pTextReport.Dispose()
            Else
                ' With reports suppressed, the event ID that the helpers stored in NewHEMID is
                ' selected instead, and a blank ID skips this step.
                If NewHEMID.Trim = "" Then
                Else
                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                    ' Selects by Permanent_Identifier with quotes escaped; refreshing the
                    ' selection phase before and after redraws both the old and the new selection.
                    SelectNewFeature(String.Concat("Permanent_Identifier = '", NewHEMID.Replace("'", "''"), "'"), _pFeatureClass_Event)

                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                End If
            End If

        Catch ex As COMException
            ' The cursor is restored before the error dialog appears.
            Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            'reset flags
            SrcFeatIDCancel = False
        End Try

	End Sub


	''' <summary>
	''' Builds one event feature, and at most one multi row, from the given geometry and measures.
	''' It returns True after storing them and False after showing any error itself, so OnClick
	''' counts failures without aborting the edit operation.
	''' </summary>
	Private Function CreateEvtFromRtGeom(ByVal pPolyline As IPolyline, _
						ByVal sReachcode As String, _
						ByVal dMeasure_From As Double, _
						ByVal dMeasure_To As Double, _
						ByVal pAppTable_Event As ApplicationTable, _
						ByVal pAppTable_Multi As ApplicationTable) As Boolean
        Try

            ' initialize
            Dim pFeat As IFeature
            Dim svFDate As Object
            Dim pRow As IRow
            Dim pSym As ISymbol

            pSym = New SimpleMarkerSymbol
            'set symbol draw Option
            pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen

            ' define symbol for flashing event
            pSym = MakeLineSym(RGB(255, 0, 0), 5)
            ' set symbol draw Option
            pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen

            ' The geometry is flashed, then passed through MakeAware and Simplify before it
            ' becomes the feature's shape, so the stored shape is the processed one.
            Flash(pPolyline, 2, 50)
            MakeAware(pPolyline, False, False)
            Simplify(CType(pPolyline, ITopologicalOperator2))

            ' The route date comes from the route workspace by reach code; Nothing is turned into
            ' DBNull so the checks below handle a single missing value.
            svFDate = GetReachSMDate(RouteWorkspace, sReachcode)
            If svFDate Is Nothing Then svFDate = System.DBNull.Value

            ' CreateFeature makes a new row, but the values set on it persist only when Store is
            ' called.
            pFeat = _pFeatureClass_Event.CreateFeature
            pFeat.Shape = pPolyline

            ' Multi events get the reach code in both the from and the to reach code fields and no
            ' route date; single events get REACHCODE and REACHSMDATE.
            If _bIsMulti = True Then

                ' Reach Code
                If pAppTable_Event.FieldIndex(ehem_FieldName.FREACHCODE) > -1 Then
                    pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.FREACHCODE)) = sReachcode
                End If
                If pAppTable_Event.FieldIndex(ehem_FieldName.TREACHCODE) > -1 Then
                    pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.TREACHCODE)) = sReachcode
                End If
            Else
                ' Reach Code
                If pAppTable_Event.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then
                    pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.REACHCODE)) = sReachcode
                End If

                ' Route Date
                If pAppTable_Event.FieldIndex(ehem_FieldName.REACHSMDATE) > -1 Then
                    ' Only a real date is written. DBNull or Date.MinValue counts as missing and
                    ' becomes null when the field allows it, otherwise Date.MinValue. AndAlso
                    ' keeps Convert.ToDateTime from running on DBNull.
                    If Not svFDate Is System.DBNull.Value AndAlso Not Date.Equals(Convert.ToDateTime(svFDate), Date.MinValue) Then
                        pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.REACHSMDATE)) = svFDate
                    Else
                        If pFeat.Fields.Field(pAppTable_Event.FieldIndex(ehem_FieldName.REACHSMDATE)).IsNullable = True Then
                            pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.REACHSMDATE)) = System.DBNull.Value
                        Else
                            pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.REACHSMDATE)) = Date.MinValue
                        End If
                    End If
                End If
            End If

            ' Measures
            If pAppTable_Event.FieldIndex(ehem_FieldName.FMEASURE) > -1 Then
                ' Each measure is written only when its field exists; a missing field is skipped
                ' without error.
                pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.FMEASURE)) = dMeasure_From
            End If
            If pAppTable_Event.FieldIndex(ehem_FieldName.TMEASURE) > -1 Then
                pFeat.Value(pAppTable_Event.FieldIndex(ehem_FieldName.TMEASURE)) = dMeasure_To
            End If

            Dim sFinalID As String

            ' With reports shown, the source-id dialog opens only while SrcFeatID is blank. With
            ' reports suppressed, it opens for every event as long as the user has not cancelled,
            ' the option is on and the field exists.
            If SuppressOutputReports = False Then
                ' Source Feature ID
                If String.IsNullOrEmpty(SrcFeatID.Trim) = True AndAlso SrcFeatIDCancel = False AndAlso CalcSrcFeatID = True AndAlso pAppTable_Event.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
                    Dim GetSrcFeatTab As New frmSrcFeatID
                    GetSrcFeatTab.ShowDialog(New Win32Window(_pApplication.hWnd))
                    GetSrcFeatTab.Dispose()
                End If
            Else
                If SrcFeatIDCancel = False AndAlso CalcSrcFeatID = True AndAlso pAppTable_Event.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
                    Dim GetSrcFeatTab As New frmSrcFeatID
                    GetSrcFeatTab.ShowDialog(New Win32Window(_pApplication.hWnd))
                    GetSrcFeatTab.Dispose()
                End If
            End If

            ' CalcAttributes fills the remaining attributes and returns the event's ID, which
            ' links the multi row and becomes NewHEMID.
            sFinalID = CalcAttributes(pFeat, sReachcode, "", Nothing)

            ' Store must come after all attributes are set, and before the multi row is created.
            pFeat.Store()

            If _bIsMulti = True Then
                ' for multi tables
                If Not _pTable_Multi Is Nothing Then
                    ' The multi row receives the same reach code and measures, and CalcAttributes
                    ' with sFinalID ties it to the stored event.
                    pRow = _pTable_Multi.CreateRow
                    CalcAttributes(pRow, sReachcode, sFinalID, Nothing)

                    If pAppTable_Multi.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then
                        pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.REACHCODE)) = sReachcode
                    End If

                    ' Measures
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.FMEASURE) > -1 Then
                        pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.FMEASURE)) = dMeasure_From
                    End If
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.TMEASURE) > -1 Then
                        pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.TMEASURE)) = dMeasure_To
                    End If
                    pRow.Store()
                End If
            End If

            ' NewHEMID is overwritten for each event created, so after the loop it holds the last
            ' one, which OnClick may select.
            NewHEMID = sFinalID
            ' Lets an open repair dialog drop the error row that the import resolved.
            If Not Dialog_RepairCont Is Nothing Then Dialog_RepairCont.RemoveErrFromGrid()

            Return True
        Catch ex As COMException
            ' The error is shown and swallowed here, and the editor operation stays open for the
            ' remaining reach codes.
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        End Try
	End Function
	''' <summary>
	''' Validates the fallback layer taken from the TOC selection. It shows a message and returns
	''' False at the first failed check; the checks run in order, so Nothing is tested before Valid,
	''' and the layer type before the cast below.
	''' </summary>
	Private Function TestInputs(ByVal pMxDoc As IMxDocument) As Boolean
		Try
			If pMxDoc.SelectedLayer Is Nothing Then
                MsgBox("Must select Flowline layer in the TOC. Line Events will be imported from the selected layer.", vbInformation, "HEM: Import Flowlines")
				Return False
			End If
			If Not pMxDoc.SelectedLayer.Valid Then
                MsgBox("Selected layer is not valid. Verify data source.", vbInformation, "HEM: Import Flowlines")
				Return False
			End If
            ' Option Compare Text makes this comparison case-insensitive, so "create line event"
            ' also passes.
            If Not EditTask.cboEditTask.SelectedItem = "Create Line Event" Then
                MsgBox("Edit Task must be set to Create Line Event.", vbInformation, "HEM: Import Flowlines")
                Return False
            End If
			' Requiring IGeoFeatureLayer excludes group, table and raster layers, so the
			' assignment to IFeatureLayer below does not fail.
			If Not TypeOf pMxDoc.SelectedLayer Is IGeoFeatureLayer Then
                MsgBox("Selected layer must be a single featurelayer. Not a workspace, table, group or raster layer.", vbInformation, "HEM: Import Flowlines")
				Return False
			End If

			' get target flowline
			Dim pFLayer As IFeatureLayer
			pFLayer = pMxDoc.SelectedLayer
			' Events are line events, so only polyline layers are accepted.
			If Not pFLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                MsgBox("Selected layer in TOC must be a polyline layer. (NHDFlowlines)", vbInformation, "HEM: Import Flowlines")
				Return False
			End If

			Return True
		Catch ex As COMException
			showErrorMessage(True, ex, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally
		End Try
    End Function
    ''' <summary>
    ''' Rewrites the preselected candidate event with the given geometry, attributes and a rebuilt
    ''' multi row, then refreshes the open dialogs and selects the event. It returns quietly when
    ''' there is no candidate, and it wraps and rethrows errors so OnClick aborts the whole
    ''' operation.
    ''' </summary>
    Private Sub UpdateEvtFromRtGeom(ByVal pPolyline_Route As IPolyline, _
                    ByVal sReachcode As String, _
                    ByVal dMeasure_From As Double, _
                    ByVal dMeasure_To As Double, _
                    ByVal pAppTable_Event As ApplicationTable, _
                    ByVal pAppTable_Multi As ApplicationTable, _
                    ByVal pAppTable_Update As ApplicationTable)
        Dim pAV As IActiveView
        Dim pFeat As IFeature
        Dim svFDate As Object
        Dim pRow As IRow
        ' sUID stays empty when the class has no permanent identifier field, and the multi query
        ' and the final selection then use that empty ID.
        Dim sUID As String = ""

        Try
            pAV = GetAV()

            ' The TypeOf test is also False for Nothing, so a missing feature exits here.
            If Not Candidate_EventSelect Is Nothing AndAlso TypeOf Candidate_EventSelect.Feature Is IFeature Then
                pFeat = Candidate_EventSelect.Feature
            Else
                Exit Sub
            End If

            If pFeat Is Nothing Then Exit Sub

            ' Here the geometry is processed before it is flashed, and Clone is assigned so the
            ' feature does not share the caller's polyline object.
            MakeAware(pPolyline_Route, False, False)

            Simplify(CType(pPolyline_Route, ITopologicalOperator2))
            Flash(pPolyline_Route, 2, 100)

            pFeat.Shape = Clone(pPolyline_Route) 'update geometry
            svFDate = GetReachSMDate(RouteWorkspace, sReachcode)
            If svFDate Is Nothing Then svFDate = System.DBNull.Value

            ' Field indexes come from pAppTable_Update, which wraps the candidate's own class.
            If _bIsMulti = True Then
                ' Reach Code
                If pAppTable_Update.FieldIndex(ehem_FieldName.FREACHCODE) > -1 Then pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.FREACHCODE)) = sReachcode
                If pAppTable_Update.FieldIndex(ehem_FieldName.TREACHCODE) > -1 Then pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.TREACHCODE)) = sReachcode
            Else
                ' Reach Code
                If pAppTable_Update.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.REACHCODE)) = sReachcode

                ' Route Date
                If pAppTable_Update.FieldIndex(ehem_FieldName.REACHSMDATE) > -1 Then
                    ' Same date rule as for new events: DBNull or Date.MinValue becomes null when
                    ' the field allows it, otherwise Date.MinValue.
                    If Not svFDate Is System.DBNull.Value AndAlso Not Date.Equals(Convert.ToDateTime(svFDate), Date.MinValue) Then
                        pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.REACHSMDATE)) = svFDate
                    Else
                        If pFeat.Fields.Field(pAppTable_Update.FieldIndex(ehem_FieldName.REACHSMDATE)).IsNullable = True Then
                            pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.REACHSMDATE)) = System.DBNull.Value
                        Else
                            pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.REACHSMDATE)) = Date.MinValue
                        End If
                    End If
                End If
            End If

            ' Measures
            If pAppTable_Update.FieldIndex(ehem_FieldName.FMEASURE) > -1 Then
                pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.FMEASURE)) = dMeasure_From
            End If
            If pAppTable_Update.FieldIndex(ehem_FieldName.TMEASURE) > -1 Then
                pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.TMEASURE)) = dMeasure_To
            End If

            ' The field test uses the target event table, and the dialog opens whenever the option
            ' is on, with no check of SrcFeatID or the cancel flag.
            If CalcSrcFeatID = True AndAlso pAppTable_Event.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
                Dim GetSrcFeatTab As New frmSrcFeatID
                GetSrcFeatTab.ShowDialog(New Win32Window(_pApplication.hWnd))
                GetSrcFeatTab.Dispose()
            End If

            'event date
            If pAppTable_Update.FieldIndex(ehem_FieldName.EVENTDATE) > -1 Then
                ' The event date is set to the time of this edit.
                pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.EVENTDATE)) = Now()
            End If

            'uid field
            If pAppTable_Update.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then
                ' An existing ID is kept; Convert.ToString turns DBNull into an empty string, so a
                ' null or blank ID gets a new GUID.
                sUID = Convert.ToString(pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)))
                If String.IsNullOrEmpty(sUID.Trim) = True Then
                    sUID = GetNewGuid()
                    pFeat.Value(pAppTable_Update.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)) = sUID
                End If
            End If

            ' Calculate ID Values
            If pAppTable_Update.FieldIndex(ehem_FieldName.COMID) > -1 OrElse pAppTable_Update.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then
                ' CalcIDValues receives the ID kept or created above.
                CalcIDValues(sUID)
            End If

            ' The feature is stored before the multi rows are rebuilt.
            pFeat.Store()

            ' Existing multi rows with this ID are deleted and one is recreated, so repeated
            ' updates do not leave duplicate rows.
            If _bIsMulti = True And Not _pTable_Multi Is Nothing Then
                Dim pQFilt As IQueryFilter
                pQFilt = New QueryFilter
                pQFilt.WhereClause = String.Format("Permanent_Identifier = '{0}'", sUID.Replace("'", "''"))
                ' Delete MTAB event if exists
                If pAppTable_Multi.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then
                    If _pTable_Multi.RowCount(pQFilt) > 0 Then
                        _pTable_Multi.DeleteSearchedRows(pQFilt)
                        pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                    End If
                End If

                ' Double.Epsilon is the smallest positive double, so this holds only when the
                ' measures rounded to five decimals differ. For example, 4.123451 and 4.123449
                ' both round to 4.12345 and give no row, while 4.1 and 7.3 give one.
                If Math.Abs(Math.Round(dMeasure_From, 5) - Math.Round(dMeasure_To, 5)) >= Double.Epsilon Then
                    pRow = _pTable_Multi.CreateRow
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.REACHCODE)) = sReachcode

                    ' Measures
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.FMEASURE) > -1 Then
                        pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.FMEASURE)) = dMeasure_From
                    End If
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.TMEASURE) > -1 Then
                        pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.TMEASURE)) = dMeasure_To
                    End If

                    ' Route Date
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.REACHSMDATE) > -1 Then
                        If Not svFDate Is System.DBNull.Value AndAlso Not Date.Equals(Convert.ToDateTime(svFDate), Date.MinValue) Then
                            pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.REACHSMDATE)) = svFDate
                        Else
                            If pRow.Fields.Field(pAppTable_Multi.FieldIndex(ehem_FieldName.REACHSMDATE)).IsNullable = True Then
                                pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.REACHSMDATE)) = System.DBNull.Value
                            Else
                                pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.REACHSMDATE)) = Date.MinValue
                            End If
                        End If
                    End If

                    ' The permanent identifier links the new multi row to the updated event.
                    If pAppTable_Multi.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then pRow.Value(pAppTable_Multi.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)) = sUID
                    pRow.Store()
                End If
            End If

            'update NewHEMID
            NewHEMID = sUID

            'update sync form
            Candidate_EventSelect.SuccessfulEdit = True

            ' SuccessfulEdit is set just before this test, and the sync dialog then refreshes its
            ' current row.
            If Candidate_EventSelect.SuccessfulEdit = True Then
                If Not Dialog_SyncEvents Is Nothing Then Dialog_SyncEvents.RefreshGridRow()
            End If

            SelEventComplete = False

            'update QAQC form
            If Not Dialog_QAQC Is Nothing Then Dialog_QAQC.NewOIDs.Add(pFeat.OID)
            ' NewOIDs holds only this feature's OID while the QAQC grid updates, and is emptied
            ' afterwards.
            If Not Dialog_QAQC Is Nothing Then
                Dialog_QAQC.UpdateDataGrid()
                Dialog_QAQC.NewOIDs.RemoveAll()
            End If

            'update repair form
            If Not Dialog_RepairCont Is Nothing Then Dialog_RepairCont.RemoveErrFromGrid()

            ' The selection phase is redrawn before the updated event is selected.
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)


            'highlight new event feature
            SelectNewFeature(String.Format("Permanent_Identifier = '{0}'", sUID.Replace("'", "''")), _pFeatureClass_Event)

            ' DoEvents lets pending window messages run so the new selection is processed before
            ' the final redraws.
            System.Windows.Forms.Application.DoEvents()
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)

        Catch ex As Exception
			' Wraps any error with context, and OnClick's Catch then aborts the edit operation.
			Throw New System.ApplicationException("unable to update event from route geometry", ex)
		End Try
	End Sub
End Class
