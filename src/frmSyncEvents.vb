Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports System
Imports System.Data
Imports System.Resources

''' <summary>
''' Dialog that lists hydro event features whose reach dates are out of step with the reach code
''' maintenance table. It lets the user zoom to, flash, auto-match, re-trace and accept each one.
''' Registers itself in mdlShared.Dialog_SyncEvents so shared edit code can reach its buttons and
''' grid.
''' </summary>
Public Class frmSyncEvents

#Region " Variable declarations "

    Private m_pApp As ESRI.ArcGIS.Framework.IApplication
    ''' <summary>
    ''' Cached NHDReachCodeMaintenance table, opened on first use by GetReachReachSMDate.
    ''' </summary>
    Private m_pTabReachCodeComID As ESRI.ArcGIS.Geodatabase.ITable  '** Required for 10 version of sude
    ''' <summary>
    ''' SyncEvent objects keyed by Permanent_Identifier, one per grid row; rebuilt by FillEventGrid.
    ''' </summary>
    Private m_collSyncEvents As Collection
    Private m_CurrSelectedEvent As SyncEvent
    ''' <summary>
    ''' Line event whose previewed trace Accept Match will write back.
    ''' </summary>
    Private m_PrevFeat As ESRI.ArcGIS.Geodatabase.IFeature
    ''' <summary>
    ''' Features found out of date by DetectHydroChange; the source of the grid rows.
    ''' </summary>
    Private m_pSetEventsSync As ESRI.ArcGIS.esriSystem.ISet
    Private brushNeedsEdit As System.Drawing.Brush
    Private brushMatches As System.Drawing.Brush
    Private brushUnabletoMatch As System.Drawing.Brush
    Private fontBold As System.Drawing.Font
#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region " Form Properties "

    Public Property Application() As ESRI.ArcGIS.Framework.IApplication
        Get
            Return m_pApp
        End Get
        Set(value As ESRI.ArcGIS.Framework.IApplication)
            m_pApp = value
        End Set
    End Property

#End Region

#Region " Form Events "

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        Try
            'Set tooltips
            tipSyncForm.SetToolTip(Me.cmdAutoMatch, "Click to Auto Match Events")
            tipSyncForm.SetToolTip(Me.cmdEditPoints, "Click to Synch Point Event")
            tipSyncForm.SetToolTip(Me.cmdPreviewTrace, "Click to Preview Line Event Synch")
            tipSyncForm.SetToolTip(Me.cmdZoomTo, "Click to Zoom To selected feature in Synch Form")
            brushNeedsEdit = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
            brushMatches = New System.Drawing.SolidBrush(System.Drawing.Color.Green)
            brushUnabletoMatch = New System.Drawing.SolidBrush(System.Drawing.Color.Brown)
            fontBold = New System.Drawing.Font(Me.grdEvents.Font.Name, Me.grdEvents.Font.Size, Drawing.FontStyle.Bold)
            mdlShared.Dialog_SyncEvents = Me

            'If user opens the sync form, make sure they are working at the application focus Map.
            'This will be useful if there are more than one data frames in the ArcMap Table of contents.
            Dim pMxDoc As IMxDocument
            Dim pApp As ESRI.ArcGIS.Framework.IApplication = GetHEMApp()
            pMxDoc = CType(pApp.Document, IMxDocument)
            Dim pMap As IMap
            pMap = pMxDoc.FocusMap
            ' Refreshing the selection phase both before and after ClearSelection redraws the area
            ' of the old selection as well as the cleared one. No stale selection highlight stays
            ' on screen when the dialog opens.
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            pMap.ClearSelection()
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
    End Sub

#End Region

