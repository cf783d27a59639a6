Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports StandIn.Hosts

''' <summary>
''' Helpers the test classes share: a copy of the sample workspace (stubs/data) in a temp folder, a new field, a feature
''' added to a class, the rows of a class or table and a field's value by name, a combo box choice, a control found by
''' name, the command items of a toolbar, the Editor toolbar's lists and its Target choice, the current tool, a click
''' of the current tool at a map point, map panel mouse events, a double-click and a sketch, a control's event raised,
''' Ctrl+E in a metadata box and its editor's OK, and the check that no error box was shown.
''' </summary>
Friend Module TestData

    ' The *.xml of stubs/data (found by walking up from the test binaries) copied to a new temp folder named prefix & a guid.
    Function SampleCopy(ByVal prefix As String) As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(dir.FullName, "stubs", "data"))
            dir = dir.Parent
        Loop
        Dim target As String = Path.Combine(Path.GetTempPath(), prefix & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(Path.Combine(dir.FullName, "stubs", "data"), "*.xml")
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        Return target
    End Function

    Function NewField(ByVal name As String, ByVal type As esriFieldType) As IFieldEdit
        Dim f As IFieldEdit = New Field()
        f.Name_2 = name
        f.Type_2 = type
        Return f
    End Function

    ' values: field name, value, field name, value, ...
    Function AddFeature(ByVal fc As IFeatureClass, ByVal wkt As String, ParamArray values As Object()) As IFeature
        Dim f = fc.CreateFeature()
        f.Shape = GeometryConvert.FromWkt(wkt)
        For i As Integer = 0 To values.Length - 1 Step 2
            f.Value(f.Fields.FindField(CStr(values(i)))) = values(i + 1)
        Next
        f.Store()
        Return f
    End Function

    Function ClassOf(ByVal app As ArcMapApplication, ByVal name As String) As IFeatureClass
        Return CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    Function Rows(ByVal fc As IFeatureClass) As List(Of IFeature)
        Dim result As New List(Of IFeature)
        Dim cursor = fc.Search(Nothing, False)
        Dim f = cursor.NextFeature()
        Do Until f Is Nothing
            result.Add(f)
            f = cursor.NextFeature()
        Loop
        Return result
    End Function

    Function Rows(ByVal table As ITable) As List(Of IRow)
        Dim result As New List(Of IRow)
        Dim cursor = table.Search(Nothing, False)
        Dim r = cursor.NextRow()
        Do Until r Is Nothing
            result.Add(r)
            r = cursor.NextRow()
        Loop
        Return result
    End Function

    ' The rows of a table or class of the edit workspace.
    Function Rows(ByVal app As ArcMapApplication, ByVal name As String) As List(Of IRow)
        Return Rows(CType(app.Editor.EditWorkspace, IFeatureWorkspace).OpenTable(name))
    End Function

    Function Value(ByVal r As IRow, ByVal name As String) As Object
        Return r.Value(r.Fields.FindField(name))
    End Function

    ' Selects text in the combo box, adding it to the items first when missing.
    Sub Choose(ByVal cbo As ComboBox, ByVal text As String)
        If Not cbo.Items.Contains(text) Then cbo.Items.Add(text)
        cbo.SelectedItem = text
    End Sub

    Function Ctl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Function ItemsOf(ByVal items As ToolStripItemCollection) As List(Of CommandItem)
        Return items.Cast(Of ToolStripItem)().Where(Function(v) TypeOf v.Tag Is CommandItem).Select(Function(v) CType(v.Tag, CommandItem)).ToList()
    End Function

    ' A left click (iShift: 1 Shift, 2 Ctrl) of the current tool at the screen position of a map point; the map point that
    ' position stands for.
    Function Click(ByVal app As ArcMapApplication, ByVal x As Double, ByVal y As Double, Optional ByVal iShift As Integer = 0) As IPoint
        Dim t = app.Map.ScreenDisplay.Transformation
        Dim s = t.FromMapPoint(x, y)
        Dim sx As Integer = CInt(Math.Round(s.X)), sy As Integer = CInt(Math.Round(s.Y))
        Dim tool = CType(app.CurrentTool.Command, ESRI.ArcGIS.SystemUI.ITool)
        tool.OnMouseMove(0, iShift, sx, sy)
        tool.OnMouseDown(1, iShift, sx, sy)
        tool.OnMouseUp(1, iShift, sx, sy)
        Application.DoEvents()
        Return t.ToMapPoint(sx, sy)
    End Function

    ' The Editor toolbar's combo box with this tooltip (Task, Target).
    Function EditorList(ByVal app As ArcMapApplication, ByVal name As String) As ToolStripComboBox
        Return app.Toolbars.First().Items.OfType(Of ToolStripComboBox)().Single(Function(c) c.ToolTipText = name)
    End Function

    ' The user picks the layer in the Editor toolbar's Target list.
    Sub ChooseTarget(ByVal app As ArcMapApplication, ByVal layer As String)
        Dim target = EditorList(app, "Target")
        target.ComboBox.DroppedDown = True
        target.SelectedItem = layer
        target.ComboBox.DroppedDown = False
    End Sub

    Function CurrentTool(ByVal app As ArcMapApplication) As String
        Return app.CurrentTool.Command.Name
    End Function

    ' Mouse events of the map panel at the screen position of a map point, each with this click count (0: a move with no button).
    Sub Panel(ByVal app As ArcMapApplication, ByVal x As Double, ByVal y As Double, ByVal clicks As Integer, ParamArray names As String())
        Dim s = app.Map.ScreenDisplay.Transformation.FromMapPoint(x, y)
        For Each name In names
            Raise(app.MapPanel, name, New MouseEventArgs(If(clicks = 0, MouseButtons.None, MouseButtons.Left), clicks, CInt(Math.Round(s.X)), CInt(Math.Round(s.Y)), 0))
        Next
        Application.DoEvents()
    End Sub

    ' A double-click on the map panel as Windows sends it: down, up, the second down with the double-click, up.
    Sub DoubleClick(ByVal app As ArcMapApplication, ByVal x As Double, ByVal y As Double)
        Panel(app, x, y, 1, "OnMouseDown", "OnMouseUp")
        Panel(app, x, y, 2, "OnMouseDown", "OnDoubleClick", "OnMouseUp")
    End Sub

    ' Clicks the vertices with the sketch tool and finishes the sketch with a double-click on the last one.
    Sub Sketch(ByVal app As ArcMapApplication, ParamArray xy As Double())
        Assert.Equal("HEM_Event_Sketch_Tool_10", CurrentTool(app))
        For i As Integer = 0 To xy.Length - 3 Step 2
            Click(app, xy(i), xy(i + 1))
        Next
        DoubleClick(app, xy(xy.Length - 2), xy(xy.Length - 1))
    End Sub

    ' Raises a control's event through its protected On... method (e.g. "OnMouseDown"), as the user's input does.
    Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ' Ctrl+E in a metadata box opens the text editor; the answer EditorOK adds text to the editor's and presses OK.
    Sub PressCtrlE(ByVal box As TextBox)
        Raise(box, "OnKeyDown", New KeyEventArgs(Keys.E Or Keys.Control))
    End Sub

    Function EditorOK(ByVal more As String) As Action(Of Form)
        Return Sub(f)
                   Ctl(Of TextBox)(f, "txtInput").Text &= more
                   ModalAnswers.FindButton(f, "OK").PerformClick()
               End Sub
    End Function

    ' No error box among the modal windows seen.
    Sub NoError(ByVal answers As ModalAnswers)
        Assert.DoesNotContain(answers.Shown, Function(s) s.Contains("Error"))
    End Sub

End Module
