Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' One candidate found for a click or a selection: the feature, the point on it, its route
''' (reach code), its ID and the text shown for it in the candidate list.
''' </summary>
Public Class clsCandidate
    Public Property Feature As IFeature
    Public Property Point As IPoint
    Public Property Route As String = ""
    Public Property ID As String = ""
    Public Property Desc As String = ""
    ''' <summary>Set by PointEvents when the edit of this candidate succeeded.</summary>
    Public Property SuccessfulEdit As Boolean
End Class
