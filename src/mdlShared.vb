' Holds the add-in's shared state in a partial module: settings read from a config file,
' references used across tools, and auto-properties that dialogs, edit tasks and tools read and
' write. Each config-backed getter loads lazily. When its private string field is empty, it calls
' ReadConfigProperties and then returns the field. Boolean settings are kept as text and parsed on
' each read. Setters overwrite the field, so a value set in code is used in place of the config
' file until it is changed again. Option Compare Text makes string comparisons in this module
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports System.Collections

Partial Public Module mdlShared

#Region "Declarations - Config File Settings"
    ''' <summary>
    ''' An empty string marks a setting that has not been loaded yet. The Boolean-valued settings
    ''' are kept as text such as "True" or "False".
    ''' </summary>
    Private m_sValidateAreaEvts As String = ""
    Private m_sDrawHEMElems As String = ""
    Private m_sAllowNullRch As String = ""
    Private m_sMetaAutoStart As String = ""
    Private m_sMetaReqFields As String = ""
    Private m_sConfigFile As String = "" 'Name of current config file to use 
    Private m_sToggleSrcFtr As String = ""
    Private m_bUseDefaultConfig As Boolean = False 'Use default config file
    Private m_sRouteLocationCandidateOpt As String = ""
    Private m_sRouteLocationSuppMtd As String = "" '(Single, Midpoint, Multiple/Quantity)
    ''' <summary>
    ''' Unlike the string fields, this has no "not loaded" state, so its property never triggers a
    ''' config read.
    ''' </summary>
    Private m_bRouteLocationRound As Boolean = False 'True = round 'False do not round

    'SributionInfoHack
    Private m_sUseDefContInfo As String

#End Region

#Region "Declarations - Module Scope"
    Friend _bReachSMDateTableErrorShown As Boolean
    Private Const c_sFeat2Meta As String = "HEMFeatureToMetadata"
    Private Const c_sMetadata As String = "HEMMetadata"
    Private Const c_sSrcCite As String = "HEMSourceCitation"

    Private m_pApp As IApplication 'ArcMap Application object
    Private m_pOrigAreaFeat As IFeature 'Feature object for original AreaEvent feature (for Update Far Bank) - used in NHDWBDToArea tool
    Private m_pSketchPoint As IPoint
    Private m_bSketchDotOnRoute As Boolean
    Private m_pShiftPressed As Boolean 'shift key pressed?
    Private m_pMetaIDTab As ITable 'metadataID table
#End Region

#Region "Properties - Shared State"
    Friend Property Dialog_EventTableManager As frmEventTableManager
    Friend Property Dialog_ImportToEventsQC As frmImportToEventsQC = Nothing
    Friend Property Dialog_MetaSelSession As frmMetaSelSess
    Friend Property Dialog_QAQC As frmQAQC
    Friend Property Dialog_RepairCont As frmRepairCont
    Friend Property Dialog_SyncEvents As frmSyncEvents
    Friend Property HemObjectsDict As clsHEMObjectsDict
    ''' <summary>
    ''' Created once when the module is first used, so every caller shares the same array instance
    ''' unless it is replaced.
    ''' </summary>
    Private Property ResetSelectableLayerArray As IArray = New ArrayClass()
    Public Property BatchDownOn As Boolean = False
    Public Property CalcSrcFeatID As Boolean
    Public Property Candidate As clsCandidate
    Public Property Candidate_EventSelect As clsCandidate
    Public Property ChangeWaterbody As Boolean = False
    Public Property Collection_EditFeatureClasses As Collection
    Public Property Collection_MultiSelect As Collection
    Public Property ConfigKeySet As Boolean = False
    Public Property ConfigKeyword As String
    Public Property CurrTargetShapeType As esriGeometryType
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can add to it without creating it
    ''' first.
    ''' </summary>
    Public Property CurrentMetaProcIDList As ArrayList = New ArrayList()
    Public Property EditTarget As ucEditTarget
    Public Property EditTask As ucEditTask
    Public Property EndLineFlag As clsEMFlag
    Public Property GetFinalLinkColl As Collection
    Public Property GetFinalReachColl As Collection
    Public Property ImportQCIsOn As Boolean = False
    Public Property MeasureStartX As Double
    Public Property MeasureStartY As Double
    Public Property MetadataSessRow As IRow
    Public Property NewHEMFeat As IObject
    Public Property NewHEMID As String = ""
    Public Property NewHemFeatArray As IArray
    Public Property PreviewPolyline As IPolyline
    Public Property PreviousTarget As String = ""
    Public Property RouteWorkspace As IWorkspace
    Public Property SelEventComplete As Boolean
    Public Property SelWBGeom As IGeometry
    Public Property SrcFeatID As String = ""
    Public Property SrcFeatIDCancel As Boolean = False
    Public Property SrcFeatIDFieldName As String = ""
    Public Property SrcFeatIDGxObj As IGxObject
    Public Property SrcFeatIDInputName As String
    Public Property SrcFeatIDInputType As String
    Public Property SrcFeatIDWSPath As String
    Public Property SrcFeatIdIsSet As Boolean
    Public Property StartLineFlag As clsEMFlag
    Public Property SuppressOutputReports As Boolean = False
    Public Property SyncQCIsOn As Boolean = False
    Public Property Table_FeatureToMetadata As ITable
    Public Property Table_Metadata As ITable
    Public Property Table_SourceCitation As ITable
    Public Property UniqueSourceFeatureId As Boolean = False
    Public Property UpdateAreaEventClass As IFeatureClass
    Public Property Workspace_Edit As IWorkspace