#Region "Button Click Events"

    Private Sub cmdAutoMatch_Click(sender As Object, e As System.EventArgs) Handles cmdAutoMatch.Click
        'Matches selected feature with the sender layer
        Dim pEvtFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Try
            If m_CurrSelectedEvent Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If
            If m_CurrSelectedEvent.GeoDBFeature Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If

            pEvtFeature = m_CurrSelectedEvent.GeoDBFeature ' Event Feature

            ' Dispatches on geometry type. A type other than point, polyline or polygon does
            ' nothing.
            If pEvtFeature.Shape.GeometryType = esriGeometryType.esriGeometryPoint Then
                MatchPoint(pEvtFeature)
            ElseIf pEvtFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                MatchLine(pEvtFeature)
            ElseIf pEvtFeature.ShapeCopy.GeometryType = esriGeometryType.esriGeometryPolygon Then
                MatchArea(pEvtFeature)
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Private Sub cmdEditPoints_Click(sender As Object, e As System.EventArgs) Handles cmdEditPoints.Click
        'Starts the appropriate edittask as the selected event type and the current datagrid record.
        'The navigation to show the datarecor in the datagrid is disabled so that the user can't move
        'down the datagrid view and disrupt this selection.

        Dim pEvtFeature As IFeature
        Try
            If m_CurrSelectedEvent Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If
            If m_CurrSelectedEvent.GeoDBFeature Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If

            pEvtFeature = m_CurrSelectedEvent.GeoDBFeature ' Event Feature

            Dim pCandidateFeature As New clsCandidate
            pCandidateFeature.Feature = pEvtFeature
            mdlShared.Candidate_EventSelect = pCandidateFeature
            Dim pCmdItem As ICommandItem

            'Select the appropriate task for this geometry.
            Select Case pEvtFeature.Shape.GeometryType
                Case esriGeometryType.esriGeometryPoint
                    ' These strings must equal items in the edit task combo exactly. Otherwise
                    ' SelectedItem is not set and the wrong task stays active.
                    EditTask.cboEditTask.SelectedItem = "Update Point Event"
                Case esriGeometryType.esriGeometryPolyline
                    EditTask.cboEditTask.SelectedItem = "Update Line Event"
                Case esriGeometryType.esriGeometryPolygon
                    EditTask.cboEditTask.SelectedItem = "Update Area Event"

                    'For area events we have gather some extra information from the record and put the
                    'cursor ready to start drawing a polygon. (The cursor gets set by the button click
                    'in UpdateAreaEvent.
                    Dim strRoute As String
                    ' Area events also need the edit target set to the event's feature class and
                    ' the candidate's route set to its trimmed ReachCode before UpdateAreaEvent
                    ' runs.
                    Dim setEditFeature As String
                    setEditFeature = m_CurrSelectedEvent.EventTabName
                    strRoute = pEvtFeature.Value(pEvtFeature.Fields.FindField("ReachCode"))
                    EditTarget.cboEditTarget.SelectedItem = setEditFeature
                    pCandidateFeature.Route = Trim(strRoute)
                    mdlShared.UpdateAreaEvent()
                Case Else
                    ' Unsupported geometry leaves before the sketch tool is activated or the sync
                    ' graphic is cleared.
                    Exit Sub
            End Select

            ' Marks the shared candidate as chosen so the sketch tool updates this event instead
            ' of creating a new one.
            mdlShared.SelEventComplete = True
            pCmdItem = Application.Document.CommandBars.Find("HEM_Event_Sketch_Tool_10", False, False) 'Pick the Event Sketch Item.
            Application.CurrentTool = pCmdItem
            ClearSyncElement()

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Private Sub cmdZoomTo_Click(sender As Object, e As System.EventArgs) Handles cmdZoomTo.Click
        Dim pEvtFeature As IFeature
        Dim pInFeatEnv As IEnvelope
        Try
            If m_CurrSelectedEvent Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If
            If m_CurrSelectedEvent.GeoDBFeature Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If

            ClearSyncElement()
            pEvtFeature = m_CurrSelectedEvent.GeoDBFeature ' Event Feature
            pInFeatEnv = pEvtFeature.Shape.Envelope.Envelope ' InFeature envelope.
            ' A point, or a line lying exactly along one axis, has a zero width or height
            ' envelope, and zooming to it would give no usable extent. Expand with asRatio False
            ' grows each side by 0.005 map units, giving a 0.01 by 0.01 box centred on the point.
            If pInFeatEnv.Width = 0 Or pInFeatEnv.Height = 0 Then
                pInFeatEnv.Expand(0.005, 0.005, False)
                Dim pPointEvt As IPoint = pEvtFeature.Shape
                pInFeatEnv.CenterAt(pPointEvt)
            Else
                ' Ratio expansion about the centre: a 100 by 50 envelope becomes 120 by 60.
                pInFeatEnv.Expand(1.2, 1.2, True)
            End If
            Dim pMxDoc As IMxDocument
            pMxDoc = mdlShared.Application.Document
            pMxDoc.ActiveView.Extent = pInFeatEnv
            OutLineCurrFeat(pEvtFeature.ShapeCopy, "SYNC", -1)
            pMxDoc.ActiveView.Refresh()

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Private Sub grdEvents_Click(sender As Object, e As System.EventArgs) Handles grdEvents.Click
        Try
            Dim pDataRow As DataRow
            Dim pCM As CurrencyManager = CType(Me.grdEvents.BindingContext(Me.grdEvents.DataSource, Me.grdEvents.DataMember ), CurrencyManager)
            Dim v As DataView = CType(pCM.List, DataView)
            Dim intC As Integer = v.Count
            If intC = 0 Then
                m_CurrSelectedEvent = Nothing
                Exit Sub
            End If
            ' pCM.Position indexes the DataView the grid is bound to, so a sorted grid still maps
            ' to the right DataRow.
            pDataRow = v.Item(pCM.Position).Row

            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature ' Event Feature
            Dim UM_Symbol As ESRI.ArcGIS.Display.ISymbol ' Symbology to flash with
            ' The grid's Permanent_Identifier column is the key into m_collSyncEvents.
            ' EventTabName and ReachCode are refreshed from the row on every click, and MatchArea
            ' later reads ReachCode from here.
            m_CurrSelectedEvent = CType(m_collSyncEvents(pDataRow("Permanent_Identifier")), SyncEvent)
            m_CurrSelectedEvent.EventTabName = pDataRow("FeatureClass")
            m_CurrSelectedEvent.ReachCode = pDataRow("FReachCode")
            pFeature = m_CurrSelectedEvent.GeoDBFeature
            UM_Symbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
            ' NotXOrPen inverts the pixels it draws over, so drawing the same shape a second time
            ' restores them. Flash with two draws leaves the screen as it was.
            UM_Symbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen

            If pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                UM_Symbol = MakeLineSym(RGB(255, 0, 0), 5)
                UM_Symbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen
                ' Preview Trace works only on line events; it is enabled only when a polyline is
                ' selected.
                cmdPreviewTrace.Enabled = True
            ElseIf pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPoint Then
                UM_Symbol = MakeMarkerSym(0)
                UM_Symbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen
                cmdPreviewTrace.Enabled = False
            ElseIf pFeature.ShapeCopy.GeometryType = esriGeometryType.esriGeometryPolygon Then
                UM_Symbol = MakeFillSym(RGB(255, 0, 0))
                UM_Symbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen
                cmdPreviewTrace.Enabled = False
            End If
            ' Two draws 100 ms apart: about 200 ms of blocking, ending with the screen restored.
            ' The outline drawn next is a separate graphic that stays until ClearSyncElement.
            Flash(pFeature.Shape, UM_Symbol, 2, 100)
            OutLineCurrFeat(pFeature.ShapeCopy, "SYNC", -1)

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

    Private Sub cmdPreviewTrace_Click(sender As Object, e As System.EventArgs) Handles cmdPreviewTrace.Click
        'Previews the trace for the current selected event.
        'The trace can be used to add, subtract or even replace a portion of the existing event.

        Dim pEvtFeature As IFeature
        ' Clears any earlier preview first so a trace left from another event can never be
        ' accepted against this one.
        Try
            mdlShared.Candidate_EventSelect = Nothing
            m_PrevFeat = Nothing
            mdlShared.PreviewPolyline = Nothing
            mdlShared.StartLineFlag = Nothing
            mdlShared.EndLineFlag = Nothing

            'Get the current selected grid item.
            If m_CurrSelectedEvent Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If
            If m_CurrSelectedEvent.GeoDBFeature Is Nothing Then
                MsgBox("No feature is currently selected.", MsgBoxStyle.Information, "HEM: Synch Events")
                Exit Sub
            End If
            pEvtFeature = m_CurrSelectedEvent.GeoDBFeature ' Event Feature
            If pEvtFeature Is Nothing Then Exit Sub

            'In case we need this line later.
            m_PrevFeat = pEvtFeature ' Event Feature

            If pEvtFeature.Shape.GeometryType = esriGeometryType.esriGeometryPoint Then
                Dim pPointEvt As IPoint = pEvtFeature.Shape ' Event Buffer
            ElseIf pEvtFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                Dim pLine As IPolyline
                Dim pFromPoint As IPoint
                Dim pToPoint As IPoint
                Dim pPoints As New PointEvents
                pLine = pEvtFeature.Shape

                pFromPoint = pLine.FromPoint
                pToPoint = pLine.ToPoint

                'Now, for the new PreviewEvent function, it knows if it is the start
                'or end point based on the number passed to it. (1 = start, 2 = end)
                'The function now gets an array of possible traces and adds endpoint
                'information. Then when the user selects which path they wantr it
                'calls a new function in mdlDisplay called UpdateHEMEvent. It sets
                'the linestring dates and then calls a new function in mdlDisplay
                'called UpdateMultiRouteEvtTab which updates the event and reachcodes
                'tables. Since this process is much more tightly controlled, I'm
                'hoping the chances of a bad path are much less.

                m_CurrSelectedEvent.SuccessfulPreview = False
                ' The start point is traced before the end point. PreviewEvent sets
                ' SuccessfulPreview on the passed event, and it is reset to False before each call
                ' so the flag reflects that call only.
                pPoints.PreviewEvent(pFromPoint.X, pFromPoint.Y, mdlShared.Application, 1, m_CurrSelectedEvent) ' 1 = startline
                ' On failure every shared preview value is cleared. Accept Match then has nothing
                ' to write.
                If m_CurrSelectedEvent.SuccessfulPreview = False Then
                    ClearElements()

                    m_PrevFeat = Nothing
                    mdlShared.PreviewPolyline = Nothing
                    mdlShared.StartLineFlag = Nothing
                    mdlShared.EndLineFlag = Nothing
                    Exit Sub
                End If

                m_CurrSelectedEvent.SuccessfulPreview = False ' Reset SuccessFlag
                pPoints.PreviewEvent(pToPoint.X, pToPoint.Y, mdlShared.Application, 2, m_CurrSelectedEvent) ' 2 = EndLine
                If m_CurrSelectedEvent.SuccessfulPreview = False Then
                    ClearElements()

                    m_PrevFeat = Nothing
                    mdlShared.PreviewPolyline = Nothing
                    mdlShared.StartLineFlag = Nothing
                    mdlShared.EndLineFlag = Nothing
                    Exit Sub
                End If

            ElseIf pEvtFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
            End If

            Dim pCandidateFeature As New clsCandidate
            pCandidateFeature.Feature = m_CurrSelectedEvent.GeoDBFeature
            mdlShared.Candidate_EventSelect = pCandidateFeature
            ' Accept Match is enabled only after the preview steps above complete without an early
            ' exit.
            mdlShared.Dialog_SyncEvents.cmdAcceptMatch.Enabled = True

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    Private Sub cmdAcceptMatch_Click(sender As Object, e As System.EventArgs) Handles cmdAcceptMatch.Click
        'Button click will initiate writing the event to the database from the preview event code.
        'It make sure that the ReachCode Table is updated properly.

        Try
            Dim strRowID As String
            ' UpdateHEMEvent returns the row id of the written event, or an empty string on
            ' failure. It must run before UpdateMultiRouteEvtTab, which needs that id.
            strRowID = UpdateHEMEvent(m_PrevFeat, PreviewPolyline, "LINE", StartLineFlag, EndLineFlag)
            If strRowID = "" Then
                MsgBox("Event was not updated.", MsgBoxStyle.Information, "HEM Tool Error")
                Exit Sub
            End If
            Dim pFeatCls As IFeatureClass
            pFeatCls = CType(m_PrevFeat.Class, IFeatureClass)
            ' Uses the class of the previewed feature, not of the grid's current event, so the
            ' multi-route rows match the event just written.
            If UpdateMultiRouteEvtTab(pFeatCls, strRowID) = False Then
                MsgBox("Multi Route Event Table not updated.", MsgBoxStyle.Exclamation, "HEM Error")
                Exit Sub
            End If

            'Clear out this preview event.
            ClearElements()

            'Clear out the select event from syncForm.
            ClearSyncElement()

            'Update the grid for the current record.
            RefreshGridRow()
            ' Disabled after a write so the same preview cannot be written twice.
            mdlShared.Dialog_SyncEvents.cmdAcceptMatch.Enabled = False

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)

        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

