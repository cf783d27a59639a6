' Copies point features from the layer selected in the table of contents into the event feature
' class chosen as edit target, with string comparisons in this file case-insensitive. OnClick
' checks the source layer, edit task and target, opens a cursor over the selection or the whole
' layer, resolves the route feature class, and then picks one of two import paths. When the source
' already carries reach code and measure fields, ImportfromHEMDataset rebuilds each point on the
' route from those values and copies same-named fields. Otherwise ImportfromGenericDataset
' projects each point to the map, snaps it to a flowline through a network flag and builds an
' event with CreateImportPoint. Both paths run inside one editor operation, abort it on error and
' finish with a text report of import counts. Enabled allows the command only during an edit
' session, using the editor found in OnCreate.
Option Compare Text

Imports System
Imports System.Collections
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CartoUI

Imports ESRI.ArcGIS.Display

Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' The Guid attribute repeats ClassId so COM registration and the constant agree; with
''' ClassInterfaceType.None no automatic class interface is generated, so COM clients reach the
''' command through the interfaces it implements.
''' </summary>
<Guid("B755A3F0-E9AE-4290-9396-1435C275F9D2"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class clsImportPoints
    Inherits BaseCommand

#Region "class members"

    ''' <summary>
    ''' Backing field for ImportedPoint.
    ''' </summary>
    Private _bPointImported As Boolean
    ''' <summary>
    ''' Editor extension cached by OnCreate; Enabled reads its edit state on every refresh, so it
    ''' stays Nothing if OnCreate received no ArcMap hook.
    ''' </summary>
    Private _pEditor As IEditor
    ''' <summary>
    ''' Application hook saved by OnCreate; OnClick, the report dialogs and the modal forms all rely
    ''' on it, so OnCreate must run before any other member.
    ''' </summary>
    Private _pApplication As IApplication
    ''' <summary>
    ''' Route feature class that OnClick resolves on every click; CreateImportPoint snaps flags
    ''' against it and ImportfromHEMDataset locates measures on it, so both depend on OnClick
    ''' setting it first.
    ''' </summary>
    Private _pFeatureClass_Route As IFeatureClass

#End Region

#Region "COM GUIDs"
    ''' <summary>
    ''' Same value as the Guid attribute on the class.
    ''' </summary>
    Public Const ClassId As String = "B755A3F0-E9AE-4290-9396-1435C275F9D2"
    Public Const InterfaceId As String = "1B3C35C2-B95E-4c09-BF0D-9733B15AB13F"
    Public Const EventsId As String = "E16AEB60-A4CE-4dfc-A5FD-DDEA6A884AC4"
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Sets the category, caption, message, tooltip and name that ArcMap shows for the command.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Set the properties of the control
        m_category = "HEM"
        m_caption = "Import Points"
        m_message = "Import points into target event featureclass."
        m_toolTip = "Import Points"
        m_name = "HEM_Import_Points"

        Try
            'get the bitmap resource
            Dim bitmapResourceName As String = "imgHEMImportPoints.bmp"
            ' The icon is read from a bitmap embedded in this assembly under the name beside this
            ' type.
            m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As ArgumentException
            ' Any ArgumentException from loading the icon is absorbed; when it came from the
            ' Bitmap stream constructor the bitmap is explicitly cleared, so the command still
            ' loads, only without an image.
            If ex.TargetSite.ToString = "Void .ctor(System.IO.Stream)" Then
                m_bitmap = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Plain read/write flag with no side effects.
    ''' </summary>
    Public Property ImportedPoint() As Boolean
        Get
            Return _bPointImported
        End Get
        Set(ByVal value As Boolean)
            _bPointImported = value
        End Set
    End Property

#End Region

#Region "Methods"

#Region "overriden class methods"

    ''' <summary>
    ''' Only an ArcMap application hook is accepted; a null or other hook leaves the application and
    ''' editor fields unset.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Exit Sub

        If TypeOf hook Is IMxApplication Then
            ' The application is also handed to mdlShared, whose helpers CreateImportPoint calls
            ' (MakeFlag, FindExtensionByName), so both refer to the same ArcMap session.
            mdlShared.Application = CType(hook, IApplication)
            _pApplication = CType(hook, IApplication)

            Dim uid As UID = New UIDClass
            uid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            _pEditor = CType(_pApplication.FindExtensionByCLSID(uid), ESRI.ArcGIS.Editor.IEditor)
        End If
    End Sub

    ''' <summary>
    ''' Entry point: each failed check shows a message and exits before any edit starts; only once
    ''' all checks pass does an import method open an edit operation.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim bEditApp As Boolean = False
        Dim bUnwindEdits As Boolean = False
        Dim pMxDoc As IMxDocument
        Dim pEditor As IEditor

        Dim pUID As ESRI.ArcGIS.esriSystem.IUID = New ESRI.ArcGIS.esriSystem.UIDClass
        pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}" ' ESRI Editor Extension Class ID
        ' The editor is looked up again here rather than taken from the cached field, and this
        ' instance is the one whose StartOperation and StopOperation the import methods call.
        pEditor = CType(_pApplication.FindExtensionByCLSID(pUID), ESRI.ArcGIS.Editor.IEditor)

        Try
            pMxDoc = CType(_pApplication.Document, IMxDocument)

            ' Checks run in order: a layer is selected, it is a feature layer, its geometry is
            ' point or multipoint, then the edit task is Create Point Event.
            If pMxDoc.SelectedLayer Is Nothing Then
                MsgBox("Must select point layer in the TOC. Points will be imported from the selected layer.", MsgBoxStyle.Information, "HEM: Import Points")
                Exit Sub
            ElseIf Not TypeOf pMxDoc.SelectedLayer Is ESRI.ArcGIS.Carto.IGeoFeatureLayer Then
                MsgBox("Selected layer must be a single featurelayer. Not a workspace, table, group or raster layer.", MsgBoxStyle.Information, "HEM: Import Points")
                Exit Sub
            End If

            ' The implicit conversion to IFeatureLayer relies on the IGeoFeatureLayer check just
            ' above.
            Dim pFeaturelayer_Selected As IFeatureLayer = pMxDoc.SelectedLayer

            Dim pFeatureClass_Selected As IFeatureClass = pFeaturelayer_Selected.FeatureClass

            ' ApplicationTable wraps the table so fields can be found by name, where a negative
            ' FieldIndex means the field is absent.
            Dim pApplicationTable_Selected As New ApplicationTable(CType(pFeatureClass_Selected, ITable))
            Dim pFeatureSelection_Selected As ESRI.ArcGIS.Carto.IFeatureSelection = pFeaturelayer_Selected

            ' Multipoint sources are accepted: the generic path turns each vertex into its own
            ' event, while the HEM path uses only the attributes.
            If Not pFeatureClass_Selected.ShapeType.Equals(esriGeometryType.esriGeometryPoint) AndAlso _
                Not pFeatureClass_Selected.ShapeType.Equals(esriGeometryType.esriGeometryMultipoint) Then
                MsgBox("Input featureclass must be a Point featureclass.", MsgBoxStyle.Information, "HEM: Import Points")
                Exit Sub
            End If

            ' The edit task comes from a shared combo box and is compared ordinally without regard
            ' to case.
            If Not EditTask.cboEditTask.SelectedItem.ToString.Equals("Create Point Event", StringComparison.OrdinalIgnoreCase) Then
                MsgBox("Edit Task must be set to Create Point Event.", MsgBoxStyle.Information, "HEM: Import Points")
                Exit Sub
            End If

            ' The ComReleaser frees the cursor when the Using block ends, after the chosen import
            ' method returns, so the cursor must be consumed entirely inside that call.
            Using comReleaser As New ESRI.ArcGIS.ADF.ComReleaser

                Dim pFeatureCursor_Selected As IFeatureCursor
                ' With nothing selected the user must confirm importing every feature; answering
                ' No exits, Yes searches the whole class with a non-recycling cursor. Otherwise
                ' the selection set fills the cursor through its ByRef argument.
                If pFeatureSelection_Selected.SelectionSet.Count = 0 Then
                    If MsgBox("No selected features for layer: " & pFeaturelayer_Selected.Name & ". Do you want to import all points from this layer?", _
                              MsgBoxStyle.YesNo, "HEM: Import Points") = MsgBoxResult.No Then Exit Sub
                    pFeatureCursor_Selected = pFeaturelayer_Selected.FeatureClass.Search(Nothing, False)
                Else
                    pFeatureSelection_Selected.SelectionSet.Search(Nothing, False, pFeatureCursor_Selected)
                End If
                comReleaser.ManageLifetime(pFeatureCursor_Selected)

                ' The target event class is found by the name chosen in the shared edit-target
                ' combo box.
                Dim sTargetName As String = EditTarget.cboEditTarget.SelectedItem
                Dim pFeatureClass_Target As IFeatureClass = mdlShared.GetFCFromTOC("EVENT", sTargetName, Nothing, False)

                If pFeatureClass_Target Is Nothing Then
                    MsgBox("No target event featureclass found in map document.", MsgBoxStyle.Information, "HEM Error")
                    Exit Sub
                End If

                ' Unlike the source, the target must be a simple point class; multipoint targets
                ' are rejected.
                If pFeatureClass_Target.ShapeType <> esriGeometryType.esriGeometryPoint Then
                    MsgBox("Target event featureclass must be a Point featureclass.", MsgBoxStyle.Information, "HEM: Import Points")
                    Exit Sub
                End If

                Dim pApplicationTable_Target As New ApplicationTable(CType(pFeatureClass_Target, ITable))

                ' The route class is looked up by type alone, with an empty name.
                _pFeatureClass_Route = mdlShared.GetFCFromTOC("ROUTE", "", Nothing, False)
                If _pFeatureClass_Route Is Nothing Then
                    MsgBox("No route featureclass (Flowline) found in map document.", MsgBoxStyle.Information, "HEM Error")
                    Exit Sub
                End If
                Dim pDataset As IDataset = _pFeatureClass_Route
                ' The route workspace is published in mdlShared before either import path runs.
                mdlShared.RouteWorkspace = pDataset.Workspace

                ' Both the reach code and measure fields are needed; for example a source with
                ' REACHCODE but no MEASURE gives a negative index and falls to the generic,
                ' flag-based path.
                Dim bUseExistingHEMAttributes As Boolean = True

                If pApplicationTable_Selected.FieldIndex(ehem_FieldName.REACHCODE) < 0 Then bUseExistingHEMAttributes = False
                If pApplicationTable_Selected.FieldIndex(ehem_FieldName.MEASURE) < 0 Then bUseExistingHEMAttributes = False

                If bUseExistingHEMAttributes Then
                    ImportfromHEMDataset(pFeaturelayer_Selected, pFeatureClass_Target, pFeatureCursor_Selected, pEditor, _
                                         sTargetName, pApplicationTable_Selected, pApplicationTable_Target)
                Else
                    ImportfromGenericDataset(pFeaturelayer_Selected, pFeatureClass_Target, pMxDoc, pFeatureCursor_Selected, pEditor, _
                                             sTargetName, pApplicationTable_Selected, pApplicationTable_Target)
                End If

            End Using

        Catch cEx As COMException
            ' COM errors and other exceptions get different titles; errors inside the import
            ' methods are mostly reported there and do not reach these handlers.
            mdlShared.showErrorMessage(True, cEx, "COM Error.", Nothing)
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try

    End Sub

#End Region

#Region "class methods"
    ''' <summary>
    ''' Snaps one map-projected point to a flowline through an edge flag, creates an event from that
    ''' flag and reads the new feature back. Returns Nothing when no flowline lies within the map
    ''' search tolerance, when no permanent identifier comes back, when no feature matches it, or
    ''' after reporting any exception.
    ''' </summary>
    Private Function CreateImportPoint(ByVal pPoint As IPoint, ByVal pFeatureClass_Target As IFeatureClass, ByVal iFieldIndex_SourceFeatureId As Integer) As IFeature
        Try
            Dim pMxDoc As IMxDocument = CType(_pApplication.Document, IMxDocument)
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = pMxDoc.FocusMap

            'Exit function if the point passed to this function does not intersect a navigable 
            'flowline feature with reachcode and measure attributes.

            'If CalcSrcFeatID was true and if source_featureid is a field in the output feature class, 
            'then get SrcFeatIdIsSet and if false prompt user to enter value in mdlcode:SetSourceFeatureId.

            If CalcSrcFeatID AndAlso iFieldIndex_SourceFeatureId > -1 AndAlso SrcFeatIdIsSet = False Then
                ' The source feature id dialog is shown modally only when that calculation is on,
                ' the target has the field and no value has been set yet.
                Dim frm As New frmGetSrcFeatIDTab
                frm.ShowDialog(New Win32Window(_pApplication.hWnd))
                frm.Dispose()
            End If

            'Clear existing flags from the flag Rubber Band
            Dim pEMXflag As INetworkAnalysisExtFlags
            ' Flags already held by the Utility Network Analyst extension are cleared so only this
            ' point's flag is on the map.
            pEMXflag = CType(mdlShared.Application.FindExtensionByName("Utility Network Analyst"), INetworkAnalysisExtFlags)

            pEMXflag.ClearFlags()
            ' The edge flag is searched for within the document's search tolerance; Nothing means
            ' the point touches no usable flowline.
            Dim pEdgeFlagDisplay As IFlagDisplay = MakeFlag(_pFeatureClass_Route, pPoint, pMxDoc.SearchTolerance, _
                                                       mdlShared.Application, esriEdgeFeatureFlagType.esriEFTAmbiguous, -1)

            'Abort processing if the passed pPoint does not intersect a navigable flowline feature
            If pEdgeFlagDisplay Is Nothing Then
                Return Nothing
            End If

            ' The flag is registered with the extension before it is drawn.
            pEMXflag.AddEdgeFlag(CType(pEdgeFlagDisplay, IEdgeFlagDisplay))

            'Redraw pEdgeFlagDisplay.
            Dim pFeatureDraw As IFeatureDraw = CType(pEdgeFlagDisplay, IFeatureDraw)

            Dim pDisplay As IDisplay = pActiveView.ScreenDisplay
            ' The flag is drawn straight to the screen display without a cache, then only the
            ' graphics phase inside the flag's envelope is refreshed, not the whole view.
            pDisplay.StartDrawing(pDisplay.hDC, esriScreenCache.esriNoScreenCache)
            pFeatureDraw.Draw(CType(0, esriDrawPhase), pDisplay, Nothing, False, Nothing, esriDrawStyle.esriDSInvalid)
            pDisplay.FinishDrawing()

            pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEdgeFlagDisplay.Geometry.Envelope)

            'Create HEM Event from the flag cast to clsEMFlag.

            Dim pEmFlag As clsEMFlag = CType(pEdgeFlagDisplay, clsEMFlag)
            ' CreateHEMEvent returns the new event's permanent identifier; the flag must also be a
            ' clsEMFlag, otherwise the cast throws and the handler below returns Nothing.
            Dim newPermID As String = CreateHEMEvent(pEdgeFlagDisplay.Geometry, _
                                                     pFeatureClass_Target, "POINT", pEmFlag, Nothing, New ApplicationTable(CType(pFeatureClass_Target, ITable)))

            'Abort processing if the feature was NOT created
            If String.IsNullOrEmpty(newPermID) Then
                MsgBox("New event was NOT created.", MsgBoxStyle.Information, "HEM Tool Error")
                Return Nothing
            End If

            'Get the new feature from pFeaturIn using the new feature's Permanent Identifier field
            Dim pQueryFilter As IQueryFilter = New QueryFilter
            ' The identifier is quoted into the where clause; for example ABC gives
            ' Permanent_Identifier = 'ABC'.
            pQueryFilter.WhereClause = String.Format("Permanent_Identifier = '{0}'", newPermID)
            ' FeatureCount is checked first so an empty search is never opened; if several
            ' features match, only the first is returned.
            If pFeatureClass_Target.FeatureCount(pQueryFilter) > 0 Then
                Dim pFeature_Out As IFeature = Nothing
                Using comReleaser As New ComReleaser
                    Dim pFC As IFeatureCursor = pFeatureClass_Target.Search(pQueryFilter, False)
                    comReleaser.ManageLifetime(pFC)
                    ' The cursor is released at the end of the Using block, while the returned
                    ' feature stays in use by the caller.
                    pFeature_Out = pFC.NextFeature()
                End Using
                Return pFeature_Out
            Else
                Return Nothing
            End If

        Catch cEx As COMException
            mdlShared.showErrorMessage(True, cEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Imports points that have no route attributes by snapping each one through CreateImportPoint,
    ''' optionally copying one link field, and reports per-source failures by OID. It always returns
    ''' Nothing, so callers use only its side effects.
    ''' </summary>
    Private Function ImportfromGenericDataset(ByVal pFeatureLayer As IFeatureLayer, ByVal pFeatureClass_Target As IFeatureClass, _
                                             ByVal pMxDoc As IMxDocument, ByVal pFeatureCursor_Source As IFeatureCursor, ByVal pEditor As IEditor, _
                                             ByVal sTarget As String, ByVal pApplicationTable_Source As ApplicationTable, _
                                             ByVal pApplicationTable_Target As ApplicationTable)
        Try

            'Set up HEM_ImportPoints form having user select source and target link fields.
            Dim bSetLinkFields As Boolean
            Dim pApplicationField_LinkSource As ApplicationField = Nothing
            Dim pApplicationField_LinkTarget As ApplicationField = Nothing
            ' The link-field dialog receives the source and target classes; afterwards its chosen
            ' fields, cancel flag and stop flag decide what happens next.
            Dim frm As New frmLinkFields
            frm.FromLinkFC = pFeatureLayer.FeatureClass
            frm.ToLinkFC = pFeatureClass_Target
            frm.ShowDialog(New Win32Window(_pApplication.hWnd))
            frm.Dispose()

            System.Threading.Thread.Sleep(1000)

            ' Cancelling only skips link-field copying; the import itself still runs.
            If Not frm.LinkFieldCancelled Then
                pApplicationField_LinkSource = pApplicationTable_Source.Field(frm.FromLinkField)
                pApplicationField_LinkTarget = pApplicationTable_Target.Field(frm.ToLinkField)
                bSetLinkFields = True
            Else
                bSetLinkFields = False
            End If
            ' Stopping exits before any edit operation starts or any report is shown.
            If frm.StopImport Then Exit Function

            Dim iCountFeatures As Integer = 0
            Dim iCountNoCreate As Integer = 0

            Dim pMap As IMap = pMxDoc.FocusMap

            ' The report uses vbCr as its line separator throughout.
            Dim sResults As String = String.Format("Import Points Results{0}{0}From Featurelayer: {1}{0}To Featureclass: {2}{0}" & _
                                    "Import Method: Geometry from Trace Results.{0}", _
                                    vbCr, pFeatureLayer.Name, sTarget)


            ' The hourglass is reset in the Finally below whatever happens during the loop.
            SetHourglass(True)

            Try
                ' One edit operation covers every feature, so the whole import undoes as a single
                ' step; any exception aborts it and is rethrown wrapped, so the outer handler
                ' reports it and no results report appears.
                pEditor.StartOperation()

                Dim pFeature_Source As IFeature = pFeatureCursor_Source.NextFeature
                While Not pFeature_Source Is Nothing
                    ' Empty shapes are skipped without being counted, unlike the HEM path, which
                    ' counts them as failures.
                    If Not pFeature_Source.Shape.IsEmpty Then
                        'This works for point and multipoint input geometry.
                        If TypeOf pFeature_Source.Shape Is IMultipoint Then
                            Dim pMultipoint As IMultipoint = pFeature_Source.Shape
                            Dim pPointCollection As IPointCollection4 = pMultipoint
                            Dim pPoint_In As IPoint
                            Dim pPoint_Out As IPoint
                            ' Each vertex is imported separately, so a multipoint whose three
                            ' vertices all fail lists its OID three times and adds three to the
                            ' failed count.
                            For i = 0 To pPointCollection.PointCount - 1
                                pPoint_In = pPointCollection.Point(i)
                                'Make new point geometry projected to the input map. Flash the new point geometry
                                pPoint_Out = MakeNewPoint(pPoint_In, pFeature_Source, pMap)

                                'CreateImportPoint creates the point in the target FC and adds the NHD EM and other required attributes
                                Dim pFeature_Target As IFeature = _
                                    CreateImportPoint(pPoint_Out, pFeatureClass_Target, _
                                                      pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID))
                                ' Because the single-line If joins CalcLinkField and Store with a
                                ' colon, the feature is stored again only when link fields were
                                ' chosen.
                                If pFeature_Target IsNot Nothing Then
                                    iCountFeatures += 1
                                    'Calculate the link field at the target
                                    If bSetLinkFields Then CalcLinkField(pFeature_Source, pFeature_Target, _
                                                                         pApplicationField_LinkSource, pApplicationField_LinkTarget) : pFeature_Target.Store()
                                Else
                                    ' Failures are listed by source OID in the report.
                                    sResults = sResults & String.Format("From OID: {0}{1}", pFeature_Source.OID, vbCr)
                                    iCountNoCreate += 1
                                End If
                            Next
                        Else
                            ' Any non-empty shape that is not a multipoint is treated as a single
                            ' point.
                            Dim pPoint_In As IPoint = pFeature_Source.Shape
                            Dim pPoint_Out As IPoint = MakeNewPoint(pPoint_In, pFeature_Source, pMap)
                            'CreateImportPoint creates the point in the target FC and adds the NHD EM and other required attributes
                            Dim pFeature_Target As IFeature = _
                                CreateImportPoint(pPoint_Out, pFeatureClass_Target, _
                                                  pApplicationTable_Target.FieldIndex(ehem_FieldName.SOURCE_FEATUREID))
                            If pFeature_Target IsNot Nothing Then
                                iCountFeatures += 1
                                'Calculate the link field at the target
                                If bSetLinkFields Then CalcLinkField(pFeature_Source, pFeature_Target, _
                                                                     pApplicationField_LinkSource, pApplicationField_LinkTarget) : pFeature_Target.Store()
                            Else
                                sResults = sResults & String.Format("From OID: {0}{1}", pFeature_Source.OID, vbCr)
                                iCountNoCreate += 1
                            End If
                        End If
                    End If
                    ' The cursor does not recycle, so each source feature is released explicitly
                    ' before the next is fetched.
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature_Source)
                    pFeature_Source = pFeatureCursor_Source.NextFeature
                End While
                ' The operation label is the text the editor shows for undo.
                pEditor.StopOperation("HEM: import point(s) from generic dataset")
            Catch ex0 As Exception
                pEditor.AbortOperation()
                Throw New ApplicationException("error during point import from gemeric dataset...", ex0)
            Finally
                ' Element cleanup and the hourglass reset run on success and on failure alike.
                ClearElements()
                SetHourglass(False)
            End Try

            ' Example: 5 created and 2 failed give "Successfully imported: 5" and "Failed to
            ' import: 2" under the header.
            sResults = sResults & String.Format("{0}Successfully imported: {1}{0}{0}Failed to import: {2}{0}{3}", _
                                                vbCr, iCountFeatures, iCountNoCreate, "")
            ' The report is modal over the ArcMap window and is disposed once closed.
            Dim frmTXT As New frmTextReport
            frmTXT.Application = _pApplication
            frmTXT.txtTextReport.Text = sResults
            frmTXT.Text = "HEM: Import Points"
            Call frmTXT.ShowDialog(New Win32Window(_pApplication.hWnd))
            frmTXT.Dispose()

        Catch cEx As COMException
            mdlShared.showErrorMessage(True, cEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Rebuilds points from stored reach code and measure values instead of flags, copying
    ''' same-named editable fields. Each feature runs in its own Try, so one bad row is counted and
    ''' logged without ending the import. Always returns Nothing.
    ''' </summary>
    Private Function ImportfromHEMDataset(ByVal pFeatureLayer As IFeatureLayer, ByVal pFeatureClass_Target As IFeatureClass, _
                                             ByVal pFeatureCursor As IFeatureCursor, ByVal pEditor As IEditor, _
                                             ByVal sTarget As String, ByVal pApplicationTable_Source As ApplicationTable, _
                                             ByVal pApplicationTable_Target As ApplicationTable)
        Try

            Dim iCountFeatures As Integer = 0
            Dim iCountNoCreate As Integer = 0

            Dim sResults As String = String.Format("Import Points Results{0}{0}From Featurelayer: {1}{0}To Featureclass: {2}{0}" & _
                                    "Import Method: Existing NHD/HEM Attributes used for import.{0}", _
                                    vbCr, pFeatureLayer.Name, sTarget)

            SetHourglass(True)

            Try
                pEditor.StartOperation()

                Dim pFeature As IFeature = pFeatureCursor.NextFeature
                While Not pFeature Is Nothing
                    If Not pFeature.Shape.IsEmpty Then
                        Dim pFeature_New As IFeature = Nothing
                        Try
                            ' Both source field indexes were confirmed non-negative by OnClick
                            ' before this path was chosen.
                            Dim sReachCode As String = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.REACHCODE)).ToString
                            Dim dMeasure As Double = pFeature.Value(pApplicationTable_Source.FieldIndex(ehem_FieldName.MEASURE))
                            ' Rounding to five decimals, 12.3456789 becomes 12.34568; the same
                            ' rounded value is used for the route lookup and written to the
                            ' target.
                            dMeasure = Math.Round(dMeasure, 5)

                            Dim pPointGeometry As IPoint = mdlShared.GetRouteGeom(_pFeatureClass_Route, sReachCode, _
                                                  "ReachCode", dMeasure, -9999)

                            mdlShared.MakeAware(pPointGeometry, False, False)

                            'Create the new feature then assign attributes and geometry
                            pFeature_New = pFeatureClass_Target.CreateFeature
                            ' The shape is set before attributes, and nothing is saved until Store
                            ' below.
                            pFeature_New.Shape = CType(pPointGeometry, IGeometry)

                            ' Each editable target field whose name exists in the source is copied
                            ' by name; the others keep their defaults.
                            For Each pApplicationField As ApplicationField In pApplicationTable_Target.ByFeatureClassEditableFields
                                If pApplicationTable_Source.FieldIndex(pApplicationField.FieldName) > -1 Then
                                    pFeature_New.Value(pApplicationField.Index) = pFeature.Value(pApplicationTable_Source.FieldIndex(pApplicationField.FieldName))
                                End If
                            Next
                            ' A fresh upper-cased GUID is written after the copy loop, so it
                            ' replaces any permanent identifier copied from the source.
                            Dim newPermID As String = UCase(mdlShared.GetNewGuid)
                            If pApplicationTable_Target.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then
                                pFeature_New.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)) = newPermID
                            End If
                            If pApplicationTable_Target.FieldIndex(ehem_FieldName.EVENTDATE) > -1 Then
                                ' Event date and measure are also set after the loop, overriding
                                ' copied values with the current time and the rounded measure.
                                pFeature_New.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.EVENTDATE)) = Date.Now
                            End If
                            If pApplicationTable_Target.FieldIndex(ehem_FieldName.MEASURE) > -1 Then
                                pFeature_New.Value(pApplicationTable_Target.FieldIndex(ehem_FieldName.MEASURE)) = dMeasure
                            End If
                            pFeature_New.Store()
                            iCountFeatures += 1

                        Catch ex As Exception
                            ' A feature that fails partway is deleted so no half-filled event
                            ' remains; the error is logged and the loop continues.
                            If pFeature_New IsNot Nothing Then pFeature_New.Delete()
                            iCountNoCreate += 1
                            logError(ex, Nothing)
                        End Try
                    Else
                        ' Empty shapes count as failures here.
                        iCountNoCreate += 1
                    End If
                    ' Released for the same non-recycling cursor reason as in the generic path.
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature)
                    pFeature = pFeatureCursor.NextFeature

                End While
                pEditor.StopOperation("HEM: import point(s) from HEM dataset")
            Catch ex0 As Exception
                pEditor.AbortOperation()
                Throw New ApplicationException("error during point import from HEM dataset...", ex0)
            Finally
                ClearElements()
                SetHourglass(False)
            End Try
            sResults = sResults & String.Format("{0}Successfully imported: {1}{0}{0}Failed to import: {2}{0}{3}", _
                                                vbCr, iCountFeatures, iCountNoCreate, "")
            Dim frmTXT As New frmTextReport
            frmTXT.Application = _pApplication
            frmTXT.txtTextReport.Text = sResults
            frmTXT.Text = "HEM: Import Points"
            Call frmTXT.ShowDialog(New Win32Window(_pApplication.hWnd))
            frmTXT.Dispose()

        Catch cEx As COMException
            mdlShared.showErrorMessage(True, cEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies X and Y into a new point, tags it with the source feature's spatial reference and
    ''' projects it to the map's, so flag searches work in map coordinates; the point is flashed for
    ''' feedback. Returns Nothing after reporting an error.
    ''' </summary>
    Private Function MakeNewPoint(ByVal pPoint_In As IPoint, ByVal pFeature As IFeature, ByVal pMap As IMap) As IPoint
        Dim pPoint_Out As IPoint

        Try
            pPoint_Out = New PointClass
            pPoint_Out.X = pPoint_In.X
            pPoint_Out.Y = pPoint_In.Y

            pPoint_Out.SpatialReference = pFeature.Shape.SpatialReference
            ' Project changes the point in place; the source geometry is left untouched.
            pPoint_Out.Project(pMap.SpatialReference)

            'Flash the point to shw where it is.
            Flash(pPoint_Out, 2, 100)

        Catch cEx As COMException
            mdlShared.showErrorMessage(True, cEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try

        Return pPoint_Out
    End Function

#End Region
#End Region


    ''' <summary>
    ''' The command is available only while the editor reports an active edit session.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                If _pEditor.EditState = esriEditState.esriStateNotEditing Then
                    Return False
                End If
                Return True
            Catch cEx As COMException
            Catch ex As Exception
            Finally

            End Try

        End Get
    End Property
End Class
