' Stand-in for ArcObjects (ESRI.ArcGIS.DataSourcesFile): the shapefile workspace factory, opening the stand-in's folder format (a table per XML file); not ESRI's library.

Namespace ESRI.ArcGIS.DataSourcesFile

    ''' <summary>Opens and creates the stand-in's workspace folders (format: stubs/Geodatabase/Workspace.vb); a workspace here is any folder.</summary>
    <System.Runtime.InteropServices.ProgId("esriDataSourcesFile.ShapefileWorkspaceFactory")>
    Public Class ShapefileWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory2

        Public Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspaceName Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Create
            Return ESRI.ArcGIS.Geodatabase.Workspace.CreateFolder(WorkspaceDirectory, Name, "")
        End Function

        Public Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Open
            Return ESRI.ArcGIS.Geodatabase.Workspace.OpenFolder(ESRI.ArcGIS.Geodatabase.Workspace.PathOf(ConnectionProperties), True)
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return ESRI.ArcGIS.Geodatabase.Workspace.OpenFolder(fileName, True)
        End Function
    End Class

    Public Class ShapefileWorkspaceFactoryClass
        Inherits ShapefileWorkspaceFactory
    End Class

End Namespace
