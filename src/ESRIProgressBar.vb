' Wraps one ArcGIS progress dialog and its step progressor behind a single shared instance that is
' created on first access. Initialize stores the title, message, range and start value in fields.
' Show creates the dialog on first use, copies those fields onto it through RestoreState and
' displays it. Increment and IncrementTo move the bar and keep a Double shadow value, so
' fractional increments add up even though the progressor holds only integers. Hide copies the
' live dialog back into the fields through StoreState and then drops it, so a later Show rebuilds
' it with the same state. Callers poll Continue to learn whether the user cancelled.
Option Compare Text
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
''' <summary>
''' This class provides methods for initializing, displaying, updating, and hiding a progress bar
''' </summary>
Public NotInheritable Class ESRIProgressBar
#Region "Class Level Fields"
#Region "Progress Dialog Fields"
    ''' <summary>
    ''' Set only by Continue from the cancel tracker, so it stays True after a cancel until
    ''' Initialize or ResetCancel clears it.
    ''' </summary>
    Private _bCanceled As Boolean
    Private _bShowCancel As Boolean
    ''' <summary>
    ''' True from Show until Hide; Show checks it so ShowDialog is called once per display, and
    ''' IsOpen and the cover methods read it.
    ''' </summary>
    Private _bVisible As Boolean
    ''' <summary>
    ''' Double shadow of the bar position: fractional increments accumulate here while the
    ''' progressor holds only the rounded integer, and it carries the position across Hide and a
    ''' later Show.
    ''' </summary>
    Private _dValue As Double
    ''' <summary>
    ''' The range and text fields below are what RestoreState pushes onto a new or reused dialog and
    ''' what StoreState refreshes on Hide.
    ''' </summary>
    Private _iMin As Integer
    Private _iMax As Integer
    'tracks if user wants to cancel
    Private _pCancelTracker As ITrackCancel
    'use _pProgressDialog to start dialog and _pStepProgressor for updates 
    Private _pProgressDialog2 As IProgressDialog2
    'use _pProgressDialog to start dialog and _pStepProgressor for updates
    Private _pStepProgressor As IStepProgressor
    Private _sMessage As String
    Private _sStatus As String
    Private _sTitle As String
#End Region
#End Region

#Region "Contructors"
    ''' <summary>
    ''' Private so that SingletonCreator is the only creator; no dialog objects exist until Show.
    ''' </summary>
    Private Sub New()
        _sTitle = ""
        _sMessage = ""
        _sStatus = ""
        _bShowCancel = False
        _bCanceled = False
    End Sub
#End Region

#Region "Singleton Pattern Getter"
    Public Shared ReadOnly Property Instance() As ESRIProgressBar
        Get
            Return SingletonCreator.CreatorInstance
        End Get
    End Property
#End Region

#Region "Progress Dialog Properties"
    ''' <summary>
    ''' Reads the live progressor, so it reports 0 before the first Show and after Hide, even when
    ''' Initialize has stored a range; MinValue and Value behave the same way.
    ''' </summary>
    Public ReadOnly Property MaxValue() As Integer
        Get
            If _pStepProgressor IsNot Nothing Then
                Return _pStepProgressor.MaxRange
            End If
            Return 0
        End Get
    End Property 'read-only: max value for progress bar 
    Public ReadOnly Property MinValue() As Integer
        Get
            If _pStepProgressor IsNot Nothing Then
                Return _pStepProgressor.MinRange
            End If
            Return 0
        End Get
    End Property 'read-only: min value for progress bar 
    Public Property Value() As Integer
        Get
            If _pStepProgressor IsNot Nothing Then
                Return _pStepProgressor.Position
            End If
            Return 0
        End Get
        Set(value As Integer)
            ' With no dialog the assignment is dropped rather than kept for the next Show; a
            ' stored value also resets the shadow, which discards any fractional remainder.
            If _pStepProgressor IsNot Nothing Then
                SyncLock Me
                    _pStepProgressor.Position = value
                    _dValue = Convert.ToDouble(value)
                End SyncLock
            End If
        End Set
    End Property 'get or set value of the progress bar 
    ''' <summary>
    ''' Maps to the dialog Description. A value set while the dialog exists is saved by StoreState
    ''' on Hide, but one set with no dialog is lost, and RestoreState applies the message given to
    ''' Initialize.
    ''' </summary>
    Public Property [Message]() As String
        ' bottom label, up to 1 (std) lines, expandable back to all lines
        Get
            If _pProgressDialog2 IsNot Nothing Then
                Return _pProgressDialog2.Description
            End If
            Return ""
        End Get
        Set(value As String)
            If _pProgressDialog2 IsNot Nothing Then
                _pProgressDialog2.Description = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Maps to the progressor Message, the same text that Increment and IncrementTo replace when
    ''' they are given a non-empty status.
    ''' </summary>
    Public Property [Status]() As String
        'top label, up to 2 lines, collapses to bottom label 
        Get
            If _pStepProgressor IsNot Nothing Then
                Return _pStepProgressor.Message
            End If
            Return ""
        End Get
        Set(value As String)
            If _pStepProgressor IsNot Nothing Then
                SyncLock Me
                    _pStepProgressor.Message = value
                    _pStepProgressor.Position = _pStepProgressor.Position
                    'don't increment the progress bar
                End SyncLock
            End If
        End Set
    End Property
    Public ReadOnly Property Visible() As Boolean
        'Indicates whether the progress bar form is visible 
        Get
            Return _bVisible
        End Get
    End Property
    Public ReadOnly Property Canceled() As Boolean
        'Indicates whether cancel button was hit 
        Get
            Return _bCanceled
        End Get
    End Property
    ''' <summary>
    ''' Only the stored field changes; an open dialog gets the title through RestoreState, that is,
    ''' from Initialize on an existing dialog or from Show after Hide.
    ''' </summary>
    Public Property Title() As String
        Get
            Return _sTitle
        End Get
        Set(value As String)
            _sTitle = value
        End Set
    End Property
    ''' <summary>
    ''' Return false if user wants to cancel
    ''' </summary>
    ''' <returns></returns>
    Public Function [Continue]() As Boolean
        ' Without a dialog this reports True and leaves the canceled flag as it was.
        If _pCancelTracker IsNot Nothing Then
            _bCanceled = Not _pCancelTracker.Continue()
            ' Rewrites the position from the shadow; Convert.ToInt32 rounds half to even, so 2.5
            ' becomes 2 and 3.5 becomes 4.
            _pStepProgressor.Position = Convert.ToInt32(_dValue)
            Return Not _bCanceled
        End If
        Return True
    End Function
