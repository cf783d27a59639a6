Public Class frmTextInput
    Private _sInput As String = ""
    Private _bUse As Boolean = False

    ''' <summary>
    ''' Cancel leaves any earlier InputText in place; callers should check UseText first.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.UseText = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' OK ends ShowDialog through its result and keeps the form, so the caller can still read InputText and UseText afterwards.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.InputText = Me.txtInput.Text
        Me.UseText = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Public Property UseText() As Boolean
        Set(ByVal value As Boolean)
            _bUse = value
        End Set
        Get
            UseText = _bUse
        End Get
    End Property

    Public Property InputText() As String
        Set(ByVal value As String)
            _sInput = value
        End Set
        Get
            InputText = _sInput
        End Get
    End Property


    ''' <summary>
    ''' Once the form is disposed, UseText reads False whatever was chosen.
    ''' </summary>
    Private Sub frmTextInput_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Me.UseText = False
    End Sub
End Class
