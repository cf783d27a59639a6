''' <summary>
''' Arguments of FormattableTextBoxColumn.SetCellFormat: the cell being drawn, and the brush and
''' font a handler may set for it (Nothing keeps the column's own).
''' </summary>
Public Class DataGridFormatCellEventArgs
    Inherits EventArgs

    Public Sub New(ByVal row As Integer, ByVal column As Integer)
        Me.Row = row
        Me.Column = column
    End Sub

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Column As Integer
    Public Property ForeBrush As Brush
    Public Property TextFont As Font
End Class
