' Option Compare Text makes every = and <> string test and Select Case in this module
' case-insensitive, but String.Equals stays case-sensitive. The module's functions copy attributes
' from one feature to another during edit operations, look up field indexes, and locate route
' geometry by measure. They also build braced GUIDs, merge the shapes from a cursor, and find a
' measures table and a waterbody layer. UpdateAttributes relies on GetNewGuid and on reach,
' measure and date fields. Most functions catch errors, report them through ShowErrorMessage and
' return Nothing or False.
Option Compare Text
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Location
Imports System.Data
Imports System.Data.OleDb

Partial Public Module mdlShared

    ''' <summary>
    ''' Copies editable, non-geometry, non-OID attributes from pFeature_Orig to a same-named field
    ''' of the same type on pFeature_New, and returns the Permanent_Identifier it settled on. sType
    ''' picks the path: "MERGE", "SPLIT", "UPDATE" or anything else. For polylines, the reach code,
    ''' measure and ReachSMDate fields are set first and then left out of the general copy. On an
    ''' error it shows a message and returns Nothing.
    ''' </summary>
    Function UpdateAttributes(pFeature_New As IFeature, pFeature_Orig As IFeature, sType As String,
                              Optional pRow As IRow = Nothing) As String
        Dim pFeatureClass_New, pFeatureClass_Orig As IFeatureClass
        Dim pField As IField
        Dim pField_New As IField
        Dim pObjCopy_New, pObjCopy_Orig As IClone
        Dim iFld_New As Integer
        Dim sFieldName_Orig As String
        Dim vVal As Object = Nothing
        Dim dFromMeasure As Double
        Dim dToMeasure As Double
        Dim strGUID As String = ""
        Try
            pFeatureClass_New = pFeature_New.Class
            pFeatureClass_Orig = pFeature_Orig.Class

            If pFeature_Orig.Shape.GeometryType.Equals(esriGeometryType.esriGeometryPolyline) Then
                Dim sFromReachCode As String
                Dim sToReachCode As String
                ' A multi-event source has separate from and to reach codes. When pRow is given,
                ' that row's single ReachCode is used for both ends and its ReachSMDate is read.
                ' When pRow is absent in the multi-event case, vVal stays Nothing and later
                ' becomes DBNull.
                If IsMultiEvent(pFeatureClass_Orig) Then
                    If pRow Is Nothing Then
                        sFromReachCode =
                        CStr(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("FReachCode")))
                        sToReachCode =
                        CStr(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("TReachCode")))
                        dFromMeasure = CDbl(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("FMeasure")))
                        dToMeasure = CDbl(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("TMeasure")))
                    Else
                        sFromReachCode =
                        CStr(pRow.Value(pRow.Fields.FindField("ReachCode")))
                        sToReachCode =
                                                    CStr(pRow.Value(pRow.Fields.FindField("ReachCode")))
                        dFromMeasure = CDbl(pRow.Value(pRow.Fields.FindField("FMeasure")))
                        dToMeasure = CDbl(pRow.Value(pRow.Fields.FindField("TMeasure")))
                        vVal = pRow.Value(pRow.Fields.FindField("ReachSMDate"))
                    End If
                Else
                    sFromReachCode =
                    CStr(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("ReachCode")))
                    sToReachCode =
                                                    CStr(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("ReachCode")))
                    dToMeasure = CDbl(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("TMeasure")))
                    dFromMeasure = CDbl(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("FMeasure")))
                    vVal =
                    pFeature_Orig.Value(pFeature_Orig.Fields.FindField("ReachSMDate"))
                End If
                ' A missing date, a DBNull or Date.MinValue all end up as DBNull. OrElse keeps
                ' Convert.ToDateTime from being called on a null, which would throw.
                If vVal Is Nothing OrElse IsDBNull(vVal) OrElse Date.Equals(Convert.ToDateTime(vVal), Date.MinValue) Then _
                    vVal = DBNull.Value
                ' A merge writes only ReachSMDate, and only when the new feature has that field.
                ' It also seeds strGUID from the original's Permanent_Identifier. Reach codes and
                ' measures on the new feature are left alone.
                If sType = "MERGE" Then
                    If pFeature_New.Fields.FindField("ReachSMDate") > -1 Then
                        If vVal IsNot DBNull.Value AndAlso
     Not (Date.Equals(Convert.ToDateTime(vVal), Date.MinValue)) Then
                            pFeature_New.Value(pFeature_New.Fields.FindField("ReachSMDate")) = vVal
                        Else
                            ' When there is no usable date, a nullable field gets null. A
                            ' non-nullable field gets Date.MinValue as a placeholder.
                            If pFeature_New.Fields.Field(pFeature_New.Fields.FindField("ReachSMDate")).IsNullable Then
                                pFeature_New.Value(pFeature_New.Fields.FindField("ReachSMDate")) = DBNull.Value
                            Else
                                pFeature_New.Value(pFeature_New.Fields.FindField("ReachSMDate")) = Date.MinValue
                            End If
                        End If
                        strGUID = CStr(pFeature_Orig.Value(pFeature_Orig.Fields.FindField("Permanent_Identifier")))
                    End If

                ElseIf Not String.Equals(sType, "SPLIT") Then
                    ' A multi-event target gets both reach codes and both measures but no
                    ' ReachSMDate. A single-event target gets the from reach code as its
                    ' ReachCode, plus the date rule below.
                    If IsMultiEvent(pFeatureClass_New) Then
                        pFeature_New.Value(pFeature_New.Fields.FindField("FReachCode")) = sFromReachCode
                        pFeature_New.Value(pFeature_New.Fields.FindField("TReachCode")) = sToReachCode
                        pFeature_New.Value(pFeature_New.Fields.FindField("FMeasure")) = dFromMeasure
                        pFeature_New.Value(pFeature_New.Fields.FindField("TMeasure")) = dToMeasure
                    Else
                        pFeature_New.Value(pFeature_New.Fields.FindField("ReachCode")) = sFromReachCode
                        pFeature_New.Value(pFeature_New.Fields.FindField("FMeasure")) = dFromMeasure
                        pFeature_New.Value(pFeature_New.Fields.FindField("TMeasure")) = dToMeasure
                        If vVal IsNot DBNull.Value AndAlso Not Date.Equals(Convert.ToDateTime(vVal), Date.MinValue) Then
                            pFeature_New.Value(pFeature_New.Fields.FindField("ReachSMDate")) = vVal
                        Else
                            If pFeature_New.Fields.Field(pFeature_New.Fields.FindField("ReachSMDate")).IsNullable Then
                                pFeature_New.Value(pFeature_New.Fields.FindField("ReachSMDate")) = DBNull.Value
                            Else
                                pFeature_New.Value(pFeature_New.Fields.FindField("ReachSMDate")) = Date.MinValue
                            End If
                        End If
                    End If
                End If

                ' Fields are matched by name. pField_New may still hold the previous field when no
                ' match is found, but AndAlso below reads its type only when iFld_New is above -1.
                For iFld As Integer = 0 To pFeature_Orig.Fields.FieldCount - 1
                    pField = pFeature_Orig.Fields.Field(iFld)
                    sFieldName_Orig = UCase(pField.Name)
                    iFld_New = pFeature_New.Fields.FindField(sFieldName_Orig)
                    If iFld_New > -1 Then pField_New = pFeature_New.Fields.Field(iFld_New)

                    'copy attributes from original to features
                    If pField.Type <> esriFieldType.esriFieldTypeGeometry AndAlso
   pField.Type <> esriFieldType.esriFieldTypeOID AndAlso
   pField.Editable Then

                        ' Reach, measure, date and shape-length fields are skipped because they
                        ' were handled above or are kept by the geodatabase. A type mismatch also
                        ' skips the copy.
                        If iFld_New > -1 AndAlso
      sFieldName_Orig <> "REACHCODE" AndAlso
      sFieldName_Orig <> "TREACHCODE" AndAlso
      sFieldName_Orig <> "FREACHCODE" AndAlso
      sFieldName_Orig <> "FMEASURE" AndAlso
      sFieldName_Orig <> "TMEASURE" AndAlso
      sFieldName_Orig <> "REACHSMDATE" AndAlso
      sFieldName_Orig <> UCase(pFeatureClass_Orig.LengthField.Name) AndAlso
      pField.Type.Equals(pField_New.Type) Then
                            Select Case sFieldName_Orig
                                ' A merge keeps the original GUID and SPLIT takes the value read
                                ' from the new feature. Every other type draws a fresh GUID. The
                                ' result is written and, during a metadata session, passed to
                                ' CalcFeatureToMeta.
                                Case "PERMANENT_IDENTIFIER"
                                    'if a merge, just copy guid from original to preserve
                                    'it for the other feature id and feat comp tables
                                    If sType = "MERGE" Then
                                        strGUID =
                                    CStr(pFeature_Orig.Value(iFld))
                                    ElseIf sType = "SPLIT" Then
                                        strGUID =
                                    CStr(pFeature_New.Value(iFld))
                                    Else
                                        strGUID = UCase(GetNewGuid)
                                    End If
                                    pFeature_New.Value(iFld_New) = strGUID
                                    If metadataSessionOn AndAlso Not String.IsNullOrEmpty(strGUID) _
                                    Then _
CalcFeatureToMeta(strGUID)
                                ' EVENTDATE is stamped with the current local time instead of
                                ' being copied.
                                Case "EVENTDATE"
                                    pFeature_New.Value(iFld_New) = Now
                                ' CalcIDValues receives whatever strGUID holds when COMID is
                                ' reached. If COMID comes before PERMANENT_IDENTIFIER in field
                                ' order and the type is not MERGE, it still holds the empty
                                ' string. Only a merge copies a non-zero original COMID.
                                Case "COMID"
                                    If sType = "MERGE" Then
                                        Dim lProdComid As Long = CLng(pFeature_Orig.Value(iFld))
                                        If Not lProdComid = 0 Then pFeature_New.Value(iFld_New) = lProdComid
                                    End If
                                    CalcIDValues(strGUID)
                                Case Else
                                    pFeature_New.Value(iFld_New) = pFeature_Orig.Value(iFld)
                            End Select
                        End If
                    End If
                Next
            Else
                ' Non-polyline features have no reach handling. Every editable field with a
                ' matching name and type is considered, reach fields included.
                For iFld As Integer = 0 To pFeature_Orig.Fields.FieldCount - 1
                    pField = pFeature_Orig.Fields.Field(iFld)
                    sFieldName_Orig = UCase(pField.Name)
                    iFld_New = pFeature_New.Fields.FindField(sFieldName_Orig)
                    If iFld_New > -1 Then pField_New = pFeature_New.Fields.Field(iFld_New)

                    'copy attributes from original to features
                    If pField.Type <> esriFieldType.esriFieldTypeGeometry AndAlso
   pField.Type <> esriFieldType.esriFieldTypeOID AndAlso
   pField.Editable Then

                        If iFld_New > -1 AndAlso pField_New.Type.Equals(pField.Type) Then
                            Select Case sFieldName_Orig
                                Case "PERMANENT_IDENTIFIER"
                                    ' UPDATE and MERGE keep the original GUID unless it is blank
                                    ' or whitespace, in which case a new one is made. Other types
                                    ' always get a new GUID.
                                    If sType = "UPDATE" Or sType = "MERGE" Then
                                        strGUID = CStr(pFeature_Orig.Value(iFld))
                                        If String.IsNullOrEmpty(strGUID.Trim) Then
                                            strGUID = UCase(GetNewGuid)
                                        End If
                                    Else
                                        strGUID = UCase(GetNewGuid)
                                    End If

                                    pFeature_New.Value(iFld_New) = strGUID
                                    If metadataSessionOn AndAlso Not String.IsNullOrEmpty(strGUID) _
                                    Then _
CalcFeatureToMeta(strGUID)
                                Case "EVENTDATE"
                                    pFeature_New.Value(iFld_New) = Now
                                Case "COMID"
                                    ' Unlike the polyline path, a non-zero COMID is copied for
                                    ' every sType. A zero leaves the new feature's value
                                    ' untouched.
                                    Dim lProdComid As Long = CLng(pFeature_Orig.Value(iFld))
                                    If Not lProdComid = 0 Then pFeature_New.Value(iFld_New) = lProdComid
                                    CalcIDValues(strGUID)
                                Case Else
                                    ' Strings are always copied. Other types are copied freely
                                    ' onto point features. On other shapes the class's length and
                                    ' area fields are skipped so they are not overwritten with the
                                    ' original's values.
                                    If pField.Type = esriFieldType.esriFieldTypeString Then
                                        pFeature_New.Value(iFld_New) = pFeature_Orig.Value(iFld)
                                    Else
                                        If pFeature_New.Shape.GeometryType = esriGeometryType.esriGeometryPoint Then
                                            pFeature_New.Value(iFld_New) = pFeature_Orig.Value(iFld)
                                        Else
                                            If sFieldName_Orig <> UCase(pFeatureClass_Orig.LengthField.Name) _
                                            And
                                        sFieldName_Orig <> UCase(pFeatureClass_Orig.AreaField.Name) Then
                                                pFeature_New.Value(iFld_New) = pFeature_Orig.Value(iFld)
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
            End If
            Return strGUID
        Catch COMExc As COMException
            ShowErrorMessage(True, COMExc, "COM Error.", Nothing)
        Catch exc As Exception
            ShowErrorMessage(True, exc, "HEM Error", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' True only when the class's workspace is the same object as EditWorkspace. A failed cast to
    ''' IDataset lands in the Catch and gives False.
    ''' </summary>
    Function IsInEditworkspace(pFC As IFeatureClass) As Boolean
        Try
            Dim pDS As IDataset
            pDS = pFC
            Return pDS.Workspace Is EditWorkspace
        Catch COMExc As COMException
            ShowErrorMessage(True, COMExc, "COM Error.", Nothing)
            Return False
        Catch exc As Exception
            ShowErrorMessage(True, exc, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Strict lookup that never returns -1. An empty name raises NullReferenceException and an
    ''' unknown name raises ApplicationException.
    ''' </summary>
    Function GetFieldIndex(pTable As ITable, sFieldName As String) As Integer
        If String.IsNullOrEmpty(sFieldName) Then Throw New NullReferenceException("Field Name(sFieldName)")

        Dim iIndex As Integer = pTable.FindField(sFieldName)
        If iIndex = -1 Then Throw (New ApplicationException(String.Format("Field {0} not found.", sFieldName)))
        Return iIndex
    End Function

    ''' <summary>
    ''' The cached dictionary is tried first, and a stored -1 falls through to FindField. A name
    ''' missing from the dictionary throws inside the Try, which is swallowed, so the result is -1
    ''' without FindField being tried.
    ''' </summary>
    Function GetFieldIndex(pFeatureClass As IFeatureClass, sFieldName As String,
                           Optional pDictionary_Fields As Dictionary(Of String, Integer) = Nothing) As Integer
        Dim iIndex As Integer = -1
        Try

            If pDictionary_Fields IsNot Nothing Then iIndex = pDictionary_Fields(sFieldName)
            If iIndex = -1 Then iIndex = pFeatureClass.Fields.FindField(sFieldName)
        Catch
        End Try

        Return iIndex
    End Function

    ''' <summary>
    ''' Same lookup as the feature-class overload but without a Try. A name missing from a supplied
    ''' dictionary throws to the caller.
    ''' </summary>
    Function GetFieldIndex(pRow As IRow, sFieldName As String,
                           Optional pDictionary_Fields As Dictionary(Of String, Integer) = Nothing _
                           ) As Integer
        Dim iIndex As Integer = -1
        If pDictionary_Fields IsNot Nothing Then iIndex = pDictionary_Fields(sFieldName)
        If iIndex = -1 Then iIndex = pRow.Fields.FindField(sFieldName)
        Return iIndex
    End Function


    ''' <summary>
    ''' Builds a measure route locator over pFeatureClass_Route, keyed on sFieldName_SourceRoute
    ''' with unique route IDs. It returns a point at dMeasure_From, or the line between
    ''' dMeasure_From and dMeasure_To. The default of -9999 means no to-measure. It returns Nothing
    ''' when nothing is found or on any error, which is swallowed without a message.
    ''' </summary>
    Function GetRouteGeom(pFeatureClass_Route As IFeatureClass, sRouteName As String, sFieldName_SourceRoute As String, dMeasure_From As Double, Optional dMeasure_To As Double = -9999) As IGeometry
        Try
            Dim pDataset As IDataset = pFeatureClass_Route
            Dim pName As IName = pDataset.FullName
            Dim pNameRouteLocator As IRouteLocatorName = New RouteMeasureLocatorName
            With pNameRouteLocator
                .RouteFeatureClassName = pName
                .RouteIDFieldName = LCase(sFieldName_SourceRoute)
                .RouteIDIsUnique = True
                .RouteMeasureUnit = esriUnits.esriFeet
                .RouteWhereClause = ""
            End With

            ' The locator is created by opening its name object, so the same variable is reused to
            ' hold the locator name.
            pName = pNameRouteLocator
            Dim pRouteLocator As IRouteLocator2 = pName.Open()

            Dim pLocationRoute As IRouteLocation
            Dim pLocRoutePnt As IRouteMeasurePointLocation
            Dim pLocRouteLine As IRouteMeasureLineLocation
            Dim pOutGeom As IGeometry
            Dim nError As esriLocatingError

            ' Comparing against Double.Epsilon amounts to exact equality with -9999. For example,
            ' (fc, "R1", "ReachCode", 25) locates a point at measure 25. Passing 10 and 40 locates
            ' the stretch from 10 to 40.
            If Math.Abs(dMeasure_To - (-9999)) < Double.Epsilon Then
                pLocationRoute = New RouteMeasurePointLocation
                With pLocationRoute
                    .MeasureUnit = esriUnits.esriUnknownUnits
                    .RouteID = sRouteName
                    .LateralOffset = 0
                End With
                pLocRoutePnt = pLocationRoute

                pLocRoutePnt.Measure = dMeasure_From
                pRouteLocator.Locate(pLocRoutePnt, pOutGeom, nError)
            Else
                pLocationRoute = New RouteMeasureLineLocation
                With pLocationRoute
                    .MeasureUnit = esriUnits.esriUnknownUnits
                    .RouteID = sRouteName
                    .LateralOffset = 0
                End With
                pLocRouteLine = pLocationRoute
                pLocRouteLine.FromMeasure = dMeasure_From
                pLocRouteLine.ToMeasure = dMeasure_To
                pRouteLocator.Locate(pLocRouteLine, pOutGeom, nError)
            End If
            ' nError is not inspected, and success is judged only by a non-empty geometry.
            If pOutGeom IsNot Nothing Then
                If Not pOutGeom.IsEmpty Then
                    ' A point locate can match several places and return a multipoint. Only its
                    ' first point is kept.
                    If pOutGeom.GeometryType = esriGeometryType.esriGeometryMultipoint Then
                        Dim pPtCol As IPointCollection = pOutGeom
                        pOutGeom = pPtCol.Point(0)
                    End If
                    Return pOutGeom
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        Catch
            Return Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns an upper-case GUID in braces, 38 characters in all: 36 for the GUID text plus the
    ''' two braces.
    ''' </summary>
    Function GetNewGuid() As String
        Dim newGuid As Guid
        newGuid = System.Guid.NewGuid
        Return UCase("{" & newGuid.ToString & "}")
    End Function

    ''' <summary>
    ''' Gathers a simplified copy of each cursor feature's shape into a geometry bag that takes the
    ''' first feature's spatial reference, releasing each feature once copied. Shapes must be
    ''' polylines for the cast to succeed. No features gives Nothing and one feature gives its
    ''' simplified copy. Several features are unioned into one polyline. On an error, a message is
    ''' shown and the last copy made, if any, is returned.
    ''' </summary>
    Function GetGeomFromCur(pFeatureCursor As IFeatureCursor) As IGeometry
        Dim pFeature As IFeature
        Dim pPolyUnion As ITopologicalOperator2
        Dim pPolyClip As IPolyline
        Dim pGeomBag As IGeometryBag
        Dim pGeomColl As IGeometryCollection
        Try
            pPolyUnion = New Polyline
            pGeomBag = New GeometryBag
            pGeomColl = pGeomBag
            Dim iCount As Integer = 0
            pFeature = pFeatureCursor.NextFeature
            Do Until pFeature Is Nothing
                If iCount = 0 Then pGeomBag.SpatialReference = pFeature.Shape.SpatialReference

                pPolyClip = pFeature.ShapeCopy
                Simplify(pPolyClip)

                pGeomColl.AddGeometry(pPolyClip)
                iCount += 1
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature)
                pFeature = pFeatureCursor.NextFeature
            Loop

            If iCount > 1 Then
                pPolyUnion.ConstructUnion(pGeomBag)
                ' Clearing IsKnownSimple makes the following Simplify really run on the union
                ' result.
                pPolyUnion.IsKnownSimple = False
                pPolyUnion.Simplify()
                pPolyClip = pPolyUnion
            End If

        Catch COMExc As COMException
            ShowErrorMessage(True, COMExc, "COM Error.", Nothing)
        Catch exc As Exception
            ShowErrorMessage(True, exc, "HEM Error", Nothing)
        End Try

        Return pPolyClip
    End Function

    ''' <summary>
    ''' True only when the geometry has exactly one part. Zero or several parts give False. A
    ''' geometry that is not a collection fails the cast and also gives False after a message.
    ''' </summary>
    Function TestMultiGeom(pGeom As IGeometry) As Boolean
        Try
            Dim pGeomColl As IGeometryCollection
            pGeomColl = pGeom
            If pGeomColl.GeometryCount = 1 Then
                Return True
            Else
                Return False
            End If
        Catch COMExc As COMException
            ShowErrorMessage(True, COMExc, "COM Error.", Nothing)
            Return False
        Catch exc As Exception
            ShowErrorMessage(True, exc, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Finds the table named after the class's browse name plus "_M" in the same workspace.
    ''' ParseTableName's owner output is passed as the owner to GetTableByName2, along with
    ''' blnUseCache. Errors show a message and return Nothing.
    ''' </summary>
    Function GetMTabForEvtFC(pFC As IFeatureClass, Optional blnUseCache As Boolean = True) As ITable
        Try
            Dim pDS As IDataset
            Dim pSQLSyntax As ISQLSyntax
            Dim sTabName, tName, oName, sOwner As String

            pDS = CType(pFC, IDataset)
            pSQLSyntax = CType(pDS.Workspace, ISQLSyntax)
            sTabName = pDS.Name
            tName = ""
            oName = ""
            sOwner = ""
            pSQLSyntax.ParseTableName(sTabName, tName, oName, sOwner)
            Return GetTableByName2(pDS.BrowseName & "_M", pDS.Workspace, oName, blnUseCache)

        Catch COMExc As COMException
            ShowErrorMessage(True, COMExc, "COM Error.", Nothing)
        Catch exc As Exception
            ShowErrorMessage(True, exc, "HEM Error", Nothing)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the first valid feature layer in the focus map whose dataset browse name ends in
    ''' "WATERBODY", compared case-insensitively. For example, "Main_Waterbody" matches. pHEMApp
    ''' starts as Nothing, so GetHEMApp is called on every call.
    ''' </summary>
    Function GetWBLayer() As IFeatureLayer
        Dim pHEMApp As IApplication = Nothing
        Try
            If pHEMApp Is Nothing Then
                pHEMApp = GetHEMApp
            End If
            Dim pMxDoc As IMxDocument = pHEMApp.Document
            Dim pMap As IMap = pMxDoc.FocusMap
            If Not pMap Is Nothing Then
                Dim pLayer As ILayer
                Dim pFlayer As IFeatureLayer
                ' A Nothing UID with recursive set to True lists layers of every kind, including
                ' those inside group layers.
                Dim pEnumLayer As IEnumLayer = pMap.Layers(Nothing, True)
                pEnumLayer.Reset()
                pLayer = pEnumLayer.Next
                Do Until pLayer Is Nothing
                    If pLayer.Valid Then
                        If TypeOf pLayer Is IFeatureLayer Then
                            Dim pDS As IDataset = (CType(pLayer, IFeatureLayer)).FeatureClass
                            If UCase(Right(pDS.BrowseName, 9)) = UCase("WATERBODY") Then
                                pFlayer = pLayer
                                Return pFlayer
                            End If
                        End If

                    End If
                    pLayer = pEnumLayer.Next
                Loop
            End If
            Return Nothing
        Catch COMExc As COMException
            ShowErrorMessage(True, COMExc, "COM Error.", Nothing)
            Return Nothing
        Catch exc As Exception
            ShowErrorMessage(True, exc, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try
    End Function

End Module
