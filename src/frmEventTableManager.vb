Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' ArcCatalog window that lists, adds and deletes the HEM event tables of a geodatabase.
''' </summary>
Public Class frmEventTableManager
    Inherits Form

    Public m_pTableHEM As ITable
    Public m_pGxDatabaseConnected As IGxDatabase
    Public m_pWorkspace As IWorkspace
    Friend WithEvents tvEFC As New TreeView
    Friend WithEvents menuAddNew As New ToolStripMenuItem
    Friend WithEvents menuDeleteMain As New ToolStripMenuItem

    Public Sub New(ByVal pApp As IApplication, ByVal pWorkspace As IWorkspace)
        Throw New NotImplementedException()
    End Sub

    Public Sub LoadEventTableTree()
        Throw New NotImplementedException()
    End Sub
End Class
