' Plain holder for a ReachCode and five Double values; none of them are derived or validated here.
Namespace DataObjects
Public Class RouteAsEvtItem
    Public Property ReachCode() As String
    Public Property F_MEAS() As Double
    Public Property T_MEAS() As Double
    Public Property MDIFF() As Double
    Public Property F_MEAS_Min() As Double
    Public Property T_MEAS_Max() As Double

End Class
End Namespace
