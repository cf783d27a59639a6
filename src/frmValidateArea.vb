Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Modal decision on an area event that is not within its waterbody.
''' </summary>
Public Class frmValidateArea
    Inherits Form

    Public Property NewFeat As IFeature
    Public Property WBFeat As IFeature
    Public Property InputAuto As Boolean = False
    Public Property SuccessfulValidation As Boolean = False

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

End Class
