' Stand-in for ArcObjects (ESRI.ArcGIS.DataSourcesGDB): workspace factories of the stand-in's folder format; not ESRI's library.

Namespace ESRI.ArcGIS.DataSourcesGDB

    ''' <summary>Opens and creates the stand-in's workspace folders (format: stubs/Geodatabase/Workspace.vb); Create adds ".mdb".</summary>
    <System.Runtime.InteropServices.ProgId("esriDataSourcesGDB.AccessWorkspaceFactory")>
    Public Class AccessWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory2

        ''' <summary>
        ''' In this stub, Create makes a folder whose name ends in ".mdb", and Open and OpenFromFile
        ''' open such folders. In ArcObjects, this factory creates and opens personal geodatabase
        ''' files instead.
        ''' </summary>
        Public Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspaceName Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Create
            Return ESRI.ArcGIS.Geodatabase.Workspace.CreateFolder(WorkspaceDirectory, Name, ".mdb")
        End Function

        Public Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Open
            Return ESRI.ArcGIS.Geodatabase.Workspace.OpenFolder(ESRI.ArcGIS.Geodatabase.Workspace.PathOf(ConnectionProperties), False)
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return ESRI.ArcGIS.Geodatabase.Workspace.OpenFolder(fileName, False)
        End Function
    End Class

    Public Class AccessWorkspaceFactoryClass
        Inherits AccessWorkspaceFactory
    End Class

    ''' <summary>Opens and creates the stand-in's workspace folders (format: stubs/Geodatabase/Workspace.vb); Create adds ".gdb".</summary>
    <System.Runtime.InteropServices.ProgId("esriDataSourcesGDB.FileGDBWorkspaceFactory")>
    Public Class FileGDBWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory2

        Public Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspaceName Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Create
            Return ESRI.ArcGIS.Geodatabase.Workspace.CreateFolder(WorkspaceDirectory, Name, ".gdb")
        End Function

        Public Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Open
            Return ESRI.ArcGIS.Geodatabase.Workspace.OpenFolder(ESRI.ArcGIS.Geodatabase.Workspace.PathOf(ConnectionProperties), False)
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return ESRI.ArcGIS.Geodatabase.Workspace.OpenFolder(fileName, False)
        End Function
    End Class

    Public Class FileGDBWorkspaceFactoryClass
        Inherits FileGDBWorkspaceFactory
    End Class

End Namespace
