Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework

''' <summary>
''' Clears the network flags and the HEM graphics (trace results, Go X distance marks and sync
''' outlines) that accumulate in the map.
''' </summary>
<Guid("5B0F5E2C-7C55-4B8B-9A0E-3C2D7F1B6A41"), ProgId("VELVATEC.EVVALIN.DORDEZO.clsClearElements")> _
Public NotInheritable Class clsClearElements
    Inherits BaseCommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Registering under MxCommands offers the command in ArcMap; the key is built from the class
    ''' Guid attribute.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        MxCommands.Register(String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID))
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        MxCommands.Unregister(String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID))
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        ' The category "HEM" groups this command with the other HEM commands when the toolbar is
        ' customized.
        m_category = "HEM"
        m_caption = "Clear Graphics and Flags"
        m_message = "Clear the HEM graphics and the network flags from the map"
        m_toolTip = "Clear Graphics and Flags"
        m_name = "HEM_ClearElements"
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Only an ArcMap hook is stored, and it goes into the shared mdlShared.Application rather
        ' than a field of this command, so Enabled reports on that shared value.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then mdlShared.Application = CType(hook, IApplication)
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return mdlShared.Application IsNot Nothing
        End Get
    End Property

    Public Overrides Sub OnClick()
        ' Clears the HEM graphics first, then the sync outline, as two separate calls.
        ClearElements()
        ClearSyncElement()
    End Sub
End Class
