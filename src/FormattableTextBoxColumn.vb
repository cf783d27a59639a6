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
        If e.TextFont Is Nothing Then
            MyBase.Paint(g, bounds, source, rowNum, backBrush, If(e.ForeBrush, foreBrush), alignToRight)
            Exit Sub
        End If
        ' The cell is drawn here in its own font: changing the grid's font while it paints would
        ' make it paint again without end.
        Dim value As Object = GetColumnValueAtRow(source, rowNum)
        Dim sText As String = If(value Is Nothing OrElse IsDBNull(value), NullText, value.ToString())
        g.FillRectangle(backBrush, bounds)
        Using format As New StringFormat(StringFormatFlags.NoWrap)
            If Alignment = HorizontalAlignment.Right Then format.Alignment = StringAlignment.Far
            If Alignment = HorizontalAlignment.Center Then format.Alignment = StringAlignment.Center
            g.DrawString(sText, e.TextFont, If(e.ForeBrush, foreBrush), New RectangleF(bounds.X, bounds.Y + 2, bounds.Width, bounds.Height - 2), format)
        End Using
    End Sub
End Class
