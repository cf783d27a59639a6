''' <summary>
''' Bundles a set of Int64 identifiers and counts, a geodatabase feature, its polyline, a reach code
''' string, a Boolean flag and a pair of from/to measures, so they can travel together as one
''' object. Every field is public, and each property reads and writes the same field with no check.
''' Callers may use either form, and a change made through one is seen through the other. Nothing is
''' computed or validated: a new instance holds zeros, Nothing and False until a caller fills it.
''' </summary>
Public Class clsLink
    Public m_FromJunction As Int64
    Public m_EdgeEID As Int64
    Public m_ToJunction As Int64
    Public m_ClassID As Int64
    Public m_OID As Int64
    Public m_SubID As Int64
    Public m_FromValence As Int64
    Public m_ToValence As Int64
    ''' <summary>
    ''' Feature and Polyline hold whatever references are assigned, with no copy made here, so
    ''' changes made elsewhere to those same objects show up through this link.
    ''' </summary>
    Public m_Feature As ESRI.ArcGIS.Geodatabase.IFeature
    Public m_Polyline As ESRI.ArcGIS.Geometry.IPolyline
    ''' <summary>
    ''' Starts as Nothing, not as an empty string, so callers must handle Nothing before using
    ''' string methods on it.
    ''' </summary>
    Public m_ReachCode As String
    Public m_bGeometryFudged As Boolean
    ''' <summary>
    ''' Both measures start at 0.0, and nothing here keeps FMeasure below TMeasure or inside any
    ''' range.
    ''' </summary>
    Public m_FMeasure As Double
    Public m_TMeasure As Double

    ''' <summary>
    ''' All fields are left at their defaults; the caller sets every value afterwards.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each property below is a bare pass-through. For example, setting TMeasure to -5 stores -5,
    ''' and reading m_TMeasure then also gives -5.
    ''' </summary>
    Public Property TMeasure() As Double
        Get
            Return m_TMeasure
        End Get
        Set(ByVal Value As Double)
            m_TMeasure = Value
        End Set
    End Property

    Public Property FMeasure() As Double
        Get
            Return m_FMeasure
        End Get
        Set(ByVal Value As Double)
            m_FMeasure = Value
        End Set
    End Property

    Public Property ReachCode() As String
        Get
            Return m_ReachCode
        End Get
        Set(ByVal Value As String)
            m_ReachCode = Value
        End Set
    End Property

    Public Property Feature() As ESRI.ArcGIS.Geodatabase.IFeature
        Get
            Return m_Feature
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geodatabase.IFeature)
            m_Feature = Value
        End Set
    End Property

    Public Property Polyline() As ESRI.ArcGIS.Geometry.IPolyline
        Get
            Return m_Polyline
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geometry.IPolyline)
            m_Polyline = Value
        End Set
    End Property

    Public Property GeometryFudged() As Boolean
        Get
            Return m_bGeometryFudged
        End Get
        Set(ByVal Value As Boolean)
            m_bGeometryFudged = Value
        End Set
    End Property

    Public Property SubID() As Int64
        Get
            Return m_SubID
        End Get
        Set(ByVal Value As Int64)
            m_SubID = Value
        End Set
    End Property

    Public Property OID() As Int64
        Get
            Return m_OID
        End Get
        Set(ByVal Value As Int64)
            m_OID = Value
        End Set
    End Property

    Public Property ClassID() As Int64
        Get
            Return m_ClassID
        End Get
        Set(ByVal Value As Int64)
            m_ClassID = Value
        End Set
    End Property

    Public Property FromValence() As Int64
        Get
            Return m_FromValence
        End Get
        Set(ByVal Value As Int64)
            m_FromValence = Value
        End Set
    End Property

    Public Property ToValence() As Int64
        Get
            Return m_ToValence
        End Get
        Set(ByVal Value As Int64)
            m_ToValence = Value
        End Set
    End Property

    Public Property ToJunction() As Int64
        Get
            Return m_ToJunction
        End Get
        Set(ByVal Value As Int64)
            m_ToJunction = Value
        End Set
    End Property

    Public Property FromJunction() As Int64
        Get
            Return m_FromJunction
        End Get
        Set(ByVal Value As Int64)
            m_FromJunction = Value
        End Set
    End Property

    Public Property EdgeEID() As Int64
        Get
            Return m_EdgeEID
        End Get
        Set(ByVal Value As Int64)
            m_EdgeEID = Value
        End Set
    End Property
End Class
