' Turns a click or a dragged box on the ArcMap map into a feature selection, then gathers the
' selected features that fit the current edit task into a set and passes it to SelEvents. OnClick
' stores the focus map as the active view, and the mouse handlers rely on it, so the tool must be
' clicked before the map is used. OnMouseDown records the start point and a pressed flag,
' OnMouseMove draws a rubber-band envelope, and OnMouseUp selects by that envelope or by the
' clicked point before filtering layers by task name and shape type. Option Compare Text makes
' every `=` and `<>` test against task names below case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' COM registration attributes that expose the tool to ArcGIS; the three GUID constants below
''' supply the class, interface and events ids.
''' </summary>
<ComClass(clsToolSelectEvent.ClassId, clsToolSelectEvent.InterfaceId, clsToolSelectEvent.EventsId), _
ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolSelectEvent")> _
Public Class clsToolSelectEvent
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

	''' <summary>
	''' Exists only from the first drag move after a press until mouse up; OnMouseUp uses its
	''' presence to choose between box selection and point selection.
	''' </summary>
	Private m_pFeedbackEnv As INewEnvelopeFeedback
	''' <summary>
	''' Set to the press location on mouse down and overwritten on every drag move, so after a plain
	''' click it still holds the click point.
	''' </summary>
	Private m_pPoint As IPoint
	''' <summary>
	''' True between press and release; OnMouseMove ignores movement while it is False.
	''' </summary>
	Private m_bIsMouseDown As Boolean
	''' <summary>
	''' Assigned in OnClick from the focus map; every mouse handler dereferences it.
	''' </summary>
	Private m_pActiveView As IActiveView
	''' <summary>
	''' Looked up again each time Enabled is read.
	''' </summary>
	Private m_pEditor As ESRI.ArcGIS.Editor.IEditor

	Public Const [ClassId] As String = ("A7C00060-4152-4584-9907-2EAB8F5005B5")
	Public Const [InterfaceId] As String = ("89B0249F-D950-4E57-927F-474808C5459F")
	Public Const [EventsId] As String = ("E52DDA50-CE2C-4512-8E12-3F81FDE11C36")

	Public Sub New()
		m_category = "HEM" 'localized category name
		m_caption = "Select Event" 'localized caption
		m_message = "Selects an existing event record. Draw a box to select a feature." 'localized text displayed in the status bar
		m_toolTip = "Selects an existing event record. Draw a box to select a feature." 'localized text displayed as the tool tip
		m_name = "HEM_Event_Select" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

		' The bitmap is read from an embedded resource; an ArgumentException is never rethrown,
		' and only the one raised by the stream-based Bitmap constructor explicitly leaves the
		' tool without a bitmap.
		Try
			Dim bitmapResourceName As String = "imgHEMEventSelect.bmp"
			m_bitmap = New Bitmap(Me.GetType, bitmapResourceName)
		Catch ex As ArgumentException
			If ex.TargetSite.ToString = "Void .ctor(System.IO.Stream)" Then
				m_bitmap = Nothing
			End If
		End Try
	End Sub

	'Return the current status of the Enabled property of the button on the ArcMap toolbar

	Public Overrides ReadOnly Property Enabled() As Boolean
		Get
			' If any exception is swallowed below, the getter ends without a Return and the
			' property yields False, so the tool shows as disabled.
			Try
				Dim uid01 As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
				uid01.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
				' The extension found by this CLSID is used through IEditor so its edit state can
				' be checked.
				m_pEditor = Application.FindExtensionByCLSID(uid01)
				If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
					Return False
				End If

				' These two multi-event tasks disable the tool; any other task, or no selection at
				' all, enables it while an edit session is open.
				If UCase(EditTask.cboEditTask.SelectedItem) = "CREATE MULTIPLE EVENTS UPSTREAM" Or UCase(EditTask.cboEditTask.SelectedItem) = "CREATE MULTIPLE EVENTS DOWNSTREAM" Then
					Return False
				Else
					Return True
				End If

			Catch exCom As System.Runtime.InteropServices.COMException

			Catch ex As Exception
			Finally
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property Cursor() As Integer
		Get
			Try
				'Set the cursor 
				Dim selectCursor As New Cursor(GetType(clsToolSelectEvent).Assembly.GetManifestResourceStream("VELVATEC.EVVALIN.DORDEZO.imgHEMSelectIcon.cur"))
				' The cursor handle is returned as an Integer; a missing or invalid resource
				' raises ArgumentException and falls back to the arrow cursor.
				Return CInt(selectCursor.Handle.ToInt64())

			Catch ex As ArgumentException
				'The error is likely occurring because the resource cursor file is invalid or was not added to the assembly.
				' Update the cursor name to the appropriate file name or add a valid cursor file to your project
				' If the following line appears, the cursor was not found; check the cursor filename and ensure it was added to the project
				Dim arrowCursor As Cursor = Cursors.Arrow
				Return CInt(arrowCursor.Handle.ToInt64())

			End Try
		End Get
	End Property

	'Handle the OnClick() event 
	Public Overrides Sub OnClick()
		Try
			Dim pDoc As IMxDocument = Application.Document
			' The focus map is stored as the active view; the mouse handlers need it for
			' coordinate conversion, feedback drawing and refreshes.
			m_pActiveView = pDoc.FocusMap
		Catch exCom As System.Runtime.InteropServices.COMException
			showErrorMessage(True, exCom, "COM Error.", Nothing)
		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)
		Finally
		End Try
	End Sub

	'Handle the OnCreate() event 
	Public Overrides Sub OnCreate(hook As Object)
		' Called by the system when the command is created or added to an event. 

		'Assigns the hook back into this tool 
		If Not hook Is Nothing Then
			' The hook is kept only when it is the ArcMap application; any other hook leaves
			' Application unset, and Enabled then fails and returns False.
			If TypeOf hook Is IMxApplication Then
				Application = CType(hook, IApplication)
			End If
		End If
	End Sub

	''' <summary>
	''' Always allows the tool to be switched off.
	''' </summary>
	Public Overrides Function Deactivate() As Boolean
		Return True

	End Function

	'Handle the OnMouseDown event 

	Public Overrides Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
		Try
			' Screen pixels are converted to map coordinates so the start point matches the map's
			' coordinate space.
			m_pPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
			m_bIsMouseDown = True
		Catch exCom As System.Runtime.InteropServices.COMException
			showErrorMessage(True, exCom, "COM Error.", Nothing)
		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)
		Finally
		End Try
	End Sub

	'Handle the OnMouseMove event

	Public Overrides Sub OnMouseMove(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
		Try
			If Not m_bIsMouseDown Then Return
			' The feedback is created lazily on the first move with the button down and anchored
			' at the press point, so a click without movement never creates it.
			If (m_pFeedbackEnv Is Nothing) Then
				m_pFeedbackEnv = New NewEnvelopeFeedbackClass()
				m_pFeedbackEnv.Display = m_pActiveView.ScreenDisplay
				m_pFeedbackEnv.Start(m_pPoint)
			End If
			' Each move stretches the envelope to the current map point.
			m_pPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
			m_pFeedbackEnv.MoveTo(m_pPoint)
		Catch exCom As System.Runtime.InteropServices.COMException
			showErrorMessage(True, exCom, "COM Error.", Nothing)
		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)
		Finally
		End Try
	End Sub

	'Handle the OnMouseUp event

	Public Overrides Sub OnMouseUp(Button As Integer, Shift As Integer, X As Integer, Y As Integer)

		Try
			Dim pMxDoc As IMxDocument
			pMxDoc = Application.Document

			' Refreshing the selection draw phase before and after SelectByShape repaints both the
			' old and the new selection.
			m_pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

			Dim bLayerSelectable As Boolean
			bLayerSelectable = False

            Dim nhdWBTOCLayer As IFeatureLayer
            ' For "Split Event" with a polygon target, the NHDWATERBODY layer is made unselectable
            ' for the duration of this selection, so the box or click does not pick waterbodies.
            If (EditTask.cboEditTask.SelectedItem = "Split Event") And (CurrTargetShapeType = esriGeometryType.esriGeometryPolygon) Then
                nhdWBTOCLayer = GetLayerFromTOC("NHDWATERBODY", "", Nothing)
                ' The flag records whether the layer was selectable, so it is restored at the end
                ' only if it was switched off here.
                bLayerSelectable = (Not nhdWBTOCLayer Is Nothing) AndAlso nhdWBTOCLayer.Selectable
                If bLayerSelectable = True Then
                    nhdWBTOCLayer.Selectable = False
                End If
            End If
            If Not (m_pFeedbackEnv Is Nothing) Then
                Dim Envelope As IEnvelope
                ' Stopping the feedback returns the envelope the user drew.
                Envelope = m_pFeedbackEnv.Stop
                'Make sure the extent envelope isn't projected.
                Envelope.SpatialReference = pMxDoc.FocusMap.SpatialReference
                Envelope.Project(pMxDoc.FocusMap.SpatialReference)
                'Select the features.
                pMxDoc.FocusMap.SelectByShape(Envelope, Nothing, False)
            Else
                ' Without a drag, the selection uses the clicked point; False for the last
                ' argument selects every feature hit, not just one.
                pMxDoc.FocusMap.SelectByShape(m_pPoint, Nothing, False)
            End If

            m_pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            If bLayerSelectable = True Then
                'reset the layer Selectable flag
                If Not nhdWBTOCLayer Is Nothing Then nhdWBTOCLayer.Selectable = True
            End If
            ' Drag state is cleared so the next press starts a new gesture.
            m_pFeedbackEnv = Nothing
            m_bIsMouseDown = False

            Dim pMap As IMap, pLayer As ILayer, pEnumLayer As IEnumLayer
            pMap = pMxDoc.FocusMap
            ' Passing Nothing with True enumerates every layer, including those nested in group
            ' layers.
            pEnumLayer = pMap.Layers(Nothing, True)
            pEnumLayer.Reset()

            ' Collects the features that are finally handed to SelEvents.
            Dim selSet As ESRI.ArcGIS.esriSystem.Set
            selSet = New ESRI.ArcGIS.esriSystem.Set
            pLayer = pEnumLayer.Next

            Do While Not (pLayer Is Nothing)
                ' Layers with a broken data source are skipped.
                If pLayer.Valid Then
                    If TypeOf pLayer Is IFeatureLayer Then
                        Dim pFeatureLayer As IFeatureLayer = pLayer
                        Dim pFClass As IFeatureClass = pFeatureLayer.FeatureClass
                        Dim pDClass As IDataset = pFClass
                        ' NHD layers are kept out of the general branch below by this flag,
                        ' checked in its condition.
                        Dim bIsNHDLayer As Boolean = IsNHDLayer(pDClass.BrowseName)
                        Dim bAddSelFeature As Boolean = False
                        ' Each update or area-create task accepts only classes of its own geometry
                        ' type, for example "Update Line Event" accepts polyline classes only.
                        If (EditTask.cboEditTask.SelectedItem = "Update Point Event") And (pFClass.ShapeType = esriGeometryType.esriGeometryPoint) Then
                            bAddSelFeature = True
                        End If
                        If (EditTask.cboEditTask.SelectedItem = "Update Line Event") And (pFClass.ShapeType = esriGeometryType.esriGeometryPolyline) Then
                            bAddSelFeature = True
                        End If
                        If (EditTask.cboEditTask.SelectedItem = "Create Area Event - Entire Waterbody") And (pFClass.ShapeType = esriGeometryType.esriGeometryPolygon) Then
                            bAddSelFeature = True
                        End If
                        If (EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody") And (pFClass.ShapeType = esriGeometryType.esriGeometryPolygon) Then
                            bAddSelFeature = True
                        End If
                        If (EditTask.cboEditTask.SelectedItem = "Update Area Event") And (pFClass.ShapeType = esriGeometryType.esriGeometryPolygon) Then
                            bAddSelFeature = True
                        End If
                        ' Copy Event accepts any class whose geometry type matches the layer named
                        ' in the edit-target combo; the target is looked up again for every layer.
                        If EditTask.cboEditTask.SelectedItem = "Copy Event" Then
                            Dim EditTargetLayer = getLayerByName2(EditTarget.cboEditTarget.SelectedItem)
                            Dim pTargetFeatureLayer As IFeatureLayer = EditTargetLayer
                            Dim pTargetFClass As IFeatureClass = pTargetFeatureLayer.FeatureClass
                            If pFClass.ShapeType = pTargetFClass.ShapeType Then
                                bAddSelFeature = True
                            End If
                        End If

                        ' Merge and Split accept only the edit target's own feature class,
                        ' compared by object identity.
                        If EditTask.cboEditTask.SelectedItem = "Merge Events" Then
                            Dim EditTargetLayer = getLayerByName2(EditTarget.cboEditTarget.SelectedItem)
                            Dim pTargetFeatureLayer As IFeatureLayer = EditTargetLayer
                            Dim pTargetFClass As IFeatureClass = pTargetFeatureLayer.FeatureClass
                            If pTargetFClass Is pFClass Then
                                bAddSelFeature = True
                            End If
                        End If

                        If EditTask.cboEditTask.SelectedItem = "Split Event" Then
                            Dim EditTargetLayer = getLayerByName2(EditTarget.cboEditTarget.SelectedItem)
                            Dim pTargetFeatureLayer As IFeatureLayer = EditTargetLayer
                            Dim pTargetFClass As IFeatureClass = pTargetFeatureLayer.FeatureClass
                            If pTargetFClass Is pFClass Then
                                bAddSelFeature = True
                            End If
                        End If

                        'Need to be sure this isn't an NHD layer
                        If (EditTask.cboEditTask.SelectedItem <> "Update Line Event") And (EditTask.cboEditTask.SelectedItem <> "Update Point Event") _
                                            And (EditTask.cboEditTask.SelectedItem <> "Copy Event") And (EditTask.cboEditTask.SelectedItem <> "Merge Events") _
                                            And (EditTask.cboEditTask.SelectedItem <> "Split Event") And (EditTask.cboEditTask.SelectedItem <> "Create Area Event - Entire Waterbody") _
                                            And (EditTask.cboEditTask.SelectedItem <> "Create Area Event - Partial Waterbody") And (EditTask.cboEditTask.SelectedItem <> "Update Area Event") Then
                            ' Any task not named above accepts every feature layer at this point;
                            ' the NHD, workspace and selectability checks still follow.
                            bAddSelFeature = True
                        End If

                        ' Features enter the set here only if the layer qualified, is in the edit
                        ' workspace, the task is not one of the two area-create tasks,
                        ' ChangeWaterbody is False and the layer is not NHD.
                        If (bAddSelFeature And IsInEditworkspace(pFClass) _
                                        And ((EditTask.cboEditTask.SelectedItem <> "Create Area Event - Entire Waterbody") And (EditTask.cboEditTask.SelectedItem <> "Create Area Event - Partial Waterbody")) _
                                        And (ChangeWaterbody = False) And Not bIsNHDLayer) Then
                            ' Layers the user has made unselectable contribute nothing.
                            If pFeatureLayer.Selectable = True Then
                                'Query all of the  events
                                Dim pFeat As IFeature
                                Dim pGeoFeatureLayer As IGeoFeatureLayer
                                Dim pFeatureSelection As IFeatureSelection
                                Dim pSelectionSet As ISelectionSet

                                pGeoFeatureLayer = pFeatureLayer
                                pFeatureSelection = pGeoFeatureLayer
                                pSelectionSet = pFeatureSelection.SelectionSet
                                If pSelectionSet.Count > 0 Then
                                    Dim pFeatCurs As IFeatureCursor
                                    ' Recycling is False so each feature returned is a separate
                                    ' object that stays valid inside the set.
                                    pSelectionSet.Search(Nothing, False, pFeatCurs)
                                    'Loop through the event selection set
                                    pFeat = pFeatCurs.NextFeature
                                    ' The field test is made once on the first feature, because
                                    ' all features in one selection set share their class schema;
                                    ' without both fields, none of this layer's features are
                                    ' added.
                                    If (pFeat.Fields.FindField("Permanent_Identifier") > -1) And (pFeat.Fields.FindField("EventDate") > -1) Then
                                        Do While Not pFeat Is Nothing
                                            selSet.Add(pFeat)
                                            pFeat = pFeatCurs.NextFeature
                                        Loop
                                    End If
                                    pFeatCurs = Nothing
                                    ' Dropping the cursor reference and forcing a collection lets
                                    ' the runtime release the COM cursor before the next layer.
                                    System.GC.Collect()
                                End If
                            End If
                        End If
                        ' Area-create tasks and ChangeWaterbody take features only from the
                        ' waterbody layer, and only when the current layer is a polygon layer.
                        If (pFClass.ShapeType = esriGeometryType.esriGeometryPolygon) And (EditTask.cboEditTask.SelectedItem = "Create Area Event - Entire Waterbody" Or _
                            EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Or ChangeWaterbody = True) Then
                            Dim pWBLayer As IFeatureLayer
                            pWBLayer = GetWBLayer()
                            If pWBLayer Is Nothing Then
                                ' Exit Sub leaves the whole handler, so SelEvents is not called
                                ' even for features already collected.
                                MsgBox("Could not find NHDWATERBODY layer in TOC.", MsgBoxStyle.Information, "HEM: Create Area Event")
                                Exit Sub
                            End If
                            If pWBLayer.Valid Then
                                ' Only the layer that is the same object as the waterbody layer
                                ' adds its selection, with no field test.
                                If pWBLayer Is pLayer Then
                                    Dim pFeat As IFeature
                                    Dim pFeatureSelection As IFeatureSelection
                                    Dim pSelectionSet As ISelectionSet

                                    pFeatureSelection = pWBLayer
                                    pSelectionSet = pFeatureSelection.SelectionSet
                                    If pSelectionSet.Count > 0 Then
                                        Dim pFeatCurs As IFeatureCursor
                                        pSelectionSet.Search(Nothing, False, pFeatCurs)
                                        pFeat = pFeatCurs.NextFeature
                                        Do While Not pFeat Is Nothing
                                            selSet.Add(pFeat)
                                            pFeat = pFeatCurs.NextFeature
                                        Loop
                                        pFeatCurs = Nothing
                                        System.GC.Collect()
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop

            ' "Create Line Event" discards whatever the loop collected and uses only the selected
            ' features of the ROUTE layer.
            If EditTask.cboEditTask.SelectedItem = "Create Line Event" Then
                selSet = New ESRI.ArcGIS.esriSystem.Set
                Dim pRouteLayer As ILayer
                pRouteLayer = GetLayerFromTOC("ROUTE", "", Nothing)
                ' A missing or invalid ROUTE layer leaves the set empty, so SelEvents is not
                ' called.
                If (Not pRouteLayer Is Nothing) AndAlso pRouteLayer.Valid Then
                    Dim pFeatureLayer As IFeatureLayer = pRouteLayer
                    Dim pFeatureSelection As IFeatureSelection = pFeatureLayer
                    Dim pSelectionSet As ISelectionSet = pFeatureSelection.SelectionSet
                    If pSelectionSet.Count > 0 Then
                        Dim pFeature As IFeature
                        Dim pFeatCurs As IFeatureCursor
                        pSelectionSet.Search(Nothing, False, pFeatCurs)
                        pFeature = pFeatCurs.NextFeature
                        Do While Not pFeature Is Nothing
                            selSet.Add(pFeature)
                            pFeature = pFeatCurs.NextFeature
                        Loop
                        pFeatCurs = Nothing
                        System.GC.Collect()
                    End If
                End If
            End If

            ' "Create Point Event" likewise replaces the set with the selected features of the
            ' NHDPOINT layer.
            If EditTask.cboEditTask.SelectedItem = "Create Point Event" Then
                selSet = New ESRI.ArcGIS.esriSystem.Set
                Dim pNHDPointLayer As ILayer
                pNHDPointLayer = GetLayerFromTOC("NHDPOINT", "", Nothing)
                If Not (pNHDPointLayer Is Nothing) Then
                    If pNHDPointLayer.Valid Then
                        Dim pFeatureLayer As IFeatureLayer = pNHDPointLayer
                        Dim pFeatureSelection As IFeatureSelection = pFeatureLayer
                        Dim pSelectionSet As ISelectionSet = pFeatureSelection.SelectionSet
                        If pSelectionSet.Count > 0 Then
                            Dim pFeatCurs As IFeatureCursor
                            pSelectionSet.Search(Nothing, False, pFeatCurs)
                            Dim pFeature As IFeature = pFeatCurs.NextFeature
                            Do While Not pFeature Is Nothing
                                selSet.Add(pFeature)
                                pFeature = pFeatCurs.NextFeature
                            Loop
                            pFeatCurs = Nothing
                            System.GC.Collect()
                        End If
                    End If
                End If
            End If

            ' A click that selects nothing relevant leaves the set empty, so SelEvents is not
            ' called.
            If selSet.Count > 0 Then
                Call SelEvents(selSet)
            End If

        Catch exCom As System.Runtime.InteropServices.COMException
            ' COM and other errors are reported through showErrorMessage and not rethrown, so
            ' ArcMap keeps running the tool.
            showErrorMessage(True, exCom, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

End Class
