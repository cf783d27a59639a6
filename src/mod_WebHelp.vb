' Loads help topics from HelpTopics.xml, whose first table maps a Name to a Path, and opens them
' in Form_WebHelp. ShowHelp first sets the browser emulation registry value for ArcMap and
' ArcCatalog. It then takes the portal address from the URLPortal row when none is passed, and
' shows the Path of the first row matching the topic, or the raw topic string when no row matches.
' The validation functions read the same file and report whether it has rows or whether a topic
' has a non-blank Path. Win32Window wraps a bare window handle so that forms can take a native
' window as owner.
Option Compare Text

Imports System.Data
Imports System.Reflection
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports Microsoft.Win32

#Region "Class WebHelp"
Public Class WebHelp

#Region "Enumerations"
  ''' <summary>
  ''' Member names serve, through ToString, as Name keys in the help table; None is also the topic
  ''' text that SetTopic treats as the portal root.
  ''' </summary>
  Public Enum ehem_HelpTopic
    None
    URLPortal
  End Enum
#End Region

#Region "Shared Methods"
  Public Shared Sub InitializeBrowserEmulation()
    FixBrowserVersion(("ArcMap"))
    FixBrowserVersion(("ArcCatalog"))
  End Sub

  Public Shared Sub ShowHelp(ByVal owner As IWin32Window, ByVal pHelpTopic As WebHelp.ehem_HelpTopic,
                             ByVal bModal As Boolean, Optional sHelpPortalAddress As String = "")
    ShowHelp(owner, pHelpTopic.ToString(), bModal, sHelpPortalAddress)
  End Sub

  Public Shared Sub ShowHelp(ByVal owner As IWin32Window,
                             ByVal sHelpTopic As String,
                             ByVal bModal As Boolean,
                             Optional sHelpPortalAddress As String = "")

    ' Initialize everything needed for this procedure...
    Dim rowHelp As DataRow() = Nothing
    Dim dtsHelpTopics As DataSet = Nothing

    Try
      InitializeBrowserEmulation() ' Configures internal web browser control to run in most current mode.
      dtsHelpTopics = New DataSet("HelpTopics")
      ' The file is looked up beside the assembly that called this method; through the enum
      ' overload, that is this assembly.
      Dim sAsmLocation As String = Assembly.GetCallingAssembly().Location
      Dim sAppFolder As String = Path.GetDirectoryName(sAsmLocation)

      Dim dtTable As DataTable
      dtsHelpTopics.ReadXml((Path.Combine(sAppFolder, "HelpTopics.xml")))
      dtTable = dtsHelpTopics.Tables(0)

      If String.IsNullOrEmpty(sHelpPortalAddress) Then
        rowHelp = dtTable.[Select]((String.Format("Name = '{0}'", WebHelp.ehem_HelpTopic.URLPortal.ToString())))
        ' If the table has no URLPortal row, this indexing throws and the Catch below reports the
        ' error.
        sHelpPortalAddress = rowHelp(0)("Path").ToString()
      End If

      ' The topic can be none, the portal root, a file system path, a url, or possibly more.
      ' Except for None, it is assumed that we're going to need the file.
      ' Validate the string, and found the path, then show it, using the URI update to force
      ' Web Browser control to load a fresh version of the HTML file.
      rowHelp = dtTable.[Select]((String.Format("Name = '{0}'", If(sHelpTopic, String.Empty).Replace("'", "''"))))

      Dim bAppOpen As Boolean = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Any(Function(pForm_Test) pForm_Test.Handle.ToInt32().Equals(owner.Handle.ToInt32()))

      Dim bOwnerIsAppWindow As Boolean = Not bAppOpen

      ' An unknown topic is passed through as the path itself, so a caller may give a portal path
      ' directly.
      If rowHelp.Count <= 0 Then
        Dim pFrmWebHlp As New Form_WebHelp
        pFrmWebHlp.Show(owner, sHelpTopic, bModal, sHelpPortalAddress)
        Return
      End If

      ' Only the first matching row's Path is shown.
      For Each sPath As String In From pDataRow_Test As DataRow In rowHelp Select sRowPath = pDataRow_Test("Path").ToString()
        Dim pForm_WebHelp As New Form_WebHelp
        pForm_WebHelp.Show(owner, sPath, bModal, sHelpPortalAddress)
        Exit For
      Next
    Catch ex As Exception
      showErrorMessage(True, ex, String.Format("Error: {0}", sHelpTopic), Nothing)
    Finally
      If dtsHelpTopics IsNot Nothing Then dtsHelpTopics.Dispose()
    End Try
  End Sub

  Public Shared Function ValidateHelpSystem() As Boolean
    Dim dtsHelpTopics As DataSet = Nothing

    Try
      dtsHelpTopics = New DataSet("HelpTopics")
      ' The file is read from the folder of this assembly. A read failure
      ' or an empty table returns False.
      dtsHelpTopics.ReadXml(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "HelpTopics.xml"))
      Dim dtTable As DataTable = dtsHelpTopics.Tables(0)
      Return dtTable.Rows.Count > 0
    Catch
      Return False
    Finally
      If dtsHelpTopics IsNot Nothing Then dtsHelpTopics.Dispose()
    End Try
  End Function

  Public Shared Function ValidateHelpTopic(ByVal pHelpTopic As WebHelp.ehem_HelpTopic, sRootApplicationPath As String) As Boolean
    Return ValidateHelpTopic(pHelpTopic.ToString(), sRootApplicationPath)
  End Function

  Public Shared Function ValidateHelpTopic(ByVal sHelpTopic As String, sRootApplicationPath As String) As Boolean
    ' Initialize everything needed for this procedure...
    Dim rowHelp As DataRow() = Nothing
    Dim dtsHelpTopics As DataSet = Nothing

    Try
      dtsHelpTopics = New DataSet("HelpTopics")
      dtsHelpTopics.ReadXml((Path.Combine(sRootApplicationPath, "HelpTopics.xml")))
      Dim dtTable As DataTable = dtsHelpTopics.Tables(0)
      ' Single quotes are doubled for the filter expression, so a'b becomes Name = 'a''b'.
      rowHelp = dtTable.[Select](("Name = '" & If(sHelpTopic, String.Empty).Replace("'", "''") & "'"))
      Dim bFound As Boolean = rowHelp.Count > 0

      For Each sPath As String In From pDataRow As DataRow In rowHelp Select sRowPath = pDataRow("Path").ToString()
        ' Only the first match counts: a matching row whose Path is blank gives False.
        bFound = Not [String].IsNullOrEmpty(sPath) AndAlso Not [String].IsNullOrWhiteSpace(sPath)
        Exit For
      Next

      Return bFound

    Catch ex As Exception
      ' Unlike ValidateHelpSystem, a failure here is shown to the user before False is returned.
      showErrorMessage(True, ex, "Help Validation Error", Nothing)
      Return False
    Finally
      If dtsHelpTopics IsNot Nothing Then dtsHelpTopics.Dispose()
    End Try
  End Function
