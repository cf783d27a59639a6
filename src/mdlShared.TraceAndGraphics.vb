' Option Compare Text makes every string "=" in this module case-insensitive, which matters for
' the trace task names, the "ID" field check and the sType codes below. The module runs a Utility
' Network Analyst trace and turns its result into a merged event polyline plus a named group
' graphic that carries from/to reach codes and measures. It also reads ReachSMDate from the
' NHDReachCodeMaintenance table and draws temporary highlight graphics on the focus map.
' SolveNHDTrace passes the trace output through a fixed chain of helpers that fill a Collection of
' clsLink objects, and GetPathProps then uses QueryFromTo to pick the two end links. Module-level
' state is shared between these calls: RouteWorkspace, ReachSMDateTableErrorShown,
' DrawHEMElements, GetFinalReachColl and GetFinalLinkColl.
Option Compare Text
#Region "Imports"
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Location
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects
Imports System.Drawing
Imports System.Windows.Forms
#End Region


Partial Public Module mdlShared

#Region "Update Test"

    ''' <summary>
    ''' Gets the ReachSMDate of ReachCode in NHDReachCodeMaintenance table.
    ''' </summary>
    ''' <returns>ReachSMDate or Nothing</returns>
    Public Function GetReachSMDate(ByVal pWorkspace As IWorkspace, ByVal sReachcode As String) As Date?
        Dim pFC As IFeatureClass
        Dim pMON_FC As IFeatureClass
        Dim pReachCodeTable As ITable
        Dim pDs As IDataset
        Dim pRow As IRow = Nothing
        Dim pCursor As ICursor
        Dim pQf As IQueryFilter

        Dim sTable As String = String.Empty
        Dim sOwner As String = String.Empty
        Dim sDB As String = String.Empty

        Try

            ' The workspace and owner come from the ROUTE layer in the map, or from NHDWATERBODY
            ' when ROUTE is not loaded. If neither layer is in the map, the result is Nothing.
            pFC = GetFCFromTOC("ROUTE", "", Application, False)
            If pFC Is Nothing Then
                pMON_FC = GetFCFromTOC("NHDWATERBODY", "", Application, False)
                If pMON_FC Is Nothing Then Return Nothing
                pDs = CType(pMON_FC, IDataset)
            Else
                pDs = CType(pFC, IDataset)
            End If

            ' Setting RouteWorkspace is a side effect that other code sharing this module-level
            ' field will see.
            RouteWorkspace = pDs.Workspace
            Dim sFCName As String = pDs.Name
            Dim pSqlSyntax As ISQLSyntax = CType(RouteWorkspace, ISQLSyntax)

            ' ParseTableName splits a qualified name into its parts. For example, "GIS.ROUTE"
            ' gives sOwner "GIS", so the maintenance table is looked up under the same owner as
            ' the route layer.
            pSqlSyntax.ParseTableName(sFCName, sDB, sOwner, sTable)

            pReachCodeTable = GetTableByName2("NHDReachCodeMaintenance", pDs.Workspace, sOwner, True)
            If pReachCodeTable Is Nothing Then
                ' The missing-table message appears once. Later calls return Nothing silently as
                ' long as ReachSMDateTableErrorShown stays True.
                If Not ReachSMDateTableErrorShown Then
                    MsgBox("Could not find table NHDReachCodeMaintenance in the database. No date will be set for this row.", vbInformation, _
                           "HEM: ReachSMDate")
                    ReachSMDateTableErrorShown = True
                End If
                Return Nothing
            End If

            pQf = New QueryFilter
            ' Single quotes are doubled so a reach code such as A'B becomes 'A''B' and cannot
            ' break the where clause. A Nothing reach code is searched as an empty string.
            pQf.WhereClause = String.Format("{0} = '{1}'", ehem_FieldName.REACHCODE.ToString, If(sReachcode, "").Replace("'", "''"))
            ' Only the first matching row is read, so any duplicate reach codes after it are
            ' ignored. The cursor is released when the Using block ends, even on the early Return.
            ' The row itself is released in Finally.
            Using comReleaser As New ComReleaser
                pCursor = pReachCodeTable.Search(pQf, False)
                comReleaser.ManageLifetime(pCursor)
                pRow = pCursor.NextRow
                If pRow Is Nothing Then Return Nothing
            End Using

            ' This check runs after the row is fetched, and unlike the missing-table case it shows
            ' its message on every call.
            If pReachCodeTable.Fields.FindField("ReachSMDate") = -1 Then
                MsgBox("Could not find ReachSMDate in table NHDReachCodeMaintenance. No date will be set for this row.", vbInformation, _
                    "HEM: ReachSMDate")
                Return Nothing
            End If

            If pRow.Value(pRow.Fields.FindField("ReachSMDate")) Is DBNull.Value Then
                Return Nothing
            End If

            Dim dateReachSMDate As Date?

            ' DirectCast can unbox a stored Date into Date?. A value of any other type throws,
            ' which the Catch below turns into an error message.
            dateReachSMDate = DirectCast(pRow.Value(pRow.Fields.FindField("ReachSMDate")), Date?)
            If IsDate(dateReachSMDate) = False Then
                Return Nothing
            Else
                Return dateReachSMDate
            End If

        Catch COMEx As System.Runtime.InteropServices.COMException
            ' After either Catch the function falls off its end, so the caller receives Nothing
            ' (no date) once the error has been shown.
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            If pRow IsNot Nothing Then
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
            End If
        End Try

    End Function


    ' Solve NHDTrace
    ' pType
    '   1 = find path
    '   2 = trace upstream
    '   3 = trace downstream
    Public Function SolveNHDTrace(pType As Integer) As IPolyline
        ' pType chooses the trace task by its display name: 1 is "Find Path", 2 is "Trace
        ' Upstream" and 3 is "Trace Downstream". The result is the merged event polyline, or
        ' Nothing whenever any stage finds nothing or fails.
        Try
            Dim app As ESRI.ArcGIS.Framework.IApplication
            Dim pNetworkAnalysisExtension As ESRI.ArcGIS.EditorExt.INetworkAnalysisExt
            Dim pTraceTasks As ESRI.ArcGIS.EditorExt.ITraceTasks
            Dim pTraceTask As ESRI.ArcGIS.EditorExt.ITraceTask
            Dim xxx As Integer
            Dim pUID As New UID()
            app = GetHEMApp()
            ' The extension is found by its name. If it is not loaded the cast yields Nothing and
            ' the next use throws into the Catch.
            pNetworkAnalysisExtension = _
              CType(GetHEMApp.FindExtensionByName("Utility Network Analyst"),  _
              ESRI.ArcGIS.EditorExt.INetworkAnalysisExt)

            pTraceTasks = pNetworkAnalysisExtension
            ' When no task name matches, or pType is outside 1 to 3, CurrentTask stays whatever
            ' was already selected in the extension.
            For xxx = 0 To pTraceTasks.TaskCount - 1
                pTraceTask = pTraceTasks.Task(xxx)
                If pType = 1 Then
                    'Find path
                    If pTraceTask.Name = "Find Path" Then
                        pTraceTasks.CurrentTask = pTraceTask
                        Exit For
                    End If

                ElseIf pType = 2 Then
                    'Trace Upstream
                    If pTraceTask.Name = "Trace Upstream" Then
                        pTraceTasks.CurrentTask = pTraceTask
                        Exit For
                    End If
                ElseIf pType = 3 Then
                    'Trace Downstream
                    If pTraceTask.Name = "Trace Downstream" Then
                        pTraceTasks.CurrentTask = pTraceTask
                        Exit For
                    End If
                End If

            Next xxx

            ' The solver runs by executing the TraceSolver command found on the command bars, so
            ' it solves whichever task was made current above.
            pUID.Value = "esriEditorExt.TraceSolver"
            Dim pCommandItem = app.Document.CommandBars.Find(pUID, False, False)
            pCommandItem.Execute()
            Dim pResults As ESRI.ArcGIS.EditorExt.ITraceTaskResults

            ' *************  network solved *************
            pResults = pTraceTasks.CurrentTask
            ' Or evaluates both tests. If either result set is Nothing, the user is told and the
            ' function returns Nothing.
            If pResults.ResultEdges Is Nothing Or pResults.ResultJunctions Is Nothing Then
                MsgBox("No Trace Results found. No Event will be created.", vbInformation, "HEM Event Tool")
                Exit Function
            End If
            app.StatusBar.Message(0) = "Hashing Junctions..."

            ' Each helper returns Nothing to signal failure, and each check here stops the
            ' pipeline at the first failed stage.
            Dim pHashedJunctions = HashResults(pNetworkAnalysisExtension, esriElementType.esriETJunction)
            If pHashedJunctions Is Nothing Then Exit Function

            app.StatusBar.Message(0) = "Hashing Edges..."

            Dim pHashedEdges = HashResults(pNetworkAnalysisExtension, esriElementType.esriETEdge)
            If pHashedEdges Is Nothing Then Exit Function
            app.StatusBar.Message(0) = "Building Links..."
            Dim pLinkColl As Collection = BuildLinks(pNetworkAnalysisExtension.CurrentNetwork, pHashedJunctions, pHashedEdges)
            If pLinkColl Is Nothing Then Exit Function

            ' When import QC is on and no QC dialog is open, an empty result clears the graphics
            ' silently. Otherwise the user sees the two likely causes.
            If pLinkColl.Count = 0 Then
                If ImportQCIsOn AndAlso Dialog_ImportToEventsQC Is Nothing Then
                    ClearElements()
                Else
                    MsgBox("No links found. " & vbCrLf & _
                           "1. You may be trying to create events on a route with no flow" & vbCrLf & _
                           "direction specified. Please verify networked route has direction." & vbCr & vbCr & _
                           "2. You may have two or more networked featureclasses in the map document." & vbCr & _
                           "Remove unnecessary networked featureclasses or open the 'Utility Network Analyst'" & vbCr & _
                           "toolbar and select the correct Network.", vbInformation, "HEM: Create Event")
                    ClearElements()
                End If
                Exit Function

            End If
            ' These steps run in a fixed order, each filling more of the clsLink objects in
            ' pLinkColl. GetPathProps later reads FromValence, ToValence, ReachCode and the
            ' measures from these same links.
            app.StatusBar.Message(0) = "Calcing Valences for " & CStr(pLinkColl.Count) & " links ..."
            CalcValences(pLinkColl, pHashedJunctions)

            app.StatusBar.Message(0) = "Calcing IDs..."
            CalcIDs(pLinkColl, _
              CType(pNetworkAnalysisExtension.CurrentNetwork.Network, INetElements))

            app.StatusBar.Message(0) = "Calcing Geometries..."
            CalcGeometries(pLinkColl, pNetworkAnalysisExtension)

            app.StatusBar.Message(0) = "Getting Features..."
            CalcFeatures(pLinkColl, pNetworkAnalysisExtension.CurrentNetwork)
            app.StatusBar.Message(0) = "Calcing reachcodes..."
            CalcNHD(pLinkColl, ehem_FieldName.REACHCODE.ToString)
            Dim pMergedReachColl = MergeReaches(pLinkColl)
            If pMergedReachColl Is Nothing Then
                MsgBox("Unable to merge Reach geometries.")
                Exit Function
            End If

            'Clear the results
            Dim pResultsExt As ESRI.ArcGIS.EditorExt.INetworkAnalysisExtResults
            ' The analyst's own result drawing is cleared once the links hold everything needed,
            ' before the event graphic is added.
            pResultsExt = pNetworkAnalysisExtension
            pResultsExt.ClearResults()

            app.StatusBar.Message(0) = "Making groupelement..."
            Dim pGroupElement = MakeGroupElement(pMergedReachColl)

            app.StatusBar.Message(0) = "Making pathprops..."

            Dim pPathPropSet = GetPathProps(pLinkColl)

            ' The element name and the attached property set let other code find the event graphic
            ' and read its reach codes, measures or message.
            Dim pEleProps As IElementProperties = pGroupElement
            pEleProps.Name = "NHD_EVENT_ELEMENT"
            pEleProps.CustomProperty = pPathPropSet
            Dim pMxDoc = CType(app.Document, IMxDocument)
            app.StatusBar.Message(0) = "Adding element..."
            Dim pGraphicsContainer As IGraphicsContainer
            pGraphicsContainer = pMxDoc.FocusMap

            ' When DrawHEMElements is False the graphic is built but not added. The polyline is
            ' still returned and the module state is still set.
            If DrawHEMElements Then
                pGraphicsContainer.AddElement(pGroupElement, 0)
            End If

            Dim pActiveView As IActiveView
            pActiveView = pGraphicsContainer
            app.StatusBar.Message(0) = "Solved Trace..."
            ' GetFinalReachColl and GetFinalLinkColl are set only when a final polyline exists.
            ' Otherwise the function returns Nothing and those fields keep their earlier values.
            Dim pPolyLine = GetFinalPolyline(pMergedReachColl)
            If pPolyLine IsNot Nothing Then
                ' The refresh covers only the result's envelope, which avoids redrawing the whole
                ' map.
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pPolyLine.Envelope)
                GetFinalReachColl = pMergedReachColl
                GetFinalLinkColl = pLinkColl
                Return pPolyLine
            End If

        Catch COMEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Flashes a geometry by drawing it lTimes directly on the screen, pausing lMillisecs before
    ''' each draw.
    ''' </summary>
    Public Sub Flash(pGeom As IGeometry, lTimes As Long, lMillisecs As Long)
        Dim pMap As IMap
        Dim pEvtGeom As IGeometry
        Dim pSym As ISymbol

        Try
            ' GetAV must be a map, because its spatial reference is used to project the geometry.
            pMap = CType(GetAV, IMap)
            ' The geometry is cloned first so that Project does not change the caller's geometry.
            pEvtGeom = CType(Clone(pGeom), IGeometry)
            pEvtGeom.Project(pMap.SpatialReference)

            ' Geometry types other than polyline, polygon and point leave pSym as Nothing, so
            ' setting ROP2 then throws into the Catch.
            Select Case pEvtGeom.GeometryType
                Case esriGeometryType.esriGeometryPolyline
                    pSym = CType(MakeLineSym(CLng(255), 2), ISymbol)
                Case esriGeometryType.esriGeometryPolygon
                    pSym = CType(MakeFillSym(RGB(255, 0, 0)), ISymbol)
                Case esriGeometryType.esriGeometryPoint
                    pSym = CType(MakeMarkerSym(4), ISymbol)
            End Select

            ' NotXOrPen inverts the pixels under the shape, so drawing it twice restores the
            ' screen. With lTimes = 4 the display ends as it began, while an odd count leaves the
            ' shape showing until the next refresh.
            pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen
            Dim i As Long
            For i = 1 To lTimes
                ' The sleep blocks the calling thread. For example, 4 flashes at 100 ms take about
                ' 400 ms before control returns.
                System.Threading.Thread.Sleep(CInt(lMillisecs))
                Dim pSD As IScreenDisplay = GetAV.ScreenDisplay

                ' With no screen cache, the drawing goes straight to the window and is not kept in
                ' any cache.
                pSD.StartDrawing(pSD.hDC, CShort(esriScreenCache.esriNoScreenCache))

                pSD.SetSymbol(pSym)

                If pEvtGeom.GeometryType = esriGeometryType.esriGeometryPolyline Then
                    pSD.DrawPolyline(pEvtGeom)
                ElseIf pEvtGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                    pSD.DrawPoint(pEvtGeom)
                ElseIf pEvtGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    pSD.DrawPolygon(pEvtGeom)
                End If

                pSD.FinishDrawing()

                pSD = Nothing
            Next i
        Catch COMEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Exit Sub
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adds a hollow polygon graphic outlined in iColor at width 2, tagged with the same name as
    ''' the trace event graphic, and then redraws the whole view.
    ''' </summary>
    Public Sub DrawPolygon(pGeom As IGeometry, iColor As Integer)
        Dim pMxDoc As IMxDocument
        pMxDoc = CType(GetHEMApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pGraphicsContainer As IGraphicsContainer = CType(pMap, IGraphicsContainer)
        Dim pMarkerElement As IElement = New PolygonElement
        Dim pEleProps As IElementProperties = CType(pMarkerElement, IElementProperties)
        Dim pfillshapeElement As IFillShapeElement = CType(pMarkerElement, IFillShapeElement)

        Dim pSymbol As ISimpleFillSymbol = New SimpleFillSymbol
        Dim pColor As IRgbColor = New RgbColor
        ' NullColor makes the fill transparent, so only the outline shows.
        pColor.NullColor = True
        pSymbol.Color = pColor
        pSymbol.Outline = MakeLineSym(iColor, 2)

        pMarkerElement.Geometry = pGeom
        pEleProps.Name = "NHD_EVENT_ELEMENT"
        pfillshapeElement.Symbol = pSymbol

        pGraphicsContainer.AddElement(pMarkerElement, 0)
        pGraphicsContainer.UpdateElement(pMarkerElement)
        pMxDoc.ActiveView.Refresh()
    End Sub

    ''' <summary>
    ''' Adds a width-1 line graphic in iColor and redraws the view. Unlike DrawPolygon and
    ''' DrawPoint, this element is not given a name.
    ''' </summary>
    Public Sub DrawLine(pPolyline As IPolyline, iColor As Integer)

        Dim pMxDoc As IMxDocument
        pMxDoc = CType(GetHEMApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pGraphicsContainer As IGraphicsContainer = CType(pMap, IGraphicsContainer)
        Dim pLineElement As IElement = New LineElement
        Dim pLineElemeProps As ILineElement = CType(pLineElement, ILineElement)
        Dim pLineSymbol As ISimpleLineSymbol = MakeLineSym(iColor, 1)
        pLineElement.Geometry = CType(pPolyline, IGeometry)
        pLineElemeProps.Symbol = CType(pLineSymbol, ILineSymbol)
        pGraphicsContainer.AddElement(pLineElement, 0)
        pGraphicsContainer.UpdateElement(pLineElement)
        pMxDoc.ActiveView.Refresh()
    End Sub

    Public Sub DrawPoint(pPt As IPoint)
        Dim pMxDoc As IMxDocument
        pMxDoc = CType(GetHEMApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pGraphicsContainer As IGraphicsContainer = CType(pMap, IGraphicsContainer)
        Dim pMarkerElement As IElement = New MarkerElement
        Dim pMarkerElemeProps As IMarkerElement = CType(pMarkerElement, IMarkerElement)
        Dim pEleProps As IElementProperties = CType(pMarkerElement, IElementProperties)
        Dim pMarkerSymbol As IMarkerSymbol = MakeMarkerSym(5)

        pMarkerElement.Geometry = pPt
        pMarkerElemeProps.Symbol = pMarkerSymbol
        ' The name ties this marker to the other NHD_EVENT_ELEMENT graphics.
        pEleProps.Name = "NHD_EVENT_ELEMENT"
        pGraphicsContainer.AddElement(pMarkerElement, 0)
        pGraphicsContainer.UpdateElement(pMarkerElement)
        ' Reset rewinds the graphics container's element enumeration before the full refresh.
        pGraphicsContainer.Reset()
        pMxDoc.ActiveView.Refresh()
    End Sub

    ''' <summary>
    ''' The first field whose name equals "ID" in any case decides the answer, which is True only
    ''' when that field has GUID type. A class with no such field gives False. After an error,
    ''' Return Nothing converts to False.
    ''' </summary>
    Public Function HasGUIDIDField(pFC As IFeatureClass) As Boolean
        Dim xxx As Integer
        Dim pfld As IField
        Try
            For xxx = 0 To pFC.Fields.FieldCount - 1
                pfld = pFC.Fields.Field(xxx)
                If pfld.Name = "ID" Then
                    If pfld.Type = esriFieldType.esriFieldTypeGUID Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Next xxx
            Return False
        Catch COMEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try

    End Function

    Public Sub OutLineCurrFeat(pInGeom As IGeometry, sType As String, Optional SplitNum As Integer = -1)
        ' Any exception in this routine is swallowed and nothing is drawn or reported.
        Try
            Dim pApp As ESRI.ArcGIS.Framework.IApplication
            pApp = GetHEMApp()
            Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
            Dim pGraphicsContainer As IGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
            Dim pActiveView As IActiveView = pMxDoc.ActiveView
            Dim pDisplay As IScreenDisplay = pMxDoc.ActiveView.ScreenDisplay
            Dim pDispTrans As IDisplayTransformation = pDisplay.DisplayTransformation
            Dim pDotSize As Double
            Dim pPointElement As IElement
            Dim pPointColor As IRgbColor
            Dim pOutLineSym As ISimpleLineSymbol
            Dim pFillSymbol As IFillSymbol
            Dim pOutlineColor As IRgbColor

            ' The buffer is 3.6 points converted to map units at the current scale, with a floor
            ' of 0.000125. For example, a converted size of 0.00005 is raised to 0.000125 so the
            ' outline does not collapse when zoomed far in.
            pDotSize = pDispTrans.FromPoints(3.6)
            If pDotSize < 1.25 * (10 ^ -4) Then pDotSize = 1.25 * (10 ^ -4)

            ' For both sync types, ClearSyncElement is called before the new outline is drawn.
            If sType = "SYNC" Or sType = "SYNCDB" Then
                ClearSyncElement()
            End If
            pPointColor = New RgbColor
            pOutLineSym = New SimpleLineSymbol
            If sType = "SYNC" Then
                pPointColor.Red = 42
                pPointColor.Green = 0
                pPointColor.Blue = 194
            ElseIf sType = "SYNCDB" Then
                pPointColor.Red = 255
                pPointColor.Green = 0
                pPointColor.Blue = 0
            ElseIf sType = "SPLIT" And SplitNum = 1 Then
                pPointColor.Red = 255
                pPointColor.Green = 0
                pPointColor.Blue = 0
            ElseIf sType = "SPLIT" And SplitNum = 2 Then
                pPointColor.Red = 0
                pPointColor.Green = 0
                pPointColor.Blue = 255
            Else
                pPointColor.Red = 255
                pPointColor.Green = 0
                pPointColor.Blue = 0
            End If
            pOutLineSym.Color = CType(pPointColor, IColor)
            pOutLineSym.Width = 1.1
            ' The fill colour is null, so the buffered shape shows only as a coloured ring around
            ' the feature.
            pFillSymbol = New SimpleFillSymbol
            pOutlineColor = New RgbColor
            pOutlineColor.NullColor = True
            pFillSymbol.Color = CType(pOutlineColor, IColor)
            pFillSymbol.Outline = CType(pOutLineSym, ILineSymbol)

            Dim pTopoOp As ITopologicalOperator
            Dim pGeom As IGeometry
            ' A geometry that cannot be buffered ends the routine quietly without drawing.
            Try
                pTopoOp = CType(pInGeom, ITopologicalOperator)
                pGeom = pTopoOp.Buffer(pDotSize)
                pPointElement = New PolygonElement
                pPointElement.Geometry = pGeom
            Catch ex As Exception

                Exit Sub
            End Try

            Dim pFEle As IFillShapeElement = CType(pPointElement, IFillShapeElement)
            pFEle.Symbol = pFillSymbol
            Dim pEleProp As IElementProperties = CType(pPointElement, IElementProperties)

            ' SYNC and SYNCDB share one element name. A type not listed here leaves the element
            ' unnamed.
            If sType = "SYNC" Or sType = "SYNCDB" Then
                pEleProp.Name = "NHD_SYNC_EVENT"
            ElseIf sType = "OVERLAP" Then
                pEleProp.Name = "NHD_EVENT_OVERLAP"
            ElseIf sType = "GAP" Then
                pEleProp.Name = "NHD_EVENT_GAP"
            ElseIf sType = "SPLIT" Then
                pEleProp.Name = "NHD_SPLIT_EVENT"
            ElseIf sType = "MERGE" Then
                pEleProp.Name = "NHD_MERGE_EVENT"
            End If

            pGraphicsContainer.AddElement(CType(pPointElement, IElement), 0)
            pGraphicsContainer.UpdateElement(CType(pPointElement, IElement))
            ' Only the graphics phase is refreshed, but over the whole view because no envelope is
            ' given.
            pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns a property set with the from/to reach codes and measures for the path in pLinkDict.
    ''' If either end link cannot be found, the set holds only a "Message" entry.
    ''' </summary>
    Public Function GetPathProps(pLinkDict As Collection) As IPropertySet
        Try
            Dim pPathPropSet As New PropertySet
            Dim pOutFromLink As clsLink
            Dim pOutToLink As clsLink
            Dim sMsg As String
            QueryFromTo(pLinkDict, pOutFromLink, pOutToLink, sMsg)
            ' Or evaluates both tests. Either missing end link means QueryFromTo's message is
            ' stored instead of the measures.
            If pOutToLink Is Nothing Or pOutFromLink Is Nothing Then
                pPathPropSet.SetProperty("Message", sMsg)
            Else
                With pOutFromLink
                    ' The TREACHCODE and TMEASURE keys come from pOutFromLink, and the FREACHCODE
                    ' and FMEASURE keys come from pOutToLink.
                    pPathPropSet.SetProperty(ehem_FieldName.TREACHCODE.ToString, pOutFromLink.ReachCode)
                    pPathPropSet.SetProperty(ehem_FieldName.FREACHCODE.ToString, pOutToLink.ReachCode)
                    ' A from-valence below 2 takes the link's TMeasure, and otherwise its
                    ' FMeasure. For a single-link path whose FromValence is 2, TMEASURE therefore
                    ' gets that link's FMeasure.
                    If pOutFromLink.FromValence < 2 Then
                        pPathPropSet.SetProperty(ehem_FieldName.TMEASURE.ToString, pOutFromLink.TMeasure)
                    Else
                        pPathPropSet.SetProperty(ehem_FieldName.TMEASURE.ToString, pOutFromLink.FMeasure)
                    End If
                    ' The to-link follows the mirror rule: a to-valence below 2 gives FMeasure,
                    ' and otherwise TMeasure.
                    If pOutToLink.ToValence < 2 Then
                        pPathPropSet.SetProperty(ehem_FieldName.FMEASURE.ToString, pOutToLink.FMeasure)
                    Else
                        pPathPropSet.SetProperty(ehem_FieldName.FMEASURE.ToString, pOutToLink.TMeasure)
                    End If
                End With
            End If
            Return pPathPropSet
        Catch COMEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Finds the path's end links: the one link whose from end has valence below 2 and the one link
    ''' whose to end has valence below 2. For example, links A(1,2), B(2,2) and C(2,1), given as
    ''' (from, to) valence, yield A as the from-link and C as the to-link.
    ''' </summary>
    Public Sub QueryFromTo(pLinkColl As Collection, ByRef pOutFromLink As clsLink, ByRef pOutToLink As clsLink, ByRef sMsg As String)
        Try
            Dim pFromLink As clsLink = Nothing
            Dim pToLink As clsLink = Nothing
            Dim pLink As clsLink

            ' The outputs are cleared first, so an early Exit Sub leaves both links as Nothing
            ' with only sMsg set.
            pOutFromLink = Nothing
            pOutToLink = Nothing
            sMsg = ""
            ' With exactly one link, that link is both ends whatever its valences are.
            If pLinkColl.Count = 1 Then
                pLink = CType(pLinkColl.Item(1), clsLink)
                pFromLink = pLink
                pToLink = pLink
            Else
                Dim xxx As Integer
                For xxx = 1 To pLinkColl.Count
                    pLink = CType(pLinkColl.Item(xxx), clsLink)
                    ' A second link with a low from-valence stops the search at once. The later
                    ' duplicate check does not run, and sMsg holds this message.
                    If pLink.FromValence < 2 Then
                        If pFromLink Is Nothing Then
                            pFromLink = pLink
                        Else
                            sMsg = "duplicate TO end found"
                            Exit Sub
                        End If

                    End If
                    If pLink.ToValence < 2 Then
                        If pToLink Is Nothing Then
                            pToLink = pLink

                        Else
                            sMsg = "duplicate FROM end found"
                            Exit Sub
                        End If
                    End If
                Next xxx

            End If
            ' The messages are combined when both ends are missing. An empty collection skips the
            ' loop and gets "no TO link found no FROM link found". Whichever end was found is
            ' still returned.
            If pFromLink Is Nothing Then sMsg = "no TO link found"
            If pToLink Is Nothing Then _
              sMsg = sMsg + " no FROM link found"
            pOutFromLink = pFromLink
            pOutToLink = pToLink
        Catch COMEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Exit Sub
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Exit Sub
        Finally
        End Try
    End Sub

#End Region

End Module
