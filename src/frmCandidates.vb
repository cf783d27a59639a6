Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Modal picker of candidates (routes, events, waterbodies, NHD features) for ChooseCandidate(s).
''' The caller sets CandidateType, CurrentTarget, m_Coll and the texts, calls LoadList and shows the
''' form; OK stores the pick in the shared state the caller reads (Candidate, Candidate_EventSelect,
''' Collection_MultiSelect) and, for the types whose caller does not act on the picks, carries out
''' the task itself. m_bOK is True only after OK.
''' </summary>
Public Class frmCandidates

    ''' <summary>The candidates (clsCandidate) listed, in list order: row i is item i + 1.</summary>
    Public m_Coll As Collection
    ''' <summary>True once OK has acted on the pick; Cancel and the window's close button leave it False.</summary>
    Public m_bOK As Boolean = False

    ''' <summary>
    ''' ROUTE, EVENT, EVENT_UPDATE, EVENT_UPDATE_AREA, EVENT_SPLIT, EVENT_AREA_ENTIRE,
    ''' EVENT_AREA_PARTIAL, EVENT_MERGE, EVENT_DELETE, EVENT_COPY, CREATE_LINE or CREATE_POINT.
    ''' </summary>
    Public Property CandidateType As String = ""
    ''' <summary>The edit target (event layer name) the copy and create tasks write to.</summary>
    Public Property CurrentTarget As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the list with one row per candidate of m_Coll, showing its description; a candidate
    ''' without one is shown by its feature's OID.
    ''' </summary>
    Public Sub LoadList()
        Try
            lstCandidates.Items.Clear()
            If m_Coll Is Nothing Then Exit Sub
            For i As Integer = 1 To m_Coll.Count
                Dim pCandidate As clsCandidate = m_Coll.Item(i)
                If String.IsNullOrEmpty(pCandidate.Desc) AndAlso pCandidate.Feature IsNot Nothing Then
                    lstCandidates.Items.Add(String.Format("{0}: {1}", pCandidate.Feature.Class.OIDFieldName, pCandidate.Feature.OID))
                Else
                    lstCandidates.Items.Add(pCandidate.Desc)
                End If
            Next
            ' A single pick starts on the first row, so Enter takes it.
            If lstCandidates.SelectionMode = SelectionMode.One AndAlso lstCandidates.Items.Count > 0 Then lstCandidates.SelectedIndex = 0
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>The picked candidates in list order.</summary>
    Private Function GetPicks() As Collection
        Dim pPicks As New Collection
        For Each i As Integer In lstCandidates.SelectedIndices
            pPicks.Add(m_Coll.Item(i + 1))
        Next
        Return pPicks
    End Function

    ''' <summary>
    ''' Shows the map feature of the row just selected: the snap point for a route, else the shape.
    ''' Only while the form is visible, so the rows the caller preselects do not flash early.
    ''' </summary>
    Private Sub lstCandidates_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstCandidates.SelectedIndexChanged
        Try
            If Not Me.Visible OrElse lstCandidates.SelectedIndex < 0 Then Exit Sub
            Dim pCandidate As clsCandidate = m_Coll.Item(lstCandidates.SelectedIndex + 1)
            ' An even count leaves the screen as it was.
            If CandidateType = "ROUTE" AndAlso pCandidate.Point IsNot Nothing Then
                Flash(pCandidate.Point, 2, 100)
            ElseIf pCandidate.Feature IsNot Nothing Then
                Flash(pCandidate.Feature.ShapeCopy, 2, 100)
            End If
        Catch ex As Exception
            logError(ex)
        End Try
    End Sub

    Private Sub lstCandidates_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstCandidates.DoubleClick
        If lstCandidates.SelectionMode = SelectionMode.One Then cmdOK.PerformClick()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        m_bOK = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Acts on the pick according to CandidateType, then closes with m_bOK True. A pick that does
    ''' not fit (none, or not two for a merge) keeps the form open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Try
            Dim pPicks As Collection = GetPicks()
            If pPicks.Count = 0 Then
                MsgBox("Select a candidate from the list.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If
            Dim pFirst As clsCandidate = pPicks.Item(1)
            Dim pPointEvents As New PointEvents

            Select Case CandidateType
                Case "ROUTE", "EVENT_AREA_PARTIAL"
                    Candidate = pFirst

                Case "EVENT_AREA_ENTIRE"
                    ' One area event per picked waterbody.
                    For Each pCandidate As clsCandidate In pPicks
                        Candidate = pCandidate
                        pPointEvents.CreateEntireAreaEvent(GetHEMApp, CurrentTarget)
                    Next

                Case "EVENT", "EVENT_UPDATE", "EVENT_SPLIT", "EVENT_UPDATE_AREA"
                    If CandidateType = "EVENT_UPDATE_AREA" AndAlso Not AllowNullBlankReach AndAlso Trim(pFirst.Route) = "" Then
                        MsgBox("Null or Blank values for Reachcode are not permitted." & vbCr & _
                               "Use Edit 'Tools>Options' to adjust Area Event validation rules.", MsgBoxStyle.Information, "HEM: Area Events")
                        Exit Sub
                    End If
                    Candidate_EventSelect = pFirst
                    Flash(pFirst.Feature.ShapeCopy, 3, 100)
                    SelEventComplete = True
                    If CandidateType = "EVENT_UPDATE_AREA" Then UpdateAreaEvent()

                Case "EVENT_MERGE"
                    If pPicks.Count <> 2 Then
                        MsgBox("Select exactly two events to merge.", MsgBoxStyle.Information, "HEM: Merge Events")
                        Exit Sub
                    End If
                    Collection_MultiSelect = pPicks
                    pPointEvents.MergeEvents(GetHEMApp, CType(pPicks.Item(1), clsCandidate).Feature, CType(pPicks.Item(2), clsCandidate).Feature)

                Case "EVENT_DELETE"
                    Collection_MultiSelect = pPicks
                    pPointEvents.DeleteEventMultiple(GetHEMApp, pPicks)

                Case "EVENT_COPY"
                    Collection_MultiSelect = pPicks
                    pPointEvents.CopyEventMultiple(CurrentTarget, pPicks, GetHEMApp)

                Case "CREATE_LINE"
                    Collection_MultiSelect = pPicks
                    CreateFlowlineEvents(pPicks)

                Case "CREATE_POINT"
                    ' A point event at each picked NHD point, located as a sketch click there would be.
                    Collection_MultiSelect = pPicks
                    Dim pMap As IMap = GetAV()
                    For Each pCandidate As clsCandidate In pPicks
                        Dim pPoint As IPoint = pCandidate.Feature.ShapeCopy
                        pPoint.Project(pMap.SpatialReference)
                        pPointEvents.CreateEvent(pPoint.X, pPoint.Y, EditTarget.cboEditTarget.SelectedItem, GetHEMApp, 0, -1)
                    Next
            End Select

            m_bOK = True
            Me.Close()

        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates line events on the picked flowlines with Import Selected Flowlines: the picks become
    ''' the route layer's selection, and the command writes one event per reach (or per flowline) to
    ''' the edit target and reports the result.
    ''' </summary>
    Private Sub CreateFlowlineEvents(ByVal pPicks As Collection)
        Dim pFeatureSelection As IFeatureSelection = GetLayerFromTOC("ROUTE", "", GetHEMApp)
        If pFeatureSelection Is Nothing Then
            MsgBox("No NHDFlowline layer found in map document.", MsgBoxStyle.Information, "HEM: Create Line Event")
            Exit Sub
        End If
        pFeatureSelection.Clear()
        For Each pCandidate As clsCandidate In pPicks
            pFeatureSelection.Add(pCandidate.Feature)
        Next
        pFeatureSelection.SelectionChanged()
        Dim pImport As New clsCmdImportSelFlowlines
        pImport.OnCreate(GetHEMApp)
        pImport.OnClick()
    End Sub

End Class
