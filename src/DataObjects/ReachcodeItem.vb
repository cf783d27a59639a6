' Pairs PermID, ReachCode and an optional ReachSMDate with an object ID that is fixed at
' construction.
Namespace DataObjects
Public Class ReachcodeItem
    Public Sub New(ByVal iOID As Integer)
        _OID = iOID
    End Sub

    Public ReadOnly Property OID() As Integer
    Public Property PermID() As String
    Public Property ReachCode() As String
    Public Property ReachSMDate() As Nullable(Of Date)
End Class
End Namespace
