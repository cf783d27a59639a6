' Provides helpers shared by the editing tools. They copy link field values between features with
' type coercion, fill the standard attributes on new rows, set M and Z awareness on a geometry,
' pan or zoom the focus map to a geometry, check that selected flowlines match the resolution of a
' target event class, and list OIDs by query. Field positions come from GetFieldIndex, which
' prefers an ApplicationTable's mapping and otherwise falls back to a lookup by name. Most methods
' report errors through showErrorMessage and carry on; MakeAware, GetOIDListByQuery and the COM
' branch of CalcAttributes pass errors to the caller instead. Option Compare Text makes every =
' and <> string comparison in this file case-insensitive.
Option Compare Text
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

Partial Public Module mdlShared

#Region " Methods"

  ''' <summary>
  ''' Copies one value from a named field of pFeature into a named field of pFeature_New, converted
  ''' to suit the target field type. Integer and small integer targets get Convert.ToInt32 of the
  ''' source, and string targets get ToString. A null source becomes DBNull if the target allows
  ''' nulls, otherwise 0 or an empty string. Targets of any other type are left unchanged. The
  ''' feature is not stored here.
  ''' </summary>
  <Obsolete("planned deprecation of this method in favor of one that uses field indices - 9/18/2015", False)>
  Public Sub CalcLinkField(pFeature_New As IFeature, pFeature As IFeature, sFieldName_From As String, sFieldName_To As String)
    Try
      Dim pField_To As IField
      ' FindField gives -1 for a missing name, and any exception raised after that is shown
      ' through showErrorMessage rather than rethrown.
      Dim i_from As Integer = pFeature.Fields.FindField(sFieldName_From)
      Dim i_to As Integer = pFeature_New.Fields.FindField(sFieldName_To)
      pField_To = pFeature_New.Fields.Field(i_to)

      If pField_To.Type.Equals(esriFieldType.esriFieldTypeInteger) OrElse pField_To.Type.Equals(esriFieldType.esriFieldTypeSmallInteger) Then
        If IsDBNull(pFeature.Value(i_from)) = False Then
          ' Convert.ToInt32 rounds to the nearest even integer and throws on overflow, so a source
          ' value of 3.5 gives 4 and 2.5 gives 2.
          pFeature_New.Value(i_to) = Convert.ToInt32(pFeature.Value(i_from))
        Else
          If pFeature_New.Fields.Field(i_to).IsNullable = True Then
            pFeature_New.Value(i_to) = DBNull.Value
          Else
            pFeature_New.Value(i_to) = 0
          End If
        End If
      ElseIf pFeature_New.Fields.Field(i_to).Type = esriFieldType.esriFieldTypeString Then
        If IsDBNull(pFeature.Value(i_from)) = False Then
          pFeature_New.Value(i_to) = pFeature.Value(i_from).ToString
        Else
          If pFeature_New.Fields.Field(i_to).IsNullable = True Then
            pFeature_New.Value(i_to) = DBNull.Value
          Else
            pFeature_New.Value(i_to) = String.Empty
          End If
        End If
      End If
    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.")
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error")
    Finally
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same coercion as the name-based overload, but uses indices and field definitions
  ''' already resolved in the ApplicationField objects, so nothing is looked up on each call.
  ''' pAppField_To.Field must describe pFeature_To's class, because it alone decides which branch
  ''' runs.
  ''' </summary>
  Public Sub CalcLinkField(pFeature_From As IFeature, pFeature_To As IFeature, pAppField_From As ApplicationField, pAppField_To As ApplicationField)
    Try

      If pAppField_To.Field.Type.Equals(esriFieldType.esriFieldTypeInteger) OrElse pAppField_To.Field.Type.Equals(esriFieldType.esriFieldTypeSmallInteger) Then
        If IsDBNull(pFeature_From.Value(pAppField_From.Index)) = False Then
          pFeature_To.Value(pAppField_To.Index) = Convert.ToInt32(pFeature_From.Value(pAppField_From.Index))
        Else
          If pAppField_To.Field.IsNullable = True Then
            pFeature_To.Value(pAppField_To.Index) = DBNull.Value
          Else
            pFeature_To.Value(pAppField_To.Index) = 0
          End If
        End If
      ElseIf pAppField_To.Field.Type.Equals(esriFieldType.esriFieldTypeString) Then
        If IsDBNull(pFeature_From.Value(pAppField_From.Index)) = False Then
          pFeature_To.Value(pAppField_To.Index) = pFeature_From.Value(pAppField_From.Index).ToString
        Else
          If pAppField_To.Field.IsNullable = True Then
            pFeature_To.Value(pAppField_To.Index) = DBNull.Value
          Else
            pFeature_To.Value(pAppField_To.Index) = ""
          End If
        End If
      End If
    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.")
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error")
    End Try
  End Sub
  ''' <summary>
  ''' Calculates and populates the common attributes required for new/altered rows to adhere to standard NHD feature attribution.
  ''' </summary>
  ''' <param name="pRow">The row to which to apply attribute updates.</param>
  ''' <param name="sReachcode">Optional: the ReachCode of the feature for which to get the data.  This value will be used in the attribute updates for any fields as designated by the feature class's ApplicationTable's default values as marked up in the ApplicationFields.xml FGDC.  This value will be ignored if <paramref name="pAppTable">the ApplicationTable parameter</paramref> is NULL or METADATA_BASED.  [Default = empty string]</param>
  ''' <param name="sID">Optional: the string to which to assign the PermanentIdentifier field for new features.  [Default = empty string]</param>
  ''' <param name="pAppTable">Optional: the ApplicationTable instance to hold the schema for the target RowType of the input row.  [Default = empty]</param>
  ''' <returns>The PermanentIdentifier of the newly attributed row.</returns>
  ''' <remarks>Return value may represent newly created ID or be input ID.</remarks>
  Public Function CalcAttributes(pRow As IRow,
                           Optional sReachcode As String = "",
                           Optional sID As String = "",
                           Optional pAppTable As ApplicationTable = Nothing) As String

    ' Stays Nothing when a non-COM exception is caught and logged, so the caller gets Nothing
    ' back. COM errors are logged and then rethrown.
    Dim functionReturnValue As String = Nothing
    Dim sComid As String = String.Empty
    Dim oReachSMDate = Nothing
    Try
      If pRow Is Nothing Then Throw New ArgumentNullException("null row encountered")

      'Declare temp vars
      Dim pTable As ITable = pRow.Table
      Dim idx_comid As Integer
      Dim idx_EventDate As Integer
      Dim idx_ReachSMDate As Integer
      Dim idx_ReachResolution As Integer
      Dim idx_SrcID As Integer
      Dim idx_FCRef As Integer

      'Get the REACHSMDATE value from the feature class
      If Not String.IsNullOrEmpty(sReachcode) Then
        ' The date is looked up in RouteWorkspace only for a non-empty reach code, which is
        ' trimmed first. A Nothing result is turned into DBNull so the later test checks a single
        ' empty marker.
        oReachSMDate = GetReachSMDate(RouteWorkspace, sReachcode.Trim)
      End If
      If oReachSMDate Is Nothing Then
        oReachSMDate = DBNull.Value
      End If

      'Get indices
      idx_comid = GetFieldIndex(pTable, pAppTable, ehem_FieldName.PERMANENT_IDENTIFIER)
      idx_EventDate = GetFieldIndex(pTable, pAppTable, ehem_FieldName.EVENTDATE)
      idx_ReachSMDate = GetFieldIndex(pTable, pAppTable, ehem_FieldName.REACHSMDATE)
      idx_ReachResolution = GetFieldIndex(pTable, pAppTable, ehem_FieldName.REACHRESOLUTION)
      idx_SrcID = GetFieldIndex(pTable, pAppTable, ehem_FieldName.SOURCE_FEATUREID)
      idx_FCRef = GetFieldIndex(pTable, pAppTable, ehem_FieldName.FEATURECLASSREF)

      If idx_comid > -1 Then
        ' An empty sID gets a fresh identifier from GetNewGuid. Otherwise the caller's ID is
        ' written back unchanged. Either way, that value is what the function returns.
        If String.IsNullOrEmpty(sID) Then
          sComid = GetNewGuid()
        Else
          sComid = sID
        End If
        pRow.Value(idx_comid) = sComid
      End If
      If idx_comid > -1 Then
        ' CalcIDValues gets the identifier just written, and only when the table has that field.
        CalcIDValues(sComid)
      End If

      'EVENTDATE:  keep it really, really simple.  set it to today.
      If idx_EventDate > -1 Then
        pRow.Value(idx_EventDate) = Now()
      End If

      'REACHSMDATE
      If idx_ReachSMDate > -1 Then
        ' A date equal to DateTime.MinValue counts as no date. A non-nullable field then receives
        ' New DateTime(1, 1, 1), which is that same MinValue.
        If oReachSMDate IsNot DBNull.Value AndAlso Not DateTime.Equals(Convert.ToDateTime(oReachSMDate), DateTime.MinValue) Then
          pRow.Value(idx_ReachSMDate) = oReachSMDate
        Else
          If pRow.Fields.Field(idx_ReachSMDate).IsNullable = True Then
            pRow.Value(idx_ReachSMDate) = DBNull.Value
          Else
            pRow.Value(idx_ReachSMDate) = New DateTime(1, 1, 1)
          End If
        End If
      End If
      'REACHRESOLUTION
      If idx_ReachResolution > -1 Then
        ' REACHRESOLUTION and FEATURECLASSREF are reset to the schema's default value for the
        ' field, replacing whatever the row held.
        pRow.Value(idx_ReachResolution) = pRow.Fields.Field(idx_ReachResolution).DefaultValue
      End If

      'SRC_FEATUREID.  Set it to the current source feature ID, or clear it.
      If idx_SrcID > -1 AndAlso CalcSrcFeatID = True Then
        If String.IsNullOrEmpty(SrcFeatID) Then pRow.Value(idx_SrcID) = DBNull.Value Else pRow.Value(idx_SrcID) = SrcFeatID
      End If

      'FEATURECLASSREF.  Clear it.
      If idx_FCRef > -1 Then
        pRow.Value(idx_FCRef) = pRow.Fields.Field(idx_FCRef).DefaultValue
      End If

      ' sComid is still String.Empty when the table has no permanent identifier field, so an empty
      ' string is returned in that case.
      functionReturnValue = sComid
    Catch ex As COMException
      If pRow IsNot Nothing Then
        logError(ex, $"Error at mdlShared.vb::CalcAttributes with row OID: {pRow.OID.ToString}")
      Else
        logError(ex, "Error at mdlShared.vb::CalcAttributes.")
      End If
      Throw
    Catch ex As Exception
      If pRow IsNot Nothing Then
        logError(ex, $"Error at mdlShared.vb::CalcAttributes with row OID: {pRow.OID.ToString}")
      Else
        logError(ex, "Error at mdlShared.vb::CalcAttributes.")
      End If
    End Try

    Return functionReturnValue
  End Function


  ''' <summary>
  ''' Sets both the M and Z awareness flags to the values given, so calling with the defaults turns
  ''' both off. A null geometry raises NullReferenceException and an empty one raises
  ''' ApplicationException. All exceptions, including failed casts to IMAware or IZAware, reach the
  ''' caller.
  ''' </summary>
  Public Sub MakeAware(pGeom As IGeometry, Optional bMAware As Boolean = False, Optional bZAware As Boolean = False)
    Try

      If pGeom Is Nothing Then Throw New NullReferenceException("The input geometry is null.")
      If pGeom.IsEmpty Then Throw New ApplicationException("The input geometry is empty.")

      Dim pMAw As IMAware = pGeom
      pMAw.MAware = bMAware

      Dim pZAw As IZAware = pGeom
      pZAw.ZAware = bZAware

    Catch ex As COMException
      Throw
    Catch ex As Exception
      Throw
    Finally
    End Try
  End Sub

  ''' <summary>
  ''' Recenters the active view on the centre of the geometry's envelope, keeping the current view
  ''' size and scale. The geometry is cloned first, so projecting it into the focus map's spatial
  ''' reference leaves the caller's geometry unchanged.
  ''' </summary>
  Public Sub PanToGeom(pGeom As IGeometry)
    Try
      Dim pMxDoc As IMxDocument = GetHEMApp.Document

      Dim pPrjGeom As IGeometry = Clone(pGeom)
      pPrjGeom.Project(pMxDoc.FocusMap.SpatialReference)
      pPrjGeom.SpatialReference = pMxDoc.FocusMap.SpatialReference
      Dim pEnv As IEnvelope = pPrjGeom.Envelope
      If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
        pEnv.Expand(1.2, 1.2, True)
      ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
        If pMxDoc.FocusMap.MapUnits = esriUnits.esriDecimalDegrees Then
          pEnv.Expand(0.00125, 0.00125, False)
        Else
          pEnv.Expand(1, 1, False)
        End If
      End If
      'pan to app level thing
      Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.PointClass
      ' The centre is the maximum minus half the width. For example, XMin 10 and XMax 20 give X =
      ' 20 - 5 = 15.
      pPoint.X = pEnv.XMax - ((pEnv.XMax - pEnv.XMin) / 2)
      pPoint.Y = pEnv.YMax - ((pEnv.YMax - pEnv.YMin) / 2)

      ' The view's current extent keeps its size, and CenterAt only moves it. Assigning it back,
      ' calling Refresh and then DoEvents lets the redraw be processed before the method returns.
      pEnv = pMxDoc.ActiveView.Extent
      pEnv.CenterAt(pPoint)

      pMxDoc.ActiveView.Extent = pEnv
      pMxDoc.ActiveView.Refresh()
      System.Windows.Forms.Application.DoEvents()
    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.")
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error")
    Finally
    End Try
  End Sub


  ''' <summary>
  ''' Returns True only when the trimmed ReachResolution of the event class equals the trimmed
  ''' Resolution of the first selected flowline. A missing value or a mismatch shows a message box
  ''' and returns False. Any exception also returns False, with no message.
  ''' </summary>
  Public Function VerifyResolution(pEvtFC As IFeatureClass, pFlowlineFSel As IFeatureSelection) As Boolean
    Try
      Dim sTargetRes As String = ""
      Dim sSourceRes As String = ""
      Dim pSelFlowFc As IFeatureClass

      'get the resolution of the current event layer.
      Try
        ' The inner Try turns a missing field or a failed conversion into an empty string, so the
        ' code falls back to the value stored on the class's first feature.
        sTargetRes = pEvtFC.Fields.Field(pEvtFC.Fields.FindField("ReachResolution")).DefaultValue
      Catch ex As Exception
        sTargetRes = ""
      End Try

      Dim pRow As IRow
      Dim pFeature As IFeature
      Dim pCursor As IFeatureCursor = Nothing
      If sTargetRes = "" Then
        If pEvtFC.FeatureCount(Nothing) > 0 Then
          pCursor = pEvtFC.Search(Nothing, False)
          pFeature = pCursor.NextFeature
          ' The cursor is released as soon as the first feature is read; only that feature's
          ' stored value is used.
          ComReleaser.ReleaseCOMObject(pCursor)
          sTargetRes = pFeature.Value(pFeature.Fields.FindField("ReachResolution"))
        End If
      End If

      If Trim(sTargetRes) = "" Then
        MsgBox("Could not find resolution of target event featureclass. Import flowlines stopped.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "HEM: Import Flowlines")
        VerifyResolution = False
        Exit Function
      End If

      ' Search fills pCursor through its ByRef argument, and only the first selected feature is
      ' read.
      pFlowlineFSel.SelectionSet.Search(Nothing, False, pCursor)
      pFeature = pCursor.NextFeature
      ComReleaser.ReleaseCOMObject(pCursor)
      If pFeature.Fields.FindField("Resolution") > -1 Then
        sSourceRes = pFeature.Value(pFeature.Fields.FindField("Resolution"))
      End If

      If Trim(sSourceRes) = "" Then
        MsgBox("Could not find resolution of source flowlines. Import flowlines stopped.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "HEM: Import Flowlines")
        VerifyResolution = False
        Exit Function
      End If

      ' Under Option Compare Text this ignores case, so "High" and "high" count as the same
      ' resolution.
      If Trim(sSourceRes) <> Trim(sTargetRes) Then
        MsgBox("Cannot import flowlines with a different resolution than the target event featureclass.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "HEM: Import Flowlines")
        VerifyResolution = False
        Exit Function
      Else
        pFeature = Nothing
        pCursor = Nothing
        VerifyResolution = True
      End If

    Catch ex As COMException
      VerifyResolution = False
    Catch ex As Exception
      VerifyResolution = False
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Unlike PanToGeom, this sets the view extent to the geometry's envelope, so the scale changes.
  ''' The geometry is cloned before projection, so the caller's geometry is left as it was.
  ''' </summary>
  Public Sub ZoomToGeom(pGeom As IGeometry)
    Try

      'get document
      Dim pMxDoc As IMxDocument = GetHEMApp.Document

      Dim pPrjGeom As IGeometry = Clone(pGeom)
      pPrjGeom.Project(pMxDoc.FocusMap.SpatialReference)
      pPrjGeom.SpatialReference = pMxDoc.FocusMap.SpatialReference
      'get and tweak geometry envelope
      Dim pEnv As IEnvelope = pPrjGeom.Envelope

      If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
        ' Expanding by a ratio scales around the centre, so a line or polygon envelope 100 units
        ' wide becomes 120 wide.
        pEnv.Expand(1.2, 1.2, True)
      ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
        If pMxDoc.FocusMap.MapUnits = esriUnits.esriDecimalDegrees Then
          ' A point's envelope has no size, so fixed margins are added on each side: 0.005 in
          ' decimal-degree maps, four times PanToGeom's 0.00125, and 1 map unit otherwise.
          pEnv.Expand(0.005, 0.005, False)
        Else
          pEnv.Expand(1, 1, False)
        End If
      End If
      pMxDoc.ActiveView.Extent = pEnv
      pMxDoc.ActiveView.Refresh()
      System.Windows.Forms.Application.DoEvents()
    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.")
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error")
    Finally
    End Try
  End Sub


  ''' <summary>
  ''' Return the field index corresponding to the application field for the current table or workspace.
  ''' </summary>
  ''' <remarks>
  ''' Uses app field name and field name lookup.  This is a workaround to the issues described in TOOL 3745 and COR 1230
  ''' </remarks>
  <Obsolete("marking this approach for later cleanup [we need to remove this method entirely to avoid the pTable.Fields.FindField() statement] - 9/18/2015", False)>
  Public Function GetFieldIndex(pTable As ITable,
                                pAppTable As ApplicationTable,
                                pFieldName As ehem_FieldName) As Integer
    ' With an ApplicationTable its FieldIndex mapping decides the index. Without one, the enum
    ' member's name is used as the field name, for example PERMANENT_IDENTIFIER. Any exception
    ' gives -1, the same result as a missing field.
    Try

      If pAppTable IsNot Nothing Then
        Return pAppTable.FieldIndex(pFieldName)
      End If

      Return pTable.Fields.FindField(pFieldName.ToString)

    Catch ex As Exception
      Return -1
    End Try
  End Function

  ''' <summary>
  ''' Returns a list of integer object IDs for a given OID field name and table the subset that satisfy the where clause.
  ''' </summary>
  ''' <param name="pTable">The ITable from which to gather the OID values.</param>
  ''' <param name="sWhereClause">The where clause to apply to limit the results.</param>
  ''' <returns>A list of OID values.</returns>
  Public Function GetOIDListByQuery(pTable As ITable,
                                    sWhereClause As String) As List(Of Integer)
    ' Only the OID field is requested through SubFields. The cursor is non-recycling, so each row
    ' is a separate object and is released right after its OID is read. ComReleaser frees the
    ' cursor at End Using even if an exception occurs. An empty where clause returns every row.
    Dim listOIDs As New List(Of Integer)
    Dim pQF As IQueryFilter
    Dim pRow As IRow
    Dim pDS As IDataset = Nothing
    Try
      pDS = pTable

      pQF = New QueryFilterClass
      pQF.WhereClause = sWhereClause
      pQF.SubFields = pTable.OIDFieldName

      Using pComRel As New ComReleaser
        'with the C# "using" equivalent, dispose is called automatically, which internally ensure that the code is executed - as opposed to the IDisposable.Dispose() method call
        Dim pRowCursor As ICursor = pTable.Search(pQF, False)
        If pRowCursor IsNot Nothing Then
          pComRel.ManageLifetime(pRowCursor)

          pRow = pRowCursor.NextRow

          Do Until pRow Is Nothing
            listOIDs.Add(pRow.OID)
            ComReleaser.ReleaseCOMObject(pRow)
            pRow = pRowCursor.NextRow
          Loop
        End If
      End Using
    Catch ex As Exception
      ' Any failure is wrapped in an ApplicationException that names the dataset and keeps the
      ' original exception as its inner exception.
      Throw New ApplicationException($"Unable to get OID lists from table {pDS.Name}", ex)
    End Try

    Return listOIDs
  End Function

  ''' <summary>
  ''' Walks the focus map's graphics container and deletes the first LineElement named
  ''' NHD_EVENT_ELEMENT, so at most one element is removed per call. pEnv holds the envelope of the
  ''' last line element visited, which is the deleted one when a match exists. The graphics are then
  ''' partially refreshed over that area.
  ''' </summary>
  Private Sub DeleteNHDLineElement(pMxDoc As IMxDocument)
    Try


      Dim pMap As IMap
      Dim pGC As IGraphicsContainer
      Dim pEleProps As IElementProperties
      Dim pLineEl As IElement
      Dim pEnv As IEnvelope = Nothing

      pMap = pMxDoc.FocusMap
      pGC = pMap
      pGC.Reset()

      pLineEl = pGC.Next
      Do While pLineEl Is Nothing = False

        If TypeOf pLineEl Is LineElement Then
          pEleProps = pLineEl
          pEnv = pLineEl.Geometry.Envelope
          If pEleProps.Name = "NHD_EVENT_ELEMENT" Then
            pGC.DeleteElement(pLineEl)
            Exit Do
          End If
        End If

        pLineEl = pGC.Next
      Loop

      pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.")
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error")
    Finally
    End Try
  End Sub

  Private Function GetCentroid(pArea As IArea) As IPoint
    Return pArea.Centroid
  End Function

  ''' <summary>
  ''' Builds a suffix such as "  |  NAME: X" from the display field of the layer found by the
  ''' dataset's browse name. It returns an empty string when no layer is found, the display field is
  ''' blank or is one of the identifier, reach code or measure fields listed, the value is null, or
  ''' any error occurs.
  ''' </summary>
  Private Function GetDisplayFieldValue(pFeat As IFeature, pDS As IDataset) As String
    Try

      Dim pTopFl As IFeatureLayer
      Dim sDispField As String = ""
      Dim sTopVal As String = ""

      pTopFl = getLayerByName2(pDS.BrowseName)

      If pTopFl Is Nothing Then Return ""

      sDispField = pTopFl.DisplayField
      If sDispField.Trim = "" Then Return ""

      ' The display field name is compared with the enum member names. The upper-cased name is
      ' also the label used in the returned text.
      If sDispField.ToUpper = ehem_FieldName.REACHCODE.ToString OrElse sDispField.ToUpper = ehem_FieldName.MEASURE.ToString OrElse
          sDispField.ToUpper = ehem_FieldName.FMEASURE.ToString OrElse sDispField.ToUpper = ehem_FieldName.TMEASURE.ToString OrElse sDispField.ToUpper = ehem_FieldName.PERMANENT_IDENTIFIER.ToString OrElse
          sDispField.ToUpper = ehem_FieldName.COMID.ToString OrElse sDispField.ToUpper = ehem_FieldName.FREACHCODE.ToString OrElse sDispField.ToUpper = ehem_FieldName.TREACHCODE.ToString Then
        Return ""
      End If

      If IsDBNull(pFeat.Value(pFeat.Fields.FindField(sDispField))) = True Then Return ""

      sTopVal = pFeat.Value(pFeat.Fields.FindField(sDispField))

      Return "  |  " & sDispField.ToUpper() & ": " & sTopVal


    Catch ex As Exception
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Packs the description, a clone of the point and the feature into a clsCandidate. Cloning keeps
  ''' later changes to the caller's point out of the candidate, while the feature is stored by
  ''' reference. On error it shows a message and returns Nothing.
  ''' </summary>
  Private Function MakeCandidate(pPoint As IPoint, sDesc As String, pFeat As IFeature) As clsCandidate

    Try


      MakeCandidate = New clsCandidate

      MakeCandidate.Desc = sDesc
      MakeCandidate.Point = Clone(pPoint)
      MakeCandidate.Feature = pFeat

      Return MakeCandidate

    Catch ex As COMException
      showErrorMessage(True, ex, "COM Error.")
      Return Nothing
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error")
      Return Nothing
    Finally
    End Try
  End Function

#End Region

End Module