#End Region

#Region "Private Shared Methods"
  ''' <summary>
  ''' Maps the highest Internet Explorer major version to an emulation value: 11 gives 11000, 9
  ''' gives 9999, 8 gives 8888, and 7 or less, including 0 when nothing was readable, gives 7000.
  ''' </summary>
  Private Shared Function GetEmbVersion() As Integer
    Dim imsie As Integer = GetBrowserVersion()
    If imsie > 9 Then
      Return imsie * 1000
    ElseIf imsie > 7 Then
      Return imsie * 1111
    Else
      Return 7000
    End If
  End Function

  Private Shared Sub FixBrowserVersion(ByVal sAppName As String)
    ' sets web control to newest IE version; needed to avoid IE8 emulation mode
    FixBrowserVersion(sAppName, GetEmbVersion())
  End Sub

  ''' <summary>
  ''' Writes the same value for the executable and its vshost variant under both the machine and
  ''' user hives, four entries in all.
  ''' </summary>
  Private Shared Sub FixBrowserVersion(ByVal sAppName As String, ByVal iIeVersion As Integer)
    FixBrowserVersion_Internal("HKEY_LOCAL_MACHINE", String.Format("{0}.exe", sAppName), iIeVersion)
    FixBrowserVersion_Internal("HKEY_CURRENT_USER", String.Format("{0}.exe", sAppName), iIeVersion)
    FixBrowserVersion_Internal("HKEY_LOCAL_MACHINE", String.Format("{0}.vshost.exe", sAppName), iIeVersion)
    FixBrowserVersion_Internal("HKEY_CURRENT_USER", String.Format("{0}.vshost.exe", sAppName), iIeVersion)
  End Sub

  Private Shared Sub FixBrowserVersion_Internal(ByVal sRoot As String,
                                                ByVal sAppName As String,
                                                ByVal iIeVersion As Integer)
    Dim pBrowserKey As RegistryKey = Nothing

    ' Any failure, such as lacking write access to the machine hive, is swallowed, so each of the
    ' four entries is attempted independently.
    Try
      ' On 64-bit Windows the machine hive uses the Wow6432Node path, which is the view 32-bit processes read.
      Dim browserKeyPath As String = If(Environment.Is64BitOperatingSystem AndAlso sRoot = "HKEY_LOCAL_MACHINE", "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION", "SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION")

      Select Case sRoot
        Case "HKEY_LOCAL_MACHINE"
          ' OpenSubKey returns Nothing when the key is absent; the code then goes straight to
          ' SetValue, which creates the key.
          pBrowserKey = Registry.LocalMachine.OpenSubKey(browserKeyPath, True)
        Case "HKEY_CURRENT_USER"
          pBrowserKey = Registry.CurrentUser.OpenSubKey(browserKeyPath, True)
        Case Else
          Throw New ApplicationException("unable to determine registry root")
      End Select

      ' Returns early when the stored value already equals the target, avoiding a needless write.
      If pBrowserKey IsNot Nothing AndAlso pBrowserKey.GetValueNames().Contains(sAppName) Then
        Dim userVal = pBrowserKey.GetValue(sAppName)

        If userVal IsNot Nothing AndAlso Convert.ToInt32(userVal).Equals(iIeVersion) Then
          Return
        End If

      End If

      Registry.SetValue(String.Format("{0}\{1}", sRoot, browserKeyPath), sAppName, iIeVersion)
    Catch
    Finally
      If pBrowserKey IsNot Nothing Then
        pBrowserKey.Close()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Reads four Internet Explorer version values, keeps the part before the first dot, and returns
  ''' the largest that parses; for 11.0.9600 and 9.11.9600 the result is 11.
  ''' </summary>
  Private Shared Function GetBrowserVersion() As Integer
    Dim vals = {"svcVersion", "svcUpdateVersion", "Version", "W2kVersion"}
    Dim maxVer = 0
    Const Key = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer"

    For i As Integer = 0 To vals.Length - 1
      ' A missing value yields the default 0. A missing key yields Nothing, which becomes an empty
      ' string that fails to parse and is skipped.
      Dim pVersionNo = Convert.ToString(Registry.GetValue(Key, vals(i), "0"))

      If pVersionNo Is Nothing Then
        Continue For
      End If

      Dim dotPos = pVersionNo.IndexOf(".", StringComparison.InvariantCulture)

      If dotPos > 0 Then
        pVersionNo = pVersionNo.Substring(0, dotPos)
      End If

      Dim pCurrentVersion = 0
      If Int32.TryParse(pVersionNo, pCurrentVersion) Then
        maxVer = Math.Max(maxVer, pCurrentVersion)
      End If
    Next

    Return maxVer

  End Function
#End Region

End Class
#End Region

#Region "Class Win32Window"
''' <summary>
''' Lets a raw window handle, such as the host application's main window, serve as the owner of a
''' Windows Forms dialog.
''' </summary>
Public Class Win32Window
  Implements IWin32Window
  Private hwnd As IntPtr

  Public Sub New(ByVal handle As IntPtr)
    hwnd = handle
  End Sub

  Public Sub New(ByVal handle As Integer)
    hwnd = CType(handle, IntPtr)
  End Sub

  Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
    Get
      Return hwnd
    End Get
  End Property
End Class
#End Region
