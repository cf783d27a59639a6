Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.SystemUI
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' The images, cursors and form resources embedded in the extension: a missing one throws under
''' Mono (FileNotFoundException, MissingManifestResourceException) and the command or form is
''' never created.
''' </summary>
Public Class ResourceTests

    <Fact>
    Public Sub EveryCommandAndToolFindsItsImageAndCursor()
        ' Commands that set no image of their own.
        Dim noImage = {"clsClearElements", "clsCmdEditTarget", "clsCmdEditTask", "clsOptionsTab"}
        Dim failures As New List(Of String)
        Dim types = GetType(clsToolbarHEM).Assembly.GetTypes().Where(Function(t) GetType(ICommand).IsAssignableFrom(t) AndAlso
            Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).ToList()
        Assert.True(types.Count > 25)
        For Each t In types
            Try
                Dim pCommand As ICommand = CType(Activator.CreateInstance(t), ICommand)
                ' The metadata commands build their image in the Bitmap getter, one per subtype.
                Dim pSubType = TryCast(pCommand, ICommandSubType)
                For i = 1 To If(pSubType Is Nothing, 1, pSubType.GetCount())
                    If pSubType IsNot Nothing Then pSubType.SetSubType(i)
                    If pCommand.Bitmap = 0 AndAlso Not noImage.Contains(t.Name) Then failures.Add(t.Name & ": no image")
                Next
                If TypeOf pCommand Is ITool Then Dim iCursor = CType(pCommand, ITool).Cursor
            Catch ex As Exception
                Dim inner = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
                If TypeOf inner Is FileNotFoundException OrElse TypeOf inner Is ArgumentException Then failures.Add(t.Name & ": " & inner.Message)
            End Try
        Next
        Assert.Empty(failures)
    End Sub

    <Fact>
    Public Sub FormsLoadTheirResxImagesAndIcons()
        Using pForm As New frmSelEventTabs()
            Assert.NotNull(CType(pForm.Controls.Find("cmdSelectAll", True)(0), Button).Image)
            Assert.NotNull(CType(pForm.Controls.Find("cmdClearAll", True)(0), Button).Image)
        End Using
        Using pForm As New frmAboutHEM()
            Assert.NotNull(pForm.Icon)
        End Using
        Using pForm As New Form_WebHelp()
            Assert.NotNull(pForm.Icon)
        End Using
    End Sub

End Class
