Option Compare Text

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Review and repair of the errors that the continuous-event check found.
''' Modeless, one at a time (Dialog_RepairCont). The user opens a HEMContEvtQC_&lt;stamp&gt;.gdb
''' written by clsEventQCContinuous and picks one of its "_err" tables; the grid lists the rows not
''' yet repaired. Selecting a row outlines the gap, the overlap or the reach without events on the
''' route ("GAP"/"OVERLAP") and zooms there. After the user has fixed it with the line-event tools,
''' the event code calls RemoveErrFromGrid, which marks the selected row Repaired = 1 and drops it.
''' </summary>
Public Class frmRepairCont

    ''' <summary>The ArcMap application the form works in (set by clsCmdRepairCont).</summary>
    Public Property Application As IApplication

    ''' <summary>The QC geodatabase opened, or Nothing.</summary>
    Private m_pQCWorkspace As IFeatureWorkspace
    ''' <summary>The "_err" table listed in the grid, or Nothing.</summary>
    Private m_pErrTab As ITable
    ''' <summary>Set while rows are filled or removed, so the grid's selection changes draw nothing.</summary>
    Private m_bBusy As Boolean

    ' Grid columns, in order.
    Private Const COL_OID As Integer = 0
    Private Const COL_REACHCODE As Integer = 1
    Private Const COL_ERRTYPE As Integer = 2
    Private Const COL_COMMENTS As Integer = 4

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Marks the selected error row Repaired = 1 in its "_err" table and drops it from the grid.
    ''' Called after a line event has been created or updated; without a selected row it does
    ''' nothing.
    ''' </summary>
    Public Sub RemoveErrFromGrid()
        Try
            If m_pErrTab Is Nothing OrElse dgvErrors.CurrentRow Is Nothing Then Exit Sub
            Dim pGridRow As DataGridViewRow = dgvErrors.CurrentRow
            If Not pGridRow.Selected Then Exit Sub
            Dim pQF As IQueryFilter = New QueryFilter
            pQF.WhereClause = m_pErrTab.OIDFieldName & " = " & CInt(pGridRow.Cells(COL_OID).Value)
            Dim pCursor As ICursor = m_pErrTab.Update(pQF, False)
            Dim pRow As IRow = pCursor.NextRow
            If pRow IsNot Nothing Then
                pRow.Value(pRow.Fields.FindField(clsEventQCContinuous.eusgs_ConEvent_Fields.Repaired.ToString)) = 1
                pCursor.UpdateRow(pRow)
            End If
            m_bBusy = True
            dgvErrors.Rows.Remove(pGridRow)
            dgvErrors.ClearSelection()
            m_bBusy = False
            ShowCount()
        Catch ex As COMException
            m_bBusy = False
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            m_bBusy = False
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick the QC geodatabase folder and opens it.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Try
            Using pFolderDialog As New FolderBrowserDialog
                pFolderDialog.Description = "Select the HEMContEvtQC geodatabase to review"
                If IO.Directory.Exists(txtQCDatabase.Text) Then pFolderDialog.SelectedPath = txtQCDatabase.Text
                If pFolderDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                txtQCDatabase.Text = pFolderDialog.SelectedPath
            End Using
            OpenQCDatabase()
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpen.Click
        OpenQCDatabase()
    End Sub

    ''' <summary>
    ''' Opens the geodatabase named in txtQCDatabase and offers its "_err" tables; the first one
    ''' is listed at once.
    ''' </summary>
    Private Sub OpenQCDatabase()
        Try
            m_pQCWorkspace = Nothing
            m_pErrTab = Nothing
            cboErrTable.Items.Clear()
            dgvErrors.Rows.Clear()
            ShowCount()
            Dim pWorkspace As IWorkspace = clsEventQCContinuous.GetESRIWorkspace(txtQCDatabase.Text)
            m_pQCWorkspace = pWorkspace
            Dim pEnumNames As IEnumDatasetName = pWorkspace.DatasetNames(esriDatasetType.esriDTTable)
            pEnumNames.Reset()
            Dim pName As IDatasetName = pEnumNames.Next
            Do While pName IsNot Nothing
                If pName.Name.EndsWith("_err", StringComparison.OrdinalIgnoreCase) Then cboErrTable.Items.Add(pName.Name)
                pName = pEnumNames.Next
            Loop
            If cboErrTable.Items.Count = 0 Then
                MsgBox("No error tables (_err) found in " & txtQCDatabase.Text & ".", vbOKOnly + vbInformation, "HEM Repair Continuous Events")
                Exit Sub
            End If
            cboErrTable.SelectedIndex = 0
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cboErrTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboErrTable.SelectedIndexChanged
        LoadErrors()
    End Sub

    ''' <summary>
    ''' Fills the grid with the rows of the chosen "_err" table that are not repaired, with the
    ''' measure ranges each one covers.
    ''' </summary>
    Private Sub LoadErrors()
        Try
            m_bBusy = True
            dgvErrors.Rows.Clear()
            m_pErrTab = Nothing
            If m_pQCWorkspace Is Nothing OrElse cboErrTable.SelectedItem Is Nothing Then Exit Sub
            m_pErrTab = m_pQCWorkspace.OpenTable(CStr(cboErrTable.SelectedItem))
            Dim pQF As IQueryFilter = New QueryFilter
            pQF.WhereClause = "Repaired = 0 OR Repaired IS NULL"
            Dim pCursor As ICursor = m_pErrTab.Search(pQF, False)
            Dim pRow As IRow = pCursor.NextRow
            Do While pRow IsNot Nothing
                Dim sReach As String = FieldText(pRow, "ReachCode")
                Dim sType As String = FieldText(pRow, "ERROR_TYPE")
                Dim sComment As String = FieldText(pRow, "COMMENTS")
                Dim sRanges As New List(Of String)
                For Each dRange As Double() In GetErrRanges(sReach, sType, sComment)
                    sRanges.Add(dRange(0).ToString("0.###", CultureInfo.InvariantCulture) & "-" & dRange(1).ToString("0.###", CultureInfo.InvariantCulture))
                Next
                dgvErrors.Rows.Add(pRow.OID, sReach, sType, String.Join("; ", sRanges), sComment, FieldText(pRow, "SrcFeatIds"))
                pRow = pCursor.NextRow
            Loop
            dgvErrors.ClearSelection()
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            m_bBusy = False
            ShowCount()
        End Try
    End Sub

    Private Sub ShowCount()
        lblCount.Text = dgvErrors.Rows.Count & " error(s) to repair"
    End Sub

    Private Shared Function FieldText(ByVal pRow As IRow, ByVal sField As String) As String
        Dim iField As Integer = pRow.Fields.FindField(sField)
        If iField < 0 OrElse IsDBNull(pRow.Value(iField)) Then Return ""
        Return CStr(pRow.Value(iField))
    End Function

    ''' <summary>
    ''' The measure ranges (from, to) an error covers on its reach. GAPS: the "(from-to)" ranges
    ''' of COMMENTS that FindGapMeas wrote; OVERLAPS: where the reach's rows in the QC copy of the
    ''' event table (the "_err" name without its suffix) run over each other; NOEVENTS, and a gap
    ''' without ranges: the whole reach as UniRtAsEvt gives it.
    ''' </summary>
    Private Function GetErrRanges(ByVal sReach As String, ByVal sType As String, ByVal sComment As String) As List(Of Double())
        Dim pRanges As New List(Of Double())
        Dim pQF As IQueryFilter = New QueryFilter
        pQF.WhereClause = "ReachCode = '" & Replace(sReach, "'", "''") & "'"
        If sType = clsEventQCContinuous.eusgs_ErrorTypes.GAPS.ToString Then
            For Each pMatch As Match In Regex.Matches(sComment, "\((-?[\d.,]+)-(-?[\d.,]+)\)")
                Dim dFrom, dTo As Double
                If Double.TryParse(pMatch.Groups(1).Value, NumberStyles.Float, CultureInfo.CurrentCulture, dFrom) AndAlso
                   Double.TryParse(pMatch.Groups(2).Value, NumberStyles.Float, CultureInfo.CurrentCulture, dTo) Then
                    pRanges.Add({dFrom, dTo})
                End If
            Next
        ElseIf sType = clsEventQCContinuous.eusgs_ErrorTypes.OVERLAPS.ToString Then
            Dim sEvtTab As String = CStr(cboErrTable.SelectedItem)
            sEvtTab = sEvtTab.Substring(0, sEvtTab.Length - 4)
            Dim pEvents As New List(Of Double())
            Dim pCursor As ICursor = m_pQCWorkspace.OpenTable(sEvtTab).Search(pQF, False)
            Dim pRow As IRow = pCursor.NextRow
            Do While pRow IsNot Nothing
                Dim dFrom As Double = CDbl(pRow.Value(pRow.Fields.FindField("F_MEAS")))
                Dim dTo As Double = CDbl(pRow.Value(pRow.Fields.FindField("T_MEAS")))
                ' Rows with the -9999 marker of NaN measures have no place on the route.
                If dFrom <> -9999 AndAlso dTo <> -9999 Then pEvents.Add({dFrom, dTo})
                pRow = pCursor.NextRow
            Loop
            pEvents.Sort(Function(a, b) a(0).CompareTo(b(0)))
            Dim dReached As Double = Double.NegativeInfinity
            For Each dEvent As Double() In pEvents
                If dEvent(0) < dReached Then pRanges.Add({dEvent(0), Math.Min(dEvent(1), dReached)})
                dReached = Math.Max(dReached, dEvent(1))
            Next
        End If
        If pRanges.Count = 0 AndAlso sType <> clsEventQCContinuous.eusgs_ErrorTypes.OVERLAPS.ToString Then
            Dim pCursor As ICursor = m_pQCWorkspace.OpenTable(clsEventQCContinuous.eusgs_ConEvent_Tables.UniRtAsEvt.ToString).Search(pQF, False)
            Dim pRow As IRow = pCursor.NextRow
            If pRow IsNot Nothing Then pRanges.Add({CDbl(pRow.Value(pRow.Fields.FindField("F_MEAS"))), CDbl(pRow.Value(pRow.Fields.FindField("T_MEAS")))})
        End If
        Return pRanges
    End Function

    ''' <summary>
    ''' Outlines the selected error on the route layer of the map and zooms to it.
    ''' </summary>
    Private Sub dgvErrors_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvErrors.SelectionChanged
        Try
            If m_bBusy OrElse dgvErrors.SelectedRows.Count = 0 Then Exit Sub
            Dim pGridRow As DataGridViewRow = dgvErrors.SelectedRows(0)
            ClearOutlines()
            Dim pRouteFC As IFeatureClass = GetFCFromTOC("ROUTE", "", Application)
            If pRouteFC Is Nothing Then
                MsgBox("No Route featureclass found in the current Table of Contents.", vbOKOnly + vbInformation, "HEM Error")
                Exit Sub
            End If
            Dim sReach As String = CStr(pGridRow.Cells(COL_REACHCODE).Value)
            Dim sOutline As String = If(CStr(pGridRow.Cells(COL_ERRTYPE).Value) = clsEventQCContinuous.eusgs_ErrorTypes.OVERLAPS.ToString, "OVERLAP", "GAP")
            Dim pEnv As IEnvelope = Nothing
            For Each dRange As Double() In GetErrRanges(sReach, CStr(pGridRow.Cells(COL_ERRTYPE).Value), CStr(pGridRow.Cells(COL_COMMENTS).Value))
                Dim pGeom As IGeometry = GetRouteGeom(pRouteFC, sReach, "ReachCode", dRange(0), dRange(1))
                If pGeom Is Nothing Then Continue For
                OutLineCurrFeat(pGeom, sOutline)
                If pEnv Is Nothing Then pEnv = pGeom.Envelope Else pEnv.Union(pGeom.Envelope)
            Next
            If pEnv Is Nothing Then Exit Sub
            Dim pMxDoc As IMxDocument = Application.Document
            pEnv.Expand(1.2, 1.2, True)
            pMxDoc.ActiveView.Extent = pEnv
            pMxDoc.ActiveView.Refresh()
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the gap and overlap outlines (NHD_EVENT_GAP, NHD_EVENT_OVERLAP) from the map.
    ''' </summary>
    Private Sub ClearOutlines()
        If Application Is Nothing Then Exit Sub
        Dim pMxDoc As IMxDocument = Application.Document
        Dim pGraphicsContainer As IGraphicsContainer = pMxDoc.FocusMap
        Dim pOld As New List(Of IElement)
        pGraphicsContainer.Reset()
        Dim pElement As IElement = pGraphicsContainer.Next
        Do While pElement IsNot Nothing
            Dim pProps As IElementProperties = TryCast(pElement, IElementProperties)
            If pProps IsNot Nothing AndAlso (pProps.Name = "NHD_EVENT_GAP" OrElse pProps.Name = "NHD_EVENT_OVERLAP") Then pOld.Add(pElement)
            pElement = pGraphicsContainer.Next
        Loop
        For Each pElement In pOld
            pGraphicsContainer.DeleteElement(pElement)
        Next
        If pOld.Count > 0 Then pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmRepairCont_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ClearOutlines()
        Catch ex As Exception
            logError(ex)
        End Try
        If Dialog_RepairCont Is Me Then Dialog_RepairCont = Nothing
    End Sub

End Class
