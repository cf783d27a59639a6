Imports System.IO
Imports System.Windows.Forms
Imports StandIn.Hosts
Imports VELVATEC.EVVALIN.DORDEZO

''' <summary>
''' Options and default contact info, online help, about and local help, run from ArcMap as
''' a user clicks them. The user's HEMConfig.xml lives under the ApplicationData folder (tests/run points it at a
''' temporary folder) and is copied from the one beside the dll when it is missing.
''' </summary>
Public Class OptionsAndHelpTests

    ''' <summary>
    ''' The per-user config: a HEM folder under ApplicationData holding HEMConfig.xml. Tests delete
    ''' it to force a fresh copy from the default file beside the dll, then load it as XML to see
    ''' what the add-in wrote.
    ''' </summary>
    Private Shared ReadOnly UserConfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "HEM", "HEMConfig.xml")

    Private Shared Sub Run(ByVal test As Action(Of ArcMapApplication))
        ' A GUID in "N" format (32 hex digits, no dashes) keeps the folders of repeated runs
        ' apart.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "options_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        If File.Exists(UserConfig) Then File.Delete(UserConfig)
        ' As the first read of a setting does: the user's copy is made from the default.
        mdlShared.ReadConfigProperties()
        Dim app As New ArcMapApplication()
        app.OpenWorkspace(folder)
        ' The add-in assembly is loaded before the toolbar is added, because the toolbar is named
        ' by the ProgID of a class in that assembly.
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")
        app.Show()
        ' DoEvents lets the shown window and its toolbar handle their pending messages before the
        ' test clicks a command.
        Application.DoEvents()
        Try
            test(app)
        Finally
            ' ToList takes a copy first, because closing a form removes it from OpenForms while
            ' the loop is running.
            For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot app).ToList()
                f.Close()
            Next
            app.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Finds one of the add-in's commands on the document's command bars by its ProgID and runs it
    ''' as a click would.
    ''' </summary>
    Private Shared Sub Click(ByVal app As ArcMapApplication, ByVal progId As String)
        app.Document.CommandBars.Find(New ESRI.ArcGIS.esriSystem.UID With {.Value = "VELVATEC.EVVALIN.DORDEZO." & progId}, False, False).Execute()
    End Sub

    Private Shared Function Posted(ByVal f As Form, ByVal button As String) As Action(Of Form)
        ' The click is posted with BeginInvoke, so it runs after the current handler returns. The
        ' form passed to the returned action is not used; the button is always found on f.
        Return Sub(x) f.BeginInvoke(New Action(Sub() ModalAnswers.FindButton(f, button).PerformClick()))
    End Function

    <Fact>
    Public Sub OptionsAreAppliedToTheUserConfigAndReadBack()
        Run(Sub(app)
                ' The answer clears the display option, chooses the nearest-candidate option and
                ' posts "Apply and Close". Posting lets the modal options dialog finish opening
                ' before the click runs.
                Using New ModalAnswers(Sub(f)
                                           Ctl(Of CheckBox)(f, "chkDisplayHEMElements").Checked = False
                                           Ctl(Of RadioButton)(f, "optCandOnlyNear").Checked = True
                                           f.BeginInvoke(New Action(Sub() ModalAnswers.FindButton(f, "Apply and Close").PerformClick()))
                                       End Sub)
                    Click(app, "clsOptionsTab")
                End Using
                ' Both the file and the module's in-memory values are checked, so the write to the
                ' user config and the read back are both covered. The checkbox is stored as
                ' "False" and the radio option as "NEAREST".
                Dim xml = System.Xml.Linq.XDocument.Load(UserConfig).Root
                Assert.Equal("False", xml.Element("DrawHEMGraphics").Value)
                Assert.Equal("NEAREST", xml.Element("RouteLocationCandidateOpt").Value)
                Assert.False(mdlShared.DrawHEMElements)
                Assert.Equal("NEAREST", mdlShared.RouteLocationCandidateOpt)
            End Sub)
    End Sub

    <Fact>
    Public Sub AMissingUserConfigIsCopiedFromTheDefaultAndAReadOnlyOneIsMadeWritable()
        ' This test runs without a host. Deleting the file makes GetConfigfileLocation take the
        ' copy path, and the text comparison shows the copy matches the default exactly.
        If File.Exists(UserConfig) Then File.Delete(UserConfig)
        Assert.True(mdlShared.GetConfigfileLocation())
        Assert.False(mdlShared.UseDefaultConfig)
        Assert.Equal(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HEMConfig.xml")), File.ReadAllText(UserConfig))
        ' Setting IsReadOnly in the initializer sets the file's read-only attribute at once. The
        ' second call must clear it and still use the user copy, not the default.
        Dim info As New FileInfo(UserConfig) With {.IsReadOnly = True}
        Assert.True(mdlShared.GetConfigfileLocation())
        Assert.False(New FileInfo(UserConfig).IsReadOnly)
        Assert.False(mdlShared.UseDefaultConfig)
    End Sub

    <Fact>
    Public Sub DefaultContactInfoIsSavedToTheUserConfig()
        Run(Sub(app)
                ' The options' "Set Default Metadata Info" button opens the dialog over the options, which then close.
                Using New ModalAnswers(Sub(f)
                                           ' The three answers come in order: the options dialog,
                                           ' the contact-info dialog it opens, then an editor. One
                                           ' posted action clicks "Set Default Metadata Info" and
                                           ' then "Cancel". The Cancel click runs only after the
                                           ' nested modal contact dialog has returned.
                                           Ctl(Of CheckBox)(f, "chkUseDefContInfo").Checked = True
                                           f.BeginInvoke(New Action(Sub()
                                                                        ModalAnswers.FindButton(f, "Set Default Metadata Info").PerformClick()
                                                                        ModalAnswers.FindButton(f, "Cancel").PerformClick()
                                                                    End Sub))
                                       End Sub,
                                       Sub(f)
                                           ' The second answer fills the organisation and version
                                           ' boxes. Ctrl+E on the version box opens the editor,
                                           ' which the third answer completes with "-STD-001"; the
                                           ' saved version is expected to read "FGDC-STD-001".
                                           Ctl(Of TextBox)(f, "txtContOrg").Text = "River Office"
                                           Ctl(Of TextBox)(f, "txtMetaVersion").Text = "FGDC"
                                           f.BeginInvoke(New Action(Sub()
                                                                        PressCtrlE(Ctl(Of TextBox)(f, "txtMetaVersion"))
                                                                        ModalAnswers.FindButton(f, "Save as Default").PerformClick()
                                                                    End Sub))
                                       End Sub,
                                       EditorOK("-STD-001"))
                    Click(app, "clsOptionsTab")
                End Using
                ' The organisation is read from the file and the version through
                ' GetHEMConfigByKey, covering both the write path and the read path.
                Assert.Equal("River Office", System.Xml.Linq.XDocument.Load(UserConfig).Root.Element("ContInfoContOrg").Value)
                Assert.Equal("FGDC-STD-001", mdlShared.GetHEMConfigByKey(HEMConfig.MetaStandardVersion))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnlineHelpOpensThePortalOfHelpTopicsXml()
        Run(Sub(app)
                Click(app, "commandHelp")
                ' DoEvents lets the help form appear before OpenForms is searched. Single fails if
                ' the click opened no help form or more than one.
                Application.DoEvents()
                Dim help = Application.OpenForms.OfType(Of Form_WebHelp)().Single()
                ' Mono's WebBrowser has no engine to load the page: the form holds the portal it shows.
                Assert.Equal("https://help.example/hem/", help.HelpPortalAddress)
                Assert.True(help.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheAddInsTitleAndVersion()
        Run(Sub(app)
                Click(app, "commandAbout")
                ' The about window is modeless, so it is still open after Execute returns and its
                ' labels can be read.
                Dim about = Application.OpenForms.OfType(Of frmAboutHEM)().Single()
                Assert.Equal("HEM", Ctl(Of Label)(about, "lblTitle").Text)
                Assert.Equal("Version 2.7.2.0", Ctl(Of Label)(about, "lblVersion").Text)
                Assert.Equal("VELVATEC", Ctl(Of Label)(about, "lblCompany").Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub LocalHelpWithoutTheGuideSaysItIsUnavailable()
        Run(Sub(app)
                ' The local-help command shows a message that the answer closes with OK. Shown
                ' records the message's text, which must mention "unavailable".
                Using answers As New ModalAnswers(ModalAnswers.Click("OK"))
                    Click(app, "commandLocalHelp")
                    Assert.Contains(answers.Shown, Function(s) s.Contains("unavailable"))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpAndAboutWorkOnTheArcCatalogToolbarToo()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "cataloghelp_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' mdlShared.Application is cleared before the catalog host loads the add-in, so a value
        ' left by an ArcMap test does not carry over.
        mdlShared.Application = Nothing
        Dim app As New ArcCatalogApplication()
        app.OpenWorkspace(folder)
        app.LoadAddIn(GetType(clsEditEvents).Assembly)
        app.AddToolbar("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEMCatalog")
        app.Show()
        Application.DoEvents()
        Try
            ' Both commands run one after the other with no answers set up. This works only
            ' because the help and about forms are modeless, so each Execute returns and both
            ' forms stay open for the checks below.
            For Each progId In {"commandHelp", "commandAbout"}
                app.Document.CommandBars.Find(New ESRI.ArcGIS.esriSystem.UID With {.Value = "VELVATEC.EVVALIN.DORDEZO." & progId}, False, False).Execute()
            Next
            Assert.Single(Application.OpenForms.OfType(Of Form_WebHelp)())
            Assert.Equal("HEM", Ctl(Of Label)(Application.OpenForms.OfType(Of frmAboutHEM)().Single(), "lblTitle").Text)
        Finally
            ' The same cleanup as in Run: every form but the host is closed, then the host.
            For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot app).ToList()
                f.Close()
            Next
            app.Close()
        End Try
    End Sub

End Class
