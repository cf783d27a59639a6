' Builds junction-to-junction link lists over a geometric network and creates event features for
' the map editor. MakeFeatureDict (through Coll2Array) fetches features by a list of OIDs.
' BuildLinks either walks a forward star from each supplied junction, delegating to
' BuildLinksForJunction, or reads each supplied edge's own from and to junctions. CreateHEMEvent
' and CreateMultipleEvents write new features inside an editor operation, then pass a
' Permanent_Identifier where clause to SelectNewFeature and redraw the changed area. Both open an
' edit operation only when none is open, and only stop or abort one they opened themselves. Under
' Option Compare Text, comparisons such as sType = "POINT" and the layer alias-name match ignore
' case.
Option Compare Text
Option Explicit On

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ArcCatalog
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.CartoUI
Imports System.Runtime.InteropServices.Marshal

Partial Public Module mdlShared

    ''' <summary>
    ''' Turns a Collection of OIDs into a Collection of features keyed by OID. The OIDs go through
    ''' Coll2Array as Longs and are narrowed to Integers for GetFeatures. Recycling is off, so each
    ''' feature the cursor yields is a separate object that can safely stay in the result. Any error
    ''' is reported and the function returns Nothing.
    ''' </summary>
    Public Function MakeFeatureDict(ByVal pFC As IFeatureClass, _
                                    ByVal c As Collection) As Collection

        Dim lArray() As Long
        Dim fcur As IFeatureCursor
        Dim cFeatDict As Collection
        Dim feature As IFeature

        Try
            lArray = Coll2Array(c)
            ' CInt raises an overflow for any OID outside the Integer range, which sends the call
            ' to the generic handler and makes the result Nothing.
            fcur = pFC.GetFeatures(System.Array.ConvertAll(Of Long, Integer)(lArray, Function(x) CInt(x)), False)
            cFeatDict = New Collection

            feature = fcur.NextFeature
            Do Until feature Is Nothing

                ' The key is the OID converted to a string, so callers must look items up by the
                ' string form. A numeric argument to a Collection indexes by position instead. If
                ' the same OID is added twice, the keyed Add throws and the whole result becomes
                ' Nothing.
                cFeatDict.Add(feature, feature.OID)

                feature = fcur.NextFeature

            Loop
            MakeFeatureDict = cFeatDict

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            MakeFeatureDict = Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            MakeFeatureDict = Nothing
        Finally
            ' The returned collection was already assigned to MakeFeatureDict, so clearing the
            ' local reference here does not empty it. The forced collection only helps release the
            ' cursor's COM object.
            fcur = Nothing
            cFeatDict = Nothing
            feature = Nothing
            GC.Collect()
        End Try

    End Function
    ''' <summary>
    ''' Convert a Collection to an Array
    ''' </summary>
    ''' <param name="c">Collection of long values to be converted</param>
    ''' <returns>Array of long values</returns>
    ''' <remarks>This function assumes that the collection items are considered 1-based and creates an array accordingly</remarks>
    Public Function Coll2Array(ByVal c As Collection) As Long()
        Dim lArray() As Long
        Dim i As Long

        Try
            ' With an empty collection the bound is -1, which gives a zero-length array. For a
            ' collection holding 5, 9, 12, the loop fills indexes 0..2 with those values in order.
            ReDim lArray(c.Count - 1)
            For i = 1 To c.Count
                ' An Integer index reads the Collection by 1-based position. An item that cannot
                ' convert to Long raises an error, which is reported, and the function returns
                ' Nothing.
                lArray(i - 1) = c(i)
            Next i

            Coll2Array = lArray
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Coll2Array = Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Coll2Array = Nothing
        Finally


        End Try

    End Function

    ''' <summary>
    ''' Adds to pLinkColl one clsLink for each edge that touches the given junction, is listed in
    ''' pEColl and has no link yet. BuildLinks calls it once per junction against a shared
    ''' pLinkColl, so an edge that joins two listed junctions produces a single link. Errors are
    ''' reported and leave pLinkColl holding whatever was added before the failure.
    ''' </summary>
    Public Sub BuildLinksForJunction(ByVal pFStar As IForwardStar, _
                                     ByVal lFromJuncEID As Long, _
                                     ByVal pLinkColl As Collection, _
                                     ByVal pEColl As Collection)

        'Purpose: Build the junction-to-junction Links for the specified link

        Dim lCountJunctionsAtFromJunc As Long
        Dim i As Long
        Dim lEdge As Long
        Dim vIsForward As Boolean
        Dim pAdjacent As INetWeight
        Dim bPass As Boolean
        Dim pEdge As clsNetFeat
        Dim pLink As clsLink
        Dim j As Integer
        Dim pJuncAdj As Long

        Try
            With pFStar
                .FindAdjacent(0, lFromJuncEID, lCountJunctionsAtFromJunc)
                ' The Query calls read the adjacent edges by position 0..count-1, as set by the
                ' FindAdjacent call just above.
                For i = 0 To lCountJunctionsAtFromJunc - 1
                    'Get Edge from the JunctionsAtFromJunc
                    .QueryAdjacentEdge(i, lEdge, vIsForward, pAdjacent)
                    'See if this is a feature that should be added
                    bPass = False
                    ' The edge must appear in pEColl, matched by EID in a linear scan. Adjacent
                    ' edges outside that set are ignored.
                    For j = 1 To pEColl.Count
                        pEdge = pEColl(j)
                        If lEdge = pEdge.EID Then
                            bPass = True
                            Exit For
                        End If
                    Next
                    'Now add the link only if it is not already in the Collection
                    If bPass Then
                        ' The same index i yields the junction at the far end of edge i.
                        .QueryAdjacentJunction(i, pJuncAdj, pAdjacent)
                        bPass = False
                        ' The scan runs over the whole list without an early exit. Skipping an
                        ' edge already linked also stops the keyed Add from throwing on a
                        ' duplicate EdgeEID key.
                        For j = 1 To pLinkColl.Count
                            pLink = pLinkColl(j)
                            If lEdge = pLink.EdgeEID Then bPass = True
                        Next
                        If Not bPass Then
                            pLink = New clsLink
                            pLink.EdgeEID = lEdge
                            ' Converting the Boolean to a string and back gives the same Boolean.
                            ' A forward edge records the adjacent junction as From and this
                            ' junction as To, and a reverse edge records the opposite.
                            If CStr(vIsForward) Then
                                pLink.FromJunction = pJuncAdj
                                pLink.ToJunction = lFromJuncEID
                            Else
                                pLink.FromJunction = lFromJuncEID
                                pLink.ToJunction = pJuncAdj
                            End If
                            pLinkColl.Add(pLink, pLink.EdgeEID)
                        End If
                    End If
                Next
            End With
        Catch myCOMException As System.Runtime.InteropServices.COMException
            showErrorMessage(True, myCOMException, "COM Error.", Nothing)
        Catch myException As Exception
            showErrorMessage(True, myException, "HEM Error", Nothing)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Returns a Collection of clsLink keyed by edge EID string, or Nothing on any error. When
    ''' junctions are supplied, links come from forward-star adjacency restricted to pEColl. When
    ''' the junction collection is empty, each edge in pEColl becomes one link whose ends come from
    ''' the edge feature itself. In both branches an edge yields exactly one link.
    ''' </summary>
    Public Function BuildLinks(ByVal pGeoNetwork As IGeometricNetwork, _
                               ByVal pJColl As Collection, _
                               ByVal pEColl As Collection) As Collection
        'Purpose: Build the junction-to-junction Links for the network  

        Dim vCollValue As Object
        Dim pLink As clsLink
        Dim pForwardStar As IForwardStar
        Dim lEID As Long
        Dim pLinkColl_Out As Collection
        Dim i As Integer
        Dim pEidInfo As IEIDInfo
        Dim pEnumEIDInfo As IEnumEIDInfo
        Dim pEidHelper As IEIDHelper
        Dim pEnumNetEID As IEnumNetEID
        Dim pEnumBuild As IEnumNetEIDBuilder
        Dim ElemType As ESRI.ArcGIS.Geodatabase.esriElementType
        Dim pNetElements As ESRI.ArcGIS.Geodatabase.INetElements
        Dim pJuncCoords As ESRI.ArcGIS.Geometry.IPoint
        Dim pTopoGeometry As IPolyline
        Dim vFromJuncEID As Object
        Dim vToJuncEID As Object
        Dim pFeatureEdge As IEdgeFeature
        Dim pFeature As IFeature
        Dim pEdge As clsNetFeat
        Dim pJunc As clsNetFeat

        Try


            pLinkColl_Out = New Collection
            'If the Junction Collection is not empty, build the links
            If pJColl.Count > 0 Then
                ' The forward star is built undirected, with no junction, edge or filter weights.
                pForwardStar = pGeoNetwork.Network.CreateForwardStar(False, Nothing, Nothing, Nothing, Nothing)
                For i = 1 To pJColl.Count
                    pJunc = pJColl(i)
                    ' All junctions share pLinkColl_Out, so the duplicate check inside the helper
                    ' works across junctions.
                    BuildLinksForJunction(pForwardStar, pJunc.EID, pLinkColl_Out, pEColl)
                Next i


            Else
                'If not build junction-junction links from each link's EID 
                For i = 1 To pEColl.Count
                    pEdge = pEColl.Item(i)
                    vCollValue = pEdge.EID
                    pLink = New clsLink
                    pLink.EdgeEID = CLng(vCollValue)

                    ' A fresh helper and a one-element EID enumeration are built for every edge,
                    ' so each pass resolves exactly one edge to its feature.
                    pEidHelper = New ESRI.ArcGIS.NetworkAnalysis.EIDHelper
                    With pEidHelper
                        .GeometricNetwork = pGeoNetwork
                        .ReturnFeatures = True
                        .ReturnGeometries = True
                    End With

                    'Set Enum EID Builder for junctions and add element
                    pEnumBuild = New ESRI.ArcGIS.Geodatabase.EnumNetEIDArray
                    pEnumBuild.ElementType = esriElementType.esriETEdge
                    pEnumBuild.Network = pGeoNetwork.Network
                    pEnumBuild.Add(pEdge.EID)

                    pEnumNetEID = pEnumBuild

                    pEnumEIDInfo = pEidHelper.CreateEnumEIDInfo(pEnumNetEID)

                    pEnumEIDInfo.Reset()

                    'Get FeatureInfo
                    pEidInfo = pEnumEIDInfo.Next

                    pFeature = pEidInfo.Feature
                    pFeatureEdge = pFeature
                    ' Link direction follows the edge feature's own from and to junctions, unlike
                    ' the junction branch, which uses the forward star's orientation flag.
                    vFromJuncEID = pFeatureEdge.FromJunctionEID
                    vToJuncEID = pFeatureEdge.ToJunctionEID
                    pFeatureEdge = Nothing
                    pLink.FromJunction = CLng(vFromJuncEID)
                    pLink.ToJunction = CLng(vToJuncEID)

                    ' Listing an edge twice in pEColl makes this keyed Add throw, and the function
                    ' then returns Nothing.
                    pLinkColl_Out.Add(pLink, CStr(vCollValue))
                Next i
            End If
            BuildLinks = pLinkColl_Out

        Catch myCOMException As System.Runtime.InteropServices.COMException
            showErrorMessage(True, myCOMException, "COM Error.", Nothing)
            BuildLinks = Nothing
        Catch myException As Exception
            showErrorMessage(True, myException, "HEM Error", Nothing)
            BuildLinks = Nothing
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Creates a point or line event feature and returns its permanent identifier, or Nothing when
    ''' an error is reported. The feature is written inside an editor operation that this method
    ''' opens only if none is open. Afterwards it selects the new feature, redraws around
    ''' pGeometry_In and, for certain class extensions, runs an editor command. An sType other than
    ''' POINT or LINE creates nothing.
    ''' </summary>
    Public Function CreateHEMEvent(ByVal pGeometry_In As IGeometry, _
                                        ByVal pFeatureClass_Event As IFeatureClass, _
                                        ByVal sType As String, _
                                        ByVal pEMFlag_Start As clsEMFlag, _
                                        Optional ByVal pEMFlag_End As clsEMFlag = Nothing, _
                                        Optional ByVal pAppTable_Event As DataObjects.ApplicationTable = Nothing) As String
        'Purpose: Given a Polyline or Point Geometry, a HEM Event Feature Class, and the event type
        'Create the appropriate Events.
        Dim bInEditOperation As Boolean = False   'Flag set true if we start edit operation.
        Dim pActiveView As IActiveView
        Dim pFeature_New As IFeature
        Dim pPointGeometry As IPoint
        Dim pPolylineGeometry As IPolyline
        Dim pApplication As IApplication
        Dim pEditor As IEditor
        Dim pZoomEnv As IEnvelope
        Dim pUID As New UID
        Dim pEditWorkspace As IWorkspaceEdit2
        Dim sPerm As String
        Dim sRouteS As String
        Dim sRouteE As String
        Dim msg As String = ""

        Try
            'Get Editor reference to check if we're in an edit operation.
            pApplication = GetHEMApp
            pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            pEditor = pApplication.FindExtensionByCLSID(pUID)
            pEditWorkspace = CType(pEditor.EditWorkspace, IWorkspaceEdit2)

            ' AndAlso touches pAppTable_Event only when CalcSrcFeatID is set, so the table must be
            ' supplied in that case. The dialog is modal and finishes before any edit starts.
            If CalcSrcFeatID AndAlso pAppTable_Event.FieldIndex(DataObjects.ehem_FieldName.SOURCE_FEATUREID) > -1 Then

                Dim frm As New frmSrcFeatID
                frm.ShowDialog(New Win32Window(m_pApp.hWnd))
                frm.Dispose()
            End If


            Try

                'Start the editing session if not yet started.
                If sType = "POINT" Then
                    ' bInEditOperation records whether this call owns the operation. The handlers
                    ' and the Finally block below act only when it does.
                    If Not pEditWorkspace.IsInEditOperation Then
                        pEditor.StartOperation()
                        bInEditOperation = True
                    End If

                    Dim sRoute As String = pEMFlag_Start.Route
                    Dim fMeasure As Double = pEMFlag_Start.GetPointMeas

                    pFeature_New = CreateHEMEvent_Point(pGeometry_In, _
                                                             pFeatureClass_Event, _
                                                             pAppTable_Event, _
                                                             sRoute, fMeasure)

                    ' Attributes are calculated before Store so the stored row carries them. The
                    ' returned identifier becomes both the selection clause and the return value.
                    sPerm = CalcAttributes(pFeature_New, sRoute, "", pAppTable_Event)
                    pFeature_New.Store()

                    pPointGeometry = pFeature_New.Shape
                    pApplication.StatusBar.Message(0) = String.Format("Create Event at X: {0}, Y: {1}", pPointGeometry.X, pPointGeometry.Y)
                    ' The enum member's name serves as the field name, giving a clause such as
                    ' PERMANENT_IDENTIFIER = '<id>'.
                    msg = String.Format("{0} = '{1}'", DataObjects.ehem_FieldName.PERMANENT_IDENTIFIER.ToString, sPerm)
                ElseIf sType = "LINE" Then

                    'Create Line Event
                    'Start the editing session if not yet started and 
                    'indicate if a local Edit Operation was enabled.
                    Dim bIsMultiEvent As Boolean
                    ' Whether the class holds multi-route events decides which creation helper
                    ' runs.
                    bIsMultiEvent = mdlShared.IsMultiEvent(pFeatureClass_Event)
                    If Not pEditWorkspace.IsInEditOperation Then
                        pEditor.StartOperation()
                        bInEditOperation = True
                    End If

                    If bIsMultiEvent Then

                        pFeature_New = CreateHEMEvent_Line_Multiroute(pGeometry_In, _
                                                                             pFeatureClass_Event, _
                                                                             pEMFlag_Start, _
                                                                             pEMFlag_End, _
                                                                             pAppTable_Event)

                        sPerm = CalcAttributes(pFeature_New, "", "", pAppTable_Event)
                        pFeature_New.Store()
                        ' The new feature is also kept in the shared NewHEMFeat.
                        NewHEMFeat = pFeature_New

                        If Dialog_RepairCont IsNot Nothing Then

                            Dialog_RepairCont.RemoveErrFromGrid()
                        End If

                        sRouteS = pEMFlag_Start.Route
                        ' The end flag is optional, so a missing one shows as an empty route in
                        ' the status bar.
                        sRouteE = If(pEMFlag_End Is Nothing, "", pEMFlag_End.Route)
                        pApplication.StatusBar.Message(0) = String.Format("Create Line Event for Start Route ID: {0} and End Route ID: {1}", sRouteS, sRouteE)
                        msg = String.Format("{0} = '{1}'", DataObjects.ehem_FieldName.PERMANENT_IDENTIFIER.ToString, sPerm)
                    Else
                        msg = CreateHEMEvent_Line_SingleRoute(pFeatureClass_Event, pAppTable_Event, sPerm)

                        If Dialog_RepairCont IsNot Nothing Then

                            Dialog_RepairCont.RemoveErrFromGrid()
                        End If
                        ' Drops the last 28 characters of the returned text before it is used as a
                        ' where clause. For example, a 60-character result keeps its first 32
                        ' characters.
                        If msg.Length > 24 Then

                            msg = Left(msg, Len(msg) - 28)
                        End If

                    End If
                Else

                    'No error message required here; earlier error 
                    'message instructed the user bad input had been passed.

                End If

            Catch myCOMException As System.Runtime.InteropServices.COMException
                ' In the pending-edits case the new feature is deleted. An owned operation is then
                ' stopped rather than aborted, and the error is rethrown. Because StopOperation
                ' has closed it, the Finally check finds no open operation.
                If myCOMException.ErrorCode = "-2147220936" Then
                    'Workspace already has edits pending. Rollback the feature delete
                    If pFeature_New IsNot Nothing Then
                        pFeature_New.Delete()
                        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature_New)
                    End If

                    If bInEditOperation Then
                        'Stop the edit sessoin
                        pEditor.StopOperation("")
                        Throw
                    End If
                End If
                'All other COMException are fatal to normal processing
                If bInEditOperation Then pEditor.AbortOperation()
                Throw

            Catch myException As Exception
                'A non COM Exception is always an error

                If bInEditOperation Then pEditor.AbortOperation()
                Throw

            Finally
                ' Commits only an operation this method opened and that is still open, which
                ' covers the success path.
                If bInEditOperation Then
                    If pEditWorkspace.IsInEditOperation Then
                        pEditor.StopOperation("Create HEM Event")
                    End If
                End If

            End Try

            ' Each bound is pushed out by 0.01% of its magnitude, so even a point gets a non-zero
            ' box unless a coordinate is 0. For example, XMin 1000 becomes 999.9 and XMax 2000
            ' becomes 2000.2. Expand(1.5) then widens the resulting 1000.3 span to 1500.45 about
            ' its centre.
            pZoomEnv = pGeometry_In.Envelope
            pZoomEnv.XMin = pZoomEnv.XMin - Math.Abs(pZoomEnv.XMin * 0.0001)
            pZoomEnv.YMin = pZoomEnv.YMin - Math.Abs(pZoomEnv.YMin * 0.0001)
            pZoomEnv.XMax = pZoomEnv.XMax + Math.Abs(pZoomEnv.XMax * 0.0001)
            pZoomEnv.YMax = pZoomEnv.YMax + Math.Abs(pZoomEnv.YMax * 0.0001)
            pZoomEnv.Expand(1.5, 1.5, True)

            pActiveView = GetAV()

            ' Only a real where clause is longer than 24 characters, so an unknown sType, which
            ' leaves msg empty, skips selection and redraw.
            If msg.Length > 24 Then

                ' The selection phase is redrawn before and after selecting so both the old and
                ' the new selection update on screen. The geography redraw is limited to the zoom
                ' box.
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

                SelectNewFeature(msg, pFeatureClass_Event)
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, pZoomEnv)
            End If

            ' if editor active and invoke reach editor

            Dim pExtProps As ESRI.ArcGIS.esriSystem.IPropertySet
            Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass

            pFClass = pFeatureClass_Event

            pExtProps = pFClass.ExtensionProperties

            If Not pExtProps Is Nothing Then

                ' The editor command runs only when the class extension matches this CLSID and its
                ' BUSINESSAREA property, compared in upper case, is one of the two listed values.
                If (pFClass.EXTCLSID.Value).ToString = "{DCB18B58-23F7-404B-ACE5-0F1C185EAAFF}" Then

                    Dim bf As String
                    bf = pExtProps.GetProperty("BUSINESSAREA").ToString
                    If Not bf Is Nothing Then

                        If bf.ToUpper = "AQUATIC_SURVEYS" Or bf.ToUpper = "NRWI_LOCALLFC" Then


                            Dim pCmdUid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
                            pCmdUid.Value = "NedApplicationExt.NedCmdEditor"
                            Dim pCmdItem As ESRI.ArcGIS.Framework.ICommandItem
                            pCmdItem = pApplication.Document.CommandBars.Find(pCmdUid, False, False)

                            pCmdItem.Execute()
                        End If

                    End If
                End If
            End If
            CreateHEMEvent = sPerm

        Catch myCOMException As System.Runtime.InteropServices.COMException
            ' Errors rethrown from the edit block arrive here. Temporary elements are cleared, the
            ' error is reported and Nothing is returned.
            ClearElements()
            showErrorMessage(True, myCOMException, "COM Error.", Nothing)
            CreateHEMEvent = Nothing
        Catch myException As Exception
            ClearElements()
            showErrorMessage(True, myException, "HEM Error", Nothing)
            CreateHEMEvent = Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Replaces the focus map's selection with the rows matching sWhereClause in the first valid
    ''' feature layer, searching into group layers, whose class alias equals the event class alias.
    ''' If no layer matches, it returns early and the existing selection is left untouched. Errors
    ''' are reported, not raised.
    ''' </summary>
    Public Sub SelectNewFeature(ByVal sWhereClause As String, _
                                ByVal pFeatureClass_Event As IFeatureClass)
        'Purpose: Select the newly created features
        Try
            Dim pUID As UID
            Dim pQueryFilter As IQueryFilter
            Dim pExtractLayer As IFeatureLayer
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            Dim pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
            Dim pEnumLayer As IEnumLayer
            Dim pLayer As ILayer
            Dim pFeatureSelection As IFeatureSelection = Nothing

            pUID = New UID
            pQueryFilter = New QueryFilter

            'Select the features that have been extracted using where clause
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" 'Feature Layer 
            pMxDocument = m_pApp.Document
            pMap = pMxDocument.FocusMap
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            Do While pLayer IsNot Nothing
                If pLayer.Valid Then
                    pExtractLayer = pLayer
                    ' The match is by alias name, not by object identity, so only the first layer
                    ' found is used when several share an alias.
                    If pExtractLayer.FeatureClass.AliasName = pFeatureClass_Event.AliasName Then
                        pExtractLayer.Selectable = True
                        pFeatureSelection = pExtractLayer
                        Exit Do
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop

            If pFeatureSelection Is Nothing Then Exit Sub
            'Set Where Clause for featureSelection
            pMap.ClearSelection()
            pQueryFilter.WhereClause = sWhereClause
            ' The result replaces any earlier selection and does not join it.
            pFeatureSelection.SelectFeatures(pQueryFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
            ' Both the layer selection and the map's ISelectionEvents are notified so that
            ' listeners for either one update.
            pFeatureSelection.SelectionChanged()
            Dim pSelEvent As ISelectionEvents
            pSelEvent = pMap
            pSelEvent.SelectionChanged()
            pMxDocument.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, pMxDocument.ActiveView.Extent)

        Catch myCOMException As System.Runtime.InteropServices.COMException
            showErrorMessage(True, myCOMException, "COM Error.", Nothing)
        Catch myException As Exception
            showErrorMessage(True, myException, "HEM Error", Nothing)
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Creates event features for a collection of reaches. When a companion table named &lt;browse
    ''' name&gt;_M exists, it builds one merged event for the whole collection plus one measure row
    ''' per reach, all sharing one new identifier. Otherwise it creates one event per reach. Every
    ''' created identifier is gathered into an IN clause, which is used to select and redraw the new
    ''' features. On error it reports and returns "0".
    ''' </summary>
    Public Function CreateMultipleEvents(ByVal pCollection_Reach As Collection, _
                                              ByVal pFeatureClass_Event As IFeatureClass, _
                                              ByVal pStartFlag As clsEMFlag) As String
        'Purpose: Given a Collection of Reaches and the name of a Event LFC, 
        'create an event feature for each Reach Geometry .


        Dim bInEditOperation As Boolean     'Flag set true if we start edit operation.
        Dim pActiveView As IActiveView
        Dim pApplication As IApplication
        Dim sRM_PermSet As String
        Dim pDataSet As IDataset
        Dim pEditor As IEditor2
        Dim pZoomEnv As IEnvelope
        Dim pFeature_HEMEvnt As IFeature
        Dim pEnvelope As IEnvelope
        Dim pPolylineFull As IPolyline
        Dim pPolylineT As ITopologicalOperator2
        Dim pReach As clsReach
        Dim lPermID As String = ""
        Dim sReachCode As String = ""
        Dim dFMeas As Double = -1.0R
        Dim i As Integer
        Dim sEnum As String
        Dim sName As String
        Dim pEnumDataset As IEnumDataset
        Dim pFeatSpaceModel As IFeatureWorkspace
        Dim pWorkspace As IWorkspace
        Dim pRow_RM As IRow
        Dim sTableN As String
        Dim pTable_RM As ITable
        Dim sCatName As String
        Dim sSchema As String
        Dim sBase As String
        Dim pSqlSyntax As ISQLSyntax
        Dim pApp As IApplication
        Dim sWhereClause As String
        Dim pUID As New UID
        Dim pEditWorkspace As IWorkspaceEdit2
        Dim sPerm As String

        Try
            bInEditOperation = False

            'Get Editor reference to check if we're in an edit operation.
            pApp = GetHEMApp
            pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            pEditor = pApp.FindExtensionByCLSID(pUID)
            pEditWorkspace = CType(pEditor.EditWorkspace, IWorkspaceEdit2)

            ' And evaluates both sides, so FindField runs even when CalcSrcFeatID is false.
            If CalcSrcFeatID = True And _
                pFeatureClass_Event.Fields.FindField("Source_FeatureID") > -1 Then

                Dim frm As New frmSrcFeatID
                frm.ShowDialog(New Win32Window(m_pApp.hWnd))
                frm.Dispose()
            End If

            ' cast class to dataset interface
            pDataSet = pFeatureClass_Event
            ' obtain broosen name
            sEnum = pDataSet.BrowseName
            pWorkspace = pDataSet.Workspace
            pFeatSpaceModel = CType(pWorkspace, IFeatureWorkspace)

            ' update recordMeasTable
            pSqlSyntax = pDataSet.Workspace
            sName = pDataSet.Name
            ' ParseTableName splits the qualified class name, and only the schema part is used in
            ' the table lookup.
            pSqlSyntax.ParseTableName(sName, sCatName, sSchema, sBase)

            ' The result of this lookup chooses the mode. A non-Nothing table selects the merged
            ' mode below.
            pTable_RM = GetTableByName2(sEnum & "_M", pWorkspace, sSchema, True)
            SetHourglass(True)
            Try
                If Not pEditWorkspace.IsInEditOperation Then
                    pEditor.StartOperation()
                    bInEditOperation = True
                End If

                pEnvelope = New Envelope
                For i = 1 To pCollection_Reach.Count

                    pReach = pCollection_Reach(i)
                    pPolylineFull = pReach.Geometry
                    MakeAware(pPolylineFull, False, False)
                    Simplify(pPolylineFull)

                    If Not pTable_RM Is Nothing Then

                        ' The first reach creates the single merged feature and its shared
                        ' identifier. The from reach code and measure come from pStartFlag when
                        ' given, and otherwise from the first reach.
                        If i = 1 Then

                            pFeature_HEMEvnt = pFeatureClass_Event.CreateFeature

                            sRM_PermSet = GetNewGuid()

                            If pStartFlag Is Nothing Then

                                sReachCode = pReach.ReachCode
                                dFMeas = pReach.FMeas
                            Else
                                sReachCode = pStartFlag.Route
                                dFMeas = pStartFlag.GetPointMeas
                            End If
                        End If

                        ' The merged feature gets its shape and fields only at the last reach.
                        ' With a one-reach collection, both this block and the one above run in
                        ' the same pass.
                        If i = pCollection_Reach.Count Then

                            ' The geometry comes from the whole reach collection, not from the
                            ' current reach. Its envelope replaces pEnvelope for the later redraw.
                            Dim pFinalPolyline As IPolyline = mdlShared.GetFinalPolyline(pCollection_Reach)

                            pEnvelope = pFinalPolyline.Envelope
                            Simplify(pFinalPolyline)

                            pFeature_HEMEvnt.Shape = pFinalPolyline
                            If pFeature_HEMEvnt.Fields.FindField("FReachCode") > -1 Then

                                pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("FReachCode")) = sReachCode
                            End If

                            If pFeature_HEMEvnt.Fields.FindField("TReachCode") > -1 Then

                                ' The to fields get fixed values, "NA" and -1, instead of values
                                ' from the last reach.
                                pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("TReachCode")) = "NA"
                            End If

                            If pFeature_HEMEvnt.Fields.FindField("FMeasure") > -1 Then

                                pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("FMeasure")) = dFMeas
                            End If

                            If pFeature_HEMEvnt.Fields.FindField("TMeasure") > -1 Then

                                pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("TMeasure")) = -1
                            End If

                            ' The pre-made GUID is passed in so the event feature and every _M row
                            ' share one identifier.
                            CalcAttributes(pFeature_HEMEvnt, "", sRM_PermSet, Nothing)

                            pFeature_HEMEvnt.Store()

                            ' Only one identifier is collected in this mode, because only one
                            ' event feature exists.
                            lPermID = lPermID & "'" & sRM_PermSet & "',"

                        End If

                        ' Each reach adds its own measure row, holding that reach's code and
                        ' measures under the shared identifier.
                        pRow_RM = pTable_RM.CreateRow

                        If pTable_RM.Fields.FindField("ReachCode") > -1 Then

                            pRow_RM.Value(pRow_RM.Fields.FindField("ReachCode")) = pReach.ReachCode
                        End If

                        If pTable_RM.Fields.FindField("FMeasure") > -1 Then

                            pRow_RM.Value(pRow_RM.Fields.FindField("FMeasure")) = pReach.FMeas
                        End If

                        If pTable_RM.Fields.FindField("TMeasure") > -1 Then

                            pRow_RM.Value(pRow_RM.Fields.FindField("TMeasure")) = pReach.TMeas
                        End If

                        CalcAttributes(pRow_RM, pReach.ReachCode, sRM_PermSet, Nothing)
                        pRow_RM.Store()

                    Else
                        pFeature_HEMEvnt = pFeatureClass_Event.CreateFeature
                        pFeature_HEMEvnt.Shape = pPolylineFull

                        pZoomEnv = pPolylineFull.Envelope
                        ' In per-reach mode the redraw box is the union of all reach envelopes.
                        pEnvelope.Union(pZoomEnv)

                        If pFeature_HEMEvnt.Fields.FindField("ReachCode") > -1 Then

                            pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("ReachCode")) = pReach.ReachCode
                        End If

                        If pFeature_HEMEvnt.Fields.FindField("FMeasure") > -1 Then

                            pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("FMeasure")) = pReach.FMeas
                        End If

                        If pFeature_HEMEvnt.Fields.FindField("TMeasure") > -1 Then

                            pFeature_HEMEvnt.Value(pFeature_HEMEvnt.Fields.FindField("TMeasure")) = pReach.TMeas
                        End If

                        sPerm = CalcAttributes(pFeature_HEMEvnt, pReach.ReachCode, "", Nothing)

                        pFeature_HEMEvnt.Store()

                        ' Identifiers pile up as quoted, comma-ended items. For example, ids a and
                        ' b give "'a','b',".
                        lPermID = lPermID & "'" & sPerm & "',"
                    End If

                Next
            Catch
                ' Any error aborts an owned operation and is rethrown to the outer handler. The
                ' Finally block then finds nothing open to stop.
                If bInEditOperation Then pEditor.AbortOperation()
                Throw
            Finally
                If bInEditOperation Then
                    If pEditWorkspace.IsInEditOperation Then
                        pEditor.StopOperation("Create HEM Events")
                    End If
                End If

            End Try
            SetHourglass(False)
            ' Left removes the trailing comma, so "'a','b'," becomes Permanent_Identifier in
            ' ('a','b'). With an empty reach collection lPermID stays empty, Left receives -1 and
            ' the resulting error goes to the outer handler.
            sWhereClause = "Permanent_Identifier in (" & Left(lPermID, lPermID.Length() - 1) & ")"

            pActiveView = GetAV()

            ' A fresh Envelope stays empty if no reach supplied an extent, and then selection and
            ' redraw are skipped.
            If pEnvelope.IsEmpty = False Then
                pEnvelope.Expand(1.1, 1.1, True)
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                SelectNewFeature(sWhereClause, pFeatureClass_Event)
                ' Lets pending window messages run after selecting and before the redraws.
                System.Windows.Forms.Application.DoEvents()
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, pEnvelope)
            End If

        Catch myCOMException As System.Runtime.InteropServices.COMException
            showErrorMessage(True, myCOMException, "COM Error.", Nothing)
            CreateMultipleEvents = CStr(0)
        Catch myException As Exception
            showErrorMessage(True, myException, "HEM Error", Nothing)
            CreateMultipleEvents = CStr(0)
        Finally
            ' The hourglass is also reset here because the error paths skip the reset that follows
            ' the edit block.
            SetHourglass(False)

        End Try
    End Function
End Module
