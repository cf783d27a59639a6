Imports ESRI.ArcGIS.Framework

''' <summary>
''' Batch synchronization of events with the hydrography network.
''' </summary>
Public Class frmSyncDatabase
    Inherits Form

    Public Property Application As IApplication

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
