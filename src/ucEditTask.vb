Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' Toolbar control that holds the edit task combo box. Choosing a task reloads the targets whose
''' shape fits it.
''' </summary>
Public Class ucEditTask
    Inherits UserControl

    Friend WithEvents cboEditTask As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill, .Width = 230}
    Public Property CompletionNotify As ICompletionNotify

    Public Sub New()
        Me.Size = New Size(230, 21)
        Me.Controls.Add(cboEditTask)
    End Sub

    ''' <summary>The target shape a task works on, as LoadEditTargets takes it ("" = any).</summary>
    Public Shared Function TargetTypeOfTask(ByVal sTask As String) As String
        Select Case sTask
            Case "Create Point Event", "Update Point Event"
                Return "POINT"
            Case "Create Line Event", "Update Line Event", "Create Multiple Events Upstream", "Create Multiple Events Downstream", "Measure Linear Distance"
                Return "LINE"
            Case "Create Area Event - Entire Waterbody", "Create Area Event - Partial Waterbody", "Update Area Event"
                Return "AREA"
            Case "Merge Events", "Split Event"
                Return "LINE/AREA"
            Case Else
                Return ""
        End Select
    End Function

    Private Sub cboEditTask_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboEditTask.SelectedIndexChanged
        If cboEditTask.SelectedItem Is Nothing OrElse EditTarget Is Nothing OrElse Application Is Nothing Then Exit Sub
        LoadEditTargets(TargetTypeOfTask(CStr(cboEditTask.SelectedItem)))
        If CompletionNotify IsNot Nothing Then CompletionNotify.SetComplete()
    End Sub
End Class
