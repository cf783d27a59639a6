' Stand-in for the ArcMap application (IApplication, IMxApplication); a plain WinForms window, not ESRI's program.
'
' What a start program does:
'   Dim app As New StandIn.Hosts.ArcMapApplication()
'   app.OpenWorkspace(folder)                 ' a layer per feature class, a standalone table per table
'   app.LoadAddIn(GetType(SomeAddInClass).Assembly)   ' learns the component categories, starts the editor extensions
'   app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
'   System.Windows.Forms.Application.Run(app)     ' or app.Show()
' The window: a menu (File, View, Editor, Customize), the Editor toolbar (Start Editing, Save Edits, Stop Editing, Task, Target),
' the add-in toolbars, the table of contents on the left (its selected node is IMxDocument.SelectedItem), the map
' panel, and the status bar (IApplication.StatusBar, pane 0), where errors of commands, tools and editor event
' handlers are shown instead of error boxes.

Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace StandIn.Hosts

    Public Class ArcMapApplication
        Inherits Form
        Implements IApplication, ESRI.ArcGIS.ArcMapUI.IMxApplication, ESRI.ArcGIS.ArcCatalog.Application

        Public Shared ReadOnly MxCategories As String() = {"MxCommands", "MxCommandBars", "EditorExtensions"}
        Public Shared ReadOnly GxCategories As String() = {"GxCommands", "GxCommandBars"}
        ''' <summary>The extensions ArcMap starts with the application besides the editor (made by ProgID when present).</summary>
        Public Shared ReadOnly ApplicationExtensions As String() = {"esriEditorExt.UtilityNetworkAnalysisExt"}

        Private ReadOnly _map As New ESRI.ArcGIS.Carto.Map
        Private ReadOnly _bars As CommandBars
        Private ReadOnly _doc As ESRI.ArcGIS.ArcMapUI.MxDocument
        Private ReadOnly _editor As New ESRI.ArcGIS.Editor.Editor
        Private ReadOnly _extensions As New List(Of ESRI.ArcGIS.esriSystem.IExtension)
        Private ReadOnly _status As StatusBar
        Private ReadOnly _statusLabel As New ToolStripStatusLabel With {.Spring = True, .TextAlign = Drawing.ContentAlignment.MiddleLeft}
        Private ReadOnly _toolPanel As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = True}
        Private ReadOnly _toc As New TreeView With {.Dock = DockStyle.Fill, .CheckBoxes = True, .HideSelection = False}
        Private ReadOnly _panel As MapPanel
        Private ReadOnly _timer As New Timer With {.Interval = 500}
        Private ReadOnly _toolbars As New List(Of ToolStrip)
        Private ReadOnly _loadErrors As New List(Of String)
        Private ReadOnly _editorBar As New ToolStrip With {.Text = "Editor", .Name = "Editor"}
        Private ReadOnly _startEditing As New ToolStripButton("Start Editing")
        Private ReadOnly _saveEdits As New ToolStripButton("Save Edits")
        Private ReadOnly _stopEditing As New ToolStripButton("Stop Editing")
        Private ReadOnly _task As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .ToolTipText = "Task"}
        Private ReadOnly _target As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .ToolTipText = "Target"}
        Private _currentTool As ICommandItem
        Private _fillingToc As Boolean

        Public Sub New()
            Text = "ArcMap (stand-in)"
            Width = 1100
            Height = 750
            _status = New StatusBar(_statusLabel)
            _bars = New CommandBars(Me)
            _doc = New ESRI.ArcGIS.ArcMapUI.MxDocument(_bars, _map)
            _editor.Map = _map
            _editor.Parent = Me
            ' The editor joins the extension list without Startup being called on it, because its
            ' map and parent are set directly above; ArcMap instead starts the editor like its
            ' other extensions, passing the application to IExtension.Startup.
            _extensions.Add(_editor)
            ' Only the editor and the ProgIDs in ApplicationExtensions that ComRegistry can create
            ' are started here; ArcMap itself starts every extension registered in its extension
            ' component category.
            For Each progId In ApplicationExtensions
                Dim ext = TryCast(ComRegistry.CreateInstance(progId), ESRI.ArcGIS.esriSystem.IExtension)
                If ext IsNot Nothing Then AddExtension(ext)
            Next

            _panel = New MapPanel(_map) With {.Dock = DockStyle.Fill}
            _panel.CurrentTool = Function() If(_currentTool IsNot Nothing, TryCast(_currentTool.Command, ITool), Nothing)
            _panel.ReportError = Sub(m) _status.Message(0) = m

            Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel1}
            split.Panel1.Controls.Add(_toc)
            split.Panel2.Controls.Add(_panel)

            Dim menu As New MenuStrip
            Dim file As New ToolStripMenuItem("File")
            file.DropDownItems.Add("Open Workspace...", Nothing, Sub() AskWorkspace())
            file.DropDownItems.Add("Exit", Nothing, Sub() Close())
            Dim view As New ToolStripMenuItem("View")
            view.DropDownItems.Add("Full Extent", Nothing, Sub() _map.ZoomToFullExtent())
            view.DropDownItems.Add("Zoom In", Nothing, Sub() Zoom(0.5))
            view.DropDownItems.Add("Zoom Out", Nothing, Sub() Zoom(2))
            Dim editorMenu As New ToolStripMenuItem("Editor")
            editorMenu.DropDownItems.Add("Start Editing", Nothing, Sub() Guarded(AddressOf StartEditingNow))
            editorMenu.DropDownItems.Add("Save Edits", Nothing, Sub() Guarded(AddressOf _editor.SaveEdits))
            editorMenu.DropDownItems.Add("Stop Editing", Nothing, Sub() Guarded(AddressOf StopEditingNow))
            menu.Items.AddRange({file, view, editorMenu, _bars.BuildCustomizeMenu(MxCategories, GxCategories)})
            MainMenuStrip = menu

            AddHandler _startEditing.Click, Sub() Guarded(AddressOf StartEditingNow)
            AddHandler _saveEdits.Click, Sub() Guarded(AddressOf _editor.SaveEdits)
            AddHandler _stopEditing.Click, Sub() Guarded(AddressOf StopEditingNow)
            ' The editor's Task and Target lists: the sketch's task and the layer new features go into.
            _task.Items.AddRange({_editor.CurrentTaskName, ESRI.ArcGIS.Editor.Editor.CutPolygonFeaturesTask})
            _task.SelectedIndex = 0
            ' Mono's finaliser of a combo on a bar would reach the closed display: they are disposed on close instead.
            GC.SuppressFinalize(_task)
            GC.SuppressFinalize(_target)
            AddHandler _task.SelectedIndexChanged, Sub() _editor.CurrentTaskName = CStr(_task.SelectedItem)
            AddHandler _target.DropDown, Sub()
                                             _target.Items.Clear()
                                             _target.Items.AddRange(_map.LayerList.OfType(Of ESRI.ArcGIS.Carto.IFeatureLayer)().Where(Function(l) _editor.IsEditable(l)).Select(Function(l) l.Name).ToArray())
                                         End Sub
            AddHandler _target.SelectedIndexChanged, Sub()
                                                         If _target.SelectedIndex >= 0 Then _editor.CurrentLayer = _map.LayerList.OfType(Of ESRI.ArcGIS.Carto.IFeatureLayer)().First(Function(l) l.Name = CStr(_target.SelectedItem))
                                                     End Sub
            _editorBar.Items.AddRange({_startEditing, _saveEdits, _stopEditing, New ToolStripLabel("Task:"), _task, New ToolStripLabel("Target:"), _target})
            AddToolStrip(_editorBar)

            Dim statusStrip As New StatusStrip
            statusStrip.Items.Add(_statusLabel)

            Controls.Add(split)
            Controls.Add(_toolPanel)
            Controls.Add(menu)
            Controls.Add(statusStrip)

            AddHandler _toc.AfterSelect, Sub(s, e) _doc.SelectedItem = If(e.Node IsNot Nothing, e.Node.Tag, Nothing)
            AddHandler _toc.AfterCheck, AddressOf TocChecked
            AddHandler _map.ContentsChanged, AddressOf FillToc
            AddHandler _doc.ContentsChanged, AddressOf FillToc
            AddHandler _map.SelectionChangedEvent, AddressOf ShowSelectionCount
            AddHandler _timer.Tick, Sub() UpdateCommands()
            _timer.Start()
            AddHandler Load, Sub() split.SplitterDistance = 230
            FillToc()
            UpdateCommands()
        End Sub

        ' ---- the host's own API ----

        Public ReadOnly Property Map As ESRI.ArcGIS.Carto.Map
            Get
                Return _map
            End Get
        End Property

        Public ReadOnly Property MxDocument As ESRI.ArcGIS.ArcMapUI.MxDocument
            Get
                Return _doc
            End Get
        End Property

        Public ReadOnly Property Editor As ESRI.ArcGIS.Editor.Editor
            Get
                Return _editor
            End Get
        End Property

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _bars
            End Get
        End Property

        Public ReadOnly Property MapPanel As MapPanel
            Get
                Return _panel
            End Get
        End Property

        ''' <summary>The toolbars of the window: the Editor toolbar, then those AddToolbar added.</summary>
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

        ''' <summary>Opens a workspace folder: a feature layer per feature class (points on top, then lines, then
        ''' areas) and a standalone table per table; zooms to the layers.</summary>
        Public Function OpenWorkspace(ByVal folder As String) As ESRI.ArcGIS.Geodatabase.IWorkspace
            Dim ws As ESRI.ArcGIS.Geodatabase.IWorkspace = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(folder, 0)
            If ws Is Nothing Then Throw New IO.DirectoryNotFoundException("No workspace at " & folder)
            Dim fw = CType(ws, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
            Dim classNames As New List(Of String)
            For Each dsName In Names(ws.DatasetNames(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset))
                classNames.AddRange(Names(dsName.SubsetNames).Select(Function(n) n.Name))
            Next
            classNames.AddRange(Names(ws.DatasetNames(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass)).Select(Function(n) n.Name))
            Dim layers As New List(Of ESRI.ArcGIS.Carto.FeatureLayer)
            For Each n In classNames.Distinct(StringComparer.OrdinalIgnoreCase)
                Try
                    Dim fc = fw.OpenFeatureClass(n)
                    If fc IsNot Nothing Then layers.Add(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = fc})
                Catch ex As Exception
                    _loadErrors.Add(n & ": " & ex.Message)
                End Try
            Next
            For Each l In layers.OrderBy(Function(x) ShapeOrder(x.FeatureClass.ShapeType))
                _map.AddLayer(l)
            Next
            For Each n In Names(ws.DatasetNames(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTTable))
                Try
                    Dim t = fw.OpenTable(n.Name)
                    If t IsNot Nothing Then _map.AddTable(New ESRI.ArcGIS.Carto.StandaloneTable With {.Table = t})
                Catch ex As Exception
                    _loadErrors.Add(n.Name & ": " & ex.Message)
                End Try
            Next
            _map.ZoomToFullExtent()
            _status.Message(0) = String.Format("{0}: {1} layers, {2} tables", folder, _map.LayerCount, _map.StandaloneTableCount)
            Return ws
        End Function

        Private Shared Function ShapeOrder(ByVal t As ESRI.ArcGIS.Geometry.esriGeometryType) As Integer
            Select Case t
                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint : Return 0
                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline : Return 1
                Case Else : Return 2
            End Select
        End Function

        Private Shared Iterator Function Names(ByVal en As ESRI.ArcGIS.Geodatabase.IEnumDatasetName) As IEnumerable(Of ESRI.ArcGIS.Geodatabase.IDatasetName)
            If en Is Nothing Then Return
            en.Reset()
            Dim n = en.Next()
            Do While n IsNot Nothing
                Yield n
                n = en.Next()
            Loop
        End Function

        ''' <summary>Loads an add-in: runs its registration functions (component categories), then creates each of its
        ''' editor extensions and starts it with the editor (Startup(editor)), as ArcMap's editor does.</summary>
        Public Sub LoadAddIn(ByVal addIn As Assembly)
            Dim errors = ComponentCategories.Learn(addIn)
            For Each t In ComponentCategories.TypesIn("EditorExtensions").Where(Function(x) x.Assembly Is addIn)
                Try
                    Dim ext = TryCast(Activator.CreateInstance(t), ESRI.ArcGIS.esriSystem.IExtension)
                    If ext Is Nothing Then Continue For
                    _editor.Extensions.Add(ext)
                    Dim init As Object = _editor
                    ext.Startup(init)
                Catch ex As Exception
                    Dim inner = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                    errors.Add(t.FullName & ": " & inner.GetType().Name & ": " & inner.Message)
                End Try
            Next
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
            AddToolStrip(strip)
            For Each item In _bars.Items.Where(Function(i) i.State <> CommandItemState.Created)
                Dim text As String = item.ProgId & ": " & If(item.Failure, "missing")
                If Not _loadErrors.Contains(text) Then _loadErrors.Add(text)
            Next
            Return strip
        End Function

        ''' <summary>Adds an application extension (found by FindExtensionByCLSID / FindExtensionByName).</summary>
        Public Sub AddExtension(ByVal extension As ESRI.ArcGIS.esriSystem.IExtension)
            _extensions.Add(extension)
            Dim init As Object = Me
            extension.Startup(init)
        End Sub

        ''' <summary>Polls the commands' Enabled/Checked state and the editor buttons (a timer also does this).</summary>
        Public Sub UpdateCommands()
            _bars.UpdateItems()
            Dim editing As Boolean = _editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
            _startEditing.Enabled = Not editing
            _saveEdits.Enabled = editing
            _stopEditing.Enabled = editing
        End Sub

        Private Sub AddToolStrip(ByVal strip As ToolStrip)
            strip.Dock = DockStyle.None
            strip.AutoSize = True
            strip.GripStyle = ToolStripGripStyle.Hidden
            strip.Margin = New Padding(0, 0, 8, 0)
            _toolPanel.Controls.Add(strip)
            If Not _toolbars.Contains(strip) Then _toolbars.Add(strip)
        End Sub

        Private Sub StartEditingNow()
            _editor.StartEditing()
            _status.Message(0) = "Editing " & TryCast(_editor.EditWorkspace, ESRI.ArcGIS.Geodatabase.IWorkspace)?.PathName
        End Sub

        Private Sub StopEditingNow()
            Dim answer = MessageBox.Show(Me, "Save your edits?", "Stop Editing", MessageBoxButtons.YesNoCancel)
            If answer = DialogResult.Cancel Then Return
            _editor.StopEditing(answer = DialogResult.Yes)
        End Sub

        Private Sub Guarded(ByVal action As Action)
            Try
                action()
            Catch ex As Exception
                _status.Message(0) = ex.GetType().Name & ": " & ex.Message
            End Try
            UpdateCommands()
        End Sub

        Private Sub AskWorkspace()
            Using dlg As New FolderBrowserDialog With {.Description = "Workspace folder"}
                If dlg.ShowDialog(Me) = DialogResult.OK Then Guarded(Sub() OpenWorkspace(dlg.SelectedPath))
            End Using
        End Sub

        Private Sub Zoom(ByVal factor As Double)
            Dim e = _map.Extent
            Dim cx = (e.XMin + e.XMax) / 2, cy = (e.YMin + e.YMax) / 2, hw = (e.XMax - e.XMin) / 2 * factor, hh = (e.YMax - e.YMin) / 2 * factor
            _map.Extent = New ESRI.ArcGIS.Geometry.Envelope With {.XMin = cx - hw, .XMax = cx + hw, .YMin = cy - hh, .YMax = cy + hh}
        End Sub

        Private Sub ShowSelectionCount()
            Dim n As Integer = _map.LayerList.OfType(Of ESRI.ArcGIS.Carto.FeatureLayer)().Sum(Function(l) l.SelectedIds().Count)
            _status.Message(0) = n & " features selected"
        End Sub

        ' The table of contents: the map, its layers (checked = drawn), then its standalone tables.
        Private Sub FillToc()
            _fillingToc = True
            _toc.BeginUpdate()
            _toc.Nodes.Clear()
            Dim root = _toc.Nodes.Add(_map.Name)
            root.Tag = _map
            root.Checked = True
            For Each l In _map.LayerList
                Dim n = root.Nodes.Add(l.Name)
                n.Tag = l
                n.Checked = Not TypeOf l Is ESRI.ArcGIS.Carto.FeatureLayer OrElse DirectCast(l, ESRI.ArcGIS.Carto.FeatureLayer).Visible
            Next
            For Each t In _map.TableList
                Dim n = root.Nodes.Add(t.Name)
                n.Tag = t
                n.Checked = True
            Next
            root.Expand()
            ' As ArcMap's List By Source: a node per workspace of the layers, selectable as IMxDocument.SelectedItem.
            For Each ws In _map.LayerList.OfType(Of ESRI.ArcGIS.Carto.FeatureLayer)().Where(Function(l) l.FeatureClass IsNot Nothing).Select(Function(l) CType(l.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset).Workspace).Distinct()
                _toc.Nodes.Add(ws.PathName).Tag = ws
            Next
            _toc.EndUpdate()
            _fillingToc = False
        End Sub

        Private Sub TocChecked(ByVal sender As Object, ByVal e As TreeViewEventArgs)
            If _fillingToc Then Return
            Dim fl = TryCast(e.Node.Tag, ESRI.ArcGIS.Carto.FeatureLayer)
            If fl IsNot Nothing Then
                fl.Visible = e.Node.Checked
                _map.Refresh()
            End If
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            _timer.Stop()
            _bars.ReleaseControls()
            _task.Dispose()
            _target.Dispose()
            MyBase.OnFormClosed(e)
        End Sub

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

        ''' <summary>The active tool. Setting it asks the old tool to Deactivate (False keeps it) and clicks the new one
        ''' (OnClick); the map panel then sends it the mouse and key events.</summary>
        Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
            Get
                Return _currentTool
            End Get
            Set(value As ICommandItem)
                If value Is _currentTool Then Return
                Dim old As ITool = If(_currentTool IsNot Nothing, TryCast(_currentTool.Command, ITool), Nothing)
                If old IsNot Nothing Then
                    Try
                        If Not old.Deactivate() Then Return
                    Catch ex As Exception
                        _status.Message(0) = "Deactivate: " & ex.Message
                    End Try
                End If
                _currentTool = value
                If value IsNot Nothing AndAlso value.Command IsNot Nothing Then
                    Try
                        value.Command.OnClick()
                    Catch ex As Exception
                        _status.Message(0) = ex.GetType().Name & ": " & ex.Message
                    End Try
                End If
                _bars.UpdateItems()
            End Set
        End Property

        ''' <summary>An extension by CLSID or ProgID (the editor: {F8842F20-BB23-11D0-802B-0000F8037368} or
        ''' "esriEditor.Editor").</summary>
        Public Function FindExtensionByCLSID(ByVal extensionCLSID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension Implements IApplication.FindExtensionByCLSID
            If extensionCLSID Is Nothing Then Return Nothing
            Dim t As Type = ComRegistry.Resolve(extensionCLSID.Value)
            If t Is Nothing Then Return Nothing
            Return _extensions.FirstOrDefault(Function(x) t.IsInstanceOfType(x))
        End Function

        Public Function FindExtensionByName(ByVal extensionName As String) As ESRI.ArcGIS.esriSystem.IExtension Implements IApplication.FindExtensionByName
            Return _extensions.FirstOrDefault(Function(x) String.Equals(x.Name, extensionName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Namespace
