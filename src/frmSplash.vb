Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI

Partial Public Class frmSplash

    ''' <summary>
    ''' Shows the caller's version string in the version label, exactly as passed.
    ''' </summary>
    Public Sub New(version As String)


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.lblVersion.Text = version

    End Sub

    Private Sub frmSplash_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    End Sub
End Class
