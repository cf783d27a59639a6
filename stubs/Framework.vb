' Stand-in for ArcObjects (ESRI.ArcGIS.Framework): declarations written from the calls in src/, and the host's number and progress dialogs as plain WinForms windows; not ESRI's library.

Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property hWnd As Integer
        ReadOnly Property StatusBar As IStatusBar
        Property CurrentTool As ICommandItem
        Function FindExtensionByCLSID(ByVal extensionCLSID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension
        Function FindExtensionByName(ByVal extensionName As String) As ESRI.ArcGIS.esriSystem.IExtension
    End Interface

    Public Interface ICommandBar
        Function Add(ByVal uid As ESRI.ArcGIS.esriSystem.UID, Optional ByVal index As Object = Nothing) As ICommandItem
        Function Popup(Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0) As ICommandItem
    End Interface

    Public Interface ICommandBars
        Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem
        Function Create(ByVal Name As String, ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As ICommandBar
    End Interface

    Public Interface ICommandItem
        ReadOnly Property Command As ESRI.ArcGIS.SystemUI.ICommand
        Sub Execute()
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface INumberDialog
        ReadOnly Property Value As Double
        Function DoModal(ByVal Title As String, ByVal initialValue As Double, ByVal numDecimals As Integer, ByVal hWnd As Integer) As Boolean
    End Interface

    Public Interface IProgressDialog2
        Property CancelEnabled As Boolean
        Property Description As String
        Property Title As String
        Sub ShowDialog()
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal hWnd As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor
    End Interface

    Public Interface IStatusBar
        Property Message(ByVal pane As Integer) As String
    End Interface

    ''' <summary>Asks for a number in a small modal window (OK gives True and Value).</summary>
    Public Class NumberDialog
        Implements INumberDialog

        Public Property Value As Double Implements INumberDialog.Value

        ''' <summary>
        ''' hWnd is ignored. The window is centred on the screen and is not owned by the given
        ''' window, as the host's dialog would be.
        ''' </summary>
        Public Function DoModal(ByVal Title As String, ByVal initialValue As Double, ByVal numDecimals As Integer, ByVal hWnd As Integer) As Boolean Implements INumberDialog.DoModal
            Using f As New System.Windows.Forms.Form With {.Text = Title, .Width = 300, .Height = 120, .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog,
                                                          .MinimizeBox = False, .MaximizeBox = False, .StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen}
                Dim box As New System.Windows.Forms.TextBox With {.Name = "txtValue", .Left = 10, .Top = 10, .Width = 260, .Text = Math.Round(initialValue, Math.Max(0, Math.Min(numDecimals, 15))).ToString()}
                Dim ok As New System.Windows.Forms.Button With {.Name = "cmdOK", .Text = "OK", .Left = 110, .Top = 45, .DialogResult = System.Windows.Forms.DialogResult.OK}
                Dim cancel As New System.Windows.Forms.Button With {.Name = "cmdCancel", .Text = "Cancel", .Left = 195, .Top = 45, .DialogResult = System.Windows.Forms.DialogResult.Cancel}
                f.Controls.AddRange({box, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                Dim result As Double
                If f.ShowDialog() <> System.Windows.Forms.DialogResult.OK OrElse Not Double.TryParse(box.Text, result) Then Return False
                Value = result
                Return True
            End Using
        End Function
    End Class

    Public Class NumberDialogClass
        Inherits NumberDialog
    End Class

    ''' <summary>A modeless progress window: title, description, bar, message and (if enabled) Cancel, which tells the
    ''' cancel tracker it was made with.</summary>
    Public Class ProgressDialog
        Implements IProgressDialog2, ESRI.ArcGIS.esriSystem.IStepProgressor

        Private ReadOnly _tracker As ESRI.ArcGIS.esriSystem.ITrackCancel
        Private ReadOnly _form As New System.Windows.Forms.Form With {.Width = 360, .Height = 150, .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow,
                                                                         .StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen, .ShowInTaskbar = False}
        Private ReadOnly _description As New System.Windows.Forms.Label With {.Left = 10, .Top = 8, .Width = 330}
        Private ReadOnly _bar As New System.Windows.Forms.ProgressBar With {.Left = 10, .Top = 32, .Width = 330}
        Private ReadOnly _message As New System.Windows.Forms.Label With {.Left = 10, .Top = 60, .Width = 330}
        Private ReadOnly _cancel As New System.Windows.Forms.Button With {.Text = "Cancel", .Left = 265, .Top = 82, .Visible = False}

        Public Sub New(ByVal tracker As ESRI.ArcGIS.esriSystem.ITrackCancel)
            _tracker = tracker
            _form.Controls.AddRange({_description, _bar, _message, _cancel})
            ' Cancel only reaches a tracker that is a CancelTracker. Any other ITrackCancel passed
            ' in is never told, unlike ArcObjects, where the tracker's Continue turns False.
            AddHandler _cancel.Click, Sub() If TypeOf _tracker Is ESRI.ArcGIS.Display.CancelTracker Then DirectCast(_tracker, ESRI.ArcGIS.Display.CancelTracker).Cancel()
        End Sub

        Public Property CancelEnabled As Boolean Implements IProgressDialog2.CancelEnabled
            Get
                Return _cancel.Visible
            End Get
            Set(value As Boolean)
                _cancel.Visible = value
            End Set
        End Property

        Public Property Description As String Implements IProgressDialog2.Description
            Get
                Return _description.Text
            End Get
            Set(value As String)
                _description.Text = value
            End Set
        End Property

        Public Property Title As String Implements IProgressDialog2.Title
            Get
                Return _form.Text
            End Get
            Set(value As String)
                _form.Text = value
            End Set
        End Property

        Public Property Message As String Implements ESRI.ArcGIS.esriSystem.IProgressor.Message
            Get
                Return _message.Text
            End Get
            Set(value As String)
                _message.Text = value
            End Set
        End Property

        Public Property MinRange As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.MinRange
            Get
                Return _bar.Minimum
            End Get
            Set(value As Integer)
                ' MinRange is capped at the current MaxRange, so the order of setting matters
                ' here, unlike ArcObjects. For example, from the default range 0..100, setting
                ' MinRange = 500 and then MaxRange = 1000 leaves the range at 100..1000. Setting
                ' MaxRange first gives 500..1000.
                _bar.Minimum = Math.Min(value, _bar.Maximum)
            End Set
        End Property

        Public Property MaxRange As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.MaxRange
            Get
                Return _bar.Maximum
            End Get
            Set(value As Integer)
                _bar.Maximum = Math.Max(value, _bar.Minimum)
            End Set
        End Property

        Public Property StepValue As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.StepValue

        Public Property Position As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.Position
            Get
                Return _bar.Value
            End Get
            Set(value As Integer)
                _bar.Value = Math.Max(_bar.Minimum, Math.Min(value, _bar.Maximum))
            End Set
        End Property

        Public Sub [Step]() Implements ESRI.ArcGIS.esriSystem.IStepProgressor.Step
            Position = Position + StepValue
        End Sub

        Public Sub Show() Implements ESRI.ArcGIS.esriSystem.IProgressor.Show
            ShowDialog()
        End Sub

        Public Sub ShowDialog() Implements IProgressDialog2.ShowDialog
            If Not _form.Visible Then _form.Show()
        End Sub

        Public Sub Hide() Implements ESRI.ArcGIS.esriSystem.IProgressor.Hide
            HideDialog()
        End Sub

        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            If _form.Visible Then _form.Hide()
        End Sub
    End Class

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        ''' <summary>A progress dialog (also the step progressor) whose Cancel button tells trackCancel.</summary>
        Public Function Create(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal hWnd As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor Implements IProgressDialogFactory.Create
            ' hWnd is ignored here, and the dialog is not parented to that window.
            Return New ProgressDialog(trackCancel)
        End Function
    End Class

    Public Class ProgressDialogFactoryClass
        Inherits ProgressDialogFactory
    End Class

End Namespace
