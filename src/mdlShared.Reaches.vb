' Turns the edges of a network trace into stream reaches for display. The Calc routines fill in
' the shared clsLink objects step by step and depend on each other. CalcIDs supplies the class,
' object and sub IDs that FindFlag and CalcFeatures match on, and CalcValences supplies the end
' valences that CalcGeometries reads. CalcNHD needs the feature from CalcFeatures and the clipped
' polyline from CalcGeometries. MergeReaches then joins touching links that share a reach code
' into clsReach objects, which MakeGroupElement draws and GetFinalPolyline unions into one line.
' Each routine reports errors through showErrorMessage and then returns Nothing or 0, or exits, so
' a failed step can leave some links filled in and others not.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt


Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports System.Collections.Generic
Partial Public Module mdlShared
    '===============================================================================================
    ' WARNING!!!!
    ' This file is a shared source tree.  Modifications to this file and the files it includes will
    ' need to be propagated to the other applications using this source tree.
    '===============================================================================================


    Public Function MergeReaches(ByVal pLinkColl As Collection) As Collection

        ' Groups links into reaches. A link joins the first existing reach that has the same reach
        ' code and whose geometry touches the link's polyline; otherwise it starts a new reach.
        ' Each link is tested only against reaches built so far, so the result depends on link
        ' order, and two reaches are never joined afterwards. Links marked GeometryFudged by
        ' CalcGeometries are skipped entirely.
        Dim pTopologicalOperator As ITopologicalOperator
        Dim pRelationalOperator As IRelationalOperator
        Dim pDestinationWS As IWorkspace
        Dim pLink As clsLink
        Dim pReach As clsReach
        Dim i As Integer
        Dim j As Integer
        Dim bMerged As Boolean
        Dim pSMDate As Object
        Dim pReaches As Collection

        Try
            pDestinationWS = RouteWorkspace

            pReaches = New Collection

            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)

                ' if the link's geometry hasn't been fudged
                If pLink.GeometryFudged = False Then

                    bMerged = False

                    For j = 1 To pReaches.Count
                        pReach = pReaches.Item(j)
                        If pReach.ReachCode = pLink.ReachCode Then
                            pRelationalOperator = pReach.Geometry
                            ' Touches is true only when the two shapes meet at their boundaries
                            ' and their interiors do not intersect, so a link that overlaps a
                            ' reach is not merged into it.
                            If pRelationalOperator.Touches(pLink.Polyline) Then
                                bMerged = True
                                pReach.Merge(pLink)
                                Exit For
                            End If
                        End If
                    Next

                    If Not bMerged Then
                        pReach = New clsReach
                        pReach.Merge(pLink)
                        ' The SM date is looked up once per reach, in the route workspace, using
                        ' the reach code taken from the reach's first link. A value that IsDate
                        ' rejects leaves ReachSMDate unset.
                        pSMDate = GetReachSMDate(pDestinationWS, pReach.ReachCode)
                        If IsDate(pSMDate) Then pReach.ReachSMDate = pSMDate
                        pReaches.Add(pReach)
                    End If
                Else

                End If

            Next i

            ' An empty input, or one in which every link is fudged, gives an empty collection.
            ' Nothing is returned only after an error has been shown.
            MergeReaches = pReaches
            Exit Function

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            MergeReaches = Nothing
            Exit Function

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            MergeReaches = Nothing
            Exit Function

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Builds one graphic group that holds a line element for each reach, all using one blue line
    ''' symbol. Each element is named by its reach code and carries a property set with ReachCode,
    ''' FMeasure and TMeasure, so the reach's code and measure range can be read back from the
    ''' graphic.
    ''' </summary>
    Public Function MakeGroupElement(ByVal pReachColl As Collection) As IGroupElement

        Dim application As IApplication
        Dim pSimpleLineSymbol As ILineSymbol
        Dim pLineElement As ILineElement
        Dim pElement As IElement
        Dim pElementProperties As IElementProperties
        Dim pPropertySet As IPropertySet
        Dim pReach As clsReach
        Dim pGroupElement As IGroupElement
        Dim i As Integer

        Try
            application = GetHEMApp

            ' make it a blue line
            pSimpleLineSymbol = New SimpleLineSymbolClass()
            With pSimpleLineSymbol
                .Width = 2.3
                .Color = MakeColor(RGB(0, 21, 255))
            End With

            pGroupElement = New GroupElementClass

            'For all reaches create an element
            For i = 1 To pReachColl.Count

                pReach = pReachColl.Item(i)

                pLineElement = New LineElementClass
                pLineElement.Symbol = pSimpleLineSymbol
                pElement = pLineElement
                pElement.Geometry = pReach.Geometry

                'Add custom property to the line
                pElementProperties = pLineElement
                pPropertySet = New PropertySetClass
                ' These three key names are what any code reading the custom properties must use.
                ' FMeasure and TMeasure hold the reach's FMeas and TMeas.
                pPropertySet.SetProperty("ReachCode", pReach.ReachCode)
                pPropertySet.SetProperty("FMeasure", pReach.FMeas)
                pPropertySet.SetProperty("TMeasure", pReach.TMeas)
                pElementProperties.CustomProperty = pPropertySet
                pElementProperties.Name = pReach.ReachCode

                pGroupElement.AddElement(pElement)

            Next i

            MakeGroupElement = pGroupElement

            Exit Function

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            MakeGroupElement = Nothing
            Exit Function

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            MakeGroupElement = Nothing
            Exit Function

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Combines the geometries of all reaches into one polyline. Each reach geometry goes through
    ''' Clone and has its M and Z awareness switched off before it enters a geometry bag, so the
    ''' union is built from plain 2D lines.
    ''' </summary>
    Public Function GetFinalPolyline(ByVal pReachColl As Collection) As IPolyline

        Dim pFinalPolyline As IPolyline
        Dim pUnitedPolyline As IPolyline
        Dim pClonedPolyline As IPolyline
        Dim pMAware As IMAware
        Dim pZAware As IZAware
        Dim pTransformOperator As ITransform2D
        Dim pReach As clsReach
        Dim i As Integer
        Dim pTopoOp As ITopologicalOperator2
        Dim pGeoColl As IGeometryCollection
        Dim pGeoBag As IGeometryBag

        Try
            pTopoOp = New PolylineClass
            pGeoBag = New GeometryBagClass
            pGeoColl = pGeoBag

            For i = 1 To pReachColl.Count

                pReach = pReachColl.Item(i)

                pClonedPolyline = Clone(pReach.Geometry)

                pMAware = pClonedPolyline
                pMAware.MAware = False

                pZAware = pClonedPolyline
                pZAware.ZAware = False

                ' if this is the first reach set the spatial reference of the bag
                ' then make sure everybody else matches
                If i = 1 Then
                    ' Only the first clone sets the bag's spatial reference, and at that point the
                    ' bag is still empty when it is projected. The remaining reaches therefore
                    ' need to share that spatial reference.
                    pGeoBag.SpatialReference = pClonedPolyline.SpatialReference
                    pGeoBag.Project(pClonedPolyline.SpatialReference)
                End If

                pGeoColl.AddGeometry(pClonedPolyline)

            Next i

            ' After the loop, i is Count + 1, so this tests for two or more reaches. With three
            ' reaches i is 4 and the union runs. With one reach i is 2 and that single clone is
            ' returned as is. An empty collection leaves i at 1 and the result Nothing.
            If i > 2 Then
                pTopoOp.ConstructUnion(pGeoBag)
                pClonedPolyline = pTopoOp
            End If

            ' do the unified geometry
            GetFinalPolyline = pClonedPolyline
            Exit Function

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            GetFinalPolyline = Nothing
            Exit Function

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            GetFinalPolyline = Nothing
            Exit Function

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reads the edge or junction EIDs of the current trace task and returns one clsNetFeat for
    ''' each distinct EID, tagged EDGE or JUNCTION. Any type other than edge is treated as junction.
    ''' Junctions start at valence 0, the value IncrementValence adds to. If the task has no result
    ''' enumeration, nothing is assigned and the function returns Nothing, just as it does on error.
    ''' </summary>
    Private Function HashResults(ByVal pNAExt As INetworkAnalysisExt, ByVal lType As esriElementType) As Collection

        Dim pNetEID As IEnumNetEID
        Dim lEID As Long
        Dim lTotalCount As Long
        Dim pNetFeat As clsNetFeat
        Dim pNFColl As Collection
        Dim pITaskExt As ITraceTasks
        Dim pITaskResults As ITraceTaskResults
        Dim sType As String
        Dim bFound As Boolean
        Dim i As Integer

        Try
            pNFColl = New Collection

            pITaskExt = pNAExt
            pITaskResults = pITaskExt.CurrentTask

            If lType = esriElementType.esriETEdge Then
                sType = "EDGE"
                pNetEID = pITaskResults.ResultEdges
            Else
                sType = "JUNCTION"
                pNetEID = pITaskResults.ResultJunctions
            End If

            If Not pNetEID Is Nothing Then
                pNetEID.Reset()
                lEID = pNetEID.Next

                ' An EID of 0 ends the enumeration. Duplicates are found by a linear scan of the
                ' collection built so far, so the cost grows with the square of the result count.
                Do While lEID <> 0
                    ' has this EID already been added
                    bFound = False
                    For i = 1 To pNFColl.Count
                        pNetFeat = pNFColl.Item(i)
                        If pNetFeat.EID = lEID Then
                            bFound = True
                            Exit For
                        End If
                    Next i

                    If Not bFound Then
                        pNetFeat = New clsNetFeat
                        pNetFeat.Type = sType
                        pNetFeat.EID = lEID
                        If sType = "JUNCTION" Then
                            pNetFeat.Valence = 0
                        End If
                        pNFColl.Add(pNetFeat)
                    End If

                    ' next EID
                    lEID = pNetEID.Next
                Loop

                HashResults = pNFColl
            End If

            Exit Function

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            HashResults = Nothing
            Exit Function

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            HashResults = Nothing
            Exit Function

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Counts how many link ends meet at each junction, then copies those counts onto each link's
    ''' FromValence and ToValence. A junction already in pJColl gains one for each link end. A
    ''' junction not yet there is added at 0 on its first end and gains one for each later end. For
    ''' example, with an empty pJColl, a junction shared by two links ends at 1 and a dangling end
    ''' stays at 0. With both junctions pre-seeded at 0, they would be 2 and 1.
    ''' </summary>
    Public Sub CalcValences(ByVal pLinkColl As Collection, ByVal pJColl As Collection)

        Dim i As Integer
        Dim j As Integer
        Dim pLink As clsLink
        Dim pNetFeat As clsNetFeat

        Try

            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)
                IncrementValence(pLink.FromJunction, pJColl)
                IncrementValence(pLink.ToJunction, pJColl)
            Next i

            ' This second pass runs only after all ends have been counted, so both ends of every
            ' link get the final totals. The inner loop does not stop at a match, because one
            ' junction can be both ends of the same link.
            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)
                For j = 1 To pJColl.Count
                    pNetFeat = pJColl.Item(j)
                    If pNetFeat.EID = pLink.FromJunction Then
                        pLink.FromValence = pNetFeat.Valence
                    End If
                    If pNetFeat.EID = pLink.ToJunction Then
                        pLink.ToValence = pNetFeat.Valence
                    End If
                Next j
            Next i

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Exit Sub

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            Exit Sub

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Adds one to the valence of every entry with this EID. The scan does not stop at the first
    ''' match, so each duplicate entry is raised. An unknown EID is appended with valence 0, not 1,
    ''' and with no Type set.
    ''' </summary>
    Public Sub IncrementValence(ByVal lEID As Long, ByVal pJColl As Collection)

        Dim bFound As Boolean
        Dim i As Integer
        Dim lVal As Integer
        Dim pNetFeat As clsNetFeat

        Try
            bFound = False

            For i = 1 To pJColl.Count
                pNetFeat = pJColl.Item(i)
                If pNetFeat.EID = lEID Then
                    bFound = True
                    lVal = pNetFeat.Valence
                    pNetFeat.Valence = lVal + 1
                End If
            Next i

            If Not bFound Then
                pNetFeat = New clsNetFeat
                pNetFeat.EID = lEID
                pNetFeat.Valence = 0
                pJColl.Add(pNetFeat)
            End If

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Exit Sub

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            Exit Sub

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Resolves each link's edge EID to the class ID, object ID and sub ID of the edge feature,
    ''' which FindFlag, CalcFeatures and MakeFCDict match on. The EID is narrowed with CInt, so a
    ''' value outside the Integer range raises an overflow that ends the loop and leaves later links
    ''' unset.
    ''' </summary>
    Public Sub CalcIDs(ByVal pLinkColl As Collection, ByVal pNetElements As INetElements)

        Dim i As Integer
        Dim lEdgeEID As Long
        Dim pLink As clsLink
        Dim lClassID As Long
        Dim lOID As Long
        Dim lSubID As Long

        Try

            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)
                lEdgeEID = pLink.EdgeEID

                pNetElements.QueryIDs(CInt(lEdgeEID), esriElementType.esriETEdge, lClassID, lOID, lSubID)

                pLink.ClassID = lClassID
                pLink.OID = lOID
                pLink.SubID = lSubID

            Next i

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Exit Sub

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            Exit Sub

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Cuts each link's polyline out of its network edge. A link end whose valence is 0 is clipped
    ''' at the matching edge flag, if one exists; other ends keep the edge's start (0) or end (1).
    ''' For example, a from flag at 0.3 with a non-zero to valence gives the part from 30% of the
    ''' edge to its end.
    ''' </summary>
    Public Sub CalcGeometries(ByVal pLinkColl As Collection, ByVal pNAExt As INetworkAnalysisExt)

        Dim i As Long
        Dim pLink As clsLink
        Dim pPolyline As IPolyline6
        Dim pGeometry As IPolyline
        Dim pFlag As IFlagDisplay
        Dim dFromPercent As Double
        Dim dToPercent As Double
        Dim dFromFPercent As Double
        Dim dToTPercent As Double
        Dim pFromFlag As IEdgeFlagDisplay
        Dim pToFlag As IEdgeFlagDisplay
        Dim pNetFlags As INetworkAnalysisExtFlags
        Dim pMyPolyline As ICurve
        Dim pTempColl As Collection
        Dim lEdgeEID As Long
        Dim j As Integer
        Dim k As Integer

        Try
            pTempColl = New Collection
            pNetFlags = pNAExt

            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)

                ' Some edges have no geometry here and come back as Nothing. Those links are
                ' treated as loops and removed below.
                pPolyline = pNAExt.CurrentNetwork.GeometryForEdgeEID(pLink.EdgeEID)

                If Not pPolyline Is Nothing Then
                    ' The defaults cover the whole edge. They are reset for every link so that a
                    ' flag found for the previous link cannot carry over.
                    dFromPercent = 0 : dToPercent = 1
                    pFromFlag = Nothing : pToFlag = Nothing
                    If pLink.FromValence = 0 Then
                        pFromFlag = FindFlag(pNetFlags, pLink, True)
                        If Not pFromFlag Is Nothing Then dFromPercent = pFromFlag.Percentage
                    End If
                    If pLink.ToValence = 0 Then
                        pToFlag = FindFlag(pNetFlags, pLink, False)
                        If Not pToFlag Is Nothing Then dToPercent = pToFlag.Percentage
                    End If

                    ' create the fragment
                    pGeometry = New PolylineClass
                    If dFromPercent <> dToPercent Then
                        ' The final True passes the two values as ratios of the edge length, not
                        ' as distances.
                        pPolyline.GetSubcurve(dFromPercent, dToPercent, True, pMyPolyline)
                        pGeometry = pMyPolyline
                        pLink.GeometryFudged = False

                    Else ' sometimes the subcurve will fail if the percentages are the same
                        ' check the from end for zero
                        If dFromPercent = 0 Then
                            ' Equal percentages would give a zero-length piece, so a tiny sliver
                            ' is taken instead. When both are 0 the sliver is at the start of the
                            ' edge; otherwise it is at the end. For example, a from flag at 1 with
                            ' the default to of 1 gives the piece from 0.999999 to 1.
                            pPolyline.GetSubcurve(0, 0.000001, True, pMyPolyline)
                            pGeometry = pMyPolyline
                        Else
                            pPolyline.GetSubcurve(0.999999, 1, True, pMyPolyline)
                            pGeometry = pMyPolyline
                        End If
                        ' A fudged link still gets its sliver polyline, but MergeReaches leaves it
                        ' out of every reach.
                        pLink.GeometryFudged = True

                    End If

                    pLink.Polyline = pGeometry

                Else
                    ' loops are pretty rare, we shouldn't care about these
                    pTempColl.Add(pLink.EdgeEID)

                End If
            Next i

            ' keep the user informed
            If pTempColl.Count > 0 Then
                ' Edges without geometry are reported once as a count and then removed by EID.
                ' Each removal scan runs backwards so that deleting an item does not shift the
                ' items still to be checked, and it drops every link with that EID.
                MsgBox(CStr(pTempColl.Count) & " loops encountered" & vbNewLine & "they will not be included in the results")

                ' now remove these links from the collection
                For i = 1 To pTempColl.Count
                    lEdgeEID = pTempColl.Item(i)
                    For j = pLinkColl.Count To 1 Step -1
                        pLink = pLinkColl.Item(j)
                        If pLink.EdgeEID = lEdgeEID Then
                            pLinkColl.Remove(j)
                        End If
                    Next j
                Next i
            End If

            ' now strip out any points that have slipped in
            For k = pLinkColl.Count To 1 Step -1
                pLink = pLinkColl.Item(k)
                ' Links whose clipped polyline is empty are removed as well. If an error ends the
                ' routine before this point, neither removal pass runs.
                If pLink.Polyline.IsEmpty Then pLinkColl.Remove(k)
            Next k

            Exit Sub

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Exit Sub

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            Exit Sub

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Returns the edge flag on this link's feature, matched by class ID, object ID and sub ID. For
    ''' the from end it picks the flag with the lowest percentage, and for the to end the highest.
    ''' For example, with flags at 0.2 and 0.7 on one edge, the from end gets 0.2 and the to end
    ''' 0.7. Ties keep the flag found first, and Nothing is returned when no flag matches.
    ''' </summary>
    Public Function FindFlag(ByVal pFlags As INetworkAnalysisExtFlags, ByVal pLink As clsLink, _
            ByVal bFrom As Boolean) As IFlagDisplay

        Dim pEdgeFlag As IEdgeFlagDisplay
        Dim lCount As Long
        Dim j As Long
        Dim pFlag As IFlagDisplay

        Try

            lCount = pFlags.EdgeFlagCount - 1
            For j = 0 To lCount
                ' Edge flags are indexed from 0, unlike the 1-based collections used elsewhere in
                ' this module.
                pFlag = pFlags.EdgeFlag(j)
                If pFlag.FeatureClassID = pLink.ClassID And _
                        pFlag.FID = pLink.OID And _
                        pFlag.SubID = pLink.SubID _
                Then
                    If Not pEdgeFlag Is Nothing Then
                        If bFrom Then
                            If pEdgeFlag.Percentage > pFlags.EdgeFlag(j).Percentage Then
                                ' pEdgeFlag is typed IEdgeFlagDisplay while pFlag is an
                                ' IFlagDisplay. With Option Strict Off, the assignment casts to
                                ' the edge-flag interface at run time.
                                pEdgeFlag = pFlag
                            End If
                        Else
                            If pEdgeFlag.Percentage < pFlags.EdgeFlag(j).Percentage Then
                                pEdgeFlag = pFlag
                            End If
                        End If
                    Else
                        pEdgeFlag = pFlag
                    End If
                End If
            Next j

            FindFlag = pEdgeFlag
            Exit Function

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            FindFlag = Nothing
            Exit Function

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            FindFlag = Nothing
            Exit Function

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Looks up each link's feature using the class ID and object ID set by CalcIDs, and stores it
    ''' on the link for CalcNHD. An error on any link stops the loop and leaves the later links
    ''' without a feature.
    ''' </summary>
    Public Sub CalcFeatures(ByVal pLinkColl As Collection, ByVal pFCC As IFeatureClassContainer)

        Dim i As Integer
        Dim pLink As clsLink
        Dim pStream As IFeatureClass
        Dim pFeature As IFeature
        Dim pOutFeats As Collection

        Try

            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)
                pStream = pFCC.ClassByID(CInt(pLink.ClassID))
                pFeature = pStream.GetFeature(pLink.OID)
                pLink.Feature = pFeature
            Next i

            Exit Sub

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Exit Sub

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            Exit Sub

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Sets each link's reach code from the field named sRtFld, using the text &lt;Null&gt; when
    ''' that field is absent or its value is null. It also sets the link's measure range by
    ''' projecting the link's end points onto the full feature shape. The lower measure always
    ''' becomes FMeasure.
    ''' </summary>
    Public Sub CalcNHD(ByVal pLinkColl As Collection, ByVal sRtFld As String)

        Dim i As Integer
        Dim pLink As clsLink
        Dim pFeature As IFeature
        Dim lRouteIDFld As Long
        Dim pGeometry As IGeometry
        Dim pPolyline As IPolyline
        Dim pEvPoint As IPoint
        Dim pLinkEvPoint As IPoint
        Dim dEvFromMeasure As Double
        Dim dEvToMeasure As Double
        Dim pLinkPolyline As IPolyline

        Try

            For i = 1 To pLinkColl.Count
                pLink = pLinkColl.Item(i)
                pFeature = pLink.Feature
                ' The field index is looked up for every link because links can belong to
                ' different feature classes.
                lRouteIDFld = pFeature.Class.FindField(sRtFld)
                If lRouteIDFld > -1 Then
                    If Not IsDBNull(pFeature.Value(lRouteIDFld)) Then
                        pLink.ReachCode = CStr(pFeature.Value(lRouteIDFld))
                    Else
                        pLink.ReachCode = "<Null>"
                    End If
                Else
                    pLink.ReachCode = "<Null>"
                End If

                pGeometry = pFeature.ShapeCopy
                pPolyline = pGeometry
                Simplify(pPolyline)
                pLinkPolyline = pLink.Polyline
                Simplify(pLinkPolyline)
                dEvFromMeasure = GetMeasureAtPoint(pPolyline, pLinkPolyline.FromPoint)
                dEvToMeasure = GetMeasureAtPoint(pPolyline, pLinkPolyline.ToPoint)
                ' For example, end points that measure 120 and 85 give FMeasure 85 and TMeasure
                ' 120, and the link line is reversed so it runs from FMeasure to TMeasure. Equal
                ' measures also take the reversing branch.
                If dEvFromMeasure < dEvToMeasure Then
                    pLink.FMeasure = dEvFromMeasure
                    pLink.TMeasure = dEvToMeasure
                Else
                    pLink.FMeasure = dEvToMeasure
                    pLink.TMeasure = dEvFromMeasure
                    pLinkPolyline.ReverseOrientation()

                End If
                ' ShapeCopy hands back a new geometry on each call, so that copy is released on
                ' every pass.
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pGeometry)
            Next i

            Exit Sub

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            Exit Sub

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            Exit Sub

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Snaps the point to the nearest place on the polyline, without extending the end segments,
    ''' and returns the M value of that snapped point. The distance, offset and side outputs are
    ''' discarded. On error it returns 0, which cannot be told apart from a real measure of 0.
    ''' </summary>
    Public Function GetMeasureAtPoint(ByVal pPolyline As IPolyline, ByVal pInPoint As IPoint) As Double

        Dim pOutPoint As IPoint
        Dim dRouteMeasure As Double
        Dim dOffset As Double
        Dim bRightSide As Boolean

        Try

            ' QueryPointAndDistance writes into a point passed to it, so the point has to exist
            ' before the call.
            pOutPoint = New PointClass
            pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pInPoint, True, pOutPoint, dRouteMeasure, dOffset, bRightSide)
            GetMeasureAtPoint = pOutPoint.M

            Exit Function

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            GetMeasureAtPoint = 0
            Exit Function

        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            GetMeasureAtPoint = 0
            Exit Function

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the links with duplicate features removed. A link is kept only if no earlier link
    ''' has the same class ID and object ID, so sub ID is ignored and the first link of each feature
    ''' wins. Despite the name, the result is a plain Collection, and lookups in it remain linear
    ''' scans.
    ''' </summary>
    Public Function MakeFCDict(ByVal pLinkColl As Collection) As Collection

        Dim pOutC As Collection
        Dim i As Long
        Dim j As Integer
        Dim pLink1 As clsLink
        Dim pLink2 As clsLink
        Dim bFound As Boolean

        Try
            pOutC = New Collection
            For i = 1 To pLinkColl.Count
                pLink1 = pLinkColl.Item(i)
                bFound = False
                For j = 1 To pOutC.Count
                    pLink2 = pOutC.Item(j)
                    If (pLink2.ClassID = pLink1.ClassID) And (pLink2.OID = pLink1.OID) Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    pOutC.Add(pLink1)
                End If
            Next
            MakeFCDict = pOutC

        Catch COMExc As System.Runtime.InteropServices.COMException
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)
            MakeFCDict = Nothing
        Catch excep As Exception
            Call showErrorMessage(True, excep, "HEM Error", Nothing)
            MakeFCDict = Nothing

        End Try

    End Function

End Module
