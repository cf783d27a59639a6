
''' <summary>
''' Modal choice of the configuration keyword for new tables.
''' </summary>
Public Class frmGetConfigKeyword
    Inherits Form

    Friend WithEvents cboKeyword As New ComboBox
    Public Property OK As Boolean = False
    Public Property Keyword As String = ""

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
