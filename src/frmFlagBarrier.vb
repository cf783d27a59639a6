
''' <summary>
''' Modal choice between adding flags or barriers.
''' </summary>
Public Class frmFlagBarrier
    Inherits Form

    Public Property FlagOrBarrier As String = ""

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
