''' <summary>
''' A DataGrid text column that asks its SetCellFormat handlers for the brush and font of each
''' cell before drawing it.
''' </summary>
Public Class FormattableTextBoxColumn
    Inherits DataGridTextBoxColumn

    Public Event SetCellFormat As FormatCellEventHandler

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Dim e As New DataGridFormatCellEventArgs(rowNum, Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me))
        RaiseEvent SetCellFormat(Me, e)
        Dim oldFont As Font = Me.DataGridTableStyle.DataGrid.Font
        If e.TextFont IsNot Nothing Then Me.DataGridTableStyle.DataGrid.Font = e.TextFont
        Try
            MyBase.Paint(g, bounds, source, rowNum, backBrush, If(e.ForeBrush, foreBrush), alignToRight)
        Finally
            If e.TextFont IsNot Nothing Then Me.DataGridTableStyle.DataGrid.Font = oldFont
        End Try
    End Sub
End Class
