' Lets the user pick one geodatabase version from a list filled from the IEnumVersionInfo given
' through EnumVer, and returns the name through SelVer. Text comparison makes string comparisons
' in this file case-insensitive. The chosen name is kept only when OK closes the form with a
' selection; Cancel, the close box or any other close clears it, and the OK flag is reset on each
' close.
Option Compare Text
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Public Class frmSelVer

    Private _sVersion As String
    Private _pEnumVersionInfo As IEnumVersionInfo
    Private _bOK As Boolean

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        _sVersion = ""
        Me.Close()

    End Sub


    Private Sub frmSelVer_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Any close other than OK means no version was chosen.
        If Not _bOK Then _sVersion = ""
        ' Clearing the flag means that if this same form instance is shown again, OK is again
        ' needed to keep a choice.
        _bOK = False

    End Sub


    Private Sub lstVer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstVer.SelectedIndexChanged

        _sVersion = lstVer.SelectedItem.ToString

    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If _sVersion = "" Then
            MsgBox("Must select one version.", MsgBoxStyle.Information, "HEM: Sync Database")
            Exit Sub
        End If

        _bOK = True
        Me.Close()

    End Sub


    Private Sub frmSelVer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Try

                ' EnumVer must be set before the form loads. Reset rewinds the enumerator so that
                ' a reused one still lists every version from the start.
                _pEnumVersionInfo.Reset()
                Dim pVersionInfo As IVersionInfo = _pEnumVersionInfo.Next()

                Do Until pVersionInfo Is Nothing
                    lstVer.Items.Add(pVersionInfo.VersionName)
                    pVersionInfo = _pEnumVersionInfo.Next()
                Loop

                If lstVer.Items.Count = 0 Then Exit Sub

                ' Selecting the first entry fires SelectedIndexChanged, which stores its name, so
                ' OK works without a click. An empty list leaves the name unset, and OK then shows
                ' the message unless SelVer was already set.
                lstVer.SelectedIndex = 0

            Catch err As COMException

                showErrorMessage(True, err, "COM Error.", Nothing)
                Exit Sub

            Catch er As Exception

                showErrorMessage(True, er, "HEM Error", Nothing)

            Finally


            End Try

    End Sub

#Region "Properties"
    Public Property EnumVer() As ESRI.ArcGIS.Geodatabase.IEnumVersionInfo
        Get
            Return Me._pEnumVersionInfo
        End Get
        Set(ByVal value As ESRI.ArcGIS.Geodatabase.IEnumVersionInfo)
            Me._pEnumVersionInfo = value
        End Set
    End Property

    Public Property SelVer() As String
        Get
            Return Me._sVersion
        End Get
        Set(ByVal value As String)
            Me._sVersion = value
        End Set
    End Property
#End Region

End Class
