Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' Toolbar control that holds the edit target combo box.
''' </summary>
Public Class ucEditTarget
    Inherits UserControl

    Friend WithEvents cboEditTarget As New ComboBox
    Public Property CompletionNotify As ICompletionNotify

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
