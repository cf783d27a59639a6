Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' The review of events a batch run placed, shared by Batch Synchronize QA/QC (frmQAQC, the SYNC* fields) and Import
''' QC (frmImportToEventsQC, the HEMIMP* fields).
''' </summary>
''' <remarks>The grid lists the events of the chosen map layer that carry a value in the review's listed field
''' (unapproved ones unless "Show approved events" is ticked), with their QC values. Selecting one row outlines the
''' event and zooms to it. Update Event starts the edit task of the event's shape on it (the sketch tool then updates
''' it, and the update marks it approved while the review is open); Approve sets the approved field of the selected
''' events to 1 in one operation of the edit session. Edits made elsewhere while the review is open come back through
''' NewOIDs and UpdateDataGrid, which refresh those rows without querying the layer again.</remarks>
Public Class frmEventQC

    Private Const EDITOR_CLSID As String = "{F8842F20-BB23-11D0-802B-0000F8037368}"

    Private m_pApp As IApplication
    ''' <summary>OIDs of events just edited, for UpdateDataGrid; the editing code empties it afterwards.</summary>
    Public NewOIDs As New OIDList
    Private m_pFeatureLayer As IFeatureLayer
    Private m_pDataTable As DataTable
    Private m_bFilling As Boolean = False

    ' What the review lists, set by the derived form's constructor.
    Protected m_sTitle As String = "HEM: Event QC"
    Protected m_eFieldListed As ehem_FieldName
    Protected m_eFieldApproved As ehem_FieldName
    Protected m_eQCFields As ehem_FieldName()
    Protected m_sOutline As String = "SYNC"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Application() As IApplication
        Get
            Return m_pApp
        End Get
        Set(ByVal value As IApplication)
            m_pApp = value
        End Set
    End Property

#Region "Form events"
    Private Sub frmEventQC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If m_pApp Is Nothing Then Exit Sub
            GetHEMApp = m_pApp
            ' The map's event layers that carry the listed field.
            Dim pUID As New UID
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            Dim pMap As IMap = CType(m_pApp.Document, IMxDocument).FocusMap
            Dim pEnumLayer As IEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()
            Dim pLayer As ILayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                If pLayer.Valid AndAlso TypeOf pLayer Is IFeatureLayer Then
                    If CType(pLayer, IFeatureLayer).FeatureClass.Fields.FindField(m_eFieldListed.ToString) > -1 Then
                        cboLayer.Items.Add(New ObjectComboItem(pLayer, pLayer.Name))
                    End If
                End If
                pLayer = pEnumLayer.Next
            Loop
            If cboLayer.Items.Count = 0 Then
                lblCount.Text = String.Format("No layer in the map has {0}.", m_eFieldListed.ToString)
            Else
                cboLayer.SelectedIndex = 0
            End If
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub frmEventQC_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If m_pApp IsNot Nothing Then ClearSyncElement()
    End Sub

    Private Sub cboLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLayer.SelectedIndexChanged
        m_pFeatureLayer = CType(CType(cboLayer.SelectedItem, ObjectComboItem).Object, IFeatureLayer)
        FillGrid()
    End Sub

    Private Sub chkShowApproved_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowApproved.CheckedChanged
        FillGrid()
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        FillGrid()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>One selected row: outline the event and zoom to it.</summary>
    Private Sub dgvEvents_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvEvents.SelectionChanged
        If m_bFilling OrElse dgvEvents.SelectedRows.Count <> 1 Then Exit Sub
        Try
            Dim pFeature As IFeature = SelectedFeatures().FirstOrDefault()
            If pFeature Is Nothing Then Exit Sub
            OutLineCurrFeat(pFeature.ShapeCopy, m_sOutline)
            ZoomToGeom(pFeature.ShapeCopy)
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>Starts the update task of the selected event's shape with the sketch tool, as Synchronize Events does.</summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            Dim pList As List(Of IFeature) = SelectedFeatures()
            If pList.Count <> 1 Then
                MsgBox("Select one event in the list.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            Dim pFeature As IFeature = pList(0)
            Dim pCandidate As New clsCandidate
            pCandidate.Feature = pFeature
            mdlShared.Candidate_EventSelect = pCandidate
            Dim sTarget As String = CType(pFeature.Class, IDataset).BrowseName
            If EditTarget.cboEditTarget.Items.Contains(sTarget) Then EditTarget.cboEditTarget.SelectedItem = sTarget
            Select Case pFeature.Shape.GeometryType
                Case esriGeometryType.esriGeometryPoint
                    EditTask.cboEditTask.SelectedItem = "Update Point Event"
                Case esriGeometryType.esriGeometryPolyline
                    EditTask.cboEditTask.SelectedItem = "Update Line Event"
                Case esriGeometryType.esriGeometryPolygon
                    EditTask.cboEditTask.SelectedItem = "Update Area Event"
                    pCandidate.Route = Trim(CStr(pFeature.Value(pFeature.Fields.FindField("ReachCode"))))
                    mdlShared.UpdateAreaEvent()
                Case Else
                    Exit Sub
            End Select
            mdlShared.SelEventComplete = True
            Dim pCmdItem As ICommandItem = m_pApp.Document.CommandBars.Find("HEM_Event_Sketch_Tool_10", False, False)
            m_pApp.CurrentTool = pCmdItem
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>Sets the approved field of the selected events to 1, in one operation of the edit session.</summary>
    Private Sub cmdApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApprove.Click
        Dim pEditor As IEditor = Nothing
        Dim bOperation As Boolean = False
        Try
            Dim pList As List(Of IFeature) = SelectedFeatures()
            If pList.Count = 0 Then
                MsgBox("Select the events to approve.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            Dim pUID As New UID
            pUID.Value = EDITOR_CLSID
            pEditor = CType(m_pApp.FindExtensionByCLSID(pUID), IEditor)
            If pEditor.EditState <> esriEditState.esriStateEditing OrElse Not pEditor.EditWorkspace Is CType(m_pFeatureLayer.FeatureClass, IDataset).Workspace Then
                MsgBox("Start editing the events' workspace to approve them.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            pEditor.StartOperation()
            bOperation = True
            For Each pFeature As IFeature In pList
                pFeature.Value(pFeature.Fields.FindField(m_eFieldApproved.ToString)) = 1
                pFeature.Store()
                NewOIDs.Add(pFeature.OID)
            Next
            pEditor.StopOperation("Approve Events")
            bOperation = False
            UpdateDataGrid()
            NewOIDs.RemoveAll()
        Catch ex As COMException
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            If bOperation Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Grid"
    ''' <summary>Queries the layer's listed events into the grid.</summary>
    Private Sub FillGrid()
        Try
            m_bFilling = True
            m_pDataTable = New DataTable("Events")
            If m_pFeatureLayer Is Nothing Then Exit Sub
            Dim pFeatureClass As IFeatureClass = m_pFeatureLayer.FeatureClass
            m_pDataTable.Columns.Add("OBJECTID", GetType(Integer))
            m_pDataTable.Columns.Add("Permanent_Identifier", GetType(String))
            m_pDataTable.Columns.Add(If(pFeatureClass.Fields.FindField("ReachCode") > -1, "ReachCode", "FReachCode"), GetType(String))
            For Each eField As ehem_FieldName In m_eQCFields
                Dim iField As Integer = pFeatureClass.Fields.FindField(eField.ToString)
                If iField < 0 Then Continue For
                Select Case pFeatureClass.Fields.Field(iField).Type
                    Case esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeSingle
                        m_pDataTable.Columns.Add(eField.ToString, GetType(Double))
                    Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger
                        m_pDataTable.Columns.Add(eField.ToString, GetType(Integer))
                    Case Else
                        m_pDataTable.Columns.Add(eField.ToString, GetType(String))
                End Select
            Next
            m_pDataTable.PrimaryKey = New DataColumn() {m_pDataTable.Columns("OBJECTID")}

            Dim pQF As IQueryFilter = New QueryFilter
            pQF.WhereClause = m_eFieldListed.ToString & " IS NOT NULL"
            If Not chkShowApproved.Checked Then pQF.WhereClause &= String.Format(" AND ({0} IS NULL OR {0} = 0)", m_eFieldApproved.ToString)
            Dim pCursor As IFeatureCursor = pFeatureClass.Search(pQF, False)
            Dim pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                FillRow(m_pDataTable.NewRow, pFeature)
                pFeature = pCursor.NextFeature
            Loop
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            dgvEvents.DataSource = m_pDataTable
            dgvEvents.ClearSelection()
            ShowCount()
            m_bFilling = False
        End Try
    End Sub

    ''' <summary>Refreshes the grid without requerying database: the rows of the events in NewOIDs are read again
    ''' (added when the event is new to the list, dropped when it no longer exists).</summary>
    Public Sub UpdateDataGrid()
        Try
            If m_pFeatureLayer Is Nothing OrElse m_pDataTable Is Nothing Then Exit Sub
            m_bFilling = True
            For Each iOID As Integer In NewOIDs
                Dim pFeature As IFeature = Nothing
                Try
                    pFeature = m_pFeatureLayer.FeatureClass.GetFeature(iOID)
                Catch
                    pFeature = Nothing
                End Try
                Dim pDataRow As DataRow = m_pDataTable.Rows.Find(iOID)
                If pFeature Is Nothing Then
                    If pDataRow IsNot Nothing Then pDataRow.Delete()
                ElseIf pDataRow IsNot Nothing Then
                    FillRow(pDataRow, pFeature)
                ElseIf Not IsDBNull(pFeature.Value(pFeature.Fields.FindField(m_eFieldListed.ToString))) Then
                    FillRow(m_pDataTable.NewRow, pFeature)
                End If
            Next
            m_pDataTable.AcceptChanges()
            ShowCount()
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            m_bFilling = False
        End Try
    End Sub

    ''' <summary>Writes the event's values into the row (and adds a new row to the table).</summary>
    Private Sub FillRow(ByVal pDataRow As DataRow, ByVal pFeature As IFeature)
        For Each pColumn As DataColumn In m_pDataTable.Columns
            Dim iField As Integer = pFeature.Fields.FindField(pColumn.ColumnName)
            If pColumn.ColumnName = "OBJECTID" Then
                pDataRow(pColumn) = pFeature.OID
            ElseIf iField > -1 Then
                pDataRow(pColumn) = pFeature.Value(iField)
            End If
        Next
        If pDataRow.RowState = DataRowState.Detached Then m_pDataTable.Rows.Add(pDataRow)
    End Sub

    Private Sub ShowCount()
        lblCount.Text = String.Format("{0} event(s) to review", m_pDataTable.Rows.Count)
    End Sub

    Private Function SelectedFeatures() As List(Of IFeature)
        Dim pList As New List(Of IFeature)
        For Each pGridRow As DataGridViewRow In dgvEvents.SelectedRows
            Dim pDataRowView As DataRowView = TryCast(pGridRow.DataBoundItem, DataRowView)
            If pDataRowView Is Nothing Then Continue For
            pList.Add(m_pFeatureLayer.FeatureClass.GetFeature(CInt(pDataRowView("OBJECTID"))))
        Next
        Return pList
    End Function
#End Region

End Class