#End Region

#Region "Progress Dial Methods"
    Public Sub Hide()
        ' Does nothing when no dialog exists, so a second Hide in a row changes nothing.
        If _pProgressDialog2 IsNot Nothing Then
            _bVisible = False
            ' Must run before the references are cleared; otherwise the next Show would restore
            ' the values from the last Initialize instead of the current title, text and position.
            StoreState()
            Try
                _pProgressDialog2.HideDialog()
            Catch ex As Exception
                'Lets ignore this
            End Try
            ' Dropping all three references makes the next Show build a fresh dialog through
            ' CreateDialog.
            _pProgressDialog2 = Nothing
            _pStepProgressor = Nothing
            _pCancelTracker = Nothing
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Sub Increment(Optional ByVal sStatus As String = "", Optional bDoEvents As Boolean = True)
        If _pStepProgressor IsNot Nothing Then
            ' Advances by StepValue, which RestoreState sets to 1. The shadow is then reset to the
            ' integer position, so any fractional remainder from the Double overloads is
            ' discarded.
            _pStepProgressor.Step()
            _dValue = Convert.ToDouble(_pStepProgressor.Position)
            If sStatus <> "" Then _pStepProgressor.Message = sStatus
        End If
        ' The cursor change and DoEvents run even without a dialog, so callers can increment
        ' unconditionally.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If bDoEvents = True Then System.Windows.Forms.Application.DoEvents()
    End Sub 'Update progress bar position 

    ''' <summary>
    ''' Allow whole number increment
    ''' </summary>
    ''' <param name="iSteps"></param>
    ''' <param name="sStatus"></param>
    ''' <param name="bDoEvents"></param>
    ''' <remarks></remarks>
    Public Sub Increment(iSteps As Integer, Optional sStatus As String = "", Optional bDoEvents As Boolean = True)
        ' Zero or negative steps never move the bar. _dValue + iSteps is a Double, so this calls
        ' the Double IncrementTo: a shadow of 3.4 plus 2 gives 5.4, which sets position 5 and
        ' keeps a shadow of 5.4.
        If _pStepProgressor IsNot Nothing AndAlso iSteps > 0 Then
            Call IncrementTo(_dValue + iSteps, sStatus, bDoEvents)
        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If bDoEvents = True Then System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Allows interger or fractional increment
    ''' </summary>
    ''' <param name="dIncrement"></param>
    ''' <param name="sStatus"></param>
    ''' <param name="bDoEvents"></param>
    ''' <remarks></remarks>
    Public Sub Increment(dIncrement As Double, Optional sStatus As String = "", Optional bDoEvents As Boolean = True)
        ' Fractions accumulate in the shadow: starting at 0, three calls with 0.4 give shadows
        ' 0.4, 0.8 and 1.2 and positions 0, 1 and 1.
        If _pStepProgressor IsNot Nothing AndAlso dIncrement > 0 Then
            Call IncrementTo(_dValue + dIncrement, sStatus, bDoEvents)
        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If bDoEvents = True Then System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Sub IncrementTo(iPosition As Integer, Optional sStatus As String = "", Optional bDoEvents As Boolean = True)
        If _pStepProgressor IsNot Nothing Then
            Call IncrementToWork(iPosition, sStatus)
            ' The Integer overload resyncs the shadow from the clamped position, so the shadow
            ' stays inside the range.
            _dValue = Convert.ToDouble(_pStepProgressor.Position)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If bDoEvents = True Then System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub IncrementTo(dPosition As Double, Optional sStatus As String = "", Optional bDoEvents As Boolean = True)
        If _pStepProgressor IsNot Nothing Then
            Dim iPosition As Integer = Convert.ToInt32(dPosition)
            Call IncrementToWork(iPosition, sStatus)
            ' Unlike the Integer overload, the shadow keeps the requested value rather than the
            ' clamped position: with a maximum of 10, a request for 12.5 leaves position 10 and a
            ' shadow of 12.5.
            _dValue = dPosition
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If bDoEvents = True Then System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub IncrementToWork(iPosition As Integer, Optional sStatus As String = "")
        'need to adjust since step progressors must be integers
        If iPosition > _pStepProgressor.MaxRange Then iPosition = _pStepProgressor.MaxRange
        If iPosition < _pStepProgressor.MinRange Then iPosition = _pStepProgressor.MinRange
        ' Forward moves go through Step one StepValue at a time and stop at the target or at
        ' MaxRange; backward moves, or staying put, set Position directly under the instance lock.
        If iPosition > _pStepProgressor.Position Then
            While _pStepProgressor.Position < iPosition AndAlso _pStepProgressor.Position < _pStepProgressor.MaxRange
                _pStepProgressor.Step()
            End While
        Else
            SyncLock Me
                _pStepProgressor.Position = iPosition
            End SyncLock
        End If
        ' An empty status keeps the current message.
        If sStatus <> "" Then _pStepProgressor.Message = sStatus
    End Sub

    ''' <summary>
    ''' Only records settings and clears the canceled flag; nothing is displayed until Show. The
    ''' start position is iMin, so a reused bar restarts from the bottom.
    ''' </summary>
    Public Sub Initialize(sTitle As String, sMessage As String, iMin As Integer, iMax As Integer, bPercent As Boolean, bShowCancel As Boolean)
        'bPercent value is not used anymore
        _sTitle = sTitle
        _bShowCancel = bShowCancel
        _sMessage = sMessage
        _sStatus = ""
        _iMin = iMin
        _iMax = iMax
        _dValue = Convert.ToDouble(iMin)
        _bCanceled = False
        ' An existing dialog is updated at once. CreateDialog and Hide set and clear the dialog
        ' and the tracker together, so the tracker exists here.
        If _pProgressDialog2 IsNot Nothing Then
            'dialog has already been created
            Call _pCancelTracker.Reset()
            Call RestoreState()
        End If
    End Sub 'Initialize progress bar

    ''' <summary>
    ''' Allow other events, but do not change appearance
    ''' </summary>
    Public Sub Ping()
        ' Assigning Status to itself runs its setter, which rewrites the message and the unchanged
        ' position under the lock.
        Me.Status = Me.Status
    End Sub

    ''' <summary>
    ''' Reset cancel
    ''' </summary>
    Public Sub ResetCancel()
        ' _pCancelTracker is Nothing before the first Show and after Hide; then only the flag is cleared.
        If _pCancelTracker IsNot Nothing Then _pCancelTracker.Reset()
        _bCanceled = False
    End Sub

    Public Sub Show()
        ' The first Show, or the first one after Hide, builds the dialog and applies the state
        ' left by Initialize or by the last StoreState.
        If _pProgressDialog2 Is Nothing Then
            Call CreateDialog()
            Call RestoreState()
        End If
        ' Repeated Show calls skip ShowDialog but still set the wait cursor and pump events.
        If _bVisible = False Then
            _bVisible = True
            _pProgressDialog2.ShowDialog()
            _pStepProgressor.Show()
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
    End Sub 'Start progress bar
