Imports System.Windows.Forms

''' <summary>
''' Answers the modal windows (message boxes and the project's dialogs) that a job opens while a
''' test runs it: a timer on the UI thread ticks inside the modal loop, records each new modal
''' window and hands it the next queued answer. A modal window with no answer left is closed with
''' Cancel, so a test never hangs; Shown tells what appeared. A dialog that hides itself instead of
''' ending by its DialogResult (under Mono the windows below it stay disabled), or a project dialog left undisposed
''' once the job is done, fails the test at Dispose.
''' </summary>
Public NotInheritable Class ModalAnswers
    Implements IDisposable

    Private ReadOnly m_timer As New Timer With {.Interval = 40}
    Private ReadOnly m_answers As New Queue(Of Action(Of Form))
    Private ReadOnly m_seen As New HashSet(Of Form)
    ''' <summary>"caption | message" of every modal window seen, in order.</summary>
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly m_hidden As New List(Of String)

    Public Sub New(ParamArray answers As Action(Of Form)())
        For Each a In answers
            m_answers.Enqueue(a)
        Next
        AddHandler m_timer.Tick, AddressOf OnTick
        m_timer.Start()
    End Sub

    ''' <summary>An answer that clicks the button whose text is given (e.g. "Yes", "OK").</summary>
    Public Shared Function Click(ByVal buttonText As String) As Action(Of Form)
        Return Sub(f) FindButton(f, buttonText).PerformClick()
    End Function

    Public Shared Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then Return CType(c, Button)
            Dim b = FindButton(c, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not f.Visible OrElse m_seen.Contains(f) Then Continue For
            m_seen.Add(f)
            Dim fi = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Shown.Add(f.Text & " | " & If(fi Is Nothing, "", CStr(fi.GetValue(f))))
            If m_answers.Count > 0 Then
                m_answers.Dequeue()(f)
            Else
                f.DialogResult = DialogResult.Cancel
                f.Close()
            End If
        Next
        CheckOwners()
    End Sub

    ' With no enabled modal window open, a disabled window is one that a hidden dialog left locked. It is unlocked (a
    ' locked dialog is ended, or the test would hang) and the test fails at Dispose.
    Private Sub CheckOwners()
        Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
        If forms.Any(Function(f) f.Modal AndAlso f.Visible AndAlso f.Enabled) Then Return
        For Each f In forms.Where(Function(x) Not x.Enabled)
            m_hidden.Add(f.Text & " left disabled")
            f.Enabled = True
            If f.Modal AndAlso f.Visible Then f.DialogResult = DialogResult.Cancel
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Stop()
        m_timer.Dispose()
        CheckOwners()
        If m_hidden.Count > 0 Then Throw New InvalidOperationException("A dialog was hidden instead of ended: " & String.Join(", ", m_hidden))
        ' A project dialog dropped undisposed is finalised later, and under Mono that ends the process.
        ' frmFlagBarrier is the project's default instance, kept for reuse.
        Dim dropped = m_seen.Where(Function(f) Not f.IsDisposed AndAlso f.GetType().Assembly Is GetType(VELVATEC.EVVALIN.DORDEZO.clsEditEvents).Assembly AndAlso
                                       TypeOf f IsNot VELVATEC.EVVALIN.DORDEZO.frmFlagBarrier).ToList()
        If dropped.Count > 0 Then Throw New InvalidOperationException("A dialog was left undisposed: " & String.Join(", ", dropped.Select(Function(f) f.GetType().Name)))
    End Sub
End Class
