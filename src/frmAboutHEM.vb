' A partial Windows Forms class for the HEM about dialog. Its constructor builds the
' designer-generated controls. Its two link-click handlers pass any exception to the shared
' logError routine, with no extra context.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports VELVATEC.EVVALIN.DORDEZO.mdlShared

Partial Public Class frmAboutHEM

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub linkVisitHEMWebHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
        Catch ex As Exception
            logError(ex, Nothing)
        End Try
    End Sub

    Private Sub linkOpenLocalHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
        Catch ex As Exception
            logError(ex, Nothing)
        End Try
    End Sub

End Class
