
''' <summary>
''' Modal choice of the configuration keyword for new tables.
''' </summary>
''' <remarks>GetConfigKeyword fills cboKeyword with the workspace's keywords before it shows the
''' form, then reads OK and Keyword once ShowDialog returns.</remarks>
Public Class frmGetConfigKeyword

    ''' <summary>
    ''' True only after OK; Cancel and closing the window leave it False.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' The keyword shown in cboKeyword when OK was pressed; "" otherwise.
    ''' </summary>
    Public Property Keyword As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmGetConfigKeyword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            OK = False
            Keyword = ""
            ' The geodatabase default keyword is offered first when the workspace lists it, so
            ' OK without a choice keeps the default storage.
            If cboKeyword.SelectedIndex < 0 AndAlso cboKeyword.Items.Count > 0 Then
                Dim iDefault As Integer = cboKeyword.FindStringExact("DEFAULTS")
                If iDefault >= 0 Then cboKeyword.SelectedIndex = iDefault
            End If
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Keyword = cboKeyword.Text
        OK = True
        ' The result ends ShowDialog and keeps the form, so the caller can still read OK and Keyword.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Keyword = ""
        OK = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
