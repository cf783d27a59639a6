Imports ESRI.ArcGIS.Framework

''' <summary>
''' Review of events changed by the batch synchronization (QA/QC).
''' </summary>
Public Class frmQAQC
    Inherits Form

    Friend WithEvents dgvSyncEvts As New DataGridView
    Public Property Application As IApplication
    Public NewOIDs As New OIDList

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Refreshes the grid without requerying the database.</summary>
    Public Sub UpdateDataGrid()
        Throw New NotImplementedException()
    End Sub
End Class
