Imports ESRI.ArcGIS.Framework

''' <summary>
''' Review of imported events (QC).
''' </summary>
Public Class frmImportToEventsQC
    Inherits Form

    Friend WithEvents dgvReview As New DataGridView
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
