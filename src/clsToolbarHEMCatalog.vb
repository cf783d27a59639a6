' Builds the ArcCatalog toolbar for hydro event management from commands added by ProgID.
' Registration files the class under ArcCatalog's command bar category (Gx), so this toolbar
' appears in ArcCatalog, not ArcMap. The host creates each listed class when it builds the
' toolbar, in the order given.
Imports System.Runtime.InteropServices

<ComClass("506A0BF0-BA91-4124-AA39-086600299D97", "37A8B61A-BB54-49C4-8D8F-3E4DC7207B9F", "ECF26560-A3D3-4295-B241-5DD926AD45B9"), ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")> _
Public NotInheritable Class clsToolbarHEMCatalog
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar

    Public Const ClassId As String = "506A0BF0-BA91-4124-AA39-086600299D97"
    Public Const InterfaceId As String = "37A8B61A-BB54-49C4-8D8F-3E4DC7207B9F"
    Public Const EventsId As String = "ECF26560-A3D3-4295-B241-5DD926AD45B9"

#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Call ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' GxCommandBars is ArcCatalog's command bar category, unlike the MxCommandBars used for
        ' the ArcMap menu.
        Call ESRI.ArcGIS.ADF.CATIDs.GxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        Call ESRI.ArcGIS.ADF.CATIDs.GxCommandBars.Unregister(regKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        '添加工具项到工具栏上
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsToolEventTableManager")
        ' Each string must match the ProgId attribute of a registered class. A ProgID that the
        ' host cannot resolve gives no working item, and reordering these lines reorders the
        ' toolbar.
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsEventQCContinuous")
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdSyncDatabase")
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdConvertNHDtoHEM")
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdConvertHEMtoNHD")
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdConvertHEMtoNHDUndo")
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsUpdateToGUID")
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.menuHelp")

    End Sub

    ''' <summary>
    ''' The caption is shown to users, while Name gives the fixed identifier that the host uses for
    ''' this toolbar.
    ''' </summary>
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Hydro Event Management Tools"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "HEM_Data_Management_Toolbar"
        End Get
    End Property
End Class