#End Region

#Region " Custom Methods "
    Private Sub frmSyncEvents_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Clear the global form.
        mdlShared.Dialog_SyncEvents = Nothing
    End Sub
    Public Function DetectHydroChange() As Boolean
        'This function will query the persistent date value of the selected event
        'layer against the date the waterbody was SHOULD be modified to determine
        'if it needs to be synchronized.  There is the possibility that the date 
        'of the waterbody change and the hydro event value will be the same if 
        'the waterbody was changed twice before the event feature was synchronized.

        Try
            'Modify the selected waterbodies/delineations and the for each find events that
            'need to be modified.  Let the user select which feature class(es) they will
            'work with next.
            Dim Coll_FrmDataFeatCls As New Collection
            Dim pUID As ESRI.ArcGIS.esriSystem.IUID = New ESRI.ArcGIS.esriSystem.UIDClass
            pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            ' The editor extension is looked up by CLSID. Synchronizing writes features, so an
            ' edit session is required and the dialog closes without one.
            Dim pHEMEdit As IEditor = CType(Application.FindExtensionByCLSID(pUID), IEditor)
            If pHEMEdit.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                MsgBox("Must be editing to Synchronize Events.", MsgBoxStyle.Information, "HEM: Synch Events")
                If mdlShared.Dialog_SyncEvents IsNot Nothing Then mdlShared.Dialog_SyncEvents.Close()
                DetectHydroChange = False
                Exit Function
            End If
            Dim JnEditLayer As IEditLayers = CType(pHEMEdit, IEditLayers)
            Dim pMap As IMap = pHEMEdit.Map
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            'Retrieve all the ArcMap FeatureLayer with Permanent_Identifier field.
            'Get their names and add them to the select event layers form.
            Dim pEnumLayer As IEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            Dim pLayer As ILayer = pEnumLayer.Next
            Dim pHEMEditableFLayer As IFeatureLayer
            Dim pDataSet As IDataset
            Dim pFrmSelEvtTab As frmSelEventTabs
            While Not pLayer Is Nothing
                If pLayer.Valid Then
                    If TypeOf pLayer Is IFeatureLayer Then
                        'Only allow editable layers to be displayed in this form
                        If JnEditLayer.IsEditable(CType(pLayer, IFeatureLayer)) Then
                            pHEMEditableFLayer = CType(pLayer, IFeatureLayer)
                            Dim pLayerFields As ILayerFields = CType(pHEMEditableFLayer, ILayerFields)
                            'If one HEM editable feature class then add to collection; otherwise, skip.
                            If pLayerFields.FindField("Permanent_Identifier") > 0 Then
                                pDataSet = CType(pHEMEditableFLayer.FeatureClass, IDataset)
                                Coll_FrmDataFeatCls.Add(pDataSet.BrowseName)
                            End If
                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            End While

            'Open a form for the user to select which of the FeatureClasses 
            'that just received the new features.
            pFrmSelEvtTab = New frmSelEventTabs(Coll_FrmDataFeatCls, "Select Event Featureclasses for Event Synchronization:")
            ' The selection dialog fills Collection_EditFeatureClasses; Nothing there means it was
            ' dismissed without a choice.
            pFrmSelEvtTab.ShowDialog(New Win32Window(Me.Handle))
            pFrmSelEvtTab.Dispose()

            'Before I did this, if a user clicked X on the Select Editable Layers for Update
            'form they would get the form again.  This section will ensure that if the user
            'does not select anything on the first form click they will get the second.
            If Collection_EditFeatureClasses Is Nothing Then
                DetectHydroChange = False
                Exit Function
            Else
                Coll_FrmDataFeatCls = Collection_EditFeatureClasses
            End If

            'If the form is closed by the user with the X then just close this subroutine.
            If Coll_FrmDataFeatCls Is Nothing Then
                If mdlShared.Dialog_SyncEvents IsNot Nothing Then mdlShared.Dialog_SyncEvents.Close()
                DetectHydroChange = False
                Exit Function
            End If

            ' An empty choice returns False but leaves this dialog open, unlike the Nothing cases
            ' above which close it.
            If Coll_FrmDataFeatCls.Count <= 0 Then Exit Function

            'Set the cursors to wait.
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            'Now based on the selection of available HEM_Event layers in the combo box on
            'the TOC form, we find all the selected features on each of these selected layers.
            '*************************************************************************
            Dim pSetMofdedSelFeatures As ISet
            Dim pFeatureSel As ESRI.ArcGIS.Carto.IFeatureSelection
            Dim pSelectionSet As ESRI.ArcGIS.Geodatabase.ISelectionSet
            Dim pCursor As ICursor
            Dim pFeatureCur As IFeatureCursor = Nothing
            Dim pFeat As IFeature
            Dim strName As String
            Dim pFeatLayer As IFeatureLayer

            pSetMofdedSelFeatures = New ESRI.ArcGIS.esriSystem.SetClass
            ' Only features already selected in the chosen layers are checked; unselected features
            ' are never synced.
            For Each strName In Coll_FrmDataFeatCls
                pLayer = getLayerByName2(strName)
                pFeatLayer = CType(pLayer, IFeatureLayer)
                pFeatureSel = CType(pFeatLayer, IFeatureSelection)
                pSelectionSet = pFeatureSel.SelectionSet
                Dim lngCount As Long
                lngCount = pSelectionSet.Count
                If lngCount > 0 Then
                    'Get the global selection set.
                    pSelectionSet.Search(Nothing, False, pCursor)
                    pFeatureCur = CType(pCursor, IFeatureCursor)
                    pFeat = pFeatureCur.NextFeature
                    Do While Not pFeat Is Nothing
                        pSetMofdedSelFeatures.Add(pFeat)
                        pFeat = pFeatureCur.NextFeature
                    Loop
                End If
            Next
            '*************************************************************************

            'Now on this set of features, find out if anyone of them need to be updated.
            Dim pFeature As IFeature
            pSetMofdedSelFeatures.Reset()

            'Create or get the global set of events to be updated (needs to be synchronized).
            m_pSetEventsSync = New ESRI.ArcGIS.esriSystem.SetClass
            pFeature = pSetMofdedSelFeatures.Next
            Dim pHEMMultiEvtTab As ITable
            Dim pQueryFilter As IQueryFilter
            Dim lngCurMTabIndx As Integer
            Dim pCursorHEMMultiEvtTab As ICursor
            Dim pRowHEMMultiEvtTab As IRow
            While Not pFeature Is Nothing
                'Test is point, line or polygon. If context feature is line or polygon then
                'get hydroEvent table and check date of each.
                If IsMultiEvent(CType(pFeature.Class, IFeatureClass)) Then
                    'Must look at the Multi-ReachID table records to 
                    'check SMDate with ReachCode in ReachCode Table.
                    'get the PID to query the Multi-reach table
                    If pFeature.Fields.FindField("Permanent_Identifier") > -1 Then
                        Dim strPermID As String
                        strPermID = pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier"))
                        pQueryFilter = New QueryFilter
                        ' Single quotes are doubled so an identifier containing a quote still
                        ' forms a valid where clause.
                        pQueryFilter.WhereClause = "Permanent_Identifier = '" & Replace(strPermID, "'", "''") & "'"
                        Dim pFeatCls As IFeatureClass = pFeature.Class
                        pDataSet = CType(pFeatCls, IDataset)
                        Dim pSyntaxOp As ISQLSyntax = CType(pDataSet.Workspace, ISQLSyntax)
                        Dim strTableName As String = pDataSet.Name
                        Dim strOwner As String = ""
                        Dim strTable As String = ""
                        Dim strTable1 As String = ""

                        ' ParseTableName strips owner and database qualifiers. GetTableByName2 is
                        ' given the bare table name along with the "<BrowseName>_M" multi-reach
                        ' table name.
                        pSyntaxOp.ParseTableName(strTableName, strOwner, strTable, strTable1)
                        pHEMMultiEvtTab = GetTableByName2(pDataSet.BrowseName & "_M", pDataSet.Workspace, strTable, True)
                        Dim lngCount As Integer = pHEMMultiEvtTab.RowCount(pQueryFilter)
                        If lngCount > 0 Then
                            pCursorHEMMultiEvtTab = pHEMMultiEvtTab.Search(pQueryFilter, False)
                            pRowHEMMultiEvtTab = pCursorHEMMultiEvtTab.NextRow()
                            ' An event is flagged once if any of its reach rows is out of date.
                            Dim blnIsEvtToBeSync As Boolean = False
                            While pRowHEMMultiEvtTab IsNot Nothing
                                Dim strReachcode As String
                                Dim pEvenDate As Date?, pWbDate As Date?
                                'Check multi table reach code to see if it matches with ReachCode in table.
                                strReachcode = pRowHEMMultiEvtTab.Value(pRowHEMMultiEvtTab.Fields.FindField("ReachCode"))
                                Dim vEvenDate As Object = pRowHEMMultiEvtTab.Value(pRowHEMMultiEvtTab.Fields.FindField("ReachSMDate"))
                                pEvenDate = If(IsDBNull(vEvenDate), Nothing, vEvenDate)
                                If pEvenDate = Date.MinValue Then pEvenDate = Nothing
                                ' GetReachReachSMDate returns Date.MinValue rather than Nothing
                                ' when the reach code is blank or has no maintenance row, so
                                ' pWbDate is never Nothing here. An event row with no date is
                                ' therefore always flagged. An event row with a date is flagged
                                ' only when that date is earlier than the latest reach date: one
                                ' day earlier is flagged, an equal date is not.
                                pWbDate = GetReachReachSMDate(strReachcode)
                                'If both of them are nothing then do nothing.
                                'If one of them is value, then add the HEM_EVENT, into sync set.
                                If (pEvenDate Is Nothing AndAlso pWbDate IsNot Nothing) OrElse (pEvenDate IsNot Nothing AndAlso pWbDate Is Nothing) _
                                    OrElse Date.Compare(Convert.ToDateTime(pEvenDate), Convert.ToDateTime(pWbDate)) < 0 Then
                                    blnIsEvtToBeSync = True
                                End If
                                pRowHEMMultiEvtTab = pCursorHEMMultiEvtTab.NextRow()
                            End While
                            'must release the cursor
                            pCursorHEMMultiEvtTab = Nothing
                            ' Dropping the reference and collecting lets the COM cursor be
                            ' released so the table lock on the _M table is freed before the next
                            ' feature is queried.
                            GC.Collect()
                            If blnIsEvtToBeSync Then m_pSetEventsSync.Add(pFeature)
                        End If

                    End If 'at the moment all point, line or area HEM_Event has Permanent_Identifier

                Else

                    Dim strReachcode As String
                    Dim pEvenDate As Date?, pWbDate As Date?
                    strReachcode = pFeature.Value(pFeature.Fields.FindField("ReachCode"))
                    Dim vEvenDate As Object = pFeature.Value(pFeature.Fields.FindField("ReachSMDate"))
                    pEvenDate = If(IsDBNull(vEvenDate), Nothing, vEvenDate)
                    If pEvenDate = Date.MinValue Then pEvenDate = Nothing
                    ' Same rule as for multi-reach events, applied to the feature's own ReachCode
                    ' and ReachSMDate. Date.MinValue on the event side counts as no date, and
                    ' Convert.ToDateTime(Nothing) gives Date.MinValue, so the Compare never sees a
                    ' null.
                    pWbDate = GetReachReachSMDate(strReachcode)
                    'If both of them are nothing then do nothing.
                    'If one of them is value, then add the HEM_EVENT, into sync set.
                    If (pEvenDate Is Nothing AndAlso pWbDate IsNot Nothing) OrElse (pEvenDate IsNot Nothing AndAlso pWbDate Is Nothing) _
                        OrElse Date.Compare(Convert.ToDateTime(pEvenDate), Convert.ToDateTime(pWbDate)) < 0 Then
                        m_pSetEventsSync.Add(pFeature)
                    End If

                End If
                pFeature = pSetMofdedSelFeatures.Next
            End While

            'Fill the SyncEvents datagrid with this set of events (featureclass may need to be editable,
            'perhaps run the UpdateTabSet function

            m_pSetEventsSync.Reset()

            FillEventGrid(m_pSetEventsSync)

            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

            ' A fresh list never has a pending preview, so Accept Match starts disabled.
            mdlShared.Dialog_SyncEvents.cmdAcceptMatch.Enabled = False
            DetectHydroChange = True
            Exit Function

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            DetectHydroChange = False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            DetectHydroChange = False
        Finally
            ' Runs on every exit path so an exception never leaves the wait cursor showing.
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Builds a new DataSet bound to the grid and a new m_collSyncEvents from the set. The column
    ''' order is fixed: index 0 Status, 1 Permanent_Identifier, 2 reach code, 3 measure, 4
    ''' TReachCode, 5 TMeasure, 6 FeatureClass. The Item(n) writes below and FormatGridRow depend on
    ''' that order.
    ''' </summary>
    Private Sub FillEventGrid(pSet As ESRI.ArcGIS.esriSystem.ISet)
        Try
            Dim pGrid As DataGrid = grdEvents

            'SET UP THE DATASOURCE (DATASET with a DATATABLE and correlating DATACOLUMNS ******************
            Dim pDS As DataSet
            Dim pDT As DataTable
            pDS = New DataSet("EventSet")
            pDT = New DataTable("EventRecords")

            'Create columns.
            Dim pDataColumnStatus As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnStatus.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnStatus.ColumnName = "Status"
            pDT.Columns.Add(pDataColumnStatus)

            Dim pDataColumnPID As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnPID.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnPID.ColumnName = "Permanent_Identifier"
            pDT.Columns.Add(pDataColumnPID)

            Dim pDataColumnReachCode As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnReachCode.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnReachCode.ColumnName = "FReachCode"
            pDT.Columns.Add(pDataColumnReachCode)

            Dim pDataColumnMeasure As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnMeasure.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnMeasure.ColumnName = "FMeasure"
            pDT.Columns.Add(pDataColumnMeasure)

            Dim pDataColumnTReachCode As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnTReachCode.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnTReachCode.ColumnName = "TReachCode"
            pDT.Columns.Add(pDataColumnTReachCode)

            Dim pDataColumnTMeasure As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnTMeasure.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnTMeasure.ColumnName = "TMeasure"
            pDT.Columns.Add(pDataColumnTMeasure)

            Dim pDataColumnFClass As New DataColumn
            ' Define the type of value that the column contains.
            pDataColumnFClass.DataType = Type.GetType("System.String")
            ' Assign a name to the column.
            pDataColumnFClass.ColumnName = "FeatureClass"
            pDT.Columns.Add(pDataColumnFClass)

            'Add the documents table to the dataset.
            pDS.Tables.Add(pDT)

            'CLEAR THE COLLECTION OF EVENTS THAT CAN BE SYNCHRONIZED (THOSE SHOWN ON THE GRID) **************
            m_collSyncEvents = New Collection

            'Now add datarows to the datatable for each of the records and place the event object in the sync collection
            Dim pDataRowEvent As DataRow
            Dim pEvtFeature As IFeature
            Dim intIndx As Integer
            Dim pEvtDataset As ESRI.ArcGIS.Geodatabase.IDataset
            Dim pSyncEvent As SyncEvent

            ' Count gives the loop length while Next supplies the items, so the set must be
            ' positioned at its start on entry.
            For intIndx = 0 To pSet.Count - 1

                '****************************************************************************************************
                'Cast the ISet Items as  IFeture datatype
                pEvtFeature = CType(pSet.Next, IFeature)
                '****************************************************************************************************

                pDataRowEvent = pDT.NewRow 'Init the Data row object
                'column 1 is always the "Status" column
                pDataRowEvent.Item(0) = "Needs Edit" 'Set the status col
                'column 2 is always the "Permanent_Identifier" column
                pDataRowEvent.Item(1) = CStr(pEvtFeature.Value(pEvtFeature.Fields.FindField("Permanent_Identifier")))
                'column 3 is always the "FReachCode/ReachCode" column
                'It is either "FReachCode" or "ReachCode"
                If pEvtFeature.Fields.FindField("FReachCode") = -1 Then
                    If pEvtFeature.Fields.FindField("ReachCode") <> -1 Then
                        pDataRowEvent.Item(2) = CStr(pEvtFeature.Value(pEvtFeature.Fields.FindField("ReachCode")))
                    End If
                Else
                    pDataRowEvent.Item(2) = CStr(pEvtFeature.Value(pEvtFeature.Fields.FindField("FReachCode")))
                End If

                'column 4 is always the "FMeasure/Measure" column
                If pEvtFeature.Fields.FindField("FMeasure") = -1 Then
                    If pEvtFeature.Fields.FindField("Measure") <> -1 Then
                        ' Measures are stored as text with four decimals, e.g. 12.3 becomes
                        ' "12.3000", so grid values are display strings, not numbers.
                        pDataRowEvent.Item(3) = FormatNumber(pEvtFeature.Value(pEvtFeature.Fields.FindField("Measure")), 4)
                    End If
                Else
                    pDataRowEvent.Item(3) = FormatNumber(pEvtFeature.Value(pEvtFeature.Fields.FindField("FMeasure")), 4)
                End If

                'column 5 is always the "TReachCode" column
                If pEvtFeature.Fields.FindField("TReachCode") = -1 Then
                    ' Events without TReachCode or TMeasure leave columns 4 and 5 null. NullText
                    ' shows them as blank.
                    If pEvtFeature.Fields.FindField("ReachCode") <> -1 Then
                        'No need to use the FReachCode.  Point events do not need the From reachcode.
                    End If
                Else
                    pDataRowEvent.Item(4) = CStr(pEvtFeature.Value(pEvtFeature.Fields.FindField("TReachCode")))
                End If

                'column 6 is always the "TMeasure" column
                If pEvtFeature.Fields.FindField("TMeasure") = -1 Then
                    If pEvtFeature.Fields.FindField("Measure") <> -1 Then
                        'No need to use the FmMasure.  Point events do not need the from measure.
                    End If
                Else
                    pDataRowEvent.Item(5) = FormatNumber(pEvtFeature.Value(pEvtFeature.Fields.FindField("TMeasure")), 4)
                End If

                'column 7 always the "FeatureClass" Column
                pEvtDataset = CType(pEvtFeature.Class, ESRI.ArcGIS.Geodatabase.IDataset)
                If Not pEvtDataset Is Nothing Then pDataRowEvent.Item(6) = pEvtDataset.BrowseName

                'Add the row to the table and add SyncEvent Object to the sync collection
                pDT.Rows.Add(pDataRowEvent)
                pSyncEvent = New SyncEvent(pEvtFeature.Value(pEvtFeature.Fields.FindField("Permanent_Identifier")), pEvtFeature, pDataRowEvent)
                ' The Collection is keyed by Permanent_Identifier and its keys are compared
                ' without regard to case. A duplicate identifier raises here after its row was
                ' already added to pDT, so the Catch shows an error. The grid is then left
                ' unbound, with no rows, no table style and no caption.
                m_collSyncEvents.Add(pSyncEvent, pEvtFeature.Value(pEvtFeature.Fields.FindField("Permanent_Identifier")))
            Next

            ' Read-only so the Status and identifier values used as lookup keys cannot be edited
            ' in the grid; its list allows no new row, so a click in the grid starts no edit.
            ' Bound once the rows are in, so the grid draws them all, even a single one.
            pGrid.ReadOnly = True
            'Set the binding of the datagrid to the dataset.
            pGrid.SetDataBinding(pDS, "EventRecords")
            CType(CType(pGrid.BindingContext(pGrid.DataSource, pGrid.DataMember), CurrencyManager).List, DataView).AllowNew = False

            'SET THE DATAGID PRESENTATION
            Dim pDGT As DataGridTableStyle
            Dim pTextColStatus As FormattableTextBoxColumn
            Dim pTextColPID As FormattableTextBoxColumn
            Dim pTextColFReach As FormattableTextBoxColumn
            Dim pTextColFMeas As FormattableTextBoxColumn
            Dim pTextColTReach As FormattableTextBoxColumn
            Dim pTextColTMeas As FormattableTextBoxColumn
            Dim pTextColFClass As FormattableTextBoxColumn

            pDGT = New DataGridTableStyle
            ' Must equal the DataTable name "EventRecords", or the grid ignores this style and
            ' shows default columns.
            pDGT.MappingName = "EventRecords"

            ' Set Column Width and Alignment, create a handler for cell formatting, and add to the DataGridTableStyle 
            pTextColStatus = New FormattableTextBoxColumn
            With pTextColStatus
                .MappingName = "Status"
                .Width = 75
                .HeaderText = "Status"
            End With
            ' Every handler calls FormatGridRow, which only styles column 0, so the other columns
            ' keep the default look.
            AddHandler pTextColStatus.SetCellFormat, AddressOf FormatGridRow
            pDGT.GridColumnStyles.Add(pTextColStatus)

            pTextColPID = New FormattableTextBoxColumn
            With pTextColPID
                .MappingName = "Permanent_Identifier"
                .Width = 125
                .HeaderText = "Permanent_Identifier"
            End With
            AddHandler pTextColPID.SetCellFormat, AddressOf FormatGridRow
            pDGT.GridColumnStyles.Add(pTextColPID)

            pTextColFReach = New FormattableTextBoxColumn
            With pTextColFReach
                .MappingName = "FReachCode"
                .Width = 125
                .HeaderText = "FReachCode/ReachCode"
            End With
            AddHandler pTextColFReach.SetCellFormat, AddressOf FormatGridRow
            pDGT.GridColumnStyles.Add(pTextColFReach)

            pTextColFMeas = New FormattableTextBoxColumn
            With pTextColFMeas
                .MappingName = "FMeasure"
                .Width = 75
                .HeaderText = "FMeasure/Measure"
                .Alignment = HorizontalAlignment.Right
            End With
            AddHandler pTextColFMeas.SetCellFormat, AddressOf FormatGridRow
            pDGT.GridColumnStyles.Add(pTextColFMeas)

            pTextColTReach = New FormattableTextBoxColumn
            With pTextColTReach
                .MappingName = "TReachCode"
                .Width = 125
                .HeaderText = "TReachCode"
                .NullText = ""
            End With
            AddHandler pTextColTReach.SetCellFormat, AddressOf FormatGridRow
            pDGT.GridColumnStyles.Add(pTextColTReach)

            pTextColTMeas = New FormattableTextBoxColumn
            With pTextColTMeas
                .MappingName = "TMeasure"
                .Width = 75
                .HeaderText = "TMeasure"
                .Alignment = HorizontalAlignment.Right
                .NullText = ""
            End With
            AddHandler pTextColTMeas.SetCellFormat, AddressOf FormatGridRow
            pDGT.GridColumnStyles.Add(pTextColTMeas)

            pTextColFClass = New FormattableTextBoxColumn
            With pTextColFClass
                .MappingName = "FeatureClass"
                .Width = 110
                .HeaderText = "FeatureClass"
                .Alignment = HorizontalAlignment.Left
                .NullText = ""
            End With

            pDGT.GridColumnStyles.Add(pTextColFClass)

            'Set the column style of the datagrid
            pGrid.TableStyles.Add(pDGT)
            pGrid.CaptionText = "Events to synchronize (" & pDT.Rows.Count.ToString & "):"
            ' A grid with no rows takes no focus, so no key moves its current cell.
            pGrid.Enabled = pDT.Rows.Count > 0

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' Draws a projected clone, so the caller's geometry is never reprojected. The wait comes
    ''' before each draw: lTimes 2 with lMillisecs 100 blocks the UI thread about 200 ms.
    ''' </summary>
    Private Sub Flash(pGeom As IGeometry, pSym As ISymbol, lTimes As Long, lMillisecs As Long)
        'Cause a symbol to flash (draw, redraw, draw, redraw) at a location on screen.
        '*********************************************************************************
        Try
            Dim pMap As IMap = GetAV()
            Dim pGeomCopy As ESRI.ArcGIS.Geometry.IGeometry = Clone(pGeom)
            pGeomCopy.Project(pMap.SpatialReference)
            Dim i As Long
            For i = 1 To lTimes
                System.Threading.Thread.Sleep(lMillisecs)
                With GetAV().ScreenDisplay
                    .StartDrawing(.hDC, esriScreenCache.esriNoScreenCache)
                    .SetSymbol(pSym)

                    ' Anything that is neither polyline nor point is drawn as a polygon.
                    If pGeomCopy.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        .DrawPolyline(pGeomCopy)
                    ElseIf pGeomCopy.GeometryType = esriGeometryType.esriGeometryPoint Then
                        .DrawPoint(pGeomCopy)
                    Else 'polygon
                        .DrawPolygon(pGeomCopy)
                    End If

                    .FinishDrawing()
                End With
            Next

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Re-matches a line event by modifying its start (1) and then its end (2) against the shared
    ''' candidate. The end is only tried after the start succeeded.
    ''' </summary>
    Private Sub MatchLine(pFeature As ESRI.ArcGIS.Geodatabase.IFeature)
        'Matches sender Event Layer Feature with Dialog event.
        'Used by automacthing code in frmSyncEvents.
        Dim pLineFeat As IPolyline
        Dim pCandidateFeature As clsCandidate
        Dim pFromPoint As IPoint
        Dim pToPoint As IPoint
        Try
            pLineFeat = pFeature.Shape
            'Set as Candidate_eventselect object in mdlDisplay
            pCandidateFeature = New clsCandidate
            pCandidateFeature.Feature = pFeature
            mdlShared.Candidate_EventSelect = pCandidateFeature

            pFromPoint = pLineFeat.FromPoint
            pToPoint = pLineFeat.ToPoint
            Dim pPoints As New PointEvents
            pPoints.ModifyEvent(pFromPoint.X, pFromPoint.Y, mdlShared.Application, 1) ' 1 = startline
            ' ModifyEvent may clear Candidate_EventSelect. That case leaves without clearing
            ' elements or touching the grid row.
            If mdlShared.Candidate_EventSelect IsNot Nothing Then
                If mdlShared.Candidate_EventSelect.SuccessfulEdit = False Then
                    ClearElements()
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            pPoints.ModifyEvent(pToPoint.X, pToPoint.Y, mdlShared.Application, 2) ' 2 = EndLine
            If mdlShared.Candidate_EventSelect IsNot Nothing Then
                If mdlShared.Candidate_EventSelect.SuccessfulEdit = False Then
                    ClearElements()
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            'Remove all elements besides the new line.
            ClearSyncElement()

            'Update the grid for the current record.
            RefreshGridRow()

        Catch ex1 As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex1, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Private Sub MatchPoint(pFeature As ESRI.ArcGIS.Geodatabase.IFeature)
        'Matches sender Event Layer Feature with Dialog event.
        'Used by automacthing code in frmSyncEvents.
        Dim pPointFeat As IPoint
        Dim pCandidateFeature As clsCandidate
        Try
                pPointFeat = pFeature.Shape

                'Set as Candidate_eventselect object in mdlDisplay
                pCandidateFeature = New clsCandidate
                pCandidateFeature.Feature = pFeature
                mdlShared.Candidate_EventSelect = pCandidateFeature

                Dim pPoints As New PointEvents
                ' Mode 0 edits the existing point rather than adding one. On failure the row stays
                ' in the grid and nothing is cleared.
                pPoints.ModifyEvent(pPointFeat.X, pPointFeat.Y, mdlShared.Application, 0) '0 = edit.

                If mdlShared.Candidate_EventSelect.SuccessfulEdit Then 'Set by PointEvents depeneding on hydro selection.
                    'If it was successful, allow the event to be snapped.  This is to keep
                    'users from accidently creating new point events under the context layer
                    'that might be located within the zoom extent of make a "slightly" wrong
                    'click and create a second event that lies just barely off screen.

                    'Remove all elements besides the new point.
                    ClearSyncElement()

                    'Update the grid for the current record.
                    RefreshGridRow()
                End If

        Catch ex1 As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex1, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds an area event from the Waterbody features that share its reach code, then stores
    ''' the new shape, reach code, event date and ReachSMDate in one edit operation.
    ''' </summary>
    Private Sub MatchArea(pEvtFeature As IFeature)
        Dim pHEMEdit As IEditor = Nothing
        Dim pJoinFeatCarray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass
        Dim pFTargetClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pWBLayer As IFeatureLayer
        Dim pWBFeature As IFeature
        Dim pQFilter As IQueryFilter = New QueryFilter
        Dim pFeatureCursor As IFeatureCursor
        Dim pDataSet As IDataset
        Dim pEnv As IEnvelope = Nothing
        Dim pSyncPolygon As clsSyncPolygon
        Dim bOperation As Boolean = False

        Dim pUID As ESRI.ArcGIS.esriSystem.IUID = New ESRI.ArcGIS.esriSystem.UID
        Try
            'Get the currently selected editor.
            pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            pHEMEdit = CType(m_pApp.FindExtensionByCLSID(pUID), IEditor)

            pEnv = pEvtFeature.ShapeCopy.Envelope
            ' Taken from the shape before it is replaced. The refresh below covers the old shape's
            ' area grown by 20 percent.
            pEnv.Expand(1.2, 1.2, True)

            'Get a Layer object from the Waterbody layer name.
            pWBLayer = GetWBLayer()
            If pWBLayer Is Nothing Then
                MsgBox("Could not find Waterbody featureclass in TOC. No area event will be created." & Chr(13) & _
                      "Please add Waterbody data to ArcMap for synchronizing area events.", MsgBoxStyle.Information, "HEM: Sync Events")
                Exit Sub
            End If
            'Added check because it was throwing error as it was nothing but property pWBLayer, set to nothing
            If Not pWBLayer.Valid Then
                If pWBLayer Is Nothing Then
                    MsgBox("Waterbody layer in TOC is not valid. No area event will be created." & Chr(13) & _
                          "Please add valid Waterbody data to ArcMap for synchronizing area events.", MsgBoxStyle.Information, "HEM: Sync Events")
                    Exit Sub
                End If
            End If
            pFTargetClass = pWBLayer.FeatureClass
            If pFTargetClass Is Nothing Then Exit Sub
            'Get the set of Waterbody features for that have the same reachcode.
            pQFilter.WhereClause = "ReachCode = '" & Replace(m_CurrSelectedEvent.ReachCode, "'", "''") & "'"
            pFeatureCursor = pFTargetClass.Search(pQFilter, False)
            pWBFeature = pFeatureCursor.NextFeature
            Do Until pWBFeature Is Nothing
                pJoinFeatCarray.Add(pWBFeature)
                pWBFeature = pFeatureCursor.NextFeature
            Loop

            ' No Waterbody feature with that reach code means nothing to match against, and the
            ' event is left unchanged.
            If pJoinFeatCarray.Count < 1 Then
                MsgBox("Could not find Waterbody target for this reachcode: " & m_CurrSelectedEvent.ReachCode, MsgBoxStyle.Information, "HEM: Sync Events")
                Exit Sub
            End If
            'We want to get a new shape for the event feature and replace the
            'current shape with this useless new one as quickly as possible.
            '------------------------------------------------------------------
            'Start the new class clsSyncPolygon and send it the current event
            'shape and the array of new waterbody delineations. If they are not
            'a contiguous set then we'll need to make other plans. It returns
            'a new polygon which we will put in the updated hydroevent.
            pSyncPolygon = New clsSyncPolygon
            pSyncPolygon.InPolygon = pEvtFeature.ShapeCopy
            pSyncPolygon.TargetArray = pJoinFeatCarray
            pSyncPolygon.WaterbodyFC = pFTargetClass
            ' SyncPolygon fails when it cannot build a single polygon from the targets. The event
            ' is left untouched and must be edited by hand.
            If Not pSyncPolygon.SyncPolygon Then
                MsgBox("Could not Auto Match this event. Edit manually.", MsgBoxStyle.Information, "HEM: Sync Events")
                Exit Sub
            End If

            pDataSet = CType(pFTargetClass, IDataset)

            'Update the feature
            pHEMEdit.StartOperation()
            bOperation = True

            'Get the new ReachSMDate
            'Used in either case.
            Dim objReachDate As Object
            objReachDate = GetReachSMDate(pDataSet.Workspace, m_CurrSelectedEvent.ReachCode)
            ' No reach date becomes DBNull. Date.MinValue from the lookup is also treated as no
            ' date below.
            If objReachDate Is Nothing Then objReachDate = System.DBNull.Value

            'Save the new shape and the new ReachCode to the original event feature.
            pEvtFeature.Shape = pSyncPolygon.NewPolygon
            pEvtFeature.Value(pEvtFeature.Fields.FindField("ReachCode")) = pSyncPolygon.NewReach
            pEvtFeature.Value(pEvtFeature.Fields.FindField("EventDate")) = Now()
            If Not objReachDate Is System.DBNull.Value AndAlso Not Date.Equals(Convert.ToDateTime(objReachDate), Date.MinValue) Then
                pEvtFeature.Value(pEvtFeature.Fields.FindField("ReachSMDate")) = objReachDate
            Else
                'Trouble with DBNulls
                If pEvtFeature.Fields.Field(pEvtFeature.Fields.FindField("ReachSMDate")).IsNullable Then
                    pEvtFeature.Value(pEvtFeature.Fields.FindField("ReachSMDate")) = System.DBNull.Value
                Else
                    pEvtFeature.Value(pEvtFeature.Fields.FindField("ReachSMDate")) = Date.MinValue
                End If
            End If
            Dim strPermId As String = String.Empty
            If pEvtFeature.Fields.FindField("PERMANENT_IDENTIFIER") > -1 Then
                strPermId = pEvtFeature.Value(pEvtFeature.Fields.FindField("PERMANENT_IDENTIFIER"))
            End If

            If pEvtFeature.Fields.FindField("COMID") > -1 Then
                ' Called only when the event class has a COMID field. An event without
                ' PERMANENT_IDENTIFIER passes an empty string.
                CalcIDValues(strPermId)
            End If

            pEvtFeature.Store()
            pHEMEdit.StopOperation("HEM: Auto Match")
            bOperation = False


            Dim UM_Symbol As ESRI.ArcGIS.Display.ISymbol
            Dim pMxDoc As IMxDocument
            UM_Symbol = New ESRI.ArcGIS.Display.SimpleFillSymbol
            UM_Symbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen
            UM_Symbol = MakeFillSym(RGB(255, 0, 0))
            UM_Symbol.ROP2 = esriRasterOpCode.esriROPNotXOrPen
            Flash(pEvtFeature.Shape, UM_Symbol, 2, 100)
            pMxDoc = CType(Application.Document, IMxDocument)
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewBackground Or esriViewDrawPhase.esriViewGeography Or esriViewDrawPhase.esriViewGeoSelection Or _
                esriViewDrawPhase.esriViewGraphics Or esriViewDrawPhase.esriViewGraphicSelection Or esriViewDrawPhase.esriViewForeground, Nothing, pEnv)


            ClearSyncElement()

            'Update the grid for the current record.
            RefreshGridRow()

        Catch ex1 As System.Runtime.InteropServices.COMException
            If bOperation Then pHEMEdit.AbortOperation()
            showErrorMessage(True, ex1, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pHEMEdit.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            System.GC.Collect()

        End Try
    End Sub

    ''' <summary>
    ''' Removes the current event's row from the grid after it was matched or accepted and updates
    ''' the count in the caption. It does nothing when no event is selected.
    ''' </summary>
    Public Sub RefreshGridRow()
        Try
            If m_CurrSelectedEvent Is Nothing Then Exit Sub
            If m_CurrSelectedEvent.GeoDBFeature Is Nothing Then Exit Sub

            'Get pointer to datafrid events grid.
            Dim pFeature As IFeature

            pFeature = m_CurrSelectedEvent.GeoDBFeature ' update event features

            'Delete current row from the datagrid.
            Dim pRow As DataRow
            pRow = m_CurrSelectedEvent.DataRow
            ' Rows added with Rows.Add and never accepted are in the Added state, so Delete
            ' removes them from the table outright. Rows.Count below already excludes this row; 5
            ' rows become 4.
            ' The grid keeps its current row index, so when that is the last row the grid moves up one first and stays
            ' inside the remaining rows.
            Dim intLast As Integer = pRow.Table.Rows.Count - 1
            If intLast > 0 AndAlso grdEvents.CurrentRowIndex = intLast Then grdEvents.CurrentRowIndex = intLast - 1
            pRow.Delete()
            ' The buttons act on no event until another row is clicked.
            m_CurrSelectedEvent = Nothing

            'Get the view of the event records and show their count.
            Dim pDS As DataSet
            Dim pDT As DataTable
            pDS = CType(grdEvents.DataSource, DataSet)
            pDT = pDS.Tables(0)
            Dim intCount As Integer
            intCount = pDT.Rows.Count
            grdEvents.CaptionText = "Events to synchronize (" & intCount.ToString & "):"
            grdEvents.Enabled = intCount > 0

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Private Sub FormatGridRow(ByVal sender As Object, ByVal e As DataGridFormatCellEventArgs)
        'Propagates cell format information to the cell when set to be drawn.

        If e.Column = 0 Then
            Select Case CStr(grdEvents(e.Row, 0))
                Case "Needs Edit"
                    e.ForeBrush = brushNeedsEdit
                    e.TextFont = fontBold
                Case "Unable to Match"
                    e.ForeBrush = brushUnabletoMatch
                    e.TextFont = fontBold
                Case "Matched"
                    e.ForeBrush = brushMatches
                    e.TextFont = fontBold
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Returns the latest REACHSMDATE in NHDReachCodeMaintenance for the reach code. It returns
    ''' Date.MinValue for a blank code, a code with no row, or any error.
    ''' </summary>
    Private Function GetReachReachSMDate(strReachCode As String) As Date
        'Call the GetTable function to get the NHDReachCodeMaintenance Table.  Then search for the ReachCode 
        'parameter in the ReachCode field, select all records that match and return the latest ReachSMDate found.
        Dim pHEMFeatCls As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pSyntaxOp As ISQLSyntax
        Dim pQuerFilter As IQueryFilter
        Dim pCursor As ICursor
        Dim pRow As IRow = Nothing

        Try
            If Trim(strReachCode) = "" Then
                GetReachReachSMDate = Date.MinValue
                Exit Function
            End If

            ' The maintenance table is opened once, from the workspace of the first valid layer
            ' whose name ends in FLOWLINE, and cached for the life of the form.
            If m_pTabReachCodeComID Is Nothing Then
                pHEMFeatCls = GetRouteFC("ROUTE")
                Dim pDS As IDataset = CType(pHEMFeatCls, IDataset)
                pSyntaxOp = CType(pDS.Workspace, ISQLSyntax)

                Dim strTableName As String = pDS.Name
                Dim strOwner As String = ""
                Dim strTable As String = ""
                Dim strTable1 As String = ""

                pSyntaxOp.ParseTableName(strTableName, strOwner, strTable, strTable1)
                m_pTabReachCodeComID = GetTableByName2("NHDReachCodeMaintenance", pDS.Workspace, strTable, True)
            End If

            pQuerFilter = New QueryFilter
            pQuerFilter.WhereClause = String.Format("REACHCODE =  '{0}'", Replace(strReachCode, "'", "''"))
            ' The ComReleaser frees the cursor when the Using block ends, including the early Exit
            ' Function, so the table lock does not outlive the call.
            Using comReleaser As ESRI.ArcGIS.ADF.ComReleaser = New ESRI.ArcGIS.ADF.ComReleaser()
                pCursor = m_pTabReachCodeComID.Search(pQuerFilter, False)
                'Make sure to release the Cursor so we can get rid of the Table lock
                comReleaser.ManageLifetime(pCursor)
                pRow = pCursor.NextRow

                'Verify that at least one record is found.  It should only be one due to the 1-1 relationship with the Reachcode table.
                If pRow Is Nothing Then
                    GetReachReachSMDate = Date.MinValue
                    Exit Function
                End If
                Dim strReachSMDateDel As Object = pRow.Value(pRow.Fields.FindField("REACHSMDATE"))
                Dim strReachSMDate As Object
                Do While Not pRow Is Nothing
                    strReachSMDate = pRow.Value(pRow.Fields.FindField("REACHSMDATE"))
                    ' Keeps the latest non-null REACHSMDATE across all matching rows. A null
                    ' running value is replaced by the next row's value, so rows null, D1, D2 with
                    ' D1 before D2 end at D2. If every row is null, CDate below raises and the
                    ' Catch returns Date.MinValue after showing an error.
                    If Not (strReachSMDateDel IsNot Nothing AndAlso strReachSMDateDel IsNot System.DBNull.Value) OrElse _
                        (strReachSMDate IsNot Nothing AndAlso strReachSMDate IsNot System.DBNull.Value AndAlso _
                        Date.Compare(Convert.ToDateTime(strReachSMDate), Convert.ToDateTime(strReachSMDateDel)) > 0) Then
                        strReachSMDateDel = strReachSMDate
                    End If
                    ' Each row is released as soon as its date is read. pRow is then reassigned,
                    ' so the Finally only releases a row left over from an exception.
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
                    pRow = pCursor.NextRow
                Loop
                GetReachReachSMDate = CDate(strReachSMDateDel)
            End Using ' comReleaser

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            GetReachReachSMDate = Date.MinValue
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            GetReachReachSMDate = Date.MinValue
        Finally
            'clean up.
            If Not pRow Is Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
        End Try
    End Function

    ''' <summary>
    ''' "ROUTE" returns the first valid layer in table of contents order whose dataset name ends in
    ''' FLOWLINE. "EVENT" returns the first whose name equals pFCName. Both matches ignore case, and
    ''' Nothing is returned when none match.
    ''' </summary>
    Private Function GetRouteFC(pType As String, Optional pFCName As [String] = "", Optional pApp As ESRI.ArcGIS.Framework.IApplication = Nothing) As IFeatureClass
        'Get a FEATURE DATATYPE to compare to "ID in the FeatureDataset" in the "arcobject.system typeIDs" function to get the FEATURECLASS
        Try
            Dim pMxDoc As IMxDocument
            ' Falls back to the shared application when none is passed.
            If pApp Is Nothing Then
                Dim pTmpApp As ESRI.ArcGIS.Framework.IApplication = GetHEMApp()
                pMxDoc = CType(pTmpApp.Document, IMxDocument)
            Else
                pMxDoc = CType(pApp.Document, IMxDocument)
            End If
            Dim pMap As IMap = pMxDoc.FocusMap

            Dim pUID As ESRI.ArcGIS.esriSystem.IUID = New ESRI.ArcGIS.esriSystem.UID
            Dim pEnumLayer As IEnumLayer
            Dim pLayer As ILayer
            Dim pFLayer As IFeatureLayer2
            Dim pFeatClass, pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset


            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next

            While Not pLayer Is Nothing
                If pLayer.Valid Then
                    pFLayer = CType(pLayer, IFeatureLayer2)
                    pFeatClass = pFLayer.FeatureClass
                    pDataset = CType(pFeatClass, IDataset)
                    If UCase(pType) = "EVENT" Then
                        If UCase(pDataset.BrowseName) = UCase(pFCName) Then
                            pFeatureClass = pFeatClass
                            Return pFeatureClass
                        End If
                    ElseIf UCase(pType) = "ROUTE" Then
                        If UCase(Strings.Right(pDataset.BrowseName, 8)) = UCase("FLOWLINE") Then
                            pFeatureClass = pFeatClass
                            Return pFeatureClass
                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            End While
            Return Nothing

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try

    End Function

#End Region

End Class
