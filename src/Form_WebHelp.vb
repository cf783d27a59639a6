' Hosts a web browser control that shows pages of an online help portal. Show builds a fresh
' instance, stores the topic path and portal address on it, picks the open application form whose
' handle matches the owner as Owner, and then shows it modal or modeless. On load, SetTopic turns
' the stored topic into a portal URL and navigates to it; a blank or None topic opens the portal
' root.
Option Compare Text

Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog

Imports Microsoft.Win32

Imports System.Data
Imports System.Text
Imports System.Windows.Forms

#Region "Class Form_WebHelp"
Public Class Form_WebHelp
  Public Sub New()
    ' This call is required by the Windows Form Designer. . 
    InitializeComponent()

    Initialize()
  End Sub

#Region "Enumerations"
#End Region

#Region "Class Properties"
  Public Property HelpPortalAddress As String
  Public Property HelpTopicPath As String
  ''' <summary>
  ''' Starts True in Initialize and flips on every navigation SetTopic makes, so it is False after
  ''' the first topic loads.
  ''' </summary>
  Private Property OddTopic As Boolean
  Public Property OwnerIsAppWindow As Boolean
  Public Property Window As IWin32Window

#End Region

#Region "Public Class methods"
  Public Overloads Sub Show(ByVal owner As IWin32Window, ByVal sHelpTopicPath As String, ByVal bModal As Boolean, ByVal sHelpPortalAddress As String)
    Dim MyForm As New Form_WebHelp
    Try
      MyForm.HelpTopicPath = sHelpTopicPath
      MyForm.Window = New Win32Window(MyForm.Handle)
      MyForm.HelpPortalAddress = sHelpPortalAddress

      For Each pForm As Form In (From pForm_Test As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)() Where pForm_Test.Handle.ToInt32().Equals(owner.Handle.ToInt32()))
        MyForm.Owner = pForm
        Exit For
      Next

      ' True when no open form of the application has the owner's handle, such as a wrapped native
      ' host window.
      MyForm.OwnerIsAppWindow = (MyForm.Owner Is Nothing)
      If bModal = True Then
        If owner IsNot Nothing Then
          MyForm.ShowDialog(owner)
        Else
          MyForm.ShowDialog()
        End If
      Else
        If owner IsNot Nothing Then
          MyForm.Show(owner)
        Else
          MyForm.Show()
        End If
      End If
    Catch ex As Exception
      MyForm.Hide()
      showErrorMessage(True, ex, "HEM User Guide Error", Nothing)
    End Try
  End Sub
#End Region

#Region "Form Event Procedures"
  Private Sub WebHelpForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    SetTopic(HelpTopicPath)
  End Sub
#End Region

#Region "Control Event Procedures"
  Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
    DialogResult = DialogResult.OK
    Close()
  End Sub
#End Region

#Region "Private Class Methods"
  Private Sub Initialize()
    HelpTopicPath = String.Empty
    OddTopic = True ' Start with the first topic URL code
    OwnerIsAppWindow = False
  End Sub
#End Region

#Region "Public Class Methods"
  Public Sub SetTopic(ByVal sHelpTopicPath As String)
    Dim pHelpURI As Uri
    Dim sURI As String

    If Not [String].IsNullOrWhiteSpace(sHelpTopicPath) AndAlso sHelpTopicPath <> "None" Then
      ' Encodes the path with the system default code page and decodes those bytes as UTF-8; plain
      ' ASCII paths come through unchanged.
      Dim iso = System.Text.Encoding.Default.GetBytes(sHelpTopicPath)
      sHelpTopicPath = System.Text.Encoding.UTF8.GetString(iso)

      ' Skips navigation when the upper-cased current URL already contains the topic path, so
      ' repeating a topic does not reload the page.
      If wbHelp.Url Is Nothing OrElse Not wbHelp.Url.OriginalString.ToUpper().Contains(sHelpTopicPath) Then
        sURI = String.Format("{0}#t=", HelpPortalAddress)
        ' For a portal P and topic T.htm the result is P#t=T.htm.
        sURI = String.Format("{0}{1}", sURI, sHelpTopicPath)
        pHelpURI = New Uri(sURI)
        wbHelp.Url = pHelpURI
        OddTopic = Not OddTopic
      End If
    Else
      sURI = HelpPortalAddress
      pHelpURI = New Uri(sURI)
      wbHelp.Url = pHelpURI
    End If
  End Sub
#End Region

End Class
#End Region
