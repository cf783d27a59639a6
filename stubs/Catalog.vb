' Stand-in for ArcObjects (ESRI.ArcGIS.Catalog): the Gx objects of the ArcCatalog stand-in's tree (folders, workspaces,
' datasets), its selection and the route filter, written from the calls in src/; not ESRI's library.
'
' GxFolder (a plain folder), GxDatabase (a workspace folder, see Workspace.IsWorkspaceFolder; IGxDatabase.Workspace opens
' it through the FileGDB factory) and GxDataset (a feature dataset, feature class or table; IGxDataset.Dataset) share
' GxObject: Name, FullName (path), Category and Children (read again on every call, so new datasets appear).
' GxSelection holds the selected object; the host calls SetSelected when a tree node is selected, which raises
' OnSelectionChanged.

Namespace ESRI.ArcGIS.Catalog

    Public Delegate Sub IGxSelectionEvents_OnSelectionChangedEventHandler(ByVal Selection As IGxSelection, ByRef initiator As Object)

    ''' <summary>Accepts polyline feature classes that carry M values (a route class), and the containers that may hold them.</summary>
    Public Class GxFilterRoute
        Implements IGxObjectFilter

        Friend Overridable Function Accepts(ByVal obj As IGxObject) As Boolean
            Dim ds = TryCast(obj, GxDataset)
            If ds Is Nothing OrElse ds.DatasetType <> ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass Then Return False
            Dim fc = TryCast(ds.Dataset, ESRI.ArcGIS.Geodatabase.FeatureClass)
            Return fc IsNot Nothing AndAlso fc.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline AndAlso fc.MAware
        End Function
    End Class

    Public Class GxFilterRouteClass
        Inherits GxFilterRoute
    End Class

    ''' <summary>The selection of a catalog tree: one object (or none).</summary>
    Public Class GxSelection
        Implements IGxSelection, IGxSelectionEvents_Event

        Public Event OnSelectionChanged As IGxSelectionEvents_OnSelectionChangedEventHandler Implements IGxSelectionEvents_Event.OnSelectionChanged

        ''' <summary>The selected object (Nothing when none).</summary>
        Public ReadOnly Property Location As IGxObject

        ''' <summary>Selects an object and raises OnSelectionChanged when it differs from the one selected.</summary>
        Friend Sub SetSelected(ByVal obj As IGxObject, ByVal initiator As Object)
            If obj Is _Location Then Return
            _Location = obj
            RaiseEvent OnSelectionChanged(Me, initiator)
        End Sub
    End Class

    Public Class GxSelectionClass
        Inherits GxSelection
    End Class

    Public Interface IEnumGxObject
        Function [Next]() As IGxObject
    End Interface

    Public Interface IGxDatabase
        ReadOnly Property Workspace As ESRI.ArcGIS.Geodatabase.IWorkspace
    End Interface

    Public Interface IGxDataset
        ReadOnly Property Dataset As ESRI.ArcGIS.Geodatabase.IDataset
    End Interface

    Public Interface IGxObject
    End Interface

    Public Interface IGxObjectFilter
    End Interface

    Public Interface IGxSelection
    End Interface

    Public Interface IGxSelectionEvents_Event
        Event OnSelectionChanged As IGxSelectionEvents_OnSelectionChangedEventHandler
    End Interface

    ''' <summary>An IEnumGxObject over a list.</summary>
    Public Class EnumGxObject
        Implements IEnumGxObject

        Private ReadOnly _items As List(Of IGxObject)
        Private _index As Integer

        Public Sub New(ByVal items As IEnumerable(Of IGxObject))
            _items = items.ToList()
        End Sub

        Public Function [Next]() As IGxObject Implements IEnumGxObject.Next
            If _index >= _items.Count Then Return Nothing
            _index += 1
            Return _items(_index - 1)
        End Function
    End Class

    ''' <summary>What the tree nodes of the ArcCatalog stand-in hold.</summary>
    Public MustInherit Class GxObject
        Implements IGxObject

        Public Property Name As String
        ''' <summary>The path: a folder's path, or the workspace's path and the dataset name.</summary>
        Public Property FullName As String
        Public MustOverride ReadOnly Property Category As String

        Public Overridable Function Children() As List(Of GxObject)
            Return New List(Of GxObject)
        End Function

        ''' <summary>The object for a folder: a GxDatabase for a workspace folder, else a GxFolder.</summary>
        Public Shared Function ForFolder(ByVal path As String) As GxObject
            Dim full As String = IO.Path.GetFullPath(path.Replace("\"c, IO.Path.DirectorySeparatorChar))
            If full.Length > 1 Then full = full.TrimEnd(IO.Path.DirectorySeparatorChar)
            Dim name As String = IO.Path.GetFileName(full)
            If name = "" Then name = full
            If ESRI.ArcGIS.Geodatabase.Workspace.IsWorkspaceFolder(full) Then Return New GxDatabase With {.Name = name, .FullName = full}
            Return New GxFolder With {.Name = name, .FullName = full}
        End Function

        Public Overrides Function ToString() As String
            Return FullName
        End Function
    End Class

    ''' <summary>A plain folder: its subfolders (workspace folders as databases).</summary>
    Public Class GxFolder
        Inherits GxObject

        Public Overrides ReadOnly Property Category As String
            Get
                Return "Folder"
            End Get
        End Property

        Public Overrides Function Children() As List(Of GxObject)
            If Not IO.Directory.Exists(FullName) Then Return New List(Of GxObject)
            Return IO.Directory.GetDirectories(FullName).Where(Function(d) Not IO.Path.GetFileName(d).StartsWith(".")).
                OrderBy(Function(d) d, StringComparer.OrdinalIgnoreCase).Select(Function(d) ForFolder(d)).ToList()
        End Function
    End Class

    ''' <summary>A workspace folder: its feature datasets, then its feature classes and tables outside a dataset.</summary>
    Public Class GxDatabase
        Inherits GxObject
        Implements IGxDatabase

        Private _workspace As ESRI.ArcGIS.Geodatabase.IWorkspace

        Public Overrides ReadOnly Property Category As String
            Get
                Return "File Geodatabase"
            End Get
        End Property

        Public ReadOnly Property Workspace As ESRI.ArcGIS.Geodatabase.IWorkspace Implements IGxDatabase.Workspace
            Get
                If _workspace Is Nothing Then _workspace = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(FullName, 0)
                Return _workspace
            End Get
        End Property

        Public Overrides Function Children() As List(Of GxObject)
            Dim result As New List(Of GxObject)
            For Each t In {ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset, ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTTable}
                For Each n In GxDataset.Names(Workspace.DatasetNames(t))
                    result.Add(New GxDataset(Workspace, n.Name, t, FullName))
                Next
            Next
            Return result
        End Function
    End Class

    ''' <summary>A feature dataset (its children are its feature classes), a feature class or a table.</summary>
    Public Class GxDataset
        Inherits GxObject
        Implements IGxDataset

        Private ReadOnly _workspace As ESRI.ArcGIS.Geodatabase.IWorkspace
        Public ReadOnly Property DatasetType As ESRI.ArcGIS.Geodatabase.esriDatasetType

        Public Sub New(ByVal workspace As ESRI.ArcGIS.Geodatabase.IWorkspace, ByVal name As String, ByVal type As ESRI.ArcGIS.Geodatabase.esriDatasetType, ByVal parentPath As String)
            _workspace = workspace
            Me.Name = name
            DatasetType = type
            FullName = parentPath & IO.Path.DirectorySeparatorChar & name
        End Sub

        Public Overrides ReadOnly Property Category As String
            Get
                Select Case DatasetType
                    Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset : Return "Feature Dataset"
                    Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass : Return "Feature Class"
                    Case Else : Return "Table"
                End Select
            End Get
        End Property

        ''' <summary>Opened from the workspace on every call (a dataset deleted since gives Nothing).</summary>
        Public ReadOnly Property Dataset As ESRI.ArcGIS.Geodatabase.IDataset Implements IGxDataset.Dataset
            Get
                Dim fw = CType(_workspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
                Try
                    Select Case DatasetType
                        Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset : Return fw.OpenFeatureDataset(Name)
                        Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass : Return CType(fw.OpenFeatureClass(Name), ESRI.ArcGIS.Geodatabase.IDataset)
                        Case Else : Return CType(fw.OpenTable(Name), ESRI.ArcGIS.Geodatabase.IDataset)
                    End Select
                Catch ex As Runtime.InteropServices.COMException
                    Return Nothing
                End Try
            End Get
        End Property

        Public Overrides Function Children() As List(Of GxObject)
            Dim result As New List(Of GxObject)
            If DatasetType <> ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset Then Return result
            For Each n In Names(_workspace.DatasetNames(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset))
                If Not String.Equals(n.Name, Name, StringComparison.OrdinalIgnoreCase) Then Continue For
                For Each c In Names(n.SubsetNames)
                    result.Add(New GxDataset(_workspace, c.Name, ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, FullName))
                Next
            Next
            Return result
        End Function

        Friend Shared Iterator Function Names(ByVal en As ESRI.ArcGIS.Geodatabase.IEnumDatasetName) As IEnumerable(Of ESRI.ArcGIS.Geodatabase.IDatasetName)
            If en Is Nothing Then Return
            en.Reset()
            Dim n = en.Next()
            Do While n IsNot Nothing
                Yield n
                n = en.Next()
            Loop
        End Function
    End Class

End Namespace
