Imports ESRI.ArcGIS.Framework

''' <summary>
''' Batch import of features into HEM events.
''' </summary>
Public Class frmImportToEvents
    Inherits Form

    Public Property Application As IApplication

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
