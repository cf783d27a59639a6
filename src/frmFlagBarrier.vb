
''' <summary>
''' Modal choice between adding flags or barriers. The command shows the default instance and reads
''' FlagOrBarrier after it closes: "FLAG" or "BARRIER" after OK, "" after Cancel or the close box.
''' </summary>
Public Class frmFlagBarrier

    ''' <summary>
    ''' "FLAG", "BARRIER", or "" when the dialog was cancelled. Never Nothing.
    ''' </summary>
    Public Property FlagOrBarrier As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If rdoBarrier.Checked Then
                FlagOrBarrier = "BARRIER"
            Else
                FlagOrBarrier = "FLAG"
            End If
            ' A modal form is hidden, not disposed, by closing, so the default instance keeps the value
            ' for the caller.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The default instance is shown again on the next click, so every close other than OK blanks the
    ''' previous answer.
    ''' </summary>
    Private Sub frmFlagBarrier_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> DialogResult.OK Then
            FlagOrBarrier = ""
        End If
    End Sub

    Private Sub frmFlagBarrier_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        cmdOK.Focus()
    End Sub
End Class
