Imports ESRI.ArcGIS.Framework

''' <summary>
''' Review and repair of the errors that the continuous-event check found.
''' </summary>
Public Class frmRepairCont
    Inherits Form

    Public Property Application As IApplication

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

    Public Sub RemoveErrFromGrid()
        Throw New NotImplementedException()
    End Sub
End Class
