''' <summary>
''' Signature for cell-formatting event handlers, which receive the sender and a
''' DataGridFormatCellEventArgs describing the cell.
''' </summary>
Public Delegate Sub FormatCellEventHandler(ByVal sender As Object, ByVal e As DataGridFormatCellEventArgs)
