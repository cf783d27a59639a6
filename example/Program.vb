' The start program: does the host's part and no more.
'   Start.exe arcmap|arccatalog <workspace folder>
' Creates the stand-in ArcMap or ArcCatalog (stubs/Hosts), opens the workspace folder, loads the project's add-in
' assembly (its component categories; in ArcMap the editor extension clsEditEvents starts with the editor), adds the
' project's toolbar by ProgID and shows the window.
Imports System.IO
Imports System.Windows.Forms
Imports StandIn.Hosts

Module Program

    Const AddIn As String = "VELVATEC.EVVALIN.DORDEZO.dll"

    <STAThread>
    Function Main(ByVal args As String()) As Integer
        If args.Length <> 2 OrElse Not {"arcmap", "arccatalog"}.Contains(args(0).ToLowerInvariant()) Then
            Console.Error.WriteLine("usage: Start.exe arcmap|arccatalog <workspace folder>")
            Return 2
        End If
        Application.EnableVisualStyles()
        Dim addInPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AddIn)
        Dim window As Form
        If args(0).ToLowerInvariant() = "arcmap" Then
            Dim app As New ArcMapApplication()
            app.OpenWorkspace(args(1))
            app.LoadAddIn(addInPath)
            app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
            For Each e In app.LoadErrors
                Console.Error.WriteLine(e)
            Next
            window = app
        Else
            Dim app As New ArcCatalogApplication()
            app.OpenWorkspace(args(1))
            app.LoadAddIn(addInPath)
            app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
            For Each e In app.LoadErrors
                Console.Error.WriteLine(e)
            Next
            window = app
        End If
        Application.Run(window)
        Return 0
    End Function

End Module
