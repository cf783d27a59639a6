' Stand-in for ArcObjects (ESRI.ArcGIS.DataSourcesGDB): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.DataSourcesGDB

    Public Class AccessWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory2

        Public Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspaceName Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Create
            Return Nothing
        End Function

        Public Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Open
            Return Nothing
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return Nothing
        End Function
    End Class

    Public Class AccessWorkspaceFactoryClass
        Inherits AccessWorkspaceFactory
    End Class

    Public Class FileGDBWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory, ESRI.ArcGIS.Geodatabase.IWorkspaceFactory2

        Public Function Create(ByVal WorkspaceDirectory As String, ByVal Name As String, ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspaceName Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Create
            Return Nothing
        End Function

        Public Function Open(ByVal ConnectionProperties As ESRI.ArcGIS.esriSystem.IPropertySet, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.Open
            Return Nothing
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return Nothing
        End Function
    End Class

    Public Class FileGDBWorkspaceFactoryClass
        Inherits FileGDBWorkspaceFactory
    End Class

End Namespace
