' Finds candidate snap points where reach polylines meet a search geometry, and builds the display
' symbols and route geometry used with them. QueryCandidates first checks that the key fields
' exist. It then spatially searches the feature class and works on a cloned, simplified copy of
' each shape from Clone and Simplify. It adds a MakeCandidate result to the caller's collection
' for each reach end that touches the geometry and, for flowline layers, for the nearest point on
' the line. MakeFillSym, MakeLineSym and MakeMarkerSym all get their colors through MakeColor.
' Every routine reports its own exceptions through showErrorMessage and returns Nothing or False,
' so callers must expect those results; Option Compare Text makes string comparisons in this file
' case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices.Marshal
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.DataSourcesGDB
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

Partial Public Module mdlShared

    'Query the pFC on the supplied geometry, create a tool-tip collection based on results
    Public Sub QueryCandidates(pGeom As IGeometry, pFC As IFeatureClass, c As Collection)
        ' Starting as Nothing lets the Finally block test the cursor even when a failure comes
        ' before Search runs.
        Dim pFCursor As IFeatureCursor = Nothing
        Dim pFeat As IFeature = Nothing
        Dim pRelOp As IRelationalOperator
        Dim reaches As String

        Dim pSF As ISpatialFilter
        Dim fldIdxReach As Integer, fldIdxPermID As Integer

        Dim pDS As IDataset
        Dim pPolyline As IPolyline
        Dim sDisplayField As String = ""
        Dim pPoint As IPoint

        Dim dPercentAlong As Double
        Dim dDistanceAlong As Double
        Dim bIsRightSide As Boolean

        Try
            '------------- NID validation 1 ------------------
            pDS = pFC
            'Get the index of the key field, loudly fail if not found
            fldIdxReach = pFC.FindField("ReachCode")
            ' FindField returns -1 when the field is absent, and the sub exits before any search,
            ' leaving the caller's collection unchanged.
            If fldIdxReach = -1 Then
                MsgBox("ReachCode field not found on " & pDS.BrowseName, MsgBoxStyle.Information, "HEM Tools Error")
                Exit Sub
            End If
            fldIdxPermID = pFC.FindField("Permanent_Identifier")
            If fldIdxPermID = -1 Then
                MsgBox("Permanent Identifier field not found on " & pDS.BrowseName & vbCrLf &
                    "Verify you are using NHD data in version 2.0 format.", MsgBoxStyle.Information, "HEM Tools Error")
                Exit Sub
            End If
            '-----------------------------------------------------------------------------

            pSF = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            pSF.Geometry = pGeom
            pSF.GeometryField = pFC.ShapeFieldName
            pSF.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

            ' Passing False for recycling gives each NextFeature call its own feature object
            ' rather than one reused buffer, which matters because each row is handed on to
            ' MakeCandidate.
            pFCursor = pFC.Search(pSF, False)
            pFeat = pFCursor.NextFeature

            ' The search geometry is cast once and reused for every endpoint test; Disjoint
            ' returning False means the point touches or lies inside it.
            pRelOp = pGeom
            reaches = pFC.AliasName
            Do While Not pFeat Is Nothing
                reaches &= vbCrLf & pFeat.Value(fldIdxReach)
                ' Working on a clone of ShapeCopy means Simplify cannot alter the stored feature,
                ' and FromPoint/ToPoint are then read from the simplified shape.
                pPolyline = Clone(pFeat.ShapeCopy)
                Simplify(pPolyline)

                'Does the incoming geometry include the from or to end of the reachcode?
                'Test start of reach line
                sDisplayField = GetDisplayFieldValue(pFeat, pDS)

                ' The FROM and TO tests are independent, so a short reach lying wholly inside a
                ' search polygon produces two candidates, one per end.
                If pRelOp.Disjoint(pPolyline.FromPoint) = False Then
                    c.Add(MakeCandidate(pPolyline.FromPoint, "FROM end of Reachcode = " & pFeat.Value(fldIdxReach) & "  Permanent_Identifier = " & pFeat.Value(fldIdxPermID) & sDisplayField, pFeat))
                End If
                'Test end of reach line 
                If pRelOp.Disjoint(pPolyline.ToPoint) = False Then
                    c.Add(MakeCandidate(pPolyline.ToPoint, "TO end of Reachcode =  " & pFeat.Value(fldIdxReach) & "  Permanent_Identifier = " & pFeat.Value(fldIdxPermID) & sDisplayField, pFeat))
                End If

                ' Right takes the last eight characters, so a browse name such as "NHDFlowline"
                ' gives "Flowline" and matches; a name shorter than eight characters is compared
                ' whole.
                If UCase(Right(pDS.BrowseName, 8)) = "FLOWLINE" Then
                    'Test closest point along line
                    pPoint = New PointClass
                    ' esriNoExtension keeps the result on the line itself, measured from the
                    ' centroid of the search geometry; only pPoint is used, and the percent,
                    ' distance and side outputs are discarded.
                    pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, GetCentroid(pGeom), False, pPoint, dPercentAlong, dDistanceAlong, bIsRightSide)
                    c.Add(MakeCandidate(pPoint, "Nearest point on Reachcode =  " & pFeat.Value(fldIdxReach) & "  Permanent_Identifier = " & pFeat.Value(fldIdxPermID) & sDisplayField, pFeat))
                End If

                pFeat = pFCursor.NextFeature

            Loop

        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
        Finally
            ' The COM cursor is released explicitly here so its data locks are freed now instead
            ' of at some later collection.
            If Not pFCursor Is Nothing Then ComReleaser.ReleaseCOMObject(pFCursor)
            pFCursor = Nothing
            ' Forces a full garbage collection on every call, after the explicit cursor release
            ' above.
            GC.Collect()
        End Try
    End Sub

    'Clone the object - return the interface
    Function Clone(pClone As IClone) As IClone
        Try
            ' On failure this returns Nothing after showing a message; in QueryCandidates that
            ' Nothing then makes Simplify and the endpoint reads fail, and each failure reports
            ' its own error.
            Clone = pClone.Clone

        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        End Try
    End Function

    'Call the simplify() method against it, deal with errors
    Public Sub Simplify(pTopoOp2 As ITopologicalOperator2)
        Try
            ' Clearing IsKnownSimple makes Simplify actually process the geometry instead of
            ' trusting a flag that already marks it simple.
            pTopoOp2.IsKnownSimple = False
            pTopoOp2.Simplify()
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The fill takes the requested color, while its outline is always a width-1 line of value 255,
    ''' which in the packed red-in-low-byte RGB form is pure red.
    ''' </summary>
    Public Function MakeFillSym(lRGB As Long) As ISimpleFillSymbol
        Try
            Dim _fillSymbol As ISimpleFillSymbol = New SimpleFillSymbolClass()
            ' A negative lRGB yields a random fill color through MakeColor.
            _fillSymbol.Color = MakeColor(lRGB)
            _fillSymbol.Outline = MakeLineSym(255, 1)
            Return _fillSymbol
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try
    End Function

    'Create simple simbol, pass RGB value
    Public Function MakeLineSym(lRGB As Long, dWidth As Double) As ISimpleLineSymbol
        Try
            Dim pSLS As ISimpleLineSymbol = New SimpleLineSymbolClass()
            pSLS.Color = MakeColor(lRGB)
            pSLS.Width = dWidth
            Return pSLS
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try
    End Function

    'Create and return the interface given an RGB value
    Public Function MakeColor(lRGB As Long) As IRgbColor
        Try
            ' The function name serves as the local variable that holds the new color.
            MakeColor = New RgbColorClass
            'If the passed value is negative, create a random color
            If lRGB < 0 Then
                ' Rnd returns a value in [0, 1), so after scaling and CInt rounding each component
                ' falls in 0 to 255.
                MakeColor.Red = CInt(Rnd() * 255)
                MakeColor.Green = CInt(Rnd() * 255)
                MakeColor.Blue = CInt(Rnd() * 255)
            Else
                ' Values use the packed form RGB() produces, for example RGB(255, 0, 0) = 255; a
                ' Long above the Int32 range makes CInt throw, and the function then returns
                ' Nothing.
                MakeColor.RGB = CInt(lRGB)
            End If
            Return MakeColor
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try
    End Function

    'Create and return a symbol for display
    Public Function MakeMarkerSym(pType As Integer) As ISimpleMarkerSymbol
        Try
            ' Circle at size 7.8 is the starting state; a pType outside 0 to 6 keeps it and never
            ' has Color assigned.
            MakeMarkerSym = New SimpleMarkerSymbolClass
            MakeMarkerSym.Style = esriSimpleMarkerStyle.esriSMSCircle 'Default
            MakeMarkerSym.Size = 7.8 'Default

            Select Case pType
                Case 0 'Location found yellow
                    MakeMarkerSym.Color = MakeColor(RGB(255, 255, 0))
                Case 1 'Location found green
                    MakeMarkerSym.Color = MakeColor(RGB(0, 255, 0))
                Case 2 'Location found red
                    MakeMarkerSym.Color = MakeColor(RGB(255, 0, 0))
                Case 3 'Incident
                    MakeMarkerSym.Color = MakeColor(RGB(255, 255, 0))
                    MakeMarkerSym.Size = 10

                Case 4 'accidental release yellow
                    MakeMarkerSym.Color = MakeColor(RGB(255, 255, 0))
                    MakeMarkerSym.Size = 10

                Case 5 'offset reach line 
                    MakeMarkerSym.Style = esriSimpleMarkerStyle.esriSMSCross
                    MakeMarkerSym.Size = 16
                    MakeMarkerSym.Angle = 45
                    MakeMarkerSym.Color = MakeColor(RGB(255, 0, 0))

                Case 6 'Reach that failed to move
                    MakeMarkerSym.Style = esriSimpleMarkerStyle.esriSMSSquare
                    MakeMarkerSym.Color = MakeColor(RGB(255, 69, 0))
                    MakeMarkerSym.Size = 7
            End Select

            ' Types 3, 5 and 6 get no outline; every other value, including unknown ones, gets a
            ' blue outline of size 1.2.
            If pType = 3 Or pType = 5 Or pType = 6 Then
                MakeMarkerSym.Outline = False
            Else
                MakeMarkerSym.Outline = True
                MakeMarkerSym.OutlineColor = MakeColor(RGB(0, 21, 255))
                MakeMarkerSym.OutlineSize = 1.2
            End If

            Return MakeMarkerSym
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try
    End Function

    Public Function GetAV() As IActiveView
        Try
            Dim pApp As IApplication = GetHEMApp
            ' The application's document is cast to IMxDocument, and its focus map is returned
            ' through the IActiveView interface.
            Dim pMxDoc As IMxDocument = pApp.Document

            GetAV = pMxDoc.FocusMap

        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a table named after the event feature class plus "_M" exists in the same
    ''' workspace; any exception also yields False after a message.
    ''' </summary>
    Public Function IsMultiEvent(ByVal pEvtFC As IFeatureClass) As Boolean
        Try
            Dim pDS As IDataset
            Dim FeatWS As IFeatureWorkspace
            Dim pWS2 As IWorkspace2
            Dim pSQL As ISQLSyntax
            Dim sEvtM As String
            Dim sEvtMQual As String
            Dim pTbl_EvtM As ITable

            pDS = pEvtFC
            FeatWS = pDS.Workspace
            pWS2 = pDS.Workspace

            sEvtM = pDS.Name & "_M"
            pSQL = pDS.Workspace

            Dim sName As String = ""
            Dim sOwner As String = ""
            Dim sDB As String = ""
            ' Only the owner part of the parse is used afterwards, so the "_M" table name is
            ' qualified with the same owner as the event class.
            pSQL.ParseTableName(sEvtM, sName, sOwner, sDB)
            sEvtMQual = GetQualifiedName(pDS.Workspace, sEvtM, sOwner)

            ' NameExists is checked for the table dataset type only, so a non-table dataset with
            ' that name does not count.
            If pWS2.NameExists(esriDatasetType.esriDTTable, sEvtMQual) Then
                Return True
            Else
                Return False
            End If

        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return False
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function

    'Union all features of the given reach into a single polyline
    Public Function GetHEMRouteGeometry(pRtID As String, pFC As IFeatureClass) As IPolyline
        Dim pFCursor As IFeatureCursor
        Dim pFeat As IFeature
        Dim pQF As IQueryFilter
        Dim pGeomColl As IGeometryCollection
        Dim pGeomBag As IGeometryBag = New GeometryBagClass

        Try
            Dim pPolyline As IPolyline
            Dim pTopoOp2 As ITopologicalOperator2
            Dim pGeoDS As IGeoDataset = pFC
            ' This empty polyline becomes the union result, so the returned geometry is a fresh
            ' object separate from any feature.
            pTopoOp2 = New PolylineClass
            ' The bag takes the feature class's spatial reference so the union is built in that
            ' coordinate system.
            pGeomBag.SpatialReference = pGeoDS.SpatialReference
            pGeomColl = pGeomBag

            pQF = New QueryFilterClass
            ' Single quotes in the reach id are doubled, so O'X becomes 'O''X' in the where
            ' clause; the field name is the text of the REACHCODE enum member.
            pQF.WhereClause = String.Format("{0} = '{1}'", ehem_FieldName.REACHCODE.ToString(), Replace(pRtID, "'", "''"))

            Using comReleaser As New ComReleaser
                pFCursor = pFC.Search(pQF, False)
                ' The cursor is released when the Using block ends, before the union runs.
                comReleaser.ManageLifetime(pFCursor)
                pFeat = pFCursor.NextFeature
                Do While Not pFeat Is Nothing
                    Dim pShape As IGeometry = pFeat.ShapeCopy
                    pGeomColl.AddGeometry(pShape)
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pShape)
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeat)
                    pFeat = pFCursor.NextFeature
                Loop
            End Using

            ' Every shape matching the reach code is merged into one geometry, so reaches stored
            ' as several features come back as a single polyline.
            pTopoOp2.ConstructUnion(pGeomBag)
            pTopoOp2.IsKnownSimple = False
            ' Simplify runs after the union, with IsKnownSimple cleared first so the merged
            ' geometry is actually processed.
            pTopoOp2.Simplify()
            pPolyline = pTopoOp2
            Return pPolyline

        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            showErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
            ' Clearing the cursor reference here is followed by a forced collection, as in
            ' QueryCandidates.
            pFCursor = Nothing
            GC.Collect()
        End Try
    End Function

End Module
