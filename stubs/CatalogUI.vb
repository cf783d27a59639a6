' Stand-in for ArcObjects (ESRI.ArcGIS.CatalogUI): the catalog's open dialog and the spatial reference dialog as plain
' WinForms windows (a list "lstObjects" / "lstSystems" and the buttons OK and Cancel), written from the calls in src/;
' not ESRI's library.

Imports System.Windows.Forms

Namespace ESRI.ArcGIS.CatalogUI

    ''' <summary>Lists the objects of the open ArcCatalog windows' trees (and of folders added with "Add Folder...") that the
    ''' ObjectFilter accepts; OK hands the chosen ones back.</summary>
    Public Class GxDialog
        Implements IGxDialog

        Public Property AllowMultiSelect As Boolean Implements IGxDialog.AllowMultiSelect
        Public Property Name As String Implements IGxDialog.Name
        Public Property ObjectFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter Implements IGxDialog.ObjectFilter
        Public Property Title As String Implements IGxDialog.Title

        ''' <summary>
        ''' In this stub, parentWindow is ignored and the window opens centred on screen with no
        ''' owner, unlike ArcObjects, where it names the parent window. It also shows a flat list of
        ''' the accepted objects rather than a browsable catalog tree.
        ''' </summary>
        Public Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As ESRI.ArcGIS.Catalog.IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            Selection = Nothing
            Using f As New Form With {.Text = If(Title, "Open"), .Width = 520, .Height = 360, .StartPosition = FormStartPosition.CenterScreen,
                                      .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim list As New ListBox With {.Name = "lstObjects", .Left = 10, .Top = 10, .Width = 485, .Height = 260, .IntegralHeight = False,
                                              .SelectionMode = If(AllowMultiSelect, SelectionMode.MultiExtended, SelectionMode.One)}
                Dim add As New Button With {.Name = "cmdAddFolder", .Text = "Add Folder...", .Left = 10, .Top = 280, .Width = 100}
                Dim ok As New Button With {.Name = "cmdOK", .Text = "OK", .Left = 335, .Top = 280, .DialogResult = DialogResult.OK}
                Dim cancel As New Button With {.Name = "cmdCancel", .Text = "Cancel", .Left = 420, .Top = 280, .DialogResult = DialogResult.Cancel}
                f.Controls.AddRange({list, add, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                Dim roots As New List(Of ESRI.ArcGIS.Catalog.GxObject)
                For Each app In Application.OpenForms.OfType(Of StandIn.Hosts.ArcCatalogApplication)()
                    roots.AddRange(app.Roots)
                Next
                Fill(list, roots)
                AddHandler add.Click, Sub()
                                          Using fb As New FolderBrowserDialog
                                              If fb.ShowDialog(f) <> DialogResult.OK Then Return
                                              roots.Add(ESRI.ArcGIS.Catalog.GxObject.ForFolder(fb.SelectedPath))
                                              Fill(list, roots)
                                          End Using
                                      End Sub
                If f.ShowDialog() <> DialogResult.OK OrElse list.SelectedItems.Count = 0 Then Return False
                Selection = New ESRI.ArcGIS.Catalog.EnumGxObject(list.SelectedItems.Cast(Of ESRI.ArcGIS.Catalog.IGxObject)())
                Return True
            End Using
        End Function

        Private Sub Fill(ByVal list As ListBox, ByVal roots As List(Of ESRI.ArcGIS.Catalog.GxObject))
            list.Items.Clear()
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim walk As Action(Of ESRI.ArcGIS.Catalog.GxObject) = Nothing
            walk = Sub(o)
                       If Not seen.Add(o.Category & "|" & o.FullName) Then Return
                       If Accepts(o) Then list.Items.Add(o)
                       For Each c In o.Children()
                           walk(c)
                       Next
                   End Sub
            For Each r In roots
                walk(r)
            Next
        End Sub

        Private Function Accepts(ByVal o As ESRI.ArcGIS.Catalog.GxObject) As Boolean
            Dim route = TryCast(ObjectFilter, ESRI.ArcGIS.Catalog.GxFilterRoute)
            If route IsNot Nothing Then Return route.Accepts(o)
            Return TypeOf o Is ESRI.ArcGIS.Catalog.GxDataset
        End Function
    End Class

    Public Class GxDialogClass
        Inherits GxDialog
    End Class

    Public Interface IGxApplication
        ReadOnly Property SelectedObject As ESRI.ArcGIS.Catalog.IGxObject
        ReadOnly Property Selection As ESRI.ArcGIS.Catalog.IGxSelection
    End Interface

    Public Interface IGxDialog
        Property AllowMultiSelect As Boolean
        Property Name As String
        Property ObjectFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter
        Property Title As String
        Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As ESRI.ArcGIS.Catalog.IEnumGxObject) As Boolean
    End Interface

    Public Interface ISpatialReferenceDialog
        Function DoModalCreate(ByVal allowProjected As Boolean, ByVal allowGeographic As Boolean, ByVal allowUnknown As Boolean, ByVal hWnd As Integer) As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    ''' <summary>Offers a few coordinate systems by name and factory code (the kinds allowed); OK gives the chosen one, Cancel
    ''' Nothing.</summary>
    Public Class SpatialReferenceDialog
        Implements ISpatialReferenceDialog

        Private Shared ReadOnly Projected As (Code As Integer, Name As String)() = {(26915, "NAD_1983_UTM_Zone_15N"), (26916, "NAD_1983_UTM_Zone_16N"), (102039, "USA_Contiguous_Albers_Equal_Area_Conic_USGS_version")}
        Private Shared ReadOnly Geographic As (Code As Integer, Name As String)() = {(4269, "GCS_North_American_1983"), (4326, "GCS_WGS_1984")}

        ''' <summary>
        ''' In this stub, hWnd is ignored. The user can pick only from the short fixed lists above,
        ''' plus an Unknown entry when allowed, unlike ArcObjects, whose dialog offers any
        ''' predefined coordinate system from its library.
        ''' </summary>
        Public Function DoModalCreate(ByVal allowProjected As Boolean, ByVal allowGeographic As Boolean, ByVal allowUnknown As Boolean, ByVal hWnd As Integer) As ESRI.ArcGIS.Geometry.ISpatialReference Implements ISpatialReferenceDialog.DoModalCreate
            Dim choices As New List(Of ESRI.ArcGIS.Geometry.ISpatialReference)
            If allowGeographic Then choices.AddRange(Geographic.Select(Function(g) New ESRI.ArcGIS.Geometry.GeographicCoordinateSystem With {.FactoryCode = g.Code, .Name = g.Name}))
            If allowProjected Then choices.AddRange(Projected.Select(Function(p) New ESRI.ArcGIS.Geometry.ProjectedCoordinateSystem With {.FactoryCode = p.Code, .Name = p.Name}))
            If allowUnknown Then choices.Add(New ESRI.ArcGIS.Geometry.GeographicCoordinateSystem With {.FactoryCode = 0, .Name = "Unknown"})
            Using f As New Form With {.Text = "Spatial Reference Properties", .Width = 420, .Height = 280, .StartPosition = FormStartPosition.CenterScreen,
                                      .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim list As New ListBox With {.Name = "lstSystems", .Left = 10, .Top = 10, .Width = 385, .Height = 180, .IntegralHeight = False}
                Dim ok As New Button With {.Name = "cmdOK", .Text = "OK", .Left = 235, .Top = 200, .DialogResult = DialogResult.OK}
                Dim cancel As New Button With {.Name = "cmdCancel", .Text = "Cancel", .Left = 320, .Top = 200, .DialogResult = DialogResult.Cancel}
                list.Items.AddRange(choices.Cast(Of Object)().ToArray())
                If list.Items.Count > 0 Then list.SelectedIndex = 0
                f.Controls.AddRange({list, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                If f.ShowDialog() <> DialogResult.OK OrElse list.SelectedItem Is Nothing Then Return Nothing
                Return CType(list.SelectedItem, ESRI.ArcGIS.Geometry.ISpatialReference)
            End Using
        End Function
    End Class

    Public Class SpatialReferenceDialogClass
        Inherits SpatialReferenceDialog
    End Class

End Namespace
