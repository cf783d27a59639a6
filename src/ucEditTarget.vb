Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' Toolbar control that holds the edit target combo box. Choosing a target remembers it, keeps its
''' shape type and makes only the edit workspace's layers selectable.
''' </summary>
Public Class ucEditTarget
    Inherits UserControl

    Friend WithEvents cboEditTarget As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill, .Width = 200}
    Public Property CompletionNotify As ICompletionNotify

    Public Sub New()
        Me.Size = New Size(200, 21)
        Me.Controls.Add(cboEditTarget)
    End Sub

    Private Sub cboEditTarget_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboEditTarget.SelectedIndexChanged
        Dim sTarget As String = CStr(cboEditTarget.SelectedItem)
        If String.IsNullOrEmpty(sTarget) OrElse Application Is Nothing Then Exit Sub
        PreviousTarget = sTarget
        Dim pFeatureClass As IFeatureClass = GetFCFromTOC("EVENT", sTarget)
        If pFeatureClass IsNot Nothing Then CurrTargetShapeType = pFeatureClass.ShapeType
        ' The edit workspace is known once editing has started; before that no layer is turned off.
        If EditWorkspace IsNot Nothing Then SetSelectableLayers()
        If CompletionNotify IsNot Nothing Then CompletionNotify.SetComplete()
    End Sub
End Class
