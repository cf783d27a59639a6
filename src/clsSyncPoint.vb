' Snaps an input point to the nearest target feature and derives the reach code, measure, reach
' date and identifiers at the snapped spot. Callers set InPoint, SearchTol and TargetArray, or
' FullRoutePolyline with ForceEndMeasures and OrigReach, plus ReachSMDateTab or a maintenance list
' for the date. They then call one Sync method and read the New* and Closest* properties. Each
' Sync method resets the closest-hit state and hit-tests every target, keeping the nearest hit. It
' then measures the gap in meters in an azimuthal equidistant system centred on the input point
' and reads attributes from the winning feature. Failures return False; exceptions are first shown
' through showErrorMessage.
Imports System
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF

Imports VELVATEC.EVVALIN.DORDEZO.DataObjects
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects.ehem_FieldName

Imports System.Collections.Generic
''' <summary>
''' Holds one sync request and its result; every Sync call overwrites the Closest* and New* values,
''' so read them before starting the next call.
''' </summary>
Public Class clsSyncPoint
  Private m_sRch As String
  Private m_dMeas As Double
  Private m_sDate As String
  Private m_sComm As String
  Private m_pRchSMDateTab As ITable
  Private m_dOrigMeas As Double
  Private m_dTol As Double
  Private m_pInPoint As IPoint
  Private m_pTargetArray As IArray

  Private m_pClosestPoint As IPoint
  ''' <summary>
  ''' Starts as a large sentinel so any real hit is smaller; after a successful sync it holds the
  ''' meter distance from GetDistMeters rather than the raw hit-test distance.
  ''' </summary>
  Private m_dClosestDist As Double = 999999999999.0
  Private m_iClosestIndex As Integer = 0
  ''' <summary>
  ''' Part and segment indexes as returned in the hitPartIndex and hitSegmentIndex arguments of
  ''' IHitTest.HitTest.
  ''' </summary>
  Private m_iClosestSeg As Integer = 0
  ''' <summary>
  ''' Left Nothing by the forced-end path in SyncPointToTarget, which hit-tests FullRoutePolyline
  ''' instead of a feature.
  ''' </summary>
  Private m_pClosestRoute As IFeature
  Private m_lClosestComID As Long
  Private m_sClosestPermID As String = ""
  Private m_sGNISID As String
  Private m_bForceM As Boolean = False
  Private m_pFullRt As IPolyline
  Private m_sOrigRch As String


  ''' <summary>
  ''' Read only on the forced-end path, where it is copied straight into NewReach.
  ''' </summary>
  Public Property OrigReach() As String
    Get
      Return m_sOrigRch
    End Get
    Set(ByVal value As String)
      m_sOrigRch = value
    End Set
  End Property
  Public Property FullRoutePolyline() As IPolyline
    Get
      Return m_pFullRt
    End Get
    Set(ByVal value As IPolyline)
      m_pFullRt = value
    End Set
  End Property
  ''' <summary>
  ''' When True, SyncPointToTarget ignores TargetArray and snaps to an endpoint of
  ''' FullRoutePolyline.
  ''' </summary>
  Public Property ForceEndMeasures() As Boolean
    Get
      Return m_bForceM
    End Get
    Set(ByVal value As Boolean)
      m_bForceM = value
    End Set
  End Property
  Public Property OrigMeasure() As Double
    Get
      Return m_dOrigMeas
    End Get
    Set(ByVal value As Double)
      m_dOrigMeas = value
    End Set
  End Property
  Public Property SyncComments() As String
    Get
      Return m_sComm
    End Get
    Set(ByVal value As String)
      m_sComm = value
    End Set
  End Property
  Public Property ReachSMDateTab() As ITable
    Get
      Return m_pRchSMDateTab
    End Get
    Set(ByVal value As ITable)
      m_pRchSMDateTab = value
    End Set
  End Property
  Public Property NewReach() As String
    Get
      Return m_sRch
    End Get
    Set(ByVal value As String)
      m_sRch = value
    End Set
  End Property
  Public Property NewMeasure() As Double
    Get
      Return m_dMeas
    End Get
    Set(ByVal value As Double)
      m_dMeas = value
    End Set
  End Property
  Public Property NewReachSMDate() As String
    Get
      Return m_sDate
    End Get
    Set(ByVal value As String)
      m_sDate = value
    End Set
  End Property
  ''' <summary>
  ''' Passed as the HitTest search radius, so it is in the units of the target geometries.
  ''' </summary>
  Public Property SearchTol() As Double
    Get
      Return m_dTol
    End Get
    Set(ByVal value As Double)
      m_dTol = value
    End Set
  End Property
  ''' <summary>
  ''' Each element is cast to IFeature; SyncPointToTarget expects polyline shapes and the NHDPoint
  ''' methods expect point shapes, so a mismatch raises a cast exception that the caller's Catch
  ''' turns into False.
  ''' </summary>
  Public Property TargetArray() As IArray
    Get
      Return m_pTargetArray
    End Get
    Set(ByVal value As IArray)
      m_pTargetArray = value
    End Set
  End Property
  Public Property InPoint() As IPoint
    Get
      Return m_pInPoint
    End Get
    Set(ByVal value As IPoint)
      m_pInPoint = value
    End Set
  End Property
  Public Property ClosestPoint() As IPoint
    Get
      Return m_pClosestPoint
    End Get
    Set(ByVal value As IPoint)
      m_pClosestPoint = value
    End Set
  End Property
  Public Property ClosestDistance() As Double
    Get
      Return m_dClosestDist
    End Get
    Set(ByVal value As Double)
      m_dClosestDist = value
    End Set
  End Property
  Public Property ClosestIndex() As Integer
    Get
      Return m_iClosestIndex
    End Get
    Set(ByVal value As Integer)
      m_iClosestIndex = value
    End Set
  End Property
  Public Property ClosestSegment() As Integer
    Get
      Return m_iClosestSeg
    End Get
    Set(ByVal value As Integer)
      m_iClosestSeg = value
    End Set
  End Property
  Public Property ClosestRoute() As IFeature
    Get
      Return m_pClosestRoute
    End Get
    Set(ByVal value As IFeature)
      m_pClosestRoute = value
    End Set
  End Property
  Public Property ClosestComID() As Long
    Get
      Return m_lClosestComID
    End Get
    Set(ByVal value As Long)
      m_lClosestComID = value
    End Set
  End Property
  Public Property ClosestPermID() As String
    Get
      Return m_sClosestPermID
    End Get
    Set(ByVal value As String)
      m_sClosestPermID = value
    End Set
  End Property

  Public Property GNISID() As String
    Get
      Return m_sGNISID
    End Get
    Set(ByVal value As String)
      m_sGNISID = value
    End Set
  End Property
  ''' <summary>
  ''' Returns True only when a hit was found and, off the forced path, the route point at the
  ''' rounded measure could be rebuilt; NewReach, NewMeasure, NewReachSMDate, GNISID and the
  ''' Closest* values then describe the snap.
  ''' </summary>
  Public Function SyncPointToTarget(ByVal pAppTable_NHDFlowline As ApplicationTable, ByVal pList_NHDReachcodeMaintenance As List(Of ReachcodeItem)) As Boolean

    Try
      Dim pHT As IHitTest
      Dim iCx As Integer
      Dim pClone As IGeometry
      Dim pTestFt As IFeature
      Dim pNearPt As IPoint
      Dim dDist As Double = 0
      Dim iVx As Integer = 0
      Dim iSegNum As Integer = 0
      Dim bVal As Boolean
      Dim bRightSide As Boolean = False
      Dim pPL As IPolyline

      ' Reset so a previous call's hit cannot survive into this one when nothing is found.
      m_dClosestDist = 99999999999.0
      m_pClosestPoint = Nothing
      m_pClosestRoute = Nothing
      m_iClosestSeg = 0
      m_iClosestIndex = 0
      If ForceEndMeasures = True Then
        pNearPt = New PointClass
        pHT = CType(FullRoutePolyline, IHitTest)
        ' A radius of 1000000 with the endpoint part type lets an input within that distance snap
        ' to whichever end of the full route is nearer.
        bVal = pHT.HitTest(InPoint, 1000000, _
                                esriGeometryHitPartType.esriGeometryPartEndpoint, _
                                pNearPt, dDist, iVx, iSegNum, bRightSide)
        If bVal = True Then
          If dDist < m_dClosestDist Then
            m_dClosestDist = dDist
            m_pClosestPoint = pNearPt
            m_iClosestIndex = iVx
            m_iClosestSeg = iSegNum
          End If
        End If
      Else
        For iCx = 0 To TargetArray.Count - 1
          pNearPt = New PointClass
          pTestFt = CType(TargetArray.Element(iCx), IFeature)

          ' ShapeCopy gives a geometry separate from the feature, so hit-testing never touches the
          ' stored shape; the copy is released at the end of each pass.
          pClone = pTestFt.ShapeCopy()
          pPL = CType(pClone, IPolyline)
          pHT = CType(pPL, IHitTest)
          bVal = pHT.HitTest(InPoint, SearchTol, _
                                  esriGeometryHitPartType.esriGeometryPartBoundary, _
                                  pNearPt, dDist, _
                                  iVx, iSegNum, bRightSide)

          If bVal = True Then
            ' A hit on the first element is always taken; later hits need a strictly smaller
            ' distance, so ties keep the earlier feature (distances 5, 3, 3 keep the second
            ' element).
            If iCx = 0 Or dDist < m_dClosestDist Then
              m_dClosestDist = dDist
              m_pClosestPoint = pNearPt
              m_iClosestIndex = iVx
              m_iClosestSeg = iSegNum
              m_pClosestRoute = pTestFt
            End If
          End If
          ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pClone)

        Next

      End If

      If Not m_pClosestPoint Is Nothing Then
        Dim dActD As Double = 0
        ' GetDistMeters projects the objects it receives in place, which is why the arguments pass
        ' through Clone first.
        dActD = GetDistMeters(Clone(InPoint), Clone(m_pClosestPoint))
        m_dClosestDist = dActD

        If m_pClosestPoint Is Nothing Then
          SyncPointToTarget = False
          Exit Function
        End If
        If m_pClosestPoint.IsEmpty = True Then
          SyncPointToTarget = False
          Exit Function
        End If

        MakeAware(m_pClosestPoint, False, False)

        ' Forced path: the reach comes from OrigReach, the measure is read on the full route, and
        ' GNISID is cleared; COMID and permanent ID are not touched.
        If ForceEndMeasures = True Then
          NewReach = OrigReach
          NewMeasure = GetMeasureAtPoint(FullRoutePolyline, ClosestPoint)
          NewReachSMDate = GetSyncRchSMDate(NewReach, pList_NHDReachcodeMaintenance)
          GNISID = ""
          SyncPointToTarget = True
          Exit Function
        End If


        ' FieldIndex lookups come from the flowline application table but are applied to the
        ' winning feature's Value, so both must share the same field order.
        Dim i_RchCodeFldIndex As Integer = pAppTable_NHDFlowline.FieldIndex(ehem_FieldName.REACHCODE)
        Dim i_COMIDFldIndex As Integer = pAppTable_NHDFlowline.FieldIndex(ehem_FieldName.COMID)
        Dim i_PermIDFldIndex As Integer = pAppTable_NHDFlowline.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)
        Dim i_GNISIDFieldIndex As Integer = pAppTable_NHDFlowline.FieldIndex(ehem_FieldName.GNIS_ID)

        NewReach = CType(ClosestRoute.Value(i_RchCodeFldIndex), String)
        ' The measure is read on a fresh shape copy of the winning route at the hit point.
        NewMeasure = GetMeasureAtPoint(CType(ClosestRoute.ShapeCopy, IPolyline), ClosestPoint)
        NewReachSMDate = GetSyncRchSMDate(NewReach, pList_NHDReachcodeMaintenance)

        ' COMID and permanent ID are optional; when a field is missing the previous ClosestComID
        ' or ClosestPermID value stays in place.
        If i_COMIDFldIndex > -1 Then
          ClosestComID = CType(ClosestRoute.Value(i_COMIDFldIndex), Long)
        End If

        If i_PermIDFldIndex > -1 Then
          ClosestPermID = CType(ClosestRoute.Value(i_PermIDFldIndex), String)

        End If
        If Not CType(ClosestRoute.Value(i_GNISIDFieldIndex), Object).GetType Is GetType(System.DBNull) Then
          GNISID = CType(ClosestRoute.Value(i_GNISIDFieldIndex), String)

        Else
          GNISID = ""
        End If

        If Not ClosestRoute Is Nothing Then
          dActD = NewMeasure
          ' Rounds to 5 decimals, e.g. 43.1234567 becomes 43.12346, and that rounded value is both
          ' looked up and stored as NewMeasure.
          dActD = Math.Round(dActD, 5)
          Dim pCloseRtPt As IPoint
          Try
            ' Any exception from the route lookup ends the sync with False and no message, unlike
            ' the outer handlers.
            pCloseRtPt = CType(GetRouteGeom(CType(ClosestRoute.Class, IFeatureClass), NewReach, ehem_FieldName.REACHCODE.ToString, dActD, -9999), IPoint)

          Catch ex As Exception
            SyncPointToTarget = False
            Exit Function

          End Try

          If pCloseRtPt Is Nothing Then
            SyncPointToTarget = False

            Exit Function

          End If
          ' ClosestPoint is replaced by the route point at the rounded measure, while
          ' ClosestDistance keeps the meters measured to the original hit point.
          NewMeasure = dActD
          m_pClosestPoint = CType(pCloseRtPt, IPoint)
          If m_pClosestPoint Is Nothing Then
            SyncPointToTarget = False

            Exit Function

          End If
          If m_pClosestPoint.IsEmpty = True Then
            SyncPointToTarget = False

            Exit Function

          End If

          MakeAware(m_pClosestPoint, False, False)

          SyncPointToTarget = True
        Else
          SyncPointToTarget = False
        End If

      Else
        SyncPointToTarget = False
      End If

    Catch ex_com As System.Runtime.InteropServices.COMException
      showErrorMessage(True, ex_com, "COM Error.", Nothing)
      Return False

    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)
      Return False


    Finally



    End Try

  End Function

  ''' <summary>
  ''' Same nearest-hit search as SyncPointToTarget but for point targets; field positions are found
  ''' by name on the winning feature itself.
  ''' </summary>
  Public Function SyncPointToTargetNHDPoint() As Boolean

    Try
      Dim pHT As IHitTest
      Dim iCx As Integer
      Dim pNearPt As IPoint
      Dim dDist As Double = 0
      Dim iVx As Integer = 0
      Dim iSegNum As Integer = 0
      Dim bVal As Boolean
      Dim bRightSide As Boolean = False
      Dim pTestFt As IFeature
      Dim pTestPt As IPoint

      m_dClosestDist = 99999999999.0
      m_pClosestPoint = Nothing
      m_pClosestRoute = Nothing
      m_iClosestSeg = 0
      m_iClosestIndex = 0

      For iCx = 0 To TargetArray.Count - 1
        pNearPt = New PointClass
        pTestFt = CType(TargetArray.Element(iCx), IFeature)
        ' Shapes are cast to IPoint, so hit-testing with the boundary part type compares the input
        ' against each target point within SearchTol.
        pTestPt = CType(pTestFt.ShapeCopy(), ESRI.ArcGIS.Geometry.IPoint)
        pHT = CType(pTestPt, IHitTest)
        bVal = pHT.HitTest(InPoint, SearchTol, _
                                esriGeometryHitPartType.esriGeometryPartBoundary, _
                                pNearPt, dDist, _
                                iVx, iSegNum, bRightSide)

        If bVal = True Then
          If iCx = 0 Or dDist < m_dClosestDist Then
            m_dClosestDist = dDist
            m_pClosestPoint = pNearPt
            m_iClosestIndex = iVx
            m_iClosestSeg = iSegNum
            m_pClosestRoute = pTestFt
          End If
        End If
        pNearPt = Nothing
      Next
      If Not m_pClosestPoint Is Nothing Then
        Dim dActD As Double = 0
        dActD = GetDistMeters(Clone(InPoint), Clone(m_pClosestPoint))
        m_dClosestDist = dActD

        If m_pClosestPoint Is Nothing Then
          SyncPointToTargetNHDPoint = False
          Exit Function
        End If
        If m_pClosestPoint.IsEmpty = True Then
          SyncPointToTargetNHDPoint = False
          Exit Function
        End If

        MakeAware(m_pClosestPoint, False, False)

        ' FindField returns -1 for an absent field; only ComID and Permanent_Identifier are
        ' checked for that before reading.
        NewReach = CType(ClosestRoute.Value(ClosestRoute.Fields.FindField("ReachCode")), String)
        ' Point targets give no route measure here, so NewMeasure is fixed at 0.
        NewMeasure = 0
        ' This overload reads the date from ReachSMDateTab; if that table is Nothing the lookup's
        ' Catch yields an empty string.
        NewReachSMDate = GetSyncRchSMDate(NewReach)
        If ClosestRoute.Fields.FindField("ComID") > -1 Then
          ClosestComID = CType(ClosestRoute.Value(ClosestRoute.Fields.FindField("ComID")), Long)
        End If

        If ClosestRoute.Fields.FindField("Permanent_Identifier") > -1 Then
          ClosestPermID = CType(ClosestRoute.Value(ClosestRoute.Fields.FindField("Permanent_Identifier")), String)

        End If
        If Not CType(ClosestRoute.Value(ClosestRoute.Fields.FindField("GNIS_ID")), Object).GetType Is GetType(System.DBNull) Then
          GNISID = CType(ClosestRoute.Value(ClosestRoute.Fields.FindField("GNIS_ID")), String)

        Else
          GNISID = ""
        End If
        SyncPointToTargetNHDPoint = True
      Else
        SyncPointToTargetNHDPoint = False
      End If

    Catch ex_com As System.Runtime.InteropServices.COMException
      showErrorMessage(True, ex_com, "COM Error.", Nothing)
      Return False

    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)
      Return False


    Finally

    End Try
  End Function

  ''' <summary>
  ''' Like the parameterless overload, but field positions come from the NHDPoint application table
  ''' and GNIS null is tested with IsDBNull.
  ''' </summary>
  Public Function SyncPointToTargetNHDPoint(ByVal pAppTable_NHDPoint As ApplicationTable) As Boolean

    Try
      Dim pHT As IHitTest
      Dim iCx As Integer
      Dim pNearPt As IPoint
      Dim dDist As Double = 0
      Dim iVx As Integer = 0
      Dim iSegNum As Integer = 0
      Dim bVal As Boolean
      Dim bRightSide As Boolean = False
      Dim pTestFt As IFeature
      Dim pTestPt As IPoint

      m_dClosestDist = 99999999999.0
      m_pClosestPoint = Nothing
      m_pClosestRoute = Nothing
      m_iClosestSeg = 0
      m_iClosestIndex = 0

      For iCx = 0 To TargetArray.Count - 1
        pNearPt = New PointClass
        pTestFt = CType(TargetArray.Element(iCx), IFeature)
        pTestPt = CType(pTestFt.ShapeCopy(), ESRI.ArcGIS.Geometry.IPoint)
        pHT = CType(pTestPt, IHitTest)
        bVal = pHT.HitTest(InPoint, SearchTol, _
                                esriGeometryHitPartType.esriGeometryPartBoundary, _
                                pNearPt, dDist, _
                                iVx, iSegNum, bRightSide)

        If bVal = True Then
          If iCx = 0 Or dDist < m_dClosestDist Then
            m_dClosestDist = dDist
            m_pClosestPoint = pNearPt
            m_iClosestIndex = iVx
            m_iClosestSeg = iSegNum
            m_pClosestRoute = pTestFt
          End If
        End If
        pNearPt = Nothing
      Next
      If Not m_pClosestPoint Is Nothing Then
        Dim dActD As Double = 0
        dActD = GetDistMeters(Clone(InPoint), Clone(m_pClosestPoint))
        m_dClosestDist = dActD

        If m_pClosestPoint Is Nothing Then
          SyncPointToTargetNHDPoint = False
          Exit Function
        End If
        If m_pClosestPoint.IsEmpty = True Then
          SyncPointToTargetNHDPoint = False
          Exit Function
        End If

        MakeAware(m_pClosestPoint, False, False)

        NewReach = CType(ClosestRoute.Value(pAppTable_NHDPoint.FieldIndex(ehem_FieldName.REACHCODE)), String)
        NewMeasure = 0
        NewReachSMDate = GetSyncRchSMDate(NewReach)
        If pAppTable_NHDPoint.FieldIndex(ehem_FieldName.COMID) > -1 Then
          ClosestComID = CType(ClosestRoute.Value(pAppTable_NHDPoint.FieldIndex(ehem_FieldName.COMID)), Long)
        End If

        If pAppTable_NHDPoint.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then
          ClosestPermID = CType(ClosestRoute.Value(pAppTable_NHDPoint.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)), String)

        End If
        ' Read once into an Object so the DBNull test and the string conversion use the same
        ' value.
        Dim oGNIS As Object = ClosestRoute.Value(pAppTable_NHDPoint.FieldIndex(ehem_FieldName.GNIS_ID))
        If IsDBNull(oGNIS) = True Then
          GNISID = String.Empty
        Else
          GNISID = CType(oGNIS, String)

        End If
        SyncPointToTargetNHDPoint = True
      Else
        SyncPointToTargetNHDPoint = False
      End If

    Catch ex_com As System.Runtime.InteropServices.COMException
      showErrorMessage(True, ex_com, "COM Error.", Nothing)
      Return False

    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)
      Return False


    Finally

    End Try
  End Function


  ''' <summary>
  ''' Returns the ReachSMDate of the first ReachSMDateTab row whose reach code matches, formatted
  ''' with DateTime.ToString, or an empty string when no row, no field, a null or DateTime.MinValue
  ''' is found or anything throws.
  ''' </summary>
  Private Function GetSyncRchSMDate(ByVal sReachcode As String) As String
    Dim pQF As IQueryFilter = New QueryFilterClass
    Dim pRow As IRow = Nothing

    Try

      ' Single quotes are doubled for the SQL literal, so a value O'X becomes the clause ending in
      ' 'O''X'.
      pQF.WhereClause = String.Format("{0} = '{1}'", ehem_FieldName.REACHCODE.ToString, Replace(sReachcode, "'", "''"))

      Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
      Using comReleaser As ESRI.ArcGIS.ADF.ComReleaser = New ESRI.ArcGIS.ADF.ComReleaser()
        ' The cursor is non-recycling, so the row returned by NextRow stays valid after the
        ' ComReleaser frees the cursor.
        pCursor = m_pRchSMDateTab.Search(pQF, False)
        comReleaser.ManageLifetime(pCursor)
        pRow = pCursor.NextRow
      End Using

      If pRow Is Nothing Then Return String.Empty
      If pRow.Fields.FindField("ReachSMDate") = -1 Then Return String.Empty
      ' A null date returns empty before CDate, which would otherwise throw on DBNull.
      If pRow.Value(pRow.Fields.FindField("ReachSMDate")).GetType Is GetType(DBNull) = True Then Return String.Empty

      Dim dSMDate As DateTime = CDate(pRow.Value(pRow.Fields.FindField("ReachSMDate")))
      ' DateTime.MinValue is treated as no date.
      If IsDate(dSMDate) = False OrElse DateTime.Equals(dSMDate, DateTime.MinValue) Then Return String.Empty

      Return dSMDate.ToString()


    Catch
      Return String.Empty
    Finally
      ' The row is released on every exit path, including the early returns above.
      If Not pRow Is Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
    End Try

  End Function

  ''' <summary>
  ''' Returns the first maintenance item whose reach code matches ignoring case (both sides
  ''' upper-cased), converted with ToString, or an empty string when none matches.
  ''' </summary>
  Private Function GetSyncRchSMDate(ByVal sReachcode As String, ByVal pList_NHDReachcodeMaintenance As List(Of ReachcodeItem)) As String

    Dim oRchCodeObject As ReachcodeItem = pList_NHDReachcodeMaintenance.Find(Function(x) x.ReachCode.ToUpper.Equals(sReachcode.ToUpper))
    If oRchCodeObject Is Nothing Then Return String.Empty
    Return oRchCodeObject.ReachSMDate.ToString()

  End Function
  ''' <summary>
  ''' Projects both points into a meter-based azimuthal equidistant system centred on FromPt and
  ''' returns their distance rounded to 4 decimals, e.g. 12.345678 becomes 12.3457.
  ''' </summary>
  Private Function GetDistMeters(ByVal FromPt As IPoint, ByVal ToPt As IPoint) As Double

    Dim pProxOp As IProximityOperator
    GetDistMeters = 0
    Dim pClone As IPoint
    ' The centre is taken from a clone, because FromPt itself is reprojected in the next line.
    pClone = CType(Clone(FromPt), ESRI.ArcGIS.Geometry.IPoint)
    FromPt = CType(ProjectToMeters(CType(FromPt, IGeometry5), pClone), ESRI.ArcGIS.Geometry.IPoint)
    ToPt = CType(ProjectToMeters(CType(ToPt, IGeometry5), pClone), ESRI.ArcGIS.Geometry.IPoint)
    ' Both points are now in the same projected meter system, so ReturnDistance gives meters.
    pProxOp = CType(FromPt, IProximityOperator)
    GetDistMeters = pProxOp.ReturnDistance(ToPt)
    GetDistMeters = Math.Round(GetDistMeters, 4)

  End Function
  Private Function GetSLDist(ByVal FromPt As IPoint, ByVal ToPt As IPoint) As Double
    Dim dX As Double
    Dim dY As Double
    Dim D2R As Double
    Dim LatC As Double
    Dim dMiles As Double
    Dim dM As Double
    LatC = Math.Cos(ToPt.Y)
    D2R = Math.PI / 180
    D2R = D2R * LatC
    dY = 68.98 * (FromPt.Y - ToPt.Y)
    dX = 69.27 * (D2R) * (FromPt.X - ToPt.X)
    dMiles = (Math.Sqrt(dX) + Math.Sqrt(dY)) / Math.Sqrt(2)
    MsgBox(dMiles)
    dM = dMiles * 1609

    GetSLDist = dM

  End Function
  ''' <summary>
  ''' Reprojects pGeom in place to the meter system built around pCenterPt and returns the same
  ''' object; on failure it shows the error and returns Nothing.
  ''' </summary>
  Private Function ProjectToMeters(ByVal pGeom As ESRI.ArcGIS.Geometry.IGeometry5, ByVal pCenterPt As ESRI.ArcGIS.Geometry.IPoint) As ESRI.ArcGIS.Geometry.IGeometry


    Try
      Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference

      pSR = GetMeterPrj(pCenterPt.X, pCenterPt.Y)
      ' IGeometry.Project changes the geometry it is called on rather than returning a new one.
      pGeom.Project(pSR)

      ProjectToMeters = pGeom


    Catch ex_com As System.Runtime.InteropServices.COMException
      showErrorMessage(True, ex_com, "COM Error.", Nothing)
      Return Nothing

    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)
      Return Nothing

    Finally

    End Try

  End Function
  ''' <summary>
  ''' Builds a custom projected coordinate system on NAD 1983, in meters, using the azimuthal
  ''' equidistant projection centred on the given coordinates.
  ''' </summary>
  Private Function GetMeterPrj(ByVal x As Double, ByVal y As Double) As ESRI.ArcGIS.Geometry.ISpatialReference

    Dim pSRF As ESRI.ArcGIS.Geometry.ISpatialReferenceFactory

    Dim pProj As ESRI.ArcGIS.Geometry.IProjection
    Dim pMUnit As ESRI.ArcGIS.Geometry.ILinearUnit
    Dim pGCS As ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem
    Dim pPCS As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem
    Dim pPCSEdit As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystemEdit
    Dim pParams(2) As ESRI.ArcGIS.Geometry.IParameter

    Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference

    pSRF = New ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass
    ' Distances measured from the centre of an azimuthal equidistant projection are true, so
    ' centring it on the input point keeps the input-to-hit distance accurate.
    pProj = pSRF.CreateProjection(esriSRProjectionType.esriSRProjection_AzimuthalEquidistant)
    pMUnit = CType(pSRF.CreateUnit(esriSRUnitType.esriSRUnit_Meter), ILinearUnit)
    pGCS = pSRF.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_NAD1983)
    pParams(0) = pSRF.CreateParameter(esriSRParameterType.esriSRParameter_CentralMeridian)
    ' x becomes the central meridian, so the centre point is expected in geographic coordinates.
    pParams(0).Value = x
    pParams(1) = pSRF.CreateParameter(100020)
    ' The second parameter, created from a numeric parameter code, receives y.
    pParams(1).Value = y
    pPCS = New ESRI.ArcGIS.Geometry.ProjectedCoordinateSystemClass
    pPCSEdit = CType(pPCS, IProjectedCoordinateSystemEdit)
    ' Parameters are assigned before Define is called on the edit interface, and the same pPCS
    ' object is then returned as the spatial reference.
    DefinePCS("AziEqui", "", "", "", "", pGCS, pMUnit, pProj, pParams, pPCSEdit)
    pSR = pPCS

    Return pSR

    'http://edndoc.esri.com/arcobjects/9.2/NET/index.cfm?TopicName=How%20to%20define%20a%20new%20coordinate%20system
  End Function
  ''' <summary>
  ''' Passes the given values to IProjectedCoordinateSystemEdit.Define, filling the usage slot with
  ''' System.Reflection.Missing.Value.
  ''' </summary>
  Public Sub DefinePCS(ByVal vName As Object, _
ByVal vAlias As Object, _
ByVal vAbbrev As Object, _
ByVal vRemarks As Object, _
ByVal vUseage As Object, _
ByVal vGCS As Object, _
ByVal vProjectedUnit As Object, _
ByVal vProjection As Object, _
ByVal vParameters As Object, _
ByVal pPCSEdit As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystemEdit)

    With pPCSEdit
      .Define(vName, vAlias, vAbbrev, vRemarks, _
              System.Reflection.Missing.Value, vGCS, vProjectedUnit, vProjection, vParameters)
    End With
  End Sub

End Class