#End Region

#Region "Cover Methods"
    ''' <summary>
    ''' Reflects the Visible flag, not whether a dialog object exists.
    ''' </summary>
    Public Shared ReadOnly Property IsOpen As Boolean
        Get
            Return ESRIProgressBar.Instance.Visible
        End Get
    End Property

    Public Shared Sub HideIfOpen()
        If ESRIProgressBar.Instance.Visible = True Then
            ESRIProgressBar.Instance.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Shows the bar only when it is not already visible, using whatever state Initialize or Hide
    ''' left behind.
    ''' </summary>
    Public Shared Sub ShowIfOpen()
        If ESRIProgressBar.Instance.Visible = False Then
            ESRIProgressBar.Instance.Show()
        End If
    End Sub

    ''' <summary>
    ''' Always reinitializes before showing, so the title, range and start position come from these
    ''' arguments; the percent flag is passed as False.
    ''' </summary>
    Public Shared Sub ShowProgressBar(sTitle As String, sMessage As String, iMin As Integer, iMax As Integer, Optional bShowCancel As Boolean = False)
        ESRIProgressBar.Instance.Initialize(sTitle, sMessage, iMin, iMax, False, bShowCancel)
        ESRIProgressBar.Instance.Show()
    End Sub

    Public Shared Sub HideProgressBar()
        If ESRIProgressBar.Instance IsNot Nothing Then
            ESRIProgressBar.Instance.Hide()
        End If
    End Sub
#End Region

#Region "Private Methods"
    Private Sub CreateDialog()
        Dim pFactory As IProgressDialogFactory = New ProgressDialogFactory()
        _pCancelTracker = New CancelTracker()
        _pProgressDialog2 = CType(pFactory.Create(_pCancelTracker, 0), IProgressDialog2)
        ' The progressor is the same dialog object, reached through IStepProgressor.
        _pStepProgressor = CType(_pProgressDialog2, IStepProgressor)
        ' Stays hidden until Show calls its Show, after ShowDialog.
        _pStepProgressor.Hide()
        _pProgressDialog2.CancelEnabled = _bShowCancel
        ' Key presses and clicks count as cancel requests to the tracker that Continue polls.
        _pCancelTracker.CancelOnKeyPress = True
        _pCancelTracker.CancelOnClick = True
    End Sub 'Call from sub Create method 

    Private Sub RestoreState()
        If _pProgressDialog2 IsNot Nothing Then
            _pProgressDialog2.Title = Me._sTitle
            _pProgressDialog2.Description = Me._sMessage
            _pProgressDialog2.CancelEnabled = Me._bShowCancel
            ' The range is set before Position so the restored position falls within the new
            ' range.
            _pStepProgressor.MinRange = Me._iMin
            _pStepProgressor.MaxRange = Me._iMax
            _pStepProgressor.Position = Convert.ToInt32(Me._dValue)
            ' A Step with StepValue 0 leaves the position where it is; StepValue 1 then makes each
            ' later Step, as used by Increment and IncrementToWork, advance by one.
            _pStepProgressor.StepValue = 0
            _pStepProgressor.Step()
            _pStepProgressor.StepValue = 1
            _pStepProgressor.Message = Me._sStatus
            'Leave last so that it displayes the message "Status: " first
        End If
    End Sub

    ''' <summary>
    ''' Reads the live dialog back into the fields, so changes made through Message, Status and the
    ''' Increment methods survive Hide.
    ''' </summary>
    Private Sub StoreState()
        If _pProgressDialog2 IsNot Nothing Then
            _sTitle = _pProgressDialog2.Title
            _sMessage = _pProgressDialog2.Description
            If _pStepProgressor IsNot Nothing Then
                _iMin = _pStepProgressor.MinRange
                _iMax = _pStepProgressor.MaxRange
                _dValue = Convert.ToDouble(_pStepProgressor.Position)
                _sStatus = _pStepProgressor.Message
            End If
        End If
    End Sub
#End Region

#Region "Nested type: SingletonCreator"
    ''' <summary>
    ''' Holds the one instance, which is created on first access.
    ''' </summary>
    Private NotInheritable Class SingletonCreator
        Private Shared _pInstance As ESRIProgressBar
        Private Shared ReadOnly _pSyncLock As Object = New Object

        Private Sub New()
        End Sub
        Public Shared ReadOnly Property CreatorInstance As ESRIProgressBar
            Get
                ' The lock makes concurrent first accesses share a single instance instead of each
                ' one constructing its own.
                SyncLock _pSyncLock
                    If _pInstance Is Nothing Then _pInstance = New ESRIProgressBar()
                    Return _pInstance
                End SyncLock
            End Get
        End Property
    End Class
#End Region
End Class
