' Carries one synchronization event: its ID, the geodatabase feature and DataRow it pairs, the
' event table name, the reach code and whether its preview succeeded. The three-argument
' constructor fills the ID, feature and row, while the parameterless one leaves every field at its
' default, so callers set the rest through the properties. Each property only reads or writes its
' own backing field, and no field is derived from another.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Imports System.Data.OleDb
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.EditorExt


Public Class SyncEvent
#Region "Class Member Variables"
    Private m_SuccessfulPreview As Boolean
    Private m_GeoDBFeature As IFeature
    Private m_DataRow As DataRow
    Private m_ID As String
    Private m_sEvtFCName As String
    Private m_sRch As String
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Stores the feature and row references as given rather than copies, so changes made to those
    ''' objects elsewhere are visible through this instance.
    ''' </summary>
    Public Sub New(ByVal sID As String, _
                   ByVal GeoDBFeature As IFeature, _
                   ByVal drDataRow As DataRow)
        m_ID = sID
        m_GeoDBFeature = GeoDBFeature
        m_DataRow = drDataRow
    End Sub

    ''' <summary>
    ''' Leaves ID, feature, row, table name and reach code as Nothing and SuccessfulPreview as False
    ''' until they are assigned.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region "Properties"
    Public Property EventTabName() As String
        Get
            Return m_sEvtFCName
        End Get
        Set(ByVal Value As String)
            m_sEvtFCName = Value
        End Set
    End Property


    Public Property ReachCode() As String
        Get
            Return m_sRch
        End Get
        Set(ByVal Value As String)
            m_sRch = Value
        End Set
    End Property


    ''' <summary>
    ''' This flag stays False until a caller sets it, because nothing in this class assigns it.
    ''' </summary>
    Public Property SuccessfulPreview() As Boolean
        Get
            Return m_SuccessfulPreview
        End Get
        Set(ByVal Value As Boolean)
            m_SuccessfulPreview = Value
        End Set
    End Property

#End Region

#Region "Interface Methods"

    Public Sub Main()

        ' COMException is caught before the general Exception handler so COM failures get their
        ' own caption, and reversing the two handlers would send them to the generic one.
        Try

            Dim o As New SyncEvent

        Catch oCOMException As COMException
            showErrorMessage(True, oCOMException, "COM Error.", Nothing)

        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)

        Finally
        End Try
    End Sub

#End Region

#Region "Private Methods"

#End Region

#Region "Public Properties"
    Public Property ID() As String
        Get
            Return m_ID
        End Get
        Set(ByVal Value As String)
            m_ID = Value
        End Set
    End Property


    Public Property GeoDBFeature() As IFeature
        Get
            Return m_GeoDBFeature
        End Get
        Set(ByVal Value As IFeature)
            m_GeoDBFeature = Value
        End Set
    End Property

    Public Property DataRow() As DataRow
        Get
            Return m_DataRow
        End Get
        Set(ByVal Value As DataRow)
            m_DataRow = Value
        End Set
    End Property
#End Region

End Class
