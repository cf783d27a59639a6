' Imports line features from the layer selected in the ArcMap table of contents into the event
' feature class chosen as the edit target. OnCreate captures the application and the editor from
' the hook, Enabled ties the command's availability to the editor's edit state, and OnClick does
' all the work. When the source layer has reach code and from/to measure fields and is not
' multi-event, each new geometry is cut from the route feature class by reach code and measures.
' Otherwise each source line's end points are passed to PointEvents, which builds the event. Every
' new row is written inside one editor operation that is aborted if any exception occurs, and a
' text report of imported and failed records is shown at the end.
Option Compare Text
Option Strict Off
Option Explicit On


Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' ComClass registers this command as a COM class under the three GUID constants below, and ProgId
''' gives it a registry name; changing any of them makes ArcMap treat it as a different command.
''' </summary>
<ComClass(clsImportLines.ClassId, clsImportLines.InterfaceId, clsImportLines.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsImportLines")> _
Public NotInheritable Class clsImportLines
    Inherits BaseCommand
    ''' <summary>
    ''' Set in OnCreate, and only when the hook is an ArcMap application; OnClick reads the document
    ''' and the window handle from it.
    ''' </summary>
    Private _pApplication As IApplication
    ''' <summary>
    ''' Found by CLSID in OnCreate; Enabled polls its edit state, and OnClick wraps all writes in
    ''' its StartOperation/StopOperation pair.
    ''' </summary>
    Private _pEditor As IEditor
    ''' <summary>
    ''' Looked up again from the map on every click and passed to GetRouteGeom as the source of
    ''' route geometry.
    ''' </summary>
    Private _pFeatureClass_Route As IFeatureClass

#Region "COM GUIDs"
    ''' <summary>
    ''' These values are the COM identity written to the registry at registration time; they must
    ''' stay stable once the command has been deployed.
    ''' </summary>
    Public Const ClassId As String = "D56ACEE1-9DA0-401C-95F3-8064196AAFBC"
    Public Const InterfaceId As String = "D4B4B8D5-600B-430C-A409-284395867C60"
    Public Const EventsId As String = "866C7445-5186-4A78-B634-EA7EDC771641"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' COM registration calls this with the type being registered, and it delegates to the
    ''' component category registration so ArcMap lists the command.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' Called on COM unregistration; it mirrors RegisterFunction and removes the command from the
    ''' category.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    #Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string escape to literal braces, so the GUID ends up
        ' wrapped as {D56ACEE1-9DA0-401C-95F3-8064196AAFBC} under HKEY_CLASSES_ROOT\CLSID.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Adds the class key to the ArcMap commands component category, which lets ArcMap offer
        ' the command in its customize dialog.
        MxCommands.Register(regKey)

    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' This key must be built exactly as it is in registration, so that Unregister removes the
        ' same entry.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

    #End Region
#End Region

    ''' <summary>
    ''' Fills the BaseCommand display fields that ArcMap reads for the caption, the status bar
    ''' message and the tooltip.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = "" 'localizable text 
        m_caption = "Import Lines" 'localizable text
        m_message = "Import lines into target event featureclass." 'localizable text
        m_toolTip = "Import Lines" 'localizable text
        ' m_name identifies the command inside ArcMap, and toolbar customizations refer to it by
        ' this value, so it must stay unique and unchanged.
        m_name = "HEM_Import_Lines" 'unique id, non-localizable

        Try
            Dim bitmapResourceName As String = "imgHEMImportLines.bmp"
            ' Loads the bitmap embedded as a resource next to this type's namespace; if it is
            ' missing, the failure is only traced, so the command still loads, just without an
            ' icon.
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' ArcMap polls this property to enable or disable the button, and it returns True only while
    ''' an edit session is active.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' If _pEditor is Nothing, for example because the hook was not an ArcMap application,
            ' the exception is swallowed and the Get falls through to the Boolean default, False.
            Try
                If _pEditor.EditState = esriEditState.esriStateNotEditing Then
                    Return False
                Else : Return True
                End If
            Catch COMExc As COMException
            Catch excep As Exception
            End Try
        End Get
    End Property

    ''' <summary>
    ''' ArcMap calls this once when it creates the command and passes in the hosting application as
    ''' the hook.
    ''' </summary>
    Public Overloads Overrides Sub OnCreate(ByVal hook As Object)
        ' With no hook, both fields stay Nothing, and Enabled then stays False.
        If hook Is Nothing Then Exit Sub

        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            ' The application is also shared through mdlShared, which its helper routines such as
            ' Flash and ZoomToGeom can use.
            mdlShared.Application = CType(hook, IApplication)
            _pApplication = CType(hook, IApplication)
            Dim pUid As New UIDClass
            ' The extension is located by the CLSID in this UID and then cast to IEditor; if it is
            ' not found, _pEditor stays Nothing and the command stays disabled.
            pUid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            _pEditor = CType(_pApplication.FindExtensionByCLSID(pUid), IEditor)
        End If
    End Sub

    ''' <summary>
    ''' Runs its checks in order and exits with a message at the first one that fails. It then shows
    ''' the link-field dialog and the source-feature-ID dialogs, creates the target rows inside one
    ''' edit operation, and finally shows the report.
    ''' </summary>
    Public Overrides Sub OnClick()
        ' Despite its name, this flag does not cancel anything. It stays True only when the source
        ' has REACHCODE, FMEASURE and TMEASURE fields and is not multi-event, which selects
        ' route-based import; False switches the loop to the point-event path.
        Dim okToProceed As Boolean = True
        ' True only when the user completed the link-field dialog; each created feature then gets
        ' CalcLinkField applied.
        Dim bLinkFields As Boolean = False
        ' True when the target is multi-event, in which case reach codes go into
        ' FREACHCODE/TREACHCODE and a companion MTable row is written for each route-based
        ' feature.
        Dim bMultiEvent As Boolean = False
        Dim pApplicationField_Source As ApplicationField = Nothing
        Dim pApplicationField_Target As ApplicationField = Nothing
        Dim pApplicationTable_Mtable As ApplicationTable = Nothing

        Try
            Dim pApplicationTable_Source As ApplicationTable
            Dim pApplicationTable_Target As ApplicationTable
            Dim pDataset_Source As IDataset
            Dim pDataset_Target As IDataset
            Dim pFormLinkFields As frmLinkFields
            Dim pFeatureClass_Target As IFeatureClass
            Dim pDictionary_SourceTargetFieldAccess As Dictionary(Of ehem_FieldName, Boolean)
            Dim pFeatureLayer As IFeatureLayer
            Dim pFeatureSelection As IFeatureSelection
            Dim pMxDocument As IMxDocument
            Dim pPolyline_Source As IPolyline
            Dim pMTableRow As IRow
            Dim pTable_Mtable As ITable = Nothing
            Dim strLineImportReport As String
            Dim strReachcode As String
            Dim strLineRecordReport As String
            Dim strEventAttributes As String
            Dim pFormSrcFeatID_Tab As frmGetSrcFeatIDTab
            Dim pFormSrcFeatID As frmSrcFeatID
            Dim iNumSegSel As Integer
            Dim pComReleaser As ESRI.ArcGIS.ADF.ComReleaser

            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pFeature_Target As IFeature
            Dim strTargetFC As String
            Dim dFrom As Double
            Dim dTo As Double
            Dim iRecordsImported As Integer
            Dim iRecordsFailed As Integer

            ' Collects one line per source feature that produced no target, and is appended to the
            ' report after the counts.
            strLineRecordReport = String.Empty

            'Verify MXD setup
            pMxDocument = CType(_pApplication.Document, IMxDocument)
            ' The selected TOC layer is the import source; nothing else is read from the map for
            ' the source side.
            If pMxDocument.SelectedLayer Is Nothing Then
                MsgBox("Must select line layer in the TOC. Lines will be imported from the selected layer.", MsgBoxStyle.Information, "HEM: Import Lines")
                Exit Sub
            End If

            ' Only geo feature layers pass this check; group, raster and standalone table
            ' selections are rejected here, before any cast is made.
            If Not TypeOf pMxDocument.SelectedLayer Is ESRI.ArcGIS.Carto.IGeoFeatureLayer Then
                MsgBox("Selected layer must be a single featurelayer. Not a workspace, table, group or raster layer.", MsgBoxStyle.Information, "HEM: Import Lines")
                Exit Sub
            End If

            ' IFeatureSelection is taken from the same layer so that the current selection can
            ' decide which features are imported.
            pFeatureLayer = CType(pMxDocument.SelectedLayer, IFeatureLayer)
            pFeatureSelection = CType(pFeatureLayer, IFeatureSelection)

            'Check for Line Input FC
            If pFeatureLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                MsgBox("Input featureclass must be a Line featureclass.", MsgBoxStyle.Information, "HEM: Import Lines")
                Exit Sub
            End If

            'Check on Edit Task setting
            If mdlShared.EditTask.cboEditTask.SelectedItem.ToString <> "Create Line Event" Then
                ' The check just above compares case-insensitively under Option Compare Text, so a
                ' differently cased "Create Line Event" would also pass.
                MsgBox("Edit Task must be set to Create Line Event.", MsgBoxStyle.Information, "HEM: Import Lines")
                Exit Sub
            End If

            'No elements selected allow the user to say import all
            If pFeatureSelection.SelectionSet.Count = 0 Then
                ' Answering Yes falls through; with the selection still empty, the cursor later
                ' searches the whole feature class.
                If MsgBox("No selected features for layer: " & pFeatureLayer.Name & ". Do you want to import all lines from this layer?", vbYesNo, "HEM: Import Lines") = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            'Get information from target featureclass
            strTargetFC = CType(mdlShared.EditTarget.cboEditTarget.SelectedItem, String)
            ' The target is resolved by the name selected in the shared edit-target combo; Nothing
            ' means that no event layer of that name is in the map.
            pFeatureClass_Target = GetFCFromTOC("EVENT", strTargetFC, Nothing, False)
            If pFeatureClass_Target Is Nothing Then
                MsgBox("No target event featureclass found in map document.", MsgBoxStyle.Information, "HEM Error")
                Exit Sub
            End If

            ' The target has to be a polyline class, because route geometry is assigned straight
            ' to its Shape on the route-based path.
            If pFeatureClass_Target.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                MsgBox("Target event featureclass must be a Line featureclass.", MsgBoxStyle.Information, "HEM: Import Lines")
                Exit Sub
            End If

            ' Only BrowseName is used from this, as the target name passed to
            ' PointEvents.CreateEvent on the point path.
            pDataset_Target = CType(pFeatureClass_Target, IDataset)

            'Get Flowline Featureclass
            '   Also set global workspace related to Flowline featureclass

            _pFeatureClass_Route = GetFCFromTOC("ROUTE", "", Nothing, False)
            ' A route feature class is needed even for the point path, because RouteWorkspace
            ' below is set from it before the method is chosen.
            If _pFeatureClass_Route Is Nothing Then
                MsgBox("No route featureclass (Flowline) found in map document.", MsgBoxStyle.Information, "HEM Error")
                Exit Sub
            End If
            pDataset_Source = CType(_pFeatureClass_Route, IDataset)
            ' RouteWorkspace is shared module state, set here from the route class's workspace
            ' before any helper that may use it runs.
            RouteWorkspace = pDataset_Source.Workspace

            'Create table objects to familiarize with underlying featureclass tables
            pApplicationTable_Target = New ApplicationTable(CType(pFeatureClass_Target, ITable))
            pApplicationTable_Source = New ApplicationTable(CType(pFeatureLayer.FeatureClass, ITable))
            ' Computed once before the loop, so that per-feature attribute copying only has to do
            ' dictionary lookups.
            pDictionary_SourceTargetFieldAccess = GetSourceTargetFieldAccess(pApplicationTable_Source, pApplicationTable_Target)

            ' FieldIndex returns -1 for a field the table lacks; if any one of these three measure
            ' fields is missing, the point-event path is chosen.
            If pApplicationTable_Source.FieldIndex(ehem_FieldName.REACHCODE) = -1 Then okToProceed = False
            If pApplicationTable_Source.FieldIndex(ehem_FieldName.FMEASURE) = -1 Then okToProceed = False
            If pApplicationTable_Source.FieldIndex(ehem_FieldName.TMEASURE) = -1 Then okToProceed = False

            'Check for Multi-Line Event Featureclass
            If IsMultiEvent(pFeatureLayer.FeatureClass) Then
                ' A multi-event source forces the point path even when it has all three measure
                ' fields.
                okToProceed = False
            End If

            If IsMultiEvent(pFeatureClass_Target) = True Then
                bMultiEvent = True
                ' A multi-event target without a companion MTable stops the import before any edit
                ' operation starts.
                pTable_Mtable = GetMTabForEvtFC(pFeatureClass_Target, True)
                If pTable_Mtable Is Nothing Then
                    MsgBox("Could not find MTable for target featureclass: " & strTargetFC, MsgBoxStyle.Information, "HEM: Import Lines")
                    Exit Sub
                End If
                ' Wrapping the MTable gives the same FieldIndex lookup that is used for writing
                ' reach code and measures into its rows.
                pApplicationTable_Mtable = New ApplicationTable(pTable_Mtable)
            End If

            'Implement the Fieldvalue transfer between objects
            pFormLinkFields = New frmLinkFields
            pFormLinkFields.FromLinkFC = pFeatureLayer.FeatureClass
            pFormLinkFields.ToLinkFC = pFeatureClass_Target
            ' Win32Window wraps ArcMap's window handle so that the dialog is modal and owned by
            ' the ArcMap main window.
            pFormLinkFields.ShowDialog(New Win32Window(_pApplication.hWnd))
            pFormLinkFields.Dispose()
            System.Threading.Thread.Sleep(1000)

            ' Cancelling only skips link-field copying; the import still runs unless StopImport is
            ' also set.
            If pFormLinkFields.LinkFieldCancelled = False Then
                pApplicationField_Source = pApplicationTable_Source.Field(pFormLinkFields.FromLinkField)
                pApplicationField_Target = pApplicationTable_Target.Field(pFormLinkFields.ToLinkField)
                bLinkFields = True
            Else : bLinkFields = False
            End If

            ' Exiting here happens before StartOperation, so nothing has been written to the
            ' database.
            If pFormLinkFields.StopImport = True Then Exit Sub

            'Get SourceFeatureID value
            If CalcSrcFeatID = True And pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
                ' The ID table is asked for only once, when source feature IDs are calculated, the
                ' target has SOURCE_FEATUREID and no value has been set yet; the per-feature
                ' frmSrcFeatID dialog comes later in the loop.
                If SrcFeatIdIsSet = False Then
                    pFormSrcFeatID_Tab = New frmGetSrcFeatIDTab()
                    pFormSrcFeatID_Tab.ShowDialog(New Win32Window(_pApplication.hWnd))
                    pFormSrcFeatID_Tab.Dispose()
                End If
            End If

            ' The releaser frees the cursor in the Finally below even if the loop throws, so the
            ' cursor's database resources are not left held.
            pComReleaser = New ESRI.ArcGIS.ADF.ComReleaser()
            Try
                'Get Source features...selected or all
                If pFeatureSelection.SelectionSet.Count = 0 Then
                    ' Recycling is False, so each NextFeature returns its own object, and the loop
                    ' releases each one explicitly.
                    pFeatureCursor = CType(pFeatureLayer.FeatureClass.Search(Nothing, False), IFeatureCursor)
                    iNumSegSel = pFeatureLayer.FeatureClass.FeatureCount(Nothing)
                Else
                    ' SelectionSet.Search fills pFeatureCursor through its ByRef argument rather
                    ' than returning the cursor.
                    pFeatureSelection.SelectionSet.Search(Nothing, False, pFeatureCursor)
                    iNumSegSel = pFeatureSelection.SelectionSet.Count
                End If

                pComReleaser.ManageLifetime(pFeatureCursor)

                iRecordsImported = 0
                iRecordsFailed = 0
                ' Chr(13) is reused as {0} for every line break; for layer "Lines", target
                ' "Events" and 3 features, the header reads "Import Lines Results", a blank line,
                ' "From Featurelayer: Lines", "To Featureclass: Events", "Feature Count: 3".
                strLineImportReport = String.Format("Import Lines Results {0}{0}From Featurelayer: {1}{0}To Featureclass: {2}{0}Feature Count: {3}{0}{0}", Chr(13), pFeatureLayer.Name, strTargetFC, iNumSegSel)

                ' The report names the method that okToProceed selected, so readers can tell how
                ' the geometry was built.
                If okToProceed = True Then
                    strLineImportReport = strLineImportReport & String.Format("Import Method: Geometry from Route system via Reachcode and Measures{0}{0}", Chr(13))
                Else
                    strLineImportReport = strLineImportReport & String.Format("Import Method: Geometry from trace results.{0}{0}", Chr(13))
                End If


                'Loop through each reach to import
                If iNumSegSel > 0 Then
                    ' The hourglass is set again inside the loop, after zooming and after the
                    ' flash calls.
                    mdlShared.SetHourglass(True)  'Set cursor icon
                    ' Any exception in the loop aborts the whole edit operation and is rethrown to
                    ' the outer handler, so ClearElements, the hourglass reset and the report are
                    ' skipped.
                    Try
                        'Start edit operation before doing anything to the data
                        _pEditor.StartOperation()

                        'Loop through each for creating a line
                        pFeature = pFeatureCursor.NextFeature
                        ' Features with empty shapes are skipped without being counted as either
                        ' imported or failed.
                        Do Until pFeature Is Nothing
                            'Verify no empty geometries; -- can't imagine the trace would create any
                            If pFeature.Shape.IsEmpty = False Then
                                ' Each feature is zoomed to and flashed before it is processed, so
                                ' the user can follow progress on the map.
                                mdlShared.ZoomToGeom(pFeature.ShapeCopy)
                                mdlShared.SetHourglass(True)
                                mdlShared.Flash(pFeature.Shape, 2, 100)

                                'If flowline input- create route based on spatial query of flowlines that are within our measures
                                If okToProceed = True Then
                                    ' CDbl on a null measure throws, which aborts the whole
                                    ' operation and discards the features already created.
                                    strReachcode = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.REACHCODE)).ToString()
                                    dFrom = CDbl(pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.FMEASURE)))
                                    dTo = CDbl(pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.TMEASURE)))
                                    ' Measures are rounded to 5 decimals before the route lookup
                                    ' and before they are stored; for example, 12.3456789 becomes
                                    ' 12.34568.
                                    dFrom = Math.Round(dFrom, 5)
                                    dTo = Math.Round(dTo, 5)
                                    ' The field name "ReachCode" is passed to GetRouteGeom
                                    ' together with the rounded measures; a Nothing result means
                                    ' no route geometry matched, so no target feature is created.
                                    pPolyline_Source = CType(mdlShared.GetRouteGeom(_pFeatureClass_Route, strReachcode, "ReachCode", dFrom, dTo), IPolyline)
                                    If pPolyline_Source Is Nothing Then
                                        iRecordsFailed += 1
                                        ' Each failure adds a line such as "  From OID: 42"
                                        ' followed by a carriage return.
                                        strLineRecordReport &= String.Format("  From OID: {0}{1}", pFeature.OID, Chr(13))
                                    Else
                                        mdlShared.MakeAware(pPolyline_Source, False, False)
                                        ' CreateFeature adds the row at once inside the open edit
                                        ' operation; the attribute values are written by the Store
                                        ' call further down.
                                        pFeature_Target = pFeatureClass_Target.CreateFeature
                                        ' The route geometry is simplified before it becomes the
                                        ' target shape.
                                        mdlShared.Simplify(CType(pPolyline_Source, ITopologicalOperator2))
                                        pFeature_Target.Shape = pPolyline_Source

                                        'Set the basic route information for the traced subline
                                        If bMultiEvent = False Then
                                            ' A single-event target holds one reach code; for a
                                            ' multi-event target, the same code is written to both
                                            ' FREACHCODE and TREACHCODE, since the line lies on
                                            ' one reach.
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.REACHCODE)) = strReachcode
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FMEASURE)) = dFrom
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.TMEASURE)) = dTo
                                        Else
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FREACHCODE)) = strReachcode
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.TREACHCODE)) = strReachcode
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FMEASURE)) = dFrom
                                            pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.TMEASURE)) = dTo
                                        End If

                                        ' When source feature IDs are calculated, this shows a
                                        ' modal dialog for every imported feature, not just once.
                                        If mdlShared.CalcSrcFeatID = True Then
                                            If pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
                                                pFormSrcFeatID = New frmSrcFeatID()
                                                pFormSrcFeatID.ShowDialog(New Win32Window(_pApplication.hWnd))
                                                pFormSrcFeatID.Dispose()
                                            End If
                                        End If

                                        'Set any other attributes in the target featureclass based on the application table
                                        strEventAttributes = mdlShared.CalcAttributes(pFeature_Target, strReachcode, "", Nothing)

                                        'Now set any attributes that might be set if same as source
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.FEATURECOMID) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATURECOMID)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATURECOMID))
                                        ' The dictionary is True only when both tables have the
                                        ' field, so neither FieldIndex call can return -1 here;
                                        ' the dictionary needs a key for each field tested, or the
                                        ' lookup throws KeyNotFoundException.
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER))
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.FEATURECLASSREF) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATURECLASSREF)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATURECLASSREF))
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.SOURCE_ORIGINATOR) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_ORIGINATOR)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.SOURCE_ORIGINATOR))
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.SOURCE_DATADESC) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_DATADESC)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.SOURCE_DATADESC))
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.FEATUREDETAILURL) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATUREDETAILURL)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATUREDETAILURL))
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.EVENTTYPE) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.EVENTTYPE)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.EVENTTYPE))
                                        If pDictionary_SourceTargetFieldAccess(ehem_FieldName.EVENTOFFSET) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.EVENTOFFSET)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.EVENTOFFSET))
                                        ' SOURCE_FEATUREID is copied from the source only when it
                                        ' is not being calculated.
                                        If mdlShared.CalcSrcFeatID = False Then
                                            If pDictionary_SourceTargetFieldAccess(ehem_FieldName.SOURCE_FEATUREID) = True Then pFeature_Target.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID)) = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.SOURCE_FEATUREID))
                                        End If

                                        ' The count is taken before Store; a failing Store throws
                                        ' and aborts the operation, so the count is never shown in
                                        ' that case.
                                        iRecordsImported += 1

                                        'Set link field value with appropiate value
                                        If bLinkFields = True Then mdlShared.CalcLinkField(pFeature, pFeature_Target, pApplicationField_Source, pApplicationField_Target)

                                        'Save the new created feature to the database
                                        pFeature_Target.Store()

                                        'Set Event Attribute values found in MTable...as necessary.
                                        If bMultiEvent = True And pTable_Mtable IsNot Nothing Then
                                            ' One MTable row is created for each target feature;
                                            ' reach code and measures are written only into the
                                            ' fields that the MTable has.
                                            pMTableRow = pTable_Mtable.CreateRow
                                            If pApplicationTable_Mtable.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then pMTableRow.Value(pApplicationTable_Mtable.FieldIndex(ehem_FieldName.REACHCODE)) = strReachcode
                                            If pApplicationTable_Mtable.FieldIndex(ehem_FieldName.FMEASURE) > -1 Then pMTableRow.Value(pApplicationTable_Mtable.FieldIndex(ehem_FieldName.FMEASURE)) = dFrom
                                            If pApplicationTable_Mtable.FieldIndex(ehem_FieldName.TMEASURE) > -1 Then pMTableRow.Value(pApplicationTable_Mtable.FieldIndex(ehem_FieldName.TMEASURE)) = dTo
                                            ' The attribute string returned by the earlier
                                            ' CalcAttributes call on the target feature is passed
                                            ' in here for the MTable row.
                                            CalcAttributes(pMTableRow, strReachcode, strEventAttributes, Nothing)
                                            pMTableRow.Store()
                                        End If
                                    End If
                                Else 'Points...
                                    ' Point path: the source line is reduced to its two end
                                    ' points, and PointEvents builds the event from them.
                                    Dim pPointEvents As New PointEvents
                                    ' ShapeCopy is used so that reading the end points never
                                    ' touches the source feature's own geometry.
                                    pPolyline_Source = CType(pFeature.ShapeCopy, IPolyline)
                                    mdlShared.SetHourglass(True)
                                    If pPolyline_Source.IsEmpty = False Then
                                        mdlShared.Flash(pPolyline_Source.FromPoint, 3, 175)
                                        ' New points copy only X and Y from the line ends, so any
                                        ' Z or M values on the source are not carried over.
                                        Dim pPoint0 As IPoint = New ESRI.ArcGIS.Geometry.Point
                                        Dim pPoint1 As IPoint = New ESRI.ArcGIS.Geometry.Point
                                        pPoint0.X = pPolyline_Source.FromPoint.X
                                        pPoint0.Y = pPolyline_Source.FromPoint.Y
                                        pPoint1.X = pPolyline_Source.ToPoint.X
                                        pPoint1.Y = pPolyline_Source.ToPoint.Y

                                        ' A point must carry the source's spatial reference before
                                        ' Project is called, so that the point is converted into
                                        ' the map's coordinate system that CreateEvent expects.
                                        pPoint0.SpatialReference = pFeature.Shape.SpatialReference
                                        pPoint0.Project(pMxDocument.FocusMap.SpatialReference)
                                        pPoint1.SpatialReference = pFeature.Shape.SpatialReference
                                        pPoint1.Project(pMxDocument.FocusMap.SpatialReference)

                                        ' CreateEvent is called with the from point first, flagged
                                        ' 1, and the to point second, flagged 2.
                                        pPointEvents.CreateEvent(pPoint0.X, pPoint0.Y, pDataset_Target.BrowseName, _pApplication, 1, -1)
                                        mdlShared.Flash(pPolyline_Source.ToPoint, 3, 175)
                                        pPointEvents.CreateEvent(pPoint1.X, pPoint1.Y, pDataset_Target.BrowseName, _pApplication, 2, -1)
                                        ' DoEvents lets queued window messages be processed before
                                        ' the results are read back from mdlShared.
                                        System.Windows.Forms.Application.DoEvents()

                                        If bMultiEvent = False Then
                                            ' One import is counted for each source feature,
                                            ' however many features PointEvents placed in the
                                            ' array; with 3 array entries, the count rises by 1
                                            ' and each of the 3 gets its link field set.
                                            If mdlShared.NewHemFeatArray.Count > 0 Then
                                                iRecordsImported += 1
                                                For i As Long = 0 To mdlShared.NewHemFeatArray.Count - 1
                                                    pFeature_Target = CType(mdlShared.NewHemFeatArray.Element(CInt(i)), IFeature)
                                                    ' In VB, the colon puts Store inside the single-line
                                                    ' If, so Store runs only when link fields are
                                                    ' copied.
                                                    If bLinkFields = True Then mdlShared.CalcLinkField(pFeature, pFeature_Target, pApplicationField_Source, pApplicationField_Target) : pFeature_Target.Store()
                                                Next i
                                            Else
                                                iRecordsFailed += 1
                                                strLineRecordReport &= String.Format("  From OID: {0}{1}", pFeature.OID, Chr(13))
                                            End If
                                            ' The array is cleared after each source feature, so
                                            ' its entries are not counted again on the next
                                            ' feature.
                                            mdlShared.NewHemFeatArray.RemoveAll()
                                        Else
                                            ' For a multi-event target, the result is read from
                                            ' the single NewHEMFeat instead of the array.
                                            pFeature_Target = CType(mdlShared.NewHEMFeat, IFeature)
                                            If pFeature_Target IsNot Nothing Then
                                                iRecordsImported += 1
                                                If bLinkFields = True Then mdlShared.CalcLinkField(pFeature, pFeature_Target, pApplicationField_Source, pApplicationField_Target) : pFeature_Target.Store()
                                            Else
                                                iRecordsFailed += 1
                                                strLineRecordReport &= String.Format("  From OID: {0}{1}", pFeature.OID, Chr(13))
                                            End If
                                        End If
                                    End If

                                    ' NewHEMFeat is reset after every point-path feature,
                                    ' including those with an empty line, so a later feature
                                    ' cannot pick up an earlier result.
                                    mdlShared.NewHEMFeat = Nothing
                                End If ' if import solely from flowline...
                            End If
                            ' Each feature is released explicitly because the cursor does not
                            ' recycle; otherwise COM references would build up over large imports.
                            ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature)
                            pFeature = pFeatureCursor.NextFeature
                        Loop


                        'When all attributes are set, stop the edit operation
                        _pEditor.StopOperation("HEM: import line(s)")
                    Catch ex As Exception
                        'If there is an error in the import abort the operation and undo the changes.
                        _pEditor.AbortOperation()
                        ' AbortOperation undoes every feature and MTable row created so far in
                        ' this operation, and Throw rethrows the exception with its original stack
                        ' trace.
                        Throw
                    End Try

                    ' These calls run only after the edit operation has been stopped successfully.
                    mdlShared.ClearElements()
                    mdlShared.SetHourglass(False)
                End If

            Finally
                ' Disposing the releaser frees the feature cursor.
                If pComReleaser IsNot Nothing Then pComReleaser.Dispose()
            End Try

            'Let the user know what happened
            strLineImportReport = strLineImportReport & String.Format("{0}Successfully imported: {1}{0}{0}Failed to import: {2}{0}{3}", Chr(13), iRecordsImported, iRecordsFailed, strLineRecordReport)

            ' The report is shown even when nothing was imported, so zero counts and failed OIDs
            ' are still visible.
            Dim myReportForm As New frmTextReport
            myReportForm.Application = _pApplication
            myReportForm.txtTextReport.Text = strLineImportReport
            myReportForm.Text = "HEM: Import Lines"
            myReportForm.ShowDialog(New Win32Window(_pApplication.hWnd))
            myReportForm.Dispose()
        Catch ex As COMException
            ' COMException is caught before Exception because it derives from it; otherwise, this
            ' handler would never be reached.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Returns one flag for each of the nine attributes that OnClick may copy; a flag is True only
    ''' when both source and target have that field, and every key that OnClick looks up must be
    ''' added here.
    ''' </summary>
    Private Function GetSourceTargetFieldAccess(ByVal pApplicationTable_Source As ApplicationTable, ByVal pApplicationTable_Target As ApplicationTable) As Dictionary(Of ehem_FieldName, Boolean)
        Dim pDictionary_SourceTargetFieldAccess As New Dictionary(Of ehem_FieldName, Boolean)

        ' For example, if the target has EVENTTYPE but the source lacks it, the source FieldIndex
        ' is -1, so the flag is False and that attribute is not copied.
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.FEATURECOMID, (pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATURECOMID) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATURECOMID) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER, (pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.FEATURECLASSREF, (pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATURECLASSREF) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATURECLASSREF) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.SOURCE_ORIGINATOR, (pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_ORIGINATOR) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.SOURCE_ORIGINATOR) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.SOURCE_DATADESC, (pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_DATADESC) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.SOURCE_DATADESC) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.FEATUREDETAILURL, (pApplicationTable_Target.FieldIndex(ehem_FieldName.FEATUREDETAILURL) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.FEATUREDETAILURL) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.EVENTTYPE, (pApplicationTable_Target.FieldIndex(ehem_FieldName.EVENTTYPE) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.EVENTTYPE) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.EVENTOFFSET, (pApplicationTable_Target.FieldIndex(ehem_FieldName.EVENTOFFSET) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.EVENTOFFSET) > -1))
        pDictionary_SourceTargetFieldAccess.Add(ehem_FieldName.SOURCE_FEATUREID, (pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1) And (pApplicationTable_Source.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1))

        Return pDictionary_SourceTargetFieldAccess 'provides Target FC access to source attributes.
    End Function
End Class
