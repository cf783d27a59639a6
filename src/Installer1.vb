' Registers the installed assembly with ArcGIS Desktop by running the ArcGIS registration tool as
' a hidden process during setup. Install registers it and then configures the Web Help control,
' while Rollback and Uninstall run the same tool with an added /u. Each action takes the assembly
' path from the InstallPath context parameter.
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32

Partial Public Class Installer1
	Inherits System.Configuration.Install.Installer

	''' <summary>
	''' Lock held while the Web Help registry update runs, so that update never runs on two threads
	''' at once.
	''' </summary>
	Private ReadOnly _pThisLock As New Object()

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	Public Overrides Sub Install(stateSaver As IDictionary)
		MyBase.Install(stateSaver)

		' The tool path and the assembly path are each wrapped in quotes so that folders
		' containing spaces still parse as single arguments.
		Dim command1 As String = String.Format("""{0}\ArcGIS\bin\ESRIRegAsm.exe""", System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles))
		Dim command2 As String = String.Format("""{0}"" /p:Desktop /s", Me.Context.Parameters("InstallPath"))

		ExecuteCommand(command1, command2, 10000)
		UpdateWebControl()
	End Sub

	Public Overrides Sub Rollback(savedState As IDictionary)
		MyBase.Rollback(savedState)

		Dim command1 As String = String.Format("""{0}\ArcGIS\bin\ESRIRegAsm.exe""", System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles))
		Dim command2 As String = String.Format("""{0}"" /p:Desktop /u /s", Me.Context.Parameters("InstallPath"))

		ExecuteCommand(command1, command2, 10000)

	End Sub

	Public Overrides Sub Uninstall(savedState As IDictionary)
		MyBase.Uninstall(savedState)

		Dim command1 As String = String.Format("""{0}\ArcGIS\bin\ESRIRegAsm.exe""", System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles))
		Dim command2 As String = String.Format("""{0}"" /p:Desktop /u /s", Me.Context.Parameters("InstallPath"))

		ExecuteCommand(command1, command2, 10000)

	End Sub

	Public Shared Function ExecuteCommand(Command1 As String, Command2 As String, Timeout As Integer) As Integer
		Dim processInfo As System.Diagnostics.ProcessStartInfo
		Dim process As System.Diagnostics.Process

		' UseShellExecute must be False so the executable is started directly and CreateNoWindow
		' takes effect.
		processInfo = New System.Diagnostics.ProcessStartInfo(Command1, Command2)
		processInfo.CreateNoWindow = True
		processInfo.UseShellExecute = False

		process = System.Diagnostics.Process.Start(processInfo)
		' Waits at most Timeout milliseconds; a tool still running after that is left running, and
		' Close only releases this process handle.
		process.WaitForExit(Timeout)

		process.Close()
	End Function

	Private Sub  UpdateWebControl
		Dim modifyThread as new Thread(New ThreadStart(AddressOf DoUpdateWebControl))
		' The helper runs on a new single-threaded-apartment thread whatever the installer's own
		' apartment is, and Join keeps Install from returning until it finishes.
		modifyThread.SetApartmentState(ApartmentState.STA)
		modifyThread.Start()
		modifyThread.Join()
	End Sub

	Private Sub  DoUpdateWebControl()
		SyncLock _pThisLock
			Try
				WebHelp.InitializeBrowserEmulation
			Catch ex as Exception
				Call showErrorMessage(true, ex, "Error: unable to update registry to configure Web Help control.", Nothing)
			End Try
		End SyncLock
	End Sub
End Class
