' Shared module functions for the event tools, in four groups. One rewrites the rows of an event's
' companion "_M" table from the final reach collection. Others find feature classes or layers in
' the focus map's table of contents. One snaps a point onto a route and rounds its measure near
' the route ends. The rest narrow a candidate collection by description prefix or by distance.
' Each candidate filter returns its subset, but returns the untouched input when nothing matches
' or an error occurs, so callers always get a usable collection. Option Compare Text makes plain =
' string comparisons here text-based rather than binary.
Option Compare Text
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.NetworkAnalysis
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

Partial Public Module mdlShared

#Region "Functions"

    ''' <summary>
    ''' Rebuilds the "_M" table rows for one event: it deletes the rows carrying the event's
    ''' PERMANENT_IDENTIFIER, then writes one row per reach from GetFinalReachColl. Returns True
    ''' when done or when no "_M" table exists, and False if any step throws.
    ''' </summary>
    Public Function UpdateMultiRouteEvtTab(ByVal pFeatureClass_Event As IFeatureClass, ByVal sEventId As String, ByVal pAppTable_M_HEM As ApplicationTable) As Boolean
        Dim pEditor As IEditor
        Dim pWSE As IWorkspaceEdit2
        Dim bInOperation As Boolean = False

        Try
            Dim sDBName As String = ""
            Dim sDBOwner As String = ""
            Dim sTableName As String = ""

            Dim pDs As IDataset = CType(pFeatureClass_Event, IDataset)
            Dim pWs As IWorkspace = pDs.Workspace
            Dim pSqlSyntax As ISQLSyntax = CType(pDs.Workspace, ISQLSyntax)
            Dim sName As String = pDs.Name
            ' The owner parsed from the event class's qualified name is used to look up the
            ' companion table in the same workspace.
            pSqlSyntax.ParseTableName(sName, sDBName, sDBOwner, sTableName)

            ' The companion table is named after the event class's browse name plus "_M"; without
            ' it there is nothing to maintain, which still counts as success.
            Dim pTable As ITable = GetTableByName2(pDs.BrowseName & "_M", pWs, sDBOwner, True)
            If pTable Is Nothing Then Return True

            Dim app As IApplication = GetHEMApp

            Dim pUID As UID = New UIDClass
            pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            ' The extension found by this CLSID is cast to IEditor, so its edit workspace and
            ' operations wrap the delete and inserts below.
            pEditor = CType(app.FindExtensionByCLSID(pUID), IEditor)
            pWSE = CType(pEditor.EditWorkspace, IWorkspaceEdit2)
            Dim AV As IActiveView = GetAV()


            Dim pFilter As IQueryFilter = New QueryFilter
            ' Single quotes in the id are doubled so the value stays inside the SQL string
            ' literal.
            pFilter.WhereClause = String.Format("{0} = '{1}'", ehem_FieldName.PERMANENT_IDENTIFIER.ToString, Replace(sEventId, "'", "''"))
            ' Deletion only happens when the field exists in the table definition and matching
            ' rows are present. An edit operation is opened only if none is already active, and
            ' bInOperation records that this function owns it.
            If pAppTable_M_HEM.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then
                If pTable.RowCount(pFilter) > 0 Then
                    If Not pWSE.IsInEditOperation Then
                        pEditor.StartOperation()
                        bInOperation = True
                    End If
                    pTable.DeleteSearchedRows(pFilter)
                    AV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                End If
            End If

            ' Reaches whose from and to measures are equal after rounding to 5 places are skipped.
            ' For example, 12.3456789 and 12.345681 both round to 12.34568, so that reach produces
            ' no row. Each field is written only if the table has it.
            Dim pColl As Collection = GetFinalReachColl
            For i As Integer = 1 To pColl.Count
                Dim pReach As clsReach = CType(pColl(i), clsReach)
                If Math.Abs(Math.Round(pReach.FMeas, 5) - Math.Round(pReach.TMeas, 5)) >= Double.Epsilon Then
                    Dim pRow As IRow = pTable.CreateRow()
                    If pAppTable_M_HEM.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then pRow.Value(pAppTable_M_HEM.FieldIndex(ehem_FieldName.REACHCODE)) = pReach.ReachCode
                    If pAppTable_M_HEM.FieldIndex(ehem_FieldName.FMEASURE) > -1 Then pRow.Value(pAppTable_M_HEM.FieldIndex(ehem_FieldName.FMEASURE)) = pReach.FMeas
                    If pAppTable_M_HEM.FieldIndex(ehem_FieldName.TMEASURE) > -1 Then pRow.Value(pAppTable_M_HEM.FieldIndex(ehem_FieldName.TMEASURE)) = pReach.TMeas

                    ' CalcAttributes receives the new row, reach code and event id before the row
                    ' is stored.
                    CalcAttributes(pRow, pReach.ReachCode, sEventId, Nothing)
                    pRow.Store()
                    ' Each row's COM object is released right after Store so rows created in the
                    ' loop are not held until garbage collection.
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
                End If
            Next
            Return True
        Catch
            ' Only an operation started here is aborted; an outer operation is left for its owner.
            If bInOperation Then pEditor.AbortOperation()
            Return False
        Finally
            ' The IsInEditOperation check keeps Finally from stopping an operation that the Catch
            ' block already aborted; on success, it commits the operation this function opened.
            If bInOperation Then
                If pWSE.IsInEditOperation Then pEditor.StopOperation("Delete Existing M Rows")
            End If

        End Try
    End Function

    ''' <summary>
    ''' Keeps candidates whose Desc starts with "TO" (any case), e.g. "To node" is kept and "From
    ''' node" dropped. The argument is typed Object, so Count and Item are late-bound.
    ''' </summary>
    Public Function GetBottomoftheTopCandidates(ByVal pCollection_Candidates As Object) As Collection
        Dim Candidates_BottomoftheTop As New Collection
        Try

            Dim iCount As Integer = pCollection_Candidates.Count
            For i As Integer = 1 To iCount

                Dim pCand As clsCandidate = pCollection_Candidates.Item(i)
                Dim desc As String = pCand.Desc
                ' Left returns an empty string for Nothing or short descriptions, so those
                ' candidates simply fail the test instead of throwing.
                Dim sDesc As String = UCase(Left(desc, 2))
                If sDesc = "TO" Then
                    Candidates_BottomoftheTop.Add(pCand)
                End If
            Next i
        Catch ee As System.Runtime.InteropServices.COMException
            logError(ee, Nothing)
            Return pCollection_Candidates
        Catch ex As Exception
            logError(ex, Nothing)
            Return pCollection_Candidates
        End Try
        ' An empty filter result falls back to the full input rather than returning no candidates.
        If Candidates_BottomoftheTop.Count > 0 Then
            Return Candidates_BottomoftheTop
        Else
            Return pCollection_Candidates
        End If
    End Function

    ''' <summary>
    ''' Returns the feature class of the first valid geo feature layer, searched recursively through
    ''' group layers, that passes the test below; returns Nothing if none passes or on error, after
    ''' showing a message.
    ''' </summary>
    Public Function GetFCFromTOC(ByVal sType As String, Optional ByVal sName_FeatureClass As String = "", Optional ByVal pApp As IApplication = Nothing,
                                 Optional ByVal bCompareWS As Boolean = False) As IFeatureClass
        Try

            Dim pUID As New UIDClass
            Dim pApplication As IApplication
            Dim pMxDocument As IMxDocument
            If pApp Is Nothing Then
                pApplication = GetHEMApp()
                pMxDocument = CType(pApplication.Document, IMxDocument)
            Else
                pMxDocument = CType(pApp.Document, IMxDocument)
            End If
            Dim pMap = pMxDocument.FocusMap
            ' pApplication is only needed to reach the document when no application is passed in.
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" 'IGeoFeatureLayer
            Dim pLayers As IEnumLayer = pMap.Layers(pUID, True)
            pLayers.Reset()
            Dim pLayer = pLayers.Next
            Do Until pLayer Is Nothing
                ' Invalid layers (broken data sources) are skipped before their feature class is
                ' touched.
                If pLayer.Valid Then
                    Dim pFeatLayer = CType(pLayer, IFeatureLayer2)
                    Dim pFeatClass = pFeatLayer.FeatureClass
                    Dim pDs = CType(pFeatClass, IDataset)
                    ' When comparing workspaces, the event class must be in the edit workspace; otherwise compare the name only
                    If String.Equals(sType, "Event", StringComparison.OrdinalIgnoreCase) AndAlso bCompareWS = True AndAlso EditWorkspace IsNot Nothing AndAlso
                            IsInEditworkspace(pFeatClass) = True AndAlso
                            String.Equals(pDs.BrowseName, sName_FeatureClass, StringComparison.OrdinalIgnoreCase) OrElse
                        Not (bCompareWS = True AndAlso EditWorkspace IsNot Nothing) AndAlso
                            String.Equals(pDs.BrowseName, sName_FeatureClass, StringComparison.OrdinalIgnoreCase) OrElse
                        String.Equals(sType, "Route", StringComparison.OrdinalIgnoreCase) AndAlso
                            pDs.BrowseName.EndsWith("Flowline", StringComparison.OrdinalIgnoreCase) OrElse
                        String.Equals(sType, "NHDWaterbody", StringComparison.OrdinalIgnoreCase) AndAlso
                            pDs.BrowseName.EndsWith("Waterbody", StringComparison.OrdinalIgnoreCase) OrElse
                        String.Equals(sType, "NHDPoint", StringComparison.OrdinalIgnoreCase) AndAlso
                            pDs.BrowseName.EndsWith("Point", StringComparison.OrdinalIgnoreCase) AndAlso
                            pDs.BrowseName.IndexOf("NHD", StringComparison.OrdinalIgnoreCase) > -1 Then _
                        Return pFeatClass
                End If
                ' AndAlso binds tighter than OrElse, so the test is five alternatives. First, an
                ' "Event" in the edit workspace with a matching browse name, when workspace
                ' comparison is on and an edit workspace exists. Second, a matching browse name
                ' for any sType when that comparison is not in force. Third, "Route" with a name
                ' ending "Flowline". Fourth, "NHDWaterbody" with a name ending "Waterbody". Fifth,
                ' "NHDPoint" with a name ending "Point" that also contains "NHD".
                pLayer = pLayers.Next
            Loop

        Catch ee As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ee, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetFCFromTOC but returns the layer itself and matches exact names. Event layers are
    ''' matched by sName_FeatureClass, routes by NHDFlowline, and the others by their own type name.
    ''' There is no edit-workspace check.
    ''' </summary>
    Public Function GetLayerFromTOC(ByVal sType As String, Optional ByVal sName_FeatureClass As String = "", Optional ByVal pApplication As IApplication = Nothing) As IFeatureLayer
        Dim pUID As UID = New UIDClass
        Try
            Dim pMxDocument As IMxDocument
            If pApplication Is Nothing Then
                pApplication = GetHEMApp()
                pMxDocument = CType(pApplication.Document, IMxDocument)
            Else
                pMxDocument = CType(pApplication.Document, IMxDocument)
            End If
            Dim pMap = pMxDocument.FocusMap
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" 'IGeoFeatureLayer
            Dim pLayers As IEnumLayer = pMap.Layers(pUID, True)
            pLayers.Reset()
            Dim pLayer = pLayers.Next
            Do Until pLayer Is Nothing
                If pLayer.Valid Then
                    Dim pFeatLayer = CType(pLayer, IFeatureLayer2)
                    Dim pFeatClass = pFeatLayer.FeatureClass
                    Dim pDs = CType(pFeatClass, IDataset)
                    If String.Equals(sType, "Event", StringComparison.OrdinalIgnoreCase) AndAlso
                            String.Equals(pDs.BrowseName, sName_FeatureClass, StringComparison.OrdinalIgnoreCase) OrElse
                        String.Equals(sType, "Route", StringComparison.OrdinalIgnoreCase) AndAlso
                            String.Equals(pDs.BrowseName, "NHDFlowline", StringComparison.OrdinalIgnoreCase) OrElse
                        String.Equals(sType, "NHDWaterbody", StringComparison.OrdinalIgnoreCase) AndAlso
                            String.Equals(pDs.BrowseName, "NHDWaterbody", StringComparison.OrdinalIgnoreCase) OrElse
                        String.Equals(sType, "NHDPoint", StringComparison.OrdinalIgnoreCase) AndAlso
                            String.Equals(pDs.BrowseName, "NHDPoint", StringComparison.OrdinalIgnoreCase) AndAlso
                            pDs.BrowseName.IndexOf("NHD", StringComparison.OrdinalIgnoreCase) > -1 Then _
                        Return CType(pFeatLayer, IFeatureLayer)
                End If
                ' The first match in recursive table-of-contents order wins; duplicates later in
                ' the map are never seen.
                pLayer = pLayers.Next
            Loop
        Catch ee As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ee, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that searches feature layers, so the match is made on the feature class
    ''' alias name.
    ''' </summary>
    Public Function GetMapLayer(ByVal pMap As ESRI.ArcGIS.Carto.IMap, ByVal sLayerName As String) As ESRI.ArcGIS.Carto.ILayer

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' PURPOSE   Return Map layer from TOC.  THIS ASSUMES FEAT LAYER
        ' PARAMETERS    pMap        Map to search
        '               sLayerName  Name of layer
        ' RETURNS   Layer if found, otherwise nothing
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Return GetMapLayer(pMap, sLayerName, enhd_EsriLayerType.FeatureLayer)

    End Function


    Public Function GetMapLayer(ByVal pMap As ESRI.ArcGIS.Carto.IMap, ByVal sLayerName As String, _
                                ByVal pESRILayerType As enhd_EsriLayerType) As ESRI.ArcGIS.Carto.ILayer

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' PURPOSE   Return Map layer from TOC with specified esri layer type 
        ' PARAMETERS    
        '               pMap                Map to search
        '               sLayerName          Name of layer
        '               pESRILayerType      Type of layer you need to find
        ' RETURNS   Layer if found, otherwise nothing
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim pEnumLyr As ESRI.ArcGIS.Carto.IEnumLayer = Nothing
        Dim pLyr As ESRI.ArcGIS.Carto.ILayer = Nothing

        ' A Nothing map or a blank name skips the search and returns Nothing.
        If ((pMap Is Nothing) = False AndAlso String.IsNullOrEmpty(sLayerName.Trim) = False) Then
            Try
                'Get enumerated layers (as QI from map)
                Dim uid As New ESRI.ArcGIS.esriSystem.UID

                'This switch handles common types. Add as necessary.
                Select Case pESRILayerType
                    ' Each supported layer type selects the interface UID that pMap.Layers filters
                    ' on; the search recurses into group layers.
                    Case enhd_EsriLayerType.CoverageAnnotationLayer
                        uid.Value = "{0C22A4C7-DAFD-11D2-9F46-00C04F6BC78E}"
                    Case enhd_EsriLayerType.DataLayer
                        uid.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
                    Case enhd_EsriLayerType.FDOGraphicsLayer
                        uid.Value = "{5CEAE408-4C0A-437F-9DB3-054D83919850}"
                    Case enhd_EsriLayerType.FeatureLayer
                        uid.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"
                    Case enhd_EsriLayerType.GeoFeaturelayer
                        uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
                    Case enhd_EsriLayerType.GraphicsLayer
                        uid.Value = "{34B2EF81-F4AC-11D1-A245-080009B6F22B}"
                    Case enhd_EsriLayerType.GroupLayer
                        uid.Value = "{EDAD6644-1810-11D1-86AE-0000F8751720}"
                    Case enhd_EsriLayerType.MapServerLayer
                        uid.Value = "{E9B56157-7EB7-4DB3-9958-AFBF3B5E1470}"
                    Case enhd_EsriLayerType.MapServerSublayer
                        uid.Value = "{B059B902-5C7A-4287-982E-EF0BC77C6AAB}"
                    Case enhd_EsriLayerType.RasterCatalogLayer
                        uid.Value = "{AF9930F0-F61E-11D3-8D6C-00C04F5B87B2}"
                    Case enhd_EsriLayerType.RasterLayer
                        uid.Value = "{D02371C7-35F7-11D2-B1F2-00C04F8EDEFF}"
                    Case enhd_EsriLayerType.WMSGroupLayer
                        uid.Value = "{D43D9A73-FF6C-4A19-B36A-D7ECBE61962A}"
                    Case enhd_EsriLayerType.WMSLayer
                        uid.Value = "{005F592A-327B-44A4-AEEB-409D2F866F47}"
                    Case enhd_EsriLayerType.WMSMapLayer
                        uid.Value = "{8C19B114-1168-41A3-9E14-FC30CA5A4E9D}"
                End Select

                'Get layers
                Try
                    ' A failure from Layers is swallowed, leaving pEnumLyr Nothing, so the
                    ' function returns Nothing instead of throwing.
                    pEnumLyr = pMap.Layers(uid, True)
                Catch exEnumLayer As Exception
                    'eat error
                End Try

                If (pEnumLyr Is Nothing) = False Then
                    pEnumLyr.Reset()

                    'zip through layers
                    Dim pLayer As ESRI.ArcGIS.Carto.ILayer = pEnumLyr.Next
                    Do Until pLayer Is Nothing

                        'Test for CLSID if applicable
                        If uid.Value.Equals("{40A9E885-5533-11d0-98BE-00805F7CED21}") = True AndAlso (TypeOf pLayer Is IFeatureLayer) = True Then 'IFeatureLayer
                            Dim pFeatLyr As IFeatureLayer = TryCast(pLayer, IFeatureLayer)

                            'Match featureclass alias name to string
                            If pFeatLyr.FeatureClass IsNot Nothing AndAlso String.Equals(pFeatLyr.FeatureClass.AliasName.Trim, sLayerName.Trim, StringComparison.OrdinalIgnoreCase) Then
                                pLyr = pLayer
                                Exit Do
                            End If
                        Else
                            'Match layer name
                            If String.Equals(pLayer.Name.Trim, sLayerName.Trim, StringComparison.OrdinalIgnoreCase) Then
                                pLyr = pLayer
                                Exit Do
                            End If
                        End If


                        'Next layer
                        pLayer = pEnumLyr.Next
                    Loop
                End If
            Catch ex As Exception
                ' Errors during enumeration are rethrown wrapped with the layer name, unlike the
                ' TOC helpers above, which show a message.
                Throw New System.ApplicationException(String.Format("Unable to reference to layer '{0}' from the table-of-contents.", sLayerName), ex)
            Finally
                ' The enumerator is released whether the search matched, failed or ran out.
                If pEnumLyr IsNot Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pEnumLyr)
            End Try
        End If
        Return pLyr
    End Function

    ''' <summary>
    ''' Projects pInPt onto the route polyline for sRtID without extending its ends and reads the
    ''' measure of the nearest point. It then returns the route point at that measure, after
    ''' rounding. Returns Nothing when the route is missing or on error.
    ''' </summary>
    Public Function GetRoundedPoint(ByVal pInPt As IPoint, ByVal pRtFC As IFeatureClass, ByVal sRtID As String) As IPoint
        Dim pPoint As IPoint
        Dim pPline As IPolyline
        Dim a As Double
        Dim b As Double
        Dim bb As Boolean

        Try

            pPline = GetHEMRouteGeometry(sRtID, pRtFC)
            If pPline Is Nothing Then Return Nothing

            pPoint = New PointClass
            pPline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pInPt, False, pPoint, a, b, bb)
            Dim dMeas As Double = pPoint.M

            ' The measure is rounded to 5 places. With RouteLocationRound on, values in [98, 100)
            ' become 100 and values in (0, 2] become 0. For example, 98.7 becomes 100, 1.5 becomes
            ' 0, and 2.00001 is left as is.
            dMeas = Math.Round(dMeas, 5)
            If RouteLocationRound = True Then
                If dMeas >= 98 And dMeas < 100 Then
                    dMeas = 100
                ElseIf dMeas <= 2 And dMeas > 0 Then
                    dMeas = 0
                End If
            End If
            Dim pRoundPoint As IPoint
            ' The point is rebuilt from the route at the rounded measure, so the result lies on
            ' the route at that measure rather than at the projected location.
            pRoundPoint = CType(GetRouteGeom(pRtFC, sRtID, ehem_FieldName.REACHCODE.ToString(), dMeas, -9999), IPoint)
            Return pRoundPoint
        Catch ee As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ee, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
            pPline = Nothing
            pInPt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keeps candidates whose Desc starts with "FROM" (any case). If none qualify, or on error, it
    ''' returns the input collection unchanged.
    ''' </summary>
    Public Function GetTopoftheDownCandidates(ByVal CandidateColl As Collection) As Collection
        Dim pCand As clsCandidate
        Dim Candidates_TopoftheDown As New Collection
        Try


            Dim iCount As Integer = CandidateColl.Count
            For i As Integer = 1 To iCount

                pCand = CandidateColl.Item(i)
                Dim desc As String = pCand.Desc
                Dim sDesc As String = UCase(Left(desc, 4))
                If sDesc = "FROM" Then
                    Candidates_TopoftheDown.Add(pCand)
                End If
            Next i
        Catch ee As System.Runtime.InteropServices.COMException
            logError(ee, Nothing)
            Return CandidateColl
        Catch ex As Exception
            logError(ex, Nothing)
            Return CandidateColl
        End Try
        If Candidates_TopoftheDown.Count > 0 Then
            Return Candidates_TopoftheDown
        Else
            Return CandidateColl
        End If
    End Function

    ''' <summary>
    ''' Returns every candidate at the smallest planar X/Y distance from pTargetPoint. For example,
    ''' distances 5, 3, 3 and 4 give the second and third candidates. An empty input returns itself.
    ''' </summary>
    Public Function GetClosestPointInCandidates(ByVal pTargetPoint As IPoint, ByVal pColl_Candidate As Collection) As Collection

        'Find the closest point
        Dim pColl_ClosestCandidates As New Collection
        Try
            Dim ClosestCandidate As clsCandidate = Nothing
            Dim dDist_to_ClosestCandidate As Double = 0

            Dim iCount As Integer = pColl_Candidate.Count
            For i As Integer = 1 To iCount
                Dim pCandidate As clsCandidate = pColl_Candidate.Item(i)
                Dim pCandidatePt As IPoint = pCandidate.Point
                'find distance from target to candidate
                Dim dXDist As Double = pTargetPoint.X - pCandidatePt.X
                Dim dYDist As Double = pTargetPoint.Y - pCandidatePt.Y
                Dim dXDsq As Double = dXDist * dXDist
                Dim dYDsq As Double = dYDist * dYDist
                Dim dSum As Double = dXDsq + dYDsq
                Dim dDist_to_Candidate As Double = Math.Sqrt(dSum)

                'Get the first and closest point
                If ClosestCandidate Is Nothing Then '1st one
                    ClosestCandidate = pCandidate
                    dDist_to_ClosestCandidate = dDist_to_Candidate

                    pColl_ClosestCandidates.Add(pCandidate)
                    Continue For
                End If

                'Keep only the closest candidates, including ties
                If dDist_to_Candidate < dDist_to_ClosestCandidate Then
                    pColl_ClosestCandidates = New Collection
                    pColl_ClosestCandidates.Add(pCandidate)
                    ClosestCandidate = pCandidate
                    dDist_to_ClosestCandidate = dDist_to_Candidate
                ElseIf Math.Abs(dDist_to_Candidate - dDist_to_ClosestCandidate) < Double.Epsilon Then
                    pColl_ClosestCandidates.Add(pCandidate)
                End If

            Next
        Catch ee As System.Runtime.InteropServices.COMException
            logError(ee, Nothing)
            Return pColl_Candidate
        Catch ex As Exception
            logError(ex, Nothing)
            Return pColl_Candidate
        Finally

        End Try

        ' A non-empty input always leaves at least one candidate here, so the fallback only
        ' applies to an empty input.
        If pColl_ClosestCandidates.Count > 0 Then
            Return pColl_ClosestCandidates
        Else
            Return pColl_Candidate
        End If

    End Function


#End Region

End Module
