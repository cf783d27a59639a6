Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' Toolbar control that holds the edit task combo box.
''' </summary>
Public Class ucEditTask
    Inherits UserControl

    Friend WithEvents cboEditTask As New ComboBox
    Public Property CompletionNotify As ICompletionNotify

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
