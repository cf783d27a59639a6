
''' <summary>
''' Modal setup of source feature ID capture: where the IDs come from.
''' </summary>
Public Class frmGetSrcFeatIDTab
    Inherits Form

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
