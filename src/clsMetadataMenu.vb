' Builds the ArcMap "Metadata" menu, holding the four clsMetadataCmds subtypes in order.
' Registration files the class under ArcMap's command bar category, and the constructor adds each
' item by ProgID with its subtype number. The host then creates each command and passes it that
' number through SetSubType.
Imports System.Runtime.InteropServices

<ComClass("CF2FEB9C-4067-4C79-A808-DAC3FB92319A", "F5ED42F0-DF1E-4FC5-B0EA-0E99EA676DC7", "F0A1F224-A81C-4AC2-94AF-00DAF6D0D35C"), ProgId("VELVATEC.EVVALIN.DORDEZO.clsMetadataMenu")> _
Public NotInheritable Class clsMetadataMenu
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseMenu

    Public Const ClassId As String = "CF2FEB9C-4067-4C79-A808-DAC3FB92319A"
    Public Const InterfaceId As String = "F5ED42F0-DF1E-4FC5-B0EA-0E99EA676DC7"
    Public Const EventsId As String = "F0A1F224-A81C-4AC2-94AF-00DAF6D0D35C"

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
        ' Uses the command bar category, not the command category, so ArcMap offers this class as
        ' a menu.
        Call ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        Call ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(regKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        ' The ProgID must equal the ProgId attribute on clsMetadataCmds, and the numbers must stay
        ' within its GetCount of 4. Items appear in the order added.
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds", 1)
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds", 2)
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds", 3)
        MyBase.AddItem("VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds", 4)

    End Sub

    ''' <summary>
    ''' Caption is what the user sees; Name below is the fixed identifier.
    ''' </summary>
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Metadata"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "HEM_MetadataMenu"
        End Get
    End Property
End Class