#End Region

#Region "Properties - Config File Settings"
    Public Property AllowNullBlankReach() As Boolean
        Get
            ' The config is read only while the field is empty. After a successful read, or after
            ' any set, later gets skip the file.
            If m_sAllowNullRch = "" Then ReadConfigProperties()
            ' Boolean.Parse accepts "True" or "False" in any letter case with surrounding
            ' whitespace. For example, "true" gives True. If the field is still empty or holds
            ' other text, it throws FormatException.
            Return Boolean.Parse(m_sAllowNullRch)
        End Get
        Set(value As Boolean)
            ' Boolean.ToString produces "True" or "False", so a set value always parses back on
            ' the next get. For example, setting False stores "False", and the getter returns
            ' False without reading the config.
            m_sAllowNullRch = value.ToString()
        End Set
    End Property

    Public Property DrawHEMElements() As Boolean
        Get
            If m_sDrawHEMElems = "" Then ReadConfigProperties()
            Return Boolean.Parse(m_sDrawHEMElems)
        End Get
        Set(value As Boolean)
            m_sDrawHEMElems = value.ToString()
        End Set
    End Property

    Public Property MetadataAutoStart() As Boolean
        Get
            If m_sMetaAutoStart = "" Then ReadConfigProperties()
            Return Boolean.Parse(m_sMetaAutoStart)
        End Get
        Set(value As Boolean)
            m_sMetaAutoStart = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' The raw text is returned unparsed. If the field is still empty after ReadConfigProperties,
    ''' every later get calls ReadConfigProperties again.
    ''' </summary>
    Public Property MetadataReqFields() As String
        Get
            If m_sMetaReqFields = "" Then ReadConfigProperties()
            Return m_sMetaReqFields
        End Get
        Set(value As String)
            m_sMetaReqFields = value
        End Set
    End Property

    ''' <summary>
    ''' Like MetadataReqFields, this returns the raw text, and an empty value causes a config read
    ''' on every get.
    ''' </summary>
    Public Property RouteLocationCandidateOpt() As String
        Get
            If m_sRouteLocationCandidateOpt = "" Then ReadConfigProperties()
            Return m_sRouteLocationCandidateOpt
        End Get
        Set(value As String)
            m_sRouteLocationCandidateOpt = value
        End Set
    End Property

    ''' <summary>
    ''' The getter only returns the field and never calls ReadConfigProperties. It reads False until
    ''' something sets it.
    ''' </summary>
    Public Property RouteLocationRound() As Boolean
        Get
            Return m_bRouteLocationRound
        End Get
        Set(value As Boolean)
            m_bRouteLocationRound = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to an empty string clears it, so the next get reads the config file again.
    ''' </summary>
    Public Property RouteLocationSuppMtd() As String
        Get
            If m_sRouteLocationSuppMtd = "" Then ReadConfigProperties()
            Return m_sRouteLocationSuppMtd
        End Get
        Set(value As String)
            m_sRouteLocationSuppMtd = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same lazy load and Boolean.Parse round trip as AllowNullBlankReach.
    ''' </summary>
    Public Property ToggleSrcFtrAutoStart() As Boolean
        Get
            If m_sToggleSrcFtr = "" Then ReadConfigProperties()
            Return Boolean.Parse(m_sToggleSrcFtr)
        End Get
        Set(value As Boolean)
            m_sToggleSrcFtr = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' Follows the same lazy load and parse as the other Boolean settings. Setting it stores "True"
    ''' or "False", which overrides the config value.
    ''' </summary>
    Public Property ValidateAreaEvents() As Boolean
        Get
            If m_sValidateAreaEvts = "" Then ReadConfigProperties()
            Return Boolean.Parse(m_sValidateAreaEvts)
        End Get
        Set(value As Boolean)
            m_sValidateAreaEvts = value.ToString()
        End Set
    End Property
#End Region

End Module
