' Stand-in for the ArcCatalog application (IApplication, IGxApplication, ArcCatalog.Application); a plain WinForms window,
' not ESRI's program.
'
' What a start program does:
'   Dim app As New StandIn.Hosts.ArcCatalogApplication()
'   app.OpenWorkspace(folder)                 ' the folder joins the catalog tree (a workspace folder as a database)
'   app.LoadAddIn(GetType(SomeAddInClass).Assembly)   ' learns the component categories
'   app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
'   System.Windows.Forms.Application.Run(app)     ' or app.Show()
' The window: a menu (File, View, Customize), the add-in toolbars, the catalog tree on the left (folders, databases,
' feature datasets, feature classes, tables; its selected node is IGxApplication.SelectedObject and selecting one raises
' GxSelection.OnSelectionChanged), the contents of the selected node on the right, and the status bar
' (IApplication.StatusBar, pane 0), where errors of commands are shown instead of error boxes.

Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace StandIn.Hosts

    Public Class ArcCatalogApplication
        Inherits Form
        Implements IApplication, ESRI.ArcGIS.CatalogUI.IGxApplication, ESRI.ArcGIS.ArcCatalog.Application

        Private ReadOnly _bars As CommandBars
        Private ReadOnly _doc As CatalogDocument
        Private ReadOnly _selection As New GxSelection
        Private ReadOnly _roots As New List(Of GxObject)
        Private ReadOnly _status As StatusBar
        Private ReadOnly _statusLabel As New ToolStripStatusLabel With {.Spring = True, .TextAlign = Drawing.ContentAlignment.MiddleLeft}
        Private ReadOnly _tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False, .Name = "tvCatalog"}
        Private ReadOnly _contents As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .Name = "lvContents"}
        Private ReadOnly _timer As New Timer With {.Interval = 500}
        Private ReadOnly _toolbars As New List(Of ToolStrip)
        Private ReadOnly _loadErrors As New List(Of String)
        Private _currentTool As ICommandItem

        Public Sub New()
            Text = "ArcCatalog (stand-in)"
            Width = 1000
            Height = 650
            _status = New StatusBar(_statusLabel)
            _bars = New CommandBars(Me)
            _doc = New CatalogDocument(_bars)

            _contents.Columns.Add("Name", 260)
            _contents.Columns.Add("Type", 160)
            Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel1}
            split.Panel1.Controls.Add(_tree)
            split.Panel2.Controls.Add(_contents)

            Dim menu As New MenuStrip
            Dim file As New ToolStripMenuItem("File")
            file.DropDownItems.Add("Connect Folder...", Nothing, Sub() AskFolder())
            file.DropDownItems.Add("Exit", Nothing, Sub() Close())
            Dim view As New ToolStripMenuItem("View")
            view.DropDownItems.Add("Refresh", Nothing, Sub() RefreshTree())
            menu.Items.AddRange({file, view, _bars.BuildCustomizeMenu(ArcMapApplication.GxCategories, ArcMapApplication.MxCategories)})
            MainMenuStrip = menu

            Dim statusStrip As New StatusStrip
            statusStrip.Items.Add(_statusLabel)
            Controls.Add(split)
            Controls.Add(menu)
            Controls.Add(statusStrip)

            AddHandler _tree.BeforeExpand, Sub(s, e) FillChildren(e.Node)
            AddHandler _tree.AfterSelect, Sub(s, e) Guarded(Sub() SelectionFromTree(e.Node))
            AddHandler _contents.DoubleClick, AddressOf ContentsDoubleClick
            AddHandler _timer.Tick, Sub() UpdateCommands()
            _timer.Start()
            AddHandler Load, Sub() split.SplitterDistance = 300
        End Sub

        ' ---- the host's own API ----

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _bars
            End Get
        End Property

        ''' <summary>The catalog tree; each node's Tag is its GxObject.</summary>
        Public ReadOnly Property Tree As TreeView
            Get
                Return _tree
            End Get
        End Property

        ''' <summary>The folders OpenWorkspace added (the tree's top nodes).</summary>
        Public ReadOnly Property Roots As List(Of GxObject)
            Get
                Return New List(Of GxObject)(_roots)
            End Get
        End Property

        ''' <summary>The add-in toolbars, in the order AddToolbar added them.</summary>
        Public ReadOnly Property Toolbars As List(Of ToolStrip)
            Get
                Return _toolbars
            End Get
        End Property

        ''' <summary>What went wrong while loading add-ins and toolbars (also shown in the status bar).</summary>
        Public ReadOnly Property LoadErrors As List(Of String)
            Get
                Return _loadErrors
            End Get
        End Property

        ''' <summary>Adds a folder to the tree as a top node (a workspace folder shows as a database) and expands it;
        ''' selects it when selectIt.</summary>
        Public Function OpenWorkspace(ByVal folder As String, Optional ByVal selectIt As Boolean = False) As GxObject
            If Not IO.Directory.Exists(folder.Replace("\"c, IO.Path.DirectorySeparatorChar)) Then Throw New IO.DirectoryNotFoundException("No folder at " & folder)
            Dim root As GxObject = GxObject.ForFolder(folder)
            _roots.Add(root)
            Dim node As TreeNode = MakeNode(root)
            _tree.Nodes.Add(node)
            node.Expand()
            If selectIt Then SelectObject(root)
            _status.Message(0) = root.FullName & " (" & root.Category & ")"
            Return root
        End Function

        ''' <summary>Selects an object's node in the tree (as a click would), or clears the selection for Nothing.</summary>
        Public Sub SelectObject(ByVal obj As IGxObject)
            If obj Is Nothing Then
                _tree.SelectedNode = Nothing
                Guarded(Sub() SelectionFromTree(Nothing))
                Return
            End If
            Dim node As TreeNode = FindNode(_tree.Nodes, obj)
            If node Is Nothing Then Throw New ArgumentException("Not in the catalog tree: " & obj.ToString())
            _tree.SelectedNode = node
            If _selection.Location IsNot obj Then Guarded(Sub() SelectionFromTree(node))
        End Sub

        ''' <summary>Loads an add-in: runs its registration functions (component categories). ArcCatalog starts no editor.</summary>
        Public Sub LoadAddIn(ByVal addIn As Assembly)
            Dim errors = ComponentCategories.Learn(addIn)
            _loadErrors.AddRange(errors)
            If errors.Count > 0 Then _status.Message(0) = "Add-in " & addIn.GetName().Name & ": " & String.Join("; ", errors)
        End Sub

        ''' <summary>Loads an add-in from its file.</summary>
        Public Sub LoadAddIn(ByVal path As String)
            LoadAddIn(Assembly.LoadFrom(path))
        End Sub

        ''' <summary>Adds the toolbar a ProgID names (an IToolBarDef or IMenuDef) below the others.</summary>
        Public Function AddToolbar(ByVal progId As String) As ToolStrip
            Dim strip As ToolStrip = _bars.BuildToolStrip(progId)
            ' Docked below the menu and the toolbars before it; its items wrap into as many rows as they need.
            strip.Dock = DockStyle.Top
            strip.LayoutStyle = ToolStripLayoutStyle.Flow
            strip.GripStyle = ToolStripGripStyle.Hidden
            Controls.Add(strip)
            Controls.SetChildIndex(strip, 1)
            _toolbars.Add(strip)
            For Each item In _bars.Items.Where(Function(i) i.State <> CommandItemState.Created)
                Dim text As String = item.ProgId & ": " & If(item.Failure, "missing")
                If Not _loadErrors.Contains(text) Then _loadErrors.Add(text)
            Next
            Return strip
        End Function

        ''' <summary>Polls the commands' Enabled/Checked state (a timer also does this).</summary>
        Public Sub UpdateCommands()
            _bars.UpdateItems()
        End Sub

        ' ---- the tree ----

        Private Function MakeNode(ByVal obj As GxObject) As TreeNode
            Dim node As New TreeNode(obj.Name) With {.Tag = obj, .ToolTipText = obj.Category}
            If Not (TypeOf obj Is GxDataset AndAlso CType(obj, GxDataset).DatasetType <> ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset) Then
                node.Nodes.Add(New TreeNode("...") With {.Name = "placeholder"})
            End If
            Return node
        End Function

        ' Children are read again on every expand, so datasets made by a job appear.
        Private Sub FillChildren(ByVal node As TreeNode)
            Dim obj = TryCast(node.Tag, GxObject)
            If obj Is Nothing Then Return
            Try
                Dim kids = obj.Children()
                _tree.BeginUpdate()
                node.Nodes.Clear()
                For Each c In kids
                    node.Nodes.Add(MakeNode(c))
                Next
                _tree.EndUpdate()
            Catch ex As Exception
                _status.Message(0) = obj.Name & ": " & ex.Message
            End Try
        End Sub

        Private Function FindNode(ByVal nodes As TreeNodeCollection, ByVal obj As IGxObject) As TreeNode
            For Each n As TreeNode In nodes
                If n.Tag Is obj Then Return n
            Next
            ' Not found among these: look below the nodes whose path leads to it.
            Dim full As String = If(TypeOf obj Is GxObject, CType(obj, GxObject).FullName, Nothing)
            For Each n As TreeNode In nodes
                Dim g = TryCast(n.Tag, GxObject)
                If g Is Nothing OrElse full Is Nothing OrElse Not full.StartsWith(g.FullName, StringComparison.OrdinalIgnoreCase) Then Continue For
                If n.Nodes.Count = 1 AndAlso n.Nodes(0).Name = "placeholder" Then n.Expand()
                Dim found = FindNode(n.Nodes, obj)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Sub SelectionFromTree(ByVal node As TreeNode)
            Dim obj As GxObject = If(node IsNot Nothing, TryCast(node.Tag, GxObject), Nothing)
            _contents.Items.Clear()
            If obj IsNot Nothing Then
                For Each c In obj.Children()
                    _contents.Items.Add(New ListViewItem({c.Name, c.Category}) With {.Tag = c})
                Next
                _status.Message(0) = obj.FullName & " (" & obj.Category & ")"
            End If
            _selection.SetSelected(obj, Me)
        End Sub

        Private Sub ContentsDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            If _contents.SelectedItems.Count = 0 Then Return
            Dim obj = TryCast(_contents.SelectedItems(0).Tag, GxObject)
            If obj IsNot Nothing Then Guarded(Sub() SelectObject(obj))
        End Sub

        Private Sub RefreshTree()
            For Each n As TreeNode In _tree.Nodes
                Dim wasExpanded As Boolean = n.IsExpanded
                FillChildren(n)
                If wasExpanded Then n.Expand()
            Next
            ' A selected node below a top node was replaced: the selection goes (a top node stays selected).
            Dim kept As TreeNode = If(_tree.SelectedNode IsNot Nothing AndAlso _tree.SelectedNode.TreeView Is _tree, _tree.SelectedNode, Nothing)
            Guarded(Sub() SelectionFromTree(kept))
        End Sub

        Private Sub AskFolder()
            Using dlg As New FolderBrowserDialog With {.Description = "Folder or workspace folder"}
                If dlg.ShowDialog(Me) = DialogResult.OK Then Guarded(Sub() OpenWorkspace(dlg.SelectedPath))
            End Using
        End Sub

        Private Sub Guarded(ByVal action As Action)
            Try
                action()
            Catch ex As Exception
                _status.Message(0) = ex.GetType().Name & ": " & ex.Message
            End Try
            UpdateCommands()
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            _timer.Stop()
            _bars.ReleaseControls()
            MyBase.OnFormClosed(e)
        End Sub

        ' ---- IGxApplication ----

        ''' <summary>The object of the selected tree node (Nothing when none is selected).</summary>
        Public ReadOnly Property SelectedObject As IGxObject Implements ESRI.ArcGIS.CatalogUI.IGxApplication.SelectedObject
            Get
                Return _selection.Location
            End Get
        End Property

        ''' <summary>The GxSelection (IGxSelection and IGxSelectionEvents_Event).</summary>
        Public ReadOnly Property Selection As IGxSelection Implements ESRI.ArcGIS.CatalogUI.IGxApplication.Selection
            Get
                Return _selection
            End Get
        End Property

        ' ---- IApplication ----

        Public ReadOnly Property Document As IDocument Implements IApplication.Document
            Get
                Return _doc
            End Get
        End Property

        ''' <summary>The window's real handle.</summary>
        Public ReadOnly Property hWnd As Integer Implements IApplication.hWnd
            Get
                Return Handle.ToInt32()
            End Get
        End Property

        Public ReadOnly Property StatusBar As IStatusBar Implements IApplication.StatusBar
            Get
                Return _status
            End Get
        End Property

        ''' <summary>The active tool; setting it clicks the new one (OnClick). ArcCatalog has no map for it to work on.</summary>
        Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
            Get
                Return _currentTool
            End Get
            Set(value As ICommandItem)
                _currentTool = value
                If value IsNot Nothing AndAlso value.Command IsNot Nothing Then Guarded(AddressOf value.Command.OnClick)
            End Set
        End Property

        ''' <summary>ArcCatalog loads no extension that the add-in asks for (the editor is ArcMap's): always Nothing.</summary>
        Public Function FindExtensionByCLSID(ByVal extensionCLSID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension Implements IApplication.FindExtensionByCLSID
            Return Nothing
        End Function

        Public Function FindExtensionByName(ByVal extensionName As String) As ESRI.ArcGIS.esriSystem.IExtension Implements IApplication.FindExtensionByName
            Return Nothing
        End Function
    End Class

    ''' <summary>ArcCatalog's document: no map, only the command bars.</summary>
    Public Class CatalogDocument
        Implements IDocument

        Private ReadOnly _bars As ICommandBars

        Public Sub New(ByVal commandBars As ICommandBars)
            _bars = commandBars
        End Sub

        Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
            Get
                Return _bars
            End Get
        End Property
    End Class

End Namespace
