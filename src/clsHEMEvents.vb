''' <summary>
''' Raises HEMDone on request so any subscribed handlers are notified.
''' </summary>
Public Class clsHEMEvents
    Public Event HEMDone()
    Public Sub AnnounceHEMEvent()
        RaiseEvent HEMDone()
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
End Class
