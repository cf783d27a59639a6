Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Math

''' <summary>
''' Holds one event's original line and its from and to sync points, and builds its new geometry on
''' the updated flowlines. In a trace, each reach crossed becomes its own clsSyncPolyline in
''' NewSyncPolylineColl.
''' </summary>
Public Class clsSyncPolyline

    Private Const _sTABLENAME_NHDFLOW As String = "NHDFlow"

    Private m_dFromM As Double
    Private m_dToM As Double
    Private m_dMaxDist As Double
    Private m_bMultiRch As Boolean
    Private m_sOrigID As String
    Private m_pFlowlineFC As IFeatureClass
    Private m_dPerc As Double
    Private m_sNewRch As String
    Private m_pToSyncPt As clsSyncPoint
    Private m_pFromSyncPt As clsSyncPoint
    Private m_pOrigPLine As IPolyline
    Private m_pNewPLine As IPolyline
    Private m_pTargetArray As IArray
    Private m_pUsedPermIDColl As Collection
	Private m_pSyncPolylineColl As Collection
	Private _pTable_NhdFlow As ITable

    Public Sub New()
    End Sub

    Public Property FromM As Double
        Get
            Return m_dFromM
        End Get
        Set(value As Double)
            m_dFromM = value
        End Set
    End Property

    Public Property ToM As Double
        Get
            Return m_dToM
        End Get
        Set(value As Double)
            m_dToM = value
        End Set
	End Property

	Public Property NewSyncPolylineColl As Collection
		Get
			Return m_pSyncPolylineColl
		End Get
		Set(value As Collection)
			m_pSyncPolylineColl = value
		End Set
	End Property

	Public Property OrigID As String
		Get
			Return m_sOrigID
		End Get
		Set(value As String)
			m_sOrigID = value
		End Set
	End Property

    Public Property OrigEvtPolyline As IPolyline
        Get
            Return m_pOrigPLine
        End Get
        Set(value As IPolyline)
            m_pOrigPLine = value
        End Set
    End Property

    Public Property MaxDistance As Double
        Get
            Return m_dMaxDist
        End Get
        Set(value As Double)
            m_dMaxDist = value
        End Set
    End Property

    Public Property CrossesMultipleRchs As Boolean
        Get
            Return m_bMultiRch
        End Get
        Set(value As Boolean)
            m_bMultiRch = value
        End Set
    End Property

    Public Property FlowlineFC As IFeatureClass
        Get
            Return m_pFlowlineFC
        End Get
        Set(value As IFeatureClass)
            m_pFlowlineFC = value
        End Set
	End Property

	Public Property Table_NhdFlow() As ITable
		Get
			Return _pTable_NhdFlow
		End Get
		Set(value As ITable)
			_pTable_NhdFlow = value
		End Set
	End Property

	Public Property TargetArray As IArray
        Get
            Return m_pTargetArray
        End Get
        Set(value As IArray)
            m_pTargetArray = value
        End Set
    End Property

    Public Property ToSyncPoint As clsSyncPoint
        Get
            Return m_pToSyncPt
        End Get
        Set(value As clsSyncPoint)
            m_pToSyncPt = value
        End Set
    End Property

    Public Property FromSyncPoint As clsSyncPoint
        Get
            Return m_pFromSyncPt
        End Get
        Set(value As clsSyncPoint)
            m_pFromSyncPt = value
        End Set
    End Property

    Public Property NewPolyline As IPolyline
        Get
            Return m_pNewPLine
        End Get
        Set(value As IPolyline)
            m_pNewPLine = value
        End Set
    End Property

    Public Property NewReach As String
        Get
            Return m_sNewRch
        End Get
        Set(value As String)
            m_sNewRch = value
        End Set
    End Property

    Public Property PercentLengthChange As Double
        Get
            Return m_dPerc
        End Get
        Set(value As Double)
            m_dPerc = value
        End Set
    End Property

    ''' <summary>
    ''' Sets NewPolyline and PercentLengthChange when both points share a reach. Otherwise it fills
    ''' NewSyncPolylineColl from a trace and leaves NewPolyline unset.
    ''' </summary>
    Public Sub GetNewPolyline()
		' ***********************************************************************************************
		' Determine if from and to sync points cross multiple reaches requiring a line trace along
		' the flowline or if the desired line can be extracted based on the new measures
		' of the two points that are in the same reach
		' ***********************************************************************************************
		Try
			Dim pNHDFlowlineDS As IDataset = m_pFlowlineFC
			Dim pNewPline As IPolyline

            ' The larger of the two snap distances is kept, so MaxDistance reflects the worse of
            ' the two points.
            MaxDistance = Math.Max(FromSyncPoint.ClosestDistance, ToSyncPoint.ClosestDistance)

			' NHDFlow is looked up in the same workspace as the flowline class, so both must live
			' in one geodatabase.
			Table_NhdFlow = GetTableByName2(_sTABLENAME_NHDFLOW, pNHDFlowlineDS.Workspace, "", False)

			' Are the points in the same reach
			If FromSyncPoint.NewReach = ToSyncPoint.NewReach Then
                ' Option Compare Text makes this reach comparison case-insensitive.
                CrossesMultipleRchs = False
				pNewPline = GetGeomViaMeas()
				If Not pNewPline Is Nothing Then
                    NewPolyline = pNewPline
                    GetDeltaLength(OrigEvtPolyline, pNewPline)
                End If
            Else
                ' The downstream trace runs first. The reverse trace starts at the to point and
                ' runs only if the first fails. If both fail, the pieces are cleared so no partial
                ' trace is left behind.
                CrossesMultipleRchs = True
                'Get downstream geometry to create polyline
                If GetGeomViaFlowPath(False) = True Then Exit Sub
                'Must not use null meas after meas router is created. Start at ToSync again to get upstream geom
                If GetGeomViaFlowPath(True) = True Then Exit Sub
                'Do here in case original flowpath failed
				NewSyncPolylineColl.Clear()
			End If
		Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
		Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
		Finally
		End Try
	End Sub

	''' <summary>
	''' Extract geometry from flowlines using reach code and measures. If single reach, a trace isn't
	''' needed and a simple extraction requesting the portion of geometry between the from and to
	''' points. Points are in the same reach and share because M values used to create both points
	''' </summary>
	Private Function GetGeomViaMeas() As IPolyline
		Try

			' An event that spanned its whole reach, 0 to 100, is forced to span 0 to 100 again,
			' whatever measures the points snapped to.
			If FromSyncPoint.OrigMeasure = 0 And ToSyncPoint.OrigMeasure = 100 Then
                'Is it possible for a network event to route from 0 to 100 in relation to its orig issue?
                FromSyncPoint.NewMeasure = 0
                ToSyncPoint.NewMeasure = 100
            End If

            ' Both points share this reach here, so the from point's reach stands for both.
            NewReach = FromSyncPoint.NewReach

            Dim pNewPline As IPolyline = GetRouteGeom(FlowlineFC, FromSyncPoint.NewReach, "ReachCode", FromSyncPoint.NewMeasure, ToSyncPoint.NewMeasure)
			If pNewPline Is Nothing Then Return Nothing

			MakeAware(pNewPline, False, False)
            Return pNewPline

        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
		Finally
		End Try
	End Function

	''' <summary>
	''' Returns True only when the trace reaches sEndPermID. When bReverse is True, the roles of the
	''' from and to points are swapped. Used permanent identifiers are tracked per call, so the
	''' reverse trace starts with an empty list.
	''' </summary>
	Private Function GetGeomViaFlowPath(ByVal bReverse As Boolean) As Boolean
		Try
			m_pUsedPermIDColl = New Collection()
			Dim iNETF As Long
			Dim iCurComID As Long
			Dim bFound As Boolean = False
			Dim bError As Boolean = False
            Dim iiii As Long = 0
            Dim iNumPieces As Integer = 0
			Dim sEndRch As String
			Dim sNextPermID As String
			Dim pNewSyncPolyline As clsSyncPolyline
			Dim pNewPolyline As IPolyline
			Dim pNewPoint As IPoint
            Dim dCurrentMeas As Double
            Dim dCurrentLength As Double = 0
            Dim pQF As IQueryFilter = New QueryFilter
            Dim pTraceColl As Collection = New Collection

            m_pSyncPolylineColl = New Collection
            ' The trace is cut off once the summed piece length passes five times the original
            ' length. For example, an original length of 120 gives a limit of 600.
            Dim dMax As Double = 5 * OrigEvtPolyline.Length

			Dim iBegComID As Long
			Dim iEndComID As Long
			Dim sBegPermID As String
			Dim sCurPermID As String
            Dim sEndPermID As String
            Dim sBegReach As String
            Dim sGnisID As String

			If bReverse = False Then
				iBegComID = FromSyncPoint.ClosestComID
				iEndComID = ToSyncPoint.ClosestComID
				sBegPermID = FromSyncPoint.ClosestPermID
				sEndPermID = ToSyncPoint.ClosestPermID
			Else
				iEndComID = FromSyncPoint.ClosestComID
				iBegComID = ToSyncPoint.ClosestComID
				sBegPermID = ToSyncPoint.ClosestPermID
                sEndPermID = FromSyncPoint.ClosestPermID
            End If

            ' The begin line's GNIS ID steers the choice at splits toward the same named stream.
            ' If it is empty, PickDownstreamID picks the first target not used yet.
            sGnisID = GetGNISID(sBegPermID)

			Do Until bFound Or bError
                Dim iNumRows As Long

                ' A zero counter marks a fresh start. Pieces and length are cleared, and the first
                ' piece runs from the begin flowline's end measure to the start point's new
                ' measure.
                If iiii = 0 Then
                    pTraceColl.Clear()
                    m_pSyncPolylineColl.Clear()
                    dCurrentLength = 0
                    iCurComID = iBegComID
                    sCurPermID = sBegPermID
                    sBegReach = GetReachForPermID(sBegPermID)
                    pNewPolyline = GetGeomForPermID(sBegPermID)
                    pNewPoint = pNewPolyline.ToPoint
					dCurrentMeas = pNewPoint.M

                    If bReverse = False Then
                        pNewPolyline = GetRouteGeom(FlowlineFC, FromSyncPoint.NewReach, "ReachCode", dCurrentMeas, FromSyncPoint.NewMeasure)
                    Else
                        pNewPolyline = GetRouteGeom(FlowlineFC, ToSyncPoint.NewReach, "ReachCode", dCurrentMeas, ToSyncPoint.NewMeasure)
                    End If

                    If pNewPolyline Is Nothing Then Return False
                    MakeAware(pNewPolyline, False, False)

					'instantiate a new synch polyline and set new polyline 
					pNewSyncPolyline = New clsSyncPolyline
                    With pNewSyncPolyline
                        .NewPolyline = pNewPolyline
                        If bReverse = False Then
                            .NewReach = FromSyncPoint.NewReach
                            .ToM = FromSyncPoint.NewMeasure
                        Else
                            .NewReach = ToSyncPoint.NewReach
                            .ToM = ToSyncPoint.NewMeasure
                        End If

                        .FromM = dCurrentMeas
                    End With
                    dCurrentLength += pNewPolyline.Length
                End If

                ' Query NHDFlow using From_Permanent_Identifier since it is faster.
                ' Handles no rule but does not help if multione
				'  - will also need to group COMIDs into a collection of strings that can be reset. Cursor  is local to this instance of recursion
                pQF.WhereClause = "From_Permanent_Identifier = '" & Replace(sCurPermID, "'", "''") & "'"
                ' The row count picks the branch. Zero rows is a dead end, one row is followed
                ' directly, and several rows go to PickDownstreamID.
                iNumRows = Me.Table_NhdFlow.RowCount(pQF)

                Using ComReleaser As New ESRI.ArcGIS.ADF.ComReleaser
                    Dim pNetFlowTabCur As ICursor = Me.Table_NhdFlow.Search(pQF, False)
                    ComReleaser.ManageLifetime(pNetFlowTabCur)

                    Dim pNetFlowTabRow As IRow

                    Select Case iNumRows
                        Case 0
                            'This will be an error. Must have a to-com from all points
                            iNETF = 0
                            sNextPermID = String.Empty
                        Case 1
                            'NHD documentation advises against using rules
                            'Use value
                            pNetFlowTabRow = pNetFlowTabCur.NextRow
                            sNextPermID = pNetFlowTabRow.Value(pNetFlowTabRow.Fields.FindField("To_Permanent_Identifier"))
                        Case Is > 1
                            'Use rule.

                            'This will not account for sequences like 1-2-3-2-3-4 where 3 comes back into the flow
                            ' Check for stream crossings.  Select only the downstream flowpath.

                            'nf pt is going to be a bad test for one like below
                            ' |  2    3    5
                            '--1-9--8-10---6--
                            '  \/     |    | 
                            ' 13 11 12   7 \/
                            'flow will be 1, 9, 10, 6 with a test at 8 >> using GNIS ID
                            ' |  2    3    5     gnis 1
                            '--1-----8-------6  gnis 2
                            '  \/   |     |
                            ' 13 11 9     7
                            'flow will be 1, 8, with a test at 9 >> using GNIS ID
                            ' |  2           gnis 1
                            '--1-----8----   gnis 2
                            '  \/   |  |/
                            ' 13 11 12 9
                            'flow will be 1, 8, with a test at 12 >> using GNIS ID

                            sNextPermID = PickDownstreamID(pNetFlowTabCur, sGnisID, sEndPermID, pQF)
                            'Add COMID for rule to coll to check it was not used previously
                            m_pUsedPermIDColl.Add(sNextPermID)
                    End Select
                End Using

                ' This comparison is case-insensitive under Option Compare Text. An empty next
                ' identifier only matches an empty end identifier.
                If sNextPermID = sEndPermID Then 'was iNETF = iEndComID, which led to an infinite loop
                    'network trace has met point on same line
                    'only get the first one, then having an order of from, to, downstreamto will not trace TWICE

                    'Get the meas
                    sEndRch = GetReachForPermID(sEndPermID)
                    ' The last piece runs from the end point's new measure to the start measure of
                    ' the end flowline, read from its FromPoint.
                    pNewPolyline = GetGeomForPermID(sEndPermID)
                    pNewPoint = pNewPolyline.FromPoint
                    dCurrentMeas = pNewPoint.M
                    If bReverse = False Then
                        pNewPolyline = GetRouteGeom(FlowlineFC, ToSyncPoint.NewReach, "ReachCode", ToSyncPoint.NewMeasure, dCurrentMeas)
                    Else
                        pNewPolyline = GetRouteGeom(FlowlineFC, FromSyncPoint.NewReach, "ReachCode", FromSyncPoint.NewMeasure, dCurrentMeas)
                    End If
                    If pNewPolyline Is Nothing Then Return False
                    MakeAware(pNewPolyline, False, False)

                    'Get new measure
                    If sEndRch <> sBegReach Then
                        'add current newSyncPolyline to collection
                        m_pSyncPolylineColl.Add(pNewSyncPolyline)
                        'instantiate a new synch polyline and set new polyline 
                        pNewSyncPolyline = New clsSyncPolyline
                        pNewSyncPolyline.NewPolyline = pNewPolyline
                        If bReverse = False Then
                            pNewSyncPolyline.NewReach = ToSyncPoint.NewReach
                            pNewSyncPolyline.FromM = ToSyncPoint.NewMeasure
                        Else
                            pNewSyncPolyline.NewReach = FromSyncPoint.NewReach
                            pNewSyncPolyline.FromM = FromSyncPoint.NewMeasure
                        End If

                        pNewSyncPolyline.ToM = dCurrentMeas
                    Else
                        ' The end flowline is in the same reach as the begin flowline, so its
                        ' geometry is merged into the current piece rather than starting a new
                        ' one.
                        pNewSyncPolyline.NewPolyline = UnionPolylines(pNewPolyline, pNewSyncPolyline.NewPolyline)
                        If bReverse = False Then
                            pNewSyncPolyline.FromM = ToSyncPoint.NewMeasure
                        Else
                            pNewSyncPolyline.FromM = FromSyncPoint.NewMeasure
                        End If
                    End If

                    dCurrentLength += pNewPolyline.Length
                    m_pSyncPolylineColl.Add(pNewSyncPolyline)
                    bFound = True

                Else
                    ' No next identifier means no downstream row was found, which ends the trace as
                    ' a failure.
                    If sNextPermID = String.Empty Then
                        'dead end
                        bError = True
                    Else
                        'loop back for this end node
                        sEndRch = GetReachForPermID(sNextPermID)
                        pNewPolyline = GetGeomForPermID(sNextPermID)
                        If sEndRch <> sBegReach Then
                            'add current newSyncPolyline to collection
                            m_pSyncPolylineColl.Add(pNewSyncPolyline)
                            'instantiate a new synch polyline and set new polyline 
                            pNewSyncPolyline = New clsSyncPolyline
                            pNewSyncPolyline.NewPolyline = pNewPolyline
                            ' An intermediate piece covers its whole flowline, in its own reach.
                            pNewSyncPolyline.NewReach = sEndRch
                            pNewSyncPolyline.FromM = pNewPolyline.ToPoint.M
                            pNewSyncPolyline.ToM = pNewPolyline.FromPoint.M

                        Else
                            pNewSyncPolyline.NewPolyline = UnionPolylines(pNewPolyline, pNewSyncPolyline.NewPolyline)
                            'SET FROM M HERE. NORMALLY IT IS SET PRIOR TO ADDING IT TO THE COLLECTION
                            pNewSyncPolyline.FromM = pNewPolyline.ToPoint.M
                        End If

                        'compare line length to orig
                        dCurrentLength += pNewPolyline.Length
                        'set the current id to the dwn line end node
                        iCurComID = iNETF
                        sCurPermID = sNextPermID
                        sBegReach = sEndRch
                    End If
                End If
                ' The counter is only ever reset to 0 by the length limit, which restarts the
                ' trace from the first piece.
                iiii += 1

                'Limit infinite loop
                If dCurrentLength > dMax Then
                    iiii = 0
                    iNumPieces += 1
                End If

                If iNumPieces = 5 Then
					Return False
				End If
			Loop
			If bError Then
				Return False
			Else
				'get % change
				'(wNew - w) / w possible negative value representing a decrease
				'Original DBF work (wNew - w) / w
				Dim dLengthOrig As Double = OrigEvtPolyline.Length
				Dim dLengthNew As Double = dCurrentLength

				' A zero original length cannot be divided, so -9999 marks the result as unusable.
				If dLengthOrig = 0 Then
                    PercentLengthChange = -9999
				Else
					Dim dVal As Double
                    ' The difference is divided by the larger length, so the result is always
                    ' between 0 and 100 and never negative. For example, 200 and 250 give 50 / 250
                    ' * 100 = 20. Unlike GetDeltaLength, this value is not rounded.
                    dVal = Abs(dLengthOrig - dLengthNew) / Max(dLengthOrig, dLengthNew) * 100
                    PercentLengthChange = dVal
				End If

				Return True
			End If
        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
		End Try
	End Function

	''' <summary>
	''' pInPL receives the union. The result is marked not simple and then simplified, so the merged
	''' parts are cleaned before use. Returns Nothing on failure.
	''' </summary>
	Private Function UnionPolylines(ByVal pNewPL As IPolyline, ByVal pInPL As IPolyline) As IPolyline
		Try
            Dim pTopoOp2 As ITopologicalOperator2
            pTopoOp2 = pInPL
			Dim pUnionPL As IPolyline = pTopoOp2.Union(pNewPL)
            pTopoOp2 = pUnionPL
            pTopoOp2.IsKnownSimple = False
            pTopoOp2.Simplify()

            UnionPolylines = pTopoOp2

        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
		Finally
		End Try
	End Function

	''' <summary>
	''' Returns an empty string when no flowline has the identifier or the query fails, so callers
	''' comparing reaches see an empty reach.
	''' </summary>
	Private Function GetReachForPermID(ByVal sPermID As String) As String
		' *****************************************************************************
		' Query the NHD flowline layer for the permanent identifier and return the ReachCode value.
		' *****************************************************************************
		Dim pQF As IQueryFilter = New QueryFilter
        Dim pFeat As IFeature
        Dim pFCursor As IFeatureCursor
		Try
            pQF.WhereClause = "Permanent_Identifier = '" & Replace(sPermID, "'", "''") & "'"
            pFCursor = m_pFlowlineFC.Search(pQF, False)
            pFeat = pFCursor.NextFeature
            If pFeat Is Nothing Then Return ""

            Dim sReachCode As String = pFeat.Value(pFeat.Fields.FindField("ReachCode"))

            Return sReachCode

        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return ""
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return ""
        Finally
            'cleanup
            pFCursor = Nothing
            pQF = Nothing
            pFeat = Nothing
            GC.Collect()
        End Try
	End Function

	''' <summary>
	''' Reads rows from the NHDFlow cursor already positioned by the caller and returns a
	''' To_Permanent_Identifier. A match on sEndPermID wins at once. Otherwise, with a GNIS ID the
	''' first target of the same name wins, and without one the first target not already used wins.
	''' pQF is the caller's filter, used to read the rows again without the GNIS ID.
	''' </summary>
	Private Function PickDownstreamID(ByVal pCursor As ICursor, ByVal sOrigGNIS As String, ByVal sEndPermID As String, ByVal pQF As IQueryFilter) As String
		Dim pRow As IRow
        Dim dMetaDistance As Long

		Try
            pRow = pCursor.NextRow
            Dim sTargetPermID As String
            While Not pRow Is Nothing
                sTargetPermID = pRow.Value(pRow.Fields.FindField("To_Permanent_Identifier"))

                'return immediately if it hits the end point.  continuing checking compromises trace.
                If sTargetPermID = sEndPermID Then
                    Return sTargetPermID
                End If

                ' The GNIS ID is looked up for every row, even in the branch that does not read
                ' it.
                Dim sGNISID As String = GetGNISID(sTargetPermID)

                'This condition will be called only when rule IS needed.
                'sOrigGNIS will be blank when rule is not needed.  
                If String.IsNullOrEmpty(sOrigGNIS) Then  'SHOULD USE Confluence Rule to avoid tracing "down and back up the same line
                    If PermIDUsedAlready(m_pUsedPermIDColl, sTargetPermID) = True Then
                        'skip
                    Else
                        Return sTargetPermID
                    End If
                Else
                    'check the gnis_id for the current row, choose the one with the closest match
                    If sGNISID = sOrigGNIS Then Return sTargetPermID
                End If

                ' Rows passed over are released here. A returned row is not released.
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
                pRow = pCursor.NextRow
            End While

            'Trace did not intersect end point and is not on the same line with the same name.
            'run the trace again with the GNIS ID reset to empty string.
            If Not String.IsNullOrEmpty(sOrigGNIS) Then
                sTargetPermID = PickDownstreamID(Me.Table_NhdFlow.Search(pQF, False), String.Empty, sEndPermID, pQF)
                Return sTargetPermID
            Else
                Return String.Empty
            End If

        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return String.Empty
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' This is a linear scan over the collection. Under Option Compare Text the match ignores case.
    ''' </summary>
    Private Function PermIDUsedAlready(ByVal pColl As Collection, ByVal sPermID As String) As Boolean
        Dim sCurOID As String = ""
        Dim iiii As Long
        Try
            For iiii = 1 To pColl.Count
                sCurOID = pColl(iiii)
                If sCurOID = sPermID Then
                    Return True
                End If
            Next

            Return False
        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function

    Private Function GetGeomForPermID(ByVal sPermID As String) As IPolyline
        ' *****************************************************************************
        ' Query the NHD flowline layer for the permanent identifier and return the geometry
        ' *****************************************************************************
        Dim pQF As IQueryFilter = New QueryFilter
        Dim pFeat As IFeature
        Try
            pQF.WhereClause = "Permanent_Identifier = '" + Replace(sPermID, "'", "''") + "'"
			Dim pFCursor As IFeatureCursor = m_pFlowlineFC.Search(pQF, False)
			pFeat = pFCursor.NextFeature
			If pFeat Is Nothing Then Return Nothing

			' ShapeCopy gives a copy, so making it M-aware does not touch the stored feature's
			' shape.
			Dim pNewPolyline As IPolyline = pFeat.ShapeCopy
			If pNewPolyline Is Nothing Then Return Nothing

            MakeAware(pNewPolyline, False, False)
            Return pNewPolyline

        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try
   End Function

	Private Function GetGNISID(ByVal sPermID As String) As String
		' *****************************************************************************
		' Query the NHD flowline layer for the permanent identifier and return the GNIS_ID value.
		' *****************************************************************************
		Dim pQF As IQueryFilter = New QueryFilter
        Dim pCursor As ICursor
        Dim pRow As IRow
        Dim sGNISID As String = ""
        Try
            pQF.WhereClause = "Permanent_Identifier = '" + Replace(sPermID, "'", "''") + "'"
            'Check for GNIS_ID field
            If m_pFlowlineFC.FeatureCount(pQF) = 0 Then Return ""
            pCursor = m_pFlowlineFC.Search(pQF, False)
            pRow = pCursor.NextRow
            If pRow.Fields.FindField("GNIS_ID") > -1 Then
                Dim vGNISID As Object = pRow.Value(pRow.Fields.FindField("GNIS_ID"))
                If Not IsDBNull(vGNISID) Then sGNISID = CStr(vGNISID)
                Return sGNISID
            Else
                Return ""
            End If

        Catch COMEx As COMException
            showErrorMessage(True, COMEx, "COM Error.", Nothing)
            Return ""
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return ""
        Finally
            'cleanup
            pCursor = Nothing
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Takes the same 0-to-100 measure as the trace path, rounded to 6 decimals. Any failure, or a
    ''' zero original length, leaves -9999.
    ''' </summary>
    Private Sub GetDeltaLength(ByVal pInPolyline As IPolyline, ByVal pNewPolyline As IPolyline)
		'************************************************************************************************************************
		'Desc: calculate percent change between orig and new polyline
		'************************************************************************************************************************
		Try
			Dim dPrevLength As Double = pInPolyline.Length
			Dim dCurLength As Double = pNewPolyline.Length
			Dim dResult As Double

			'Determine if difference is + or - to present absolute number
			If dPrevLength = 0 Then
                PercentLengthChange = -9999 'ERR_VALUE
            Else
                dResult = Abs(dPrevLength - dCurLength) / Max(dPrevLength, dCurLength) * 100
                PercentLengthChange = Math.Round(dResult, 6)
            End If

        Catch COMEx As COMException
            PercentLengthChange = -9999 'ERR_VALUE
        Catch ex As Exception
            PercentLengthChange = -9999 'ERR_VALUE
        Finally
        End Try

    End Sub

End Class
