Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Modal setup of source feature ID capture: where the IDs come from.
''' </summary>
''' <remarks>OK writes SrcFeatIDInputType ("TEXT", "DBF" or "NOFILE"), SrcFeatIDWSPath (the folder),
''' SrcFeatIDInputName and, for a dBASE table, SrcFeatIDFieldName, then turns capture on
''' (CalcSrcFeatID and SrcFeatIdIsSet). frmSrcFeatID reads these for each event created. Cancel
''' and closing the window leave capture off.</remarks>
Public Class frmGetSrcFeatIDTab

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmGetSrcFeatIDTab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The last source chosen is offered again.
            Select Case If(SrcFeatIDInputType, "").ToUpper
                Case "DBF"
                    rdoDBF.Checked = True
                Case "NOFILE"
                    rdoNoFile.Checked = True
                Case Else
                    rdoText.Checked = True
            End Select
            If Not String.IsNullOrEmpty(SrcFeatIDWSPath) AndAlso Not String.IsNullOrEmpty(SrcFeatIDInputName) Then
                txtFile.Text = Path.Combine(SrcFeatIDWSPath, SrcFeatIDInputName)
                If rdoDBF.Checked AndAlso Not txtFile.Text.EndsWith(".dbf", StringComparison.OrdinalIgnoreCase) Then txtFile.Text &= ".dbf"
            End If
            SetControls()
            If rdoDBF.Checked AndAlso cboField.FindStringExact(SrcFeatIDFieldName) > -1 Then cboField.SelectedIndex = cboField.FindStringExact(SrcFeatIDFieldName)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub rdoSource_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoText.CheckedChanged, rdoDBF.CheckedChanged, rdoNoFile.CheckedChanged
        SetControls()
        If rdoDBF.Checked Then LoadFields()
    End Sub

    ''' <summary>
    ''' The file is needed for a text file or a dBASE table, the field only for a dBASE table.
    ''' </summary>
    Private Sub SetControls()
        txtFile.Enabled = Not rdoNoFile.Checked
        cmdBrowse.Enabled = Not rdoNoFile.Checked
        cboField.Enabled = rdoDBF.Checked
        If Not rdoDBF.Checked Then cboField.Items.Clear()
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Try
            Using dlg As New OpenFileDialog
                If rdoDBF.Checked Then
                    dlg.Filter = "dBASE tables (*.dbf)|*.dbf"
                Else
                    dlg.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                End If
                dlg.Title = "HEM: Source_FeatureID list"
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                txtFile.Text = dlg.FileName
            End Using
            If rdoDBF.Checked Then LoadFields()
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub txtFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFile.TextChanged
        If rdoDBF.Checked Then LoadFields()
    End Sub

    ''' <summary>
    ''' Lists the text and number fields of the dBASE table named in txtFile.
    ''' </summary>
    Private Sub LoadFields()
        cboField.Items.Clear()
        Dim pTable As ITable = OpenDbf(txtFile.Text.Trim)
        If pTable Is Nothing Then Exit Sub
        For i As Integer = 0 To pTable.Fields.FieldCount - 1
            Dim pField As IField = pTable.Fields.Field(i)
            Select Case pField.Type
                Case esriFieldType.esriFieldTypeString, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeDouble
                    cboField.Items.Add(pField.Name)
            End Select
        Next
        If cboField.Items.Count = 1 Then cboField.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Opens a dBASE table the way frmSrcFeatID does: a shapefile workspace on its folder, the
    ''' table by its name without extension. Nothing when it cannot be opened.
    ''' </summary>
    Private Function OpenDbf(ByVal sFile As String) As ITable
        Try
            If sFile = "" OrElse Not File.Exists(sFile) Then Return Nothing
            Dim pWorkspaceFactory As IWorkspaceFactory = New ShapefileWorkspaceFactoryClass
            Dim pPropertySet As IPropertySet = New PropertySetClass
            pPropertySet.SetProperty("DATABASE", Path.GetDirectoryName(sFile))
            Dim pFeatureWorkspace As IFeatureWorkspace = pWorkspaceFactory.Open(pPropertySet, 0)
            Return pFeatureWorkspace.OpenTable(Path.GetFileNameWithoutExtension(sFile))
        Catch COMExc As COMException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim sFile As String = txtFile.Text.Trim

            If rdoNoFile.Checked Then
                SrcFeatIDInputType = "NOFILE"
                SrcFeatIDWSPath = ""
                SrcFeatIDInputName = ""
                SrcFeatIDFieldName = ""
            ElseIf rdoText.Checked Then
                If sFile = "" OrElse Not File.Exists(sFile) Then
                    MsgBox("Select an existing text file of Source_FeatureIDs, one a line.", MsgBoxStyle.Information, "HEM: Source_FeatureID")
                    Exit Sub
                End If
                SrcFeatIDInputType = "TEXT"
                SrcFeatIDWSPath = Path.GetDirectoryName(Path.GetFullPath(sFile))
                SrcFeatIDInputName = Path.GetFileName(sFile)
                SrcFeatIDFieldName = ""
            Else
                If OpenDbf(sFile) Is Nothing Then
                    MsgBox("Select an existing dBASE table of Source_FeatureIDs.", MsgBoxStyle.Information, "HEM: Source_FeatureID")
                    Exit Sub
                End If
                If cboField.SelectedIndex < 0 Then
                    MsgBox("Select the field that holds the Source_FeatureIDs.", MsgBoxStyle.Information, "HEM: Source_FeatureID")
                    Exit Sub
                End If
                SrcFeatIDInputType = "DBF"
                SrcFeatIDWSPath = Path.GetDirectoryName(Path.GetFullPath(sFile))
                SrcFeatIDInputName = Path.GetFileNameWithoutExtension(sFile)
                SrcFeatIDFieldName = CStr(cboField.SelectedItem)
            End If

            ' An ID picked from an earlier source is not offered as the previous one.
            SrcFeatID = ""
            SrcFeatIDCancel = False
            CalcSrcFeatID = True
            SrcFeatIdIsSet = True
            ' The result ends ShowDialog; the choice lives in the shared settings.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' No source: capture stays off, so no event asks for an ID.
        CalcSrcFeatID = False
        SrcFeatIdIsSet = False
        SrcFeatIDCancel = True
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmGetSrcFeatIDTab_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing the window counts as Cancel.
        If e.CloseReason = CloseReason.UserClosing AndAlso Not SrcFeatIdIsSet Then
            CalcSrcFeatID = False
            SrcFeatIDCancel = True
        End If
    End Sub

End Class
