' Adds an ArcMap button, exposed to COM, that opens the online help dialog. COM registration and
' unregistration add or remove the class's CLSID key in the ArcMap command category. The
' constructor sets the button's captions and icon. ArcMap then calls OnCreate with its application
' hook, and OnClick uses the window of the application stored there as the dialog's owner.
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Diagnostics
Imports System.Drawing
Imports VELVATEC.EVVALIN.DORDEZO.WebHelp

<ComClass(commandHelp.ClassId, commandHelp.InterfaceId, commandHelp.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.commandHelp")> _
Public NotInheritable Class commandHelp : Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "CC72C090-1302-40CB-845F-067DB8339C8A"
    Public Const InterfaceId As String = "FBC0F698-D704-45EB-8A0B-283F25337869"
    Public Const EventsId As String = "C548E048-4410-4AF9-97BC-90686B572423"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' Doubled braces emit literal braces, so the key ends in the bracketed GUID, for example
        ' \CLSID\{CC72C090-1302-40CB-845F-067DB8339C8A}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' For Version 10:
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' For Version 10:
        MxCommands.Unregister(sKey)
    End Sub

#End Region

#Region "Class Constructor"
    Public Sub New()
        m_category = "HEM"
        m_caption = "View online help"
        m_message = "opens online HEM user help documentation dialog"
        m_toolTip = "View online help"
        m_name = "DORDEZO_commandHelp"   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bmpFile As String = "Help.png"
            ' Help.png is loaded as a resource embedded in the assembly, looked up relative to
            ' this type.
            Dim bm As New Bitmap(Me.GetType(), bmpFile)
            ' The colour of the top-left pixel becomes transparent everywhere, so the image's
            ' background colour must fill that corner.
            bm.MakeTransparent(bm.GetPixel(0, 0))
            m_bitmap = bm
        Catch ex As Exception
            ' If the image is missing or unreadable, the button only lacks an icon, and
            ' construction still completes.
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' Only an ArcMap hook sets Application. With any other hook it is left unchanged.
            If TypeOf hook Is IMxApplication Then
                Application = CType(hook, IApplication)
            End If
        End If

    End Sub

    Public Overrides Sub OnClick()
        Try
            ' call the function to show help
            WebHelp.ShowHelp(New Win32Window(Application.hWnd), WebHelp.ehem_HelpTopic.None, False, "")

        Catch ex As Exception
            ' Any exception from showing help is logged here rather than passed back to ArcMap.
            logError(ex, Nothing)
        End Try

    End Sub

End Class
