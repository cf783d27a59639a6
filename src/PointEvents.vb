Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' The event engine: creates, modifies, measures, splits, copies and deletes events at the
''' clicked location or for the chosen candidates.
''' </summary>
Public Class PointEvents

    Public Sub CreateEvent(ByVal x As Double, ByVal y As Double, ByVal sTarget As String, ByVal pApp As IApplication, ByVal iType As Integer, ByVal dMeasure As Double)
        Throw New NotImplementedException()
    End Sub

    Public Sub CreateWholeReachLineEvent(ByVal x As Double, ByVal y As Double, ByVal sTarget As String, ByVal pApp As IApplication)
        Throw New NotImplementedException()
    End Sub

    Public Sub ModifyEvent(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Sub MeasureEvent(ByVal x As Double, ByVal y As Double, ByVal sTarget As String, ByVal pApp As IApplication, ByVal iType As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Sub GoXDistance(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer, ByVal dDistance As Double)
        Throw New NotImplementedException()
    End Sub

    Public Sub SplitEvent(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Sub PreviewEvent(ByVal x As Double, ByVal y As Double, ByVal pApp As IApplication, ByVal iType As Integer, ByVal pSyncEvent As SyncEvent)
        Throw New NotImplementedException()
    End Sub

    Public Sub DeleteEvent(ByVal pApp As IApplication, ByVal pFeature As IFeature)
        Throw New NotImplementedException()
    End Sub

    Public Sub DeleteEventMultiple(ByVal pApp As IApplication, ByVal pCollection As Collection)
        Throw New NotImplementedException()
    End Sub

    Public Sub CopyEventMultiple(ByVal sTarget As String, ByVal pCollection As Collection, ByVal pApp As IApplication)
        Throw New NotImplementedException()
    End Sub

    Public Sub CreateEntireAreaEvent(ByVal pApp As IApplication, ByVal sTarget As String)
        Throw New NotImplementedException()
    End Sub
End Class
