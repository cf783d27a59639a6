' Accumulates links into one reach. Merge is called once per link: the first call seeds the code,
' measures and geometry, and later calls append geometry parts and widen the measure range.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CartoUI


Public Class clsReach
#Region "Private Members"
  ''' <summary>
  ''' ReachSMDate starts as DBNull.Value, and its setter turns Nothing into DBNull.Value, so it
  ''' never holds Nothing.
  ''' </summary>
  Private _pObject_Date As Object = DBNull.Value
#End Region

#Region "Public Members"
  Public ReachCode As String
  Public FMeas As Double
  Public TMeas As Double
  Public Geometry As IGeometry
  Public Property ReachSMDate() As Object
    Get
      Return _pObject_Date
    End Get
    Set(ByVal value As Object)
      If value Is Nothing Then
        _pObject_Date = DBNull.Value
      Else
        _pObject_Date = value
      End If
    End Set
  End Property
#End Region

#Region "Public Class Methods"
  Public Sub Merge(ByVal pLink As clsLink)
    Try
      If Geometry Is Nothing Then
        Geometry = Clone(pLink.Polyline)
        ReachCode = pLink.ReachCode
        FMeas = pLink.FMeasure
        TMeas = pLink.TMeasure
      Else
        Dim pCollPreLink As IGeometryCollection
        pCollPreLink = Geometry
        pCollPreLink.AddGeometryCollection(pLink.Polyline)
        ' Example: with FMeas 10 and TMeas 40, a link measured 0 to 25 leaves the range at 0 to
        ' 40; ReachCode stays that of the first link.
        If pLink.FMeasure < FMeas Then FMeas = pLink.FMeasure
        If pLink.TMeasure > TMeas Then TMeas = pLink.TMeasure
      End If
    Catch com As System.Runtime.InteropServices.COMException
      showErrorMessage(True, com, "COM Error.", Nothing)
    Catch ex As Exception
      showErrorMessage(True, ex, "HEM Error", Nothing)
    Finally
    End Try
  End Sub
#End Region
End Class
