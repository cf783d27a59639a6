Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Modal choice of the fields that link imported features to their new events.
''' </summary>
Public Class frmLinkFields
    Inherits Form

    Public Property FromLinkFC As IFeatureClass
    Public Property ToLinkFC As IFeatureClass
    Public Property LinkFieldCancelled As Boolean = True
    Public Property FromLinkField As String = ""
    Public Property ToLinkField As String = ""
    Public Property StopImport As Boolean = False

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
