' Stand-in for the command bars of the ArcGIS hosts (ICommandBars, ICommandBar, ICommandItem, IStatusBar); not ESRI's library.
'
' Shared hosting pieces, host-neutral: a host makes one CommandBars for its application object (an IApplication) and
'   - BuildToolStrip(progId or IToolBarDef/IMenuDef object)  -> a WinForms ToolStrip. Each item is created from its ProgID
'     (+ SubType through ICommandSubType), gets OnCreate(hook) and shows Caption, Image (BaseCommand.Image), Enabled and
'     Checked (UpdateItems polls them; the host calls it on a timer). A click runs OnClick, or for an ITool sets
'     IApplication.CurrentTool. An IToolControl shows the Control whose Handle is its hWnd; a nested IMenuDef a dropdown.
'     A class that cannot be found shows as a disabled "missing: <ProgID>" item, one that throws while being made as
'     "failed: <ProgID>"; an exception from a command goes to IApplication.StatusBar, never up to the window.
'   - Find / Create (ICommandBars), CommandBar.Add / Popup (ICommandBar), CommandItem.Command / Execute (ICommandItem).
'   - BuildCustomizeMenu(categories, otherCategories): a "Customize" menu listing the command classes that no bar holds
'     (classes registered under the given categories, and classes of learned add-in assemblies registered nowhere).
'   - Items: every CommandItem made so far, with its ProgId, SubType, State (Created/Missing/Failed) and Failure text.
' StatusBar wraps a ToolStripStatusLabel as IStatusBar.

Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace StandIn.Hosts

    Public Enum CommandItemState
        Created
        Missing
        Failed
    End Enum

    ''' <summary>One command, menu or tool control made from a ProgID, and the toolbar/menu item that shows it.</summary>
    Public Class CommandItem
        Implements ICommandItem

        Public ReadOnly Property ProgId As String
        Public ReadOnly Property SubType As Integer
        Public Property State As CommandItemState
        Public Property Failure As String
        ''' <summary>The object made from the ProgID: an ICommand, an IMenuDef or an IToolBarDef.</summary>
        Public Property Instance As Object
        ''' <summary>The item on a toolbar or menu; Nothing for an item that Find made without a bar.</summary>
        Public Property Visual As ToolStripItem
        Public ReadOnly Property Owner As CommandBars

        Public Sub New(ByVal owner As CommandBars, ByVal progId As String, ByVal subType As Integer)
            Me.Owner = owner
            Me.ProgId = progId
            Me.SubType = subType
        End Sub

        Public ReadOnly Property Command As ICommand Implements ICommandItem.Command
            Get
                Return TryCast(Instance, ICommand)
            End Get
        End Property

        ''' <summary>The text shown: the caption, or "missing: …" / "failed: …".</summary>
        Public ReadOnly Property Text As String
            Get
                If Visual IsNot Nothing Then Return Visual.Text
                Return ProgId
            End Get
        End Property

        Public Sub Execute() Implements ICommandItem.Execute
            Owner.Run(Me)
        End Sub

        Public Overrides Function ToString() As String
            Return ProgId & If(SubType <> 0, ":" & SubType, "") & " [" & State.ToString() & "] " & Text
        End Function
    End Class

    ''' <summary>A toolbar, menu or shortcut menu (ICommandBar) over a WinForms ToolStrip.</summary>
    Public Class CommandBar
        Implements ICommandBar

        Public ReadOnly Property Strip As ToolStrip
        Public ReadOnly Property Owner As CommandBars

        Public Sub New(ByVal owner As CommandBars, ByVal strip As ToolStrip)
            Me.Owner = owner
            Me.Strip = strip
        End Sub

        Public Function Add(ByVal uid As ESRI.ArcGIS.esriSystem.UID, Optional ByVal index As Object = Nothing) As ICommandItem Implements ICommandBar.Add
            Dim item As CommandItem = Owner.CreateItem(CStr(uid.Value), uid.SubType, TypeOf Strip Is ToolStripDropDown)
            Dim pos As Integer = Strip.Items.Count
            If index IsNot Nothing AndAlso IsNumeric(index) Then pos = Math.Max(0, Math.Min(CInt(index), pos))
            Strip.Items.Insert(pos, item.Visual)
            Owner.UpdateItem(item)
            Return item
        End Function

        ''' <summary>Shows a menu bar as a context menu at (x, y) on the screen, or at the mouse when both are 0.</summary>
        Public Function Popup(Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0) As ICommandItem Implements ICommandBar.Popup
            Dim menu = TryCast(Strip, ContextMenuStrip)
            If menu Is Nothing Then Return Nothing
            For Each v As ToolStripItem In menu.Items
                Dim item = TryCast(v.Tag, CommandItem)
                If item IsNot Nothing Then Owner.UpdateItem(item)
            Next
            menu.Show(If(X = 0 AndAlso Y = 0, Control.MousePosition, New Point(X, Y)))
            Return Nothing
        End Function
    End Class

    Public Class CommandBars
        Implements ICommandBars

        Private ReadOnly _hook As IApplication
        Private ReadOnly _items As New List(Of CommandItem)
        Private ReadOnly _bars As New Dictionary(Of String, CommandBar)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _customize As New Dictionary(Of String, CommandItem)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>hook: the application object every command gets in OnCreate; its StatusBar shows command errors
        ''' and its CurrentTool takes the tools.</summary>
        Public Sub New(ByVal hook As IApplication)
            _hook = hook
        End Sub

        Public ReadOnly Property Items As List(Of CommandItem)
            Get
                Return _items
            End Get
        End Property

        ''' <summary>The bars made so far (toolbars by their IToolBarDef.Name, Create's bars by their name).</summary>
        Public ReadOnly Property Bars As Dictionary(Of String, CommandBar)
            Get
                Return _bars
            End Get
        End Property

        ''' <summary>Shows a message in pane 0 of the application's status bar.</summary>
        Public Sub Report(ByVal message As String)
            Try
                _hook.StatusBar.Message(0) = message
            Catch
            End Try
        End Sub

        ''' <summary>Builds a toolbar from an IToolBarDef or IMenuDef object or from its ProgID.</summary>
        Public Function BuildToolStrip(ByVal definition As Object) As ToolStrip
            If TypeOf definition Is String Then
                Dim progId As String = CStr(definition)
                definition = ComRegistry.CreateInstance(progId)
                If definition Is Nothing Then Throw New ArgumentException("No toolbar class for " & progId)
            End If
            Dim strip As New ToolStrip With {.Dock = DockStyle.None, .GripStyle = ToolStripGripStyle.Visible}
            Dim tb = TryCast(definition, IToolBarDef)
            Dim md = TryCast(definition, IMenuDef)
            If tb IsNot Nothing Then
                strip.Text = tb.Caption
                strip.Name = tb.Name
                AddDefItems(strip.Items, tb.ItemCount, AddressOf tb.GetItemInfo, False)
            ElseIf md IsNot Nothing Then
                strip.Text = md.Caption
                strip.Name = md.Name
                AddDefItems(strip.Items, md.ItemCount, AddressOf md.GetItemInfo, False)
            Else
                Throw New ArgumentException(definition.GetType().FullName & " is neither IToolBarDef nor IMenuDef")
            End If
            _bars(If(strip.Name, "")) = New CommandBar(Me, strip)
            UpdateItems()
            Return strip
        End Function

        Private Sub AddDefItems(ByVal target As ToolStripItemCollection, ByVal count As Integer, ByVal getInfo As Action(Of Integer, IItemDef), ByVal inMenu As Boolean)
            For i As Integer = 0 To count - 1
                Dim def As New ItemDef
                Try
                    getInfo(i, def)
                Catch ex As Exception
                    def.ID = "(item " & i & ": " & ex.Message & ")"
                End Try
                If def.Group AndAlso target.Count > 0 Then target.Add(New ToolStripSeparator)
                Dim item As CommandItem = CreateItem(def.ID, def.SubType, inMenu)
                target.Add(item.Visual)
            Next
        End Sub

        ''' <summary>Makes the item for a ProgID/CLSID: creates the object, calls SetSubType and OnCreate(hook), and the
        ''' ToolStripItem that shows it (a menu item when inMenu). Never throws: a missing class or a failure shows as
        ''' such.</summary>
        Public Function CreateItem(ByVal progId As String, ByVal subType As Integer, ByVal inMenu As Boolean) As CommandItem
            Dim item As New CommandItem(Me, If(progId, ""), subType)
            _items.Add(item)
            Try
                item.Instance = ComRegistry.CreateInstance(progId, subType)
                If item.Instance Is Nothing Then
                    item.State = CommandItemState.Missing
                Else
                    If TypeOf item.Instance Is ICommand Then DirectCast(item.Instance, ICommand).OnCreate(_hook)
                    item.Visual = MakeVisual(item, inMenu)
                End If
            Catch ex As Exception
                item.State = CommandItemState.Failed
                item.Failure = ex.GetType().Name & ": " & ex.Message
            End Try
            If item.Visual Is Nothing Then
                Dim text As String = If(item.State = CommandItemState.Missing, "missing: ", "failed: ") & progId
                Dim v As ToolStripItem = If(inMenu, CType(New ToolStripMenuItem(text), ToolStripItem), New ToolStripLabel(text))
                v.Enabled = False
                v.ToolTipText = If(item.Failure, text)
                item.Visual = v
            End If
            item.Visual.Tag = item
            Return item
        End Function

        Private Function MakeVisual(ByVal item As CommandItem, ByVal inMenu As Boolean) As ToolStripItem
            Dim md = TryCast(item.Instance, IMenuDef)
            Dim tc = TryCast(item.Instance, IToolControl)
            Dim cmd = TryCast(item.Instance, ICommand)
            If md IsNot Nothing Then
                Dim dd As ToolStripDropDownItem = If(inMenu, CType(New ToolStripMenuItem(md.Caption), ToolStripDropDownItem), New ToolStripDropDownButton(md.Caption))
                AddDefItems(dd.DropDownItems, md.ItemCount, AddressOf md.GetItemInfo, True)
                AddHandler dd.DropDownOpening, Sub() UpdateItems(dd.DropDownItems)
                Return dd
            ElseIf tc IsNot Nothing Then
                If Not tc.OnDrop(If(inMenu, esriCmdBarType.esriCmdBarTypeMenu, esriCmdBarType.esriCmdBarTypeToolbar)) Then Throw New InvalidOperationException("the tool control refuses this bar")
                Dim c As Control = Control.FromHandle(New IntPtr(tc.hWnd))
                If c Is Nothing Then Throw New InvalidOperationException("no control has the hWnd " & tc.hWnd)
                Return New ControlItem(c, tc) With {.ToolTipText = If(cmd IsNot Nothing, cmd.Tooltip, "")}
            ElseIf cmd IsNot Nothing Then
                Dim v As ToolStripItem = If(inMenu, CType(New ToolStripMenuItem(), ToolStripItem), New ToolStripButton())
                v.Text = If(cmd.Caption, item.ProgId)
                v.ToolTipText = cmd.Tooltip
                Dim bc = TryCast(cmd, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
                If bc IsNot Nothing AndAlso bc.Image IsNot Nothing Then v.Image = bc.Image
                v.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                AddHandler v.Click, Sub() item.Execute()
                Return v
            End If
            Throw New InvalidCastException(item.Instance.GetType().FullName & " is not a command, menu or tool control")
        End Function

        ''' <summary>Runs a command: OnClick, or for a tool makes it the application's current tool. Errors go to the
        ''' status bar.</summary>
        Public Sub Run(ByVal item As CommandItem)
            Dim cmd As ICommand = item.Command
            If cmd Is Nothing OrElse item.State <> CommandItemState.Created Then
                Report(item.ProgId & " cannot run (" & item.State.ToString().ToLower() & ")")
                Return
            End If
            Try
                If TypeOf cmd Is ITool Then
                    _hook.CurrentTool = item
                Else
                    cmd.OnClick()
                End If
            Catch ex As Exception
                Report(SafeCaption(cmd, item) & ": " & ex.GetType().Name & ": " & ex.Message)
            End Try
            UpdateItems()
        End Sub

        Private Shared Function SafeCaption(ByVal cmd As ICommand, ByVal item As CommandItem) As String
            Try
                Return cmd.Caption
            Catch
                Return item.ProgId
            End Try
        End Function

        ''' <summary>Polls Enabled, Checked, Caption and Image of every item that sits on a bar.</summary>
        Public Sub UpdateItems()
            For Each item In _items.ToArray()
                If item.Visual IsNot Nothing Then UpdateItem(item)
            Next
        End Sub

        Private Sub UpdateItems(ByVal visuals As ToolStripItemCollection)
            For Each v As ToolStripItem In visuals
                Dim item = TryCast(v.Tag, CommandItem)
                If item IsNot Nothing Then UpdateItem(item)
            Next
        End Sub

        Friend Sub UpdateItem(ByVal item As CommandItem)
            Dim cmd As ICommand = item.Command
            If cmd Is Nothing OrElse item.Visual Is Nothing OrElse item.State <> CommandItemState.Created Then Return
            Dim enabled As Boolean
            Try
                enabled = cmd.Enabled
            Catch
                enabled = False
            End Try
            If item.Visual.Enabled <> enabled Then item.Visual.Enabled = enabled
            If TypeOf item.Instance Is IMenuDef OrElse TypeOf item.Visual Is ToolStripControlHost Then Return
            Dim checkedNow As Boolean
            Try
                checkedNow = cmd.Checked OrElse (TypeOf cmd Is ITool AndAlso _hook.CurrentTool Is item)
            Catch
            End Try
            Try
                Dim caption As String = cmd.Caption
                If caption IsNot Nothing AndAlso item.Visual.Text <> caption Then item.Visual.Text = caption
                Dim bc = TryCast(cmd, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
                If bc IsNot Nothing AndAlso bc.Image IsNot Nothing AndAlso item.Visual.Image IsNot bc.Image Then item.Visual.Image = bc.Image
            Catch
            End Try
            If TypeOf item.Visual Is ToolStripButton Then DirectCast(item.Visual, ToolStripButton).Checked = checkedNow
            If TypeOf item.Visual Is ToolStripMenuItem Then DirectCast(item.Visual, ToolStripMenuItem).Checked = checkedNow
        End Sub

        ''' <summary>Takes the tool controls off the bars, so that closing the window does not dispose them (their
        ''' command classes keep them for the next host in the same process).</summary>
        Public Sub ReleaseControls()
            For Each host In _items.Select(Function(i) i.Visual).OfType(Of ControlItem)()
                host.Release()
            Next
        End Sub

        ''' <summary>Finds a command by UID (ProgID or CLSID, and SubType) or by a ProgID or command name string. One not
        ''' on a bar is made (without a bar) unless noCreate.</summary>
        Public Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
            Dim value As String
            Dim subType As Integer = 0
            If TypeOf identifier Is ESRI.ArcGIS.esriSystem.IUID Then
                Dim uid = DirectCast(identifier, ESRI.ArcGIS.esriSystem.IUID)
                value = CStr(uid.Value)
                subType = uid.SubType
            Else
                value = CStr(identifier)
            End If
            If String.IsNullOrEmpty(value) Then Return Nothing
            Dim t As Type = ComRegistry.Resolve(value)
            Dim live = _items.Where(Function(i) i.State = CommandItemState.Created).ToList()
            Dim found As CommandItem = Nothing
            If t IsNot Nothing Then
                Dim same = live.Where(Function(i) i.Instance.GetType() Is t).ToList()
                found = If(same.FirstOrDefault(Function(i) i.SubType = subType), If(subType = 0, same.FirstOrDefault(), Nothing))
            Else
                found = live.FirstOrDefault(Function(i) i.Command IsNot Nothing AndAlso String.Equals(CommandName(i.Command), value, StringComparison.OrdinalIgnoreCase))
            End If
            If found Is Nothing AndAlso Not noCreate AndAlso t IsNot Nothing AndAlso GetType(ICommand).IsAssignableFrom(t) Then
                Dim made As CommandItem = CreateItem(value, subType, True)
                made.Visual = Nothing
                If made.State = CommandItemState.Created Then found = made
            End If
            Return found
        End Function

        Private Shared Function CommandName(ByVal cmd As ICommand) As String
            Try
                Return cmd.Name
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>Makes a new bar under a name (a shortcut menu is a ContextMenuStrip); a bar of the same name is
        ''' replaced.</summary>
        Public Function Create(ByVal Name As String, ByVal barType As esriCmdBarType) As ICommandBar Implements ICommandBars.Create
            Dim strip As ToolStrip
            If barType = esriCmdBarType.esriCmdBarTypeToolbar Then
                strip = New ToolStrip()
            Else
                strip = New ContextMenuStrip()
            End If
            strip.Name = Name
            strip.Text = Name
            Dim bar As New CommandBar(Me, strip)
            _bars(If(Name, "")) = bar
            Return bar
        End Function

        ''' <summary>A "Customize" menu whose entries are the command classes that no bar holds: classes registered under
        ''' one of categories, and ICommand classes of learned add-in assemblies that are registered under no category
        ''' except, at most, categories (a class registered only under otherCategories belongs to another host).</summary>
        Public Function BuildCustomizeMenu(ByVal categories As String(), ByVal otherCategories As String()) As ToolStripMenuItem
            Dim menu As New ToolStripMenuItem("Customize") With {.Name = "Customize"}
            menu.DropDownItems.Add("(none)")
            AddHandler menu.DropDownOpening, Sub() FillCustomize(menu, categories, otherCategories)
            Return menu
        End Function

        ''' <summary>The command classes the Customize menu offers now (see BuildCustomizeMenu), by ProgID.</summary>
        Public Function UnplacedCommands(ByVal categories As String(), ByVal otherCategories As String()) As List(Of Type)
            Dim candidates As New List(Of Type)
            For Each c In categories
                candidates.AddRange(ComponentCategories.TypesIn(c))
            Next
            For Each a In ComponentCategories.Assemblies
                For Each t In a.GetTypes()
                    Dim cats = ComponentCategories.CategoriesOf(t)
                    If cats.Count = 0 OrElse Not cats.All(Function(c) otherCategories.Contains(c, StringComparer.OrdinalIgnoreCase)) Then candidates.Add(t)
                Next
            Next
            Dim placed As New HashSet(Of Type)(_items.Where(Function(i) i.Instance IsNot Nothing AndAlso i.Visual IsNot Nothing AndAlso Not _customize.ContainsValue(i)).Select(Function(i) i.Instance.GetType()))
            Return candidates.Distinct().Where(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso (t.IsPublic OrElse t.IsNestedPublic) AndAlso
                GetType(ICommand).IsAssignableFrom(t) AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing AndAlso Not placed.Contains(t)).
                OrderBy(Function(t) ComRegistry.ProgIdOf(t)).ToList()
        End Function

        Private Sub FillCustomize(ByVal menu As ToolStripMenuItem, ByVal categories As String(), ByVal otherCategories As String())
            menu.DropDownItems.Clear()
            For Each t In UnplacedCommands(categories, otherCategories)
                Dim progId As String = ComRegistry.ProgIdOf(t)
                Dim item As CommandItem = Nothing
                If Not _customize.TryGetValue(progId, item) Then
                    item = CreateItem(progId, If(GetType(ICommandSubType).IsAssignableFrom(t), 1, 0), True)
                    _customize(progId) = item
                End If
                item.Visual.ToolTipText = progId
                menu.DropDownItems.Add(item.Visual)
                UpdateItem(item)
            Next
            If menu.DropDownItems.Count = 0 Then menu.DropDownItems.Add(New ToolStripMenuItem("(every command is on a toolbar)") With {.Enabled = False})
        End Sub
    End Class

    ''' <summary>Handed to a tool control when it gets the focus; its choice being made needs nothing more here.</summary>
    Public Class CompletionNotify
        Implements ICompletionNotify

        Public Sub SetComplete() Implements ICompletionNotify.SetComplete
        End Sub
    End Class

    ''' <summary>A tool control on a bar, as wide as the control itself; it tells the tool control when it gets the focus.</summary>
    Public Class ControlItem
        Inherits ToolStripControlHost

        Private ReadOnly _toolControl As IToolControl

        Public Sub New(ByVal c As Control, ByVal toolControl As IToolControl)
            MyBase.New(c)
            ' Mono's finaliser of a control host would dispose the tool control, which outlives the bar.
            GC.SuppressFinalize(Me)
            _toolControl = toolControl
            AddHandler c.Enter, AddressOf OnControlEnter
        End Sub

        Private Sub OnControlEnter(ByVal sender As Object, ByVal e As EventArgs)
            _toolControl.OnFocus(New CompletionNotify())
        End Sub

        Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
            Return New Size(If(Control.Width > 0, Control.Width, 150), If(Control.Height > 0, Control.Height, 22))
        End Function

        ''' <summary>Takes the control off the bar without disposing it.</summary>
        Public Sub Release()
            RemoveHandler Control.Enter, AddressOf OnControlEnter
            If Owner IsNot Nothing Then Owner.Items.Remove(Me)
            If Control.Parent IsNot Nothing Then Control.Parent.Controls.Remove(Control)
        End Sub
    End Class

    ''' <summary>The IItemDef a host hands to IToolBarDef/IMenuDef.GetItemInfo.</summary>
    Public Class ItemDef
        Implements IItemDef

        Public Property ID As String Implements IItemDef.ID
        Public Property Group As Boolean Implements IItemDef.Group
        Public Property SubType As Integer Implements IItemDef.SubType
    End Class

    ''' <summary>IStatusBar over a status strip label (pane 0); other panes are kept but not shown.</summary>
    Public Class StatusBar
        Implements IStatusBar

        Private ReadOnly _label As ToolStripStatusLabel
        Private ReadOnly _panes As New Dictionary(Of Integer, String)

        Public Sub New(ByVal label As ToolStripStatusLabel)
            _label = label
        End Sub

        Public Property Message(ByVal pane As Integer) As String Implements IStatusBar.Message
            Get
                Return If(_panes.ContainsKey(pane), _panes(pane), "")
            End Get
            Set(ByVal value As String)
                _panes(pane) = value
                If pane = 0 AndAlso _label IsNot Nothing Then _label.Text = value
            End Set
        End Property
    End Class

End Namespace
