Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Modal choice of the fields that link imported features to their new events.
''' </summary>
''' <remarks>The import commands set FromLinkFC and ToLinkFC, show the form, then read
''' LinkFieldCancelled, FromLinkField, ToLinkField and StopImport once ShowDialog returns. No Link
''' and closing the window import without link values; Stop Import ends the import.</remarks>
Public Class frmLinkFields

    ''' <summary>The feature class the imported features come from.</summary>
    Public Property FromLinkFC As IFeatureClass
    ''' <summary>The target event feature class.</summary>
    Public Property ToLinkFC As IFeatureClass
    ''' <summary>True unless Link was pressed with both fields chosen.</summary>
    Public Property LinkFieldCancelled As Boolean = True
    ''' <summary>The source field whose value is copied; "" without a link.</summary>
    Public Property FromLinkField As String = ""
    ''' <summary>The target field that receives the value; "" without a link.</summary>
    Public Property ToLinkField As String = ""
    ''' <summary>True only after Stop Import.</summary>
    Public Property StopImport As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmLinkFields_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LinkFieldCancelled = True
            StopImport = False
            FromLinkField = ""
            ToLinkField = ""
            cboFromField.Items.Clear()
            cboToField.Items.Clear()

            If Not FromLinkFC Is Nothing Then
                lblFrom.Text = "Source field (" & CType(FromLinkFC, IDataset).Name & "):"
                For i As Integer = 0 To FromLinkFC.Fields.FieldCount - 1
                    Dim pField As IField = FromLinkFC.Fields.Field(i)
                    ' A shape holds no value a link field can take.
                    If pField.Type <> esriFieldType.esriFieldTypeGeometry Then cboFromField.Items.Add(pField.Name)
                Next
            End If

            If Not ToLinkFC Is Nothing Then
                lblTo.Text = "Target field (" & CType(ToLinkFC, IDataset).Name & "):"
                For i As Integer = 0 To ToLinkFC.Fields.FieldCount - 1
                    Dim pField As IField = ToLinkFC.Fields.Field(i)
                    ' CalcLinkField writes only integer, small-integer and string targets.
                    If pField.Editable AndAlso (pField.Type = esriFieldType.esriFieldTypeInteger OrElse _
                                                pField.Type = esriFieldType.esriFieldTypeSmallInteger OrElse _
                                                pField.Type = esriFieldType.esriFieldTypeString) Then
                        cboToField.Items.Add(pField.Name)
                    End If
                Next
            End If

        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If cboFromField.SelectedIndex < 0 OrElse cboToField.SelectedIndex < 0 Then
            MsgBox("Select a source field and a target field, or choose No Link.", MsgBoxStyle.Information, "HEM: Link Fields")
            Exit Sub
        End If
        FromLinkField = CStr(cboFromField.SelectedItem)
        ToLinkField = CStr(cboToField.SelectedItem)
        LinkFieldCancelled = False
        StopImport = False
        ' The result ends ShowDialog and keeps the form, so the caller can still read the choice.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdNoLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNoLink.Click
        FromLinkField = ""
        ToLinkField = ""
        LinkFieldCancelled = True
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        FromLinkField = ""
        ToLinkField = ""
        LinkFieldCancelled = True
        StopImport = True
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
