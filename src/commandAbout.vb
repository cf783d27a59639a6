<ComClass(commandAbout.ClassId, commandAbout.InterfaceId, commandAbout.EventsId)> _
Public Class commandAbout
  Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
  ' These GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "171B3DAD-B36D-4930-8C77-2E7922572210"
  Public Const InterfaceId As String = "BE499363-586E-48D2-B677-DB9EC2B1C9C9"
  Public Const EventsId As String = "68158924-4737-496F-98E7-3D31AB9FA563"
#End Region


  Public Sub New()
    MyBase.New()

    m_category = "HEM"
    m_caption = "About HEM"
    m_message = "Provide details about the current application installation"
    m_toolTip = "About HEM"
    m_name = "About HEM"

    Try
      Dim sBitmapResourceName As String = "About.png"
      Dim bmp As New System.Drawing.Bitmap(Me.GetType(), sBitmapResourceName)

      ' Every pixel that has the same colour as the top-left pixel becomes transparent.
      bmp.MakeTransparent(bmp.GetPixel(0, 0))
      m_bitmap = bmp
    Catch ex As Exception
      System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
    End Try
  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)
    If hook Is Nothing = False Then
      If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
        mdlShared.Application = CType(hook, ESRI.ArcGIS.Framework.IApplication)
      End If
    End If
  End Sub

  Public Overrides Sub OnClick()
    Dim pDialog As New frmAboutHEM
    With pDialog
      .lblTitle.Text = My.Application.Info.Title
      .lblVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
      .lblCopyRight.Text = My.Application.Info.Copyright
      .lblCompany.Text = My.Application.Info.CompanyName
    End With
    ' Show is modeless, so the click returns while the dialog stays open.
    pDialog.Show(New Win32Window(mdlShared.Application.hWnd))

  End Sub

  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      Try
        ' The command is always enabled.
        Return True
      Catch COMExcept As System.Runtime.InteropServices.COMException
      Catch ex As Exception
      Finally

      End Try
    End Get
  End Property

End Class
