' Records one error found for a reachcode: the constructor sets the error type and the repaired
' flag, while Comment starts as Nothing until set.
Namespace DataObjects
Public Class ReachErrorItem
    Public Sub New(ByVal sReachcode As String, ByVal sErrorType As String, ByVal iRepaired As Short)
        Me.Reachcode = sReachcode
        Me.ErrorType = sErrorType
        Me.Repaired = iRepaired
        Me.Comment = Nothing
    End Sub

    Public Property Reachcode() As String
    Public Property ErrorType() As String
    Public Property Comment() As String
    Public Property Repaired() As Short
End Class
End Namespace
