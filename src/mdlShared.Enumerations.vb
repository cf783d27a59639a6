' Declares two enumerations in the shared module: one names kinds of map layer, the other gives
' numbered keys for configuration settings.
Option Strict Off
Option Explicit On

Partial Public Module mdlShared

#Region "SWITCHES"
    ''' <summary>
    ''' Members take implicit values in declared order, DataLayer = 0 through RasterCatalogLayer =
    ''' 13, so inserting a member shifts every value after it.
    ''' </summary>
    Enum enhd_EsriLayerType
        DataLayer
        FeatureLayer
        GeoFeaturelayer
        GraphicsLayer
        FDOGraphicsLayer
        CoverageAnnotationLayer
        GroupLayer
        MapServerLayer
        MapServerSublayer
        WMSGroupLayer
        WMSLayer
        WMSMapLayer
        RasterLayer
        RasterCatalogLayer
    End Enum

    ''' <summary>
    ''' Each member has an explicit value from 1 to 28, none at 0, so an unassigned HEMConfig
    ''' variable (default 0) matches no named setting.
    ''' </summary>
    Enum HEMConfig

        AreaEventsValidate = 1
        AreaEventsAllowNullReachcode = 2
        DrawHEMGraphics = 3
        MetadataAutoStart = 4
        MetadataRequiredFields = 5

        'These require restart after change
        ToggleSrcFtrAutoStart = 6
        RouteLocationCandidateOpt = 7
        RouteLocationSuppMtd = 8
        RouteLocationRound = 9

        'New configs for Metadata
        MetadataUseDefaultContInfo = 10
        ''' <summary>
        ''' Contact-information keys run contiguously from 11 to 19.
        ''' </summary>
        ContInfoContOrg = 11
        ContInfoAddType = 12
        ContInfoAddress = 13
        ContInfoCity = 14
        ContInfoState = 15
        ContInfoPostalCode = 16
        ContInfoTelephone = 17
        ContInfoInstructions = 18
        ContInfoEmail = 19

        'Notes for Metadata
        MetaProcDesc = 20
        MetaAttAccRpt = 21
        MetaLogicConsistRpt = 22
        MetaCompleteRpt = 23
        MetaHorizPosAccRpt = 24
        MetaVertPosAccRpt = 25
        MetaStandardName = 26
        MetaStandardVersion = 27
        MetaDatasetCredit = 28

    End Enum
#End Region

End Module
