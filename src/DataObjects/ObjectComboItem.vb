' Pairs any object with display text, so a list or combo box shows Text through ToString.
Namespace DataObjects
  Public Class ObjectComboItem
    Public [Object] As Object = Nothing
    Public Text As String = ""
    Public Sub New(ByVal obj As Object, ByVal text As String)
      Me.[Object] = obj
      Me.Text = text
    End Sub


    Public Overrides Function ToString() As String
      Return Me.Text

    End Function
  End Class
End Namespace
