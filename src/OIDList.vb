''' <summary>
''' Object IDs of the events a review window shows; RemoveAll empties it.
''' </summary>
Public Class OIDList
    Inherits List(Of Integer)

    Public Overloads Sub RemoveAll()
        Clear()
    End Sub
End Class
