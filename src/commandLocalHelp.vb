' An ArcMap command that opens the HEM user guide, a local compiled HTML help file, from the
' add-in's folder. COM registration adds the class to the MxCommands category. The constructor
' sets the caption, category and icon. OnCreate stores an ArcMap application hook in
' mdlShared.Application, and OnClick either shows the guide or shows a message box. That message
' box is parented to the stored application's window, so OnCreate must have run against ArcMap
' first.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI

Imports VELVATEC.EVVALIN.DORDEZO.mdlShared

<ComClass(commandLocalHelp.ClassId, commandLocalHelp.InterfaceId, commandLocalHelp.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.commandLocalHelp")> _
Public NotInheritable Class commandLocalHelp
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "D5F313E3-8322-4B6D-8A7A-9991D4F75A19"
    Public Const InterfaceId As String = "5D4E8AF9-B2E3-4F49-8E4F-5671BED0F977"
    Public Const EventsId As String = "5899B51C-CF46-4279-AE05-A6D30AE0E996"
#End Region

    'Registers the command under the MxCommands category
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Runs during COM registration of the assembly, so ArcMap can find the command in its
        ' category.
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' Mirrors registration by removing the category entry for the same CLSID key.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces emit literal braces, giving HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

    Public Sub New()
        MyBase.New()

        ' Configure command item:
        m_category = "HEM"
        m_caption = "View local help"
        m_message = "opens local HEM user help documentation dialog"
        m_toolTip = "View local help"
        m_name = "DORDEZO_commandLocalHelp"

        ' A failed icon load is only traced, so the command is still created, just without an
        ' image.
        Try
            Dim bmp As String = "Help.png"
            ' Help.png is read as an embedded resource located through this class's type.
            Dim newBmp As Bitmap = New Bitmap(Me.GetType(), bmp)
            ' The top-left pixel's colour is treated as background and made transparent.
            newBmp.MakeTransparent(newBmp.GetPixel(0, 0))
            m_bitmap = newBmp
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Only an ArcMap hook is stored; any other hook leaves mdlShared.Application unchanged.
        If Not hook Is Nothing Then
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                'this case applies to the CUSTOMIZABLE ARCMAP APPLICATION
                'When customizing ArcMap in Visual Studio, this is the case

                mdlShared.Application = CType(hook, IApplication)
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        Try
            Dim strHelpFile As String = My.Application.Info.DirectoryPath
            ' The guide is expected in the same folder as this assembly.
            strHelpFile = strHelpFile & "\HEM_UserGuide_v2720.chm"
            If (File.Exists(strHelpFile)) Then
                Help.ShowHelp(Nothing, strHelpFile, HelpNavigator.TableOfContents)
            Else
                ' Win32Window wraps ArcMap's handle so the message box is owned by the ArcMap
                ' window.
                MessageBox.Show(New Win32Window(mdlShared.Application.hWnd), "A local copy of the HEM User Guide is unavailable.", "Local HEM User Guide unavailable...", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Errors are logged rather than rethrown, so a failure stays inside the command.
            logError(ex, Nothing)
        End Try

    End Sub

End Class
