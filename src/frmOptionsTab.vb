Option Compare Text
Option Explicit On
Imports System.Windows.Forms

Public Class frmOptionsTab
    ''' <summary>
    ''' Set while Load copies config into the controls, so RouteOptions_CheckedChanged does not
    ''' reset the suppression method and rounding that were just loaded.
    ''' </summary>
    Dim blnLoading As Boolean
    
    Private Sub frmOptionsTab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            'turn off event handlers when loading on option changes
            blnLoading = True
            'read current config properties and set accordingly
            Me.chkDisplayHEMElements.Checked = DrawHEMElements
            Me.chkValidateAreaEvents.Checked = ValidateAreaEvents
            Me.chkAreaEventsNullRchCodeOk.Checked = AllowNullBlankReach

            Me.chkStartEditingStartsMetadata.Checked = MetadataAutoStart
            ' On a DropDownList this selects an item only when the stored text matches one. Apply
            ' reads SelectedItem, so it needs an item selected.
            Me.cboMetadataReqFields.Text = MetadataReqFields

            Me.chkUseDefContInfo.Checked = MetadataUseDefaultContInfo
            ' Still needed with the CheckedChanged handler, because no event fires when the loaded
            ' value equals the checkbox's initial state.
            Me.cmdSetDefContInfo.Enabled = Me.chkUseDefContInfo.Checked

            Me.chkStartEditingStartsSrcFtr.Checked = ToggleSrcFtrAutoStart

            ' Option Compare Text makes these Select Case matches case-insensitive, so "explicit"
            ' loads as EXPLICIT.
            Select Case RouteLocationCandidateOpt
                Case "EXPLICIT"
                    Me.optCandExplicit.Checked = True
                Case "JUNCTION"
                    Me.optCandOnlyJunct.Checked = True
                Case "NEAREST"
                    Me.optCandOnlyNear.Checked = True
                Case "SUPPRESS"
                    Me.optCandSupress.Checked = True
                ' Unknown stored values fall back to Explicit, the same default Reset uses, so one
                ' candidate button is always checked.
                Case Else
                    Me.optCandExplicit.Checked = True
            End Select

            'handle Route Suppression Method options
            Select Case RouteLocationSuppMtd
                Case "OFF"
                    Me.optLocSuppOff.Checked = True
                Case "CLOSEST"
                    Me.optLocClosest.Checked = True
                Case "TOPOFDOWN"
                    Me.optLocTopDown.Checked = True
                Case "BOTTOMOFTOP"
                    Me.optLocBottomUp.Checked = True
                Case Else
                    'shouldn't be here - set to off
                    Me.optLocSuppOff.Checked = True
            End Select

            'handle round event options - on rounds events within 2 measures of endpoint,
            'off uses exact measure
            Me.optRndEvts2On.Checked = RouteLocationRound
            ' Both are set because setting On to False does not check Off by itself.
            Me.optRndEvts2Off.Checked = Not RouteLocationRound

            'Set enabled/disabled state of suppression and rounding options based on other settings
            'suppression methods only apply if candidate supress is selected
            Me.optLocSuppOff.Enabled = Not Me.optCandSupress.Checked
            Me.optLocClosest.Enabled = Me.optCandSupress.Checked
            Me.optLocTopDown.Enabled = Me.optCandSupress.Checked
            Me.optLocBottomUp.Enabled = Me.optCandSupress.Checked

            'do not round on Only List Nearest Point On Edges
            Me.optRndEvts2On.Enabled = Not Me.optCandOnlyNear.Checked

            'turn on event handlers
            blnLoading = False


        Catch ex As System.Runtime.InteropServices.COMException
            ' An error here leaves blnLoading True, so RouteOptions_CheckedChanged does nothing
            ' for the rest of this form's life.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    
    Private Sub cmdApply_Click(sender As Object, e As System.EventArgs) Handles cmdApply.Click
        Dim strRteLoc As String
        Dim strRteSupMtd As String

        Try
            'save settings in the config table
            SetHEMConfigByKey(HEMConfig.AreaEventsAllowNullReachcode, Me.chkAreaEventsNullRchCodeOk.Checked)
            SetHEMConfigByKey(HEMConfig.DrawHEMGraphics, Me.chkDisplayHEMElements.Checked)
            SetHEMConfigByKey(HEMConfig.AreaEventsValidate, Me.chkValidateAreaEvents.Checked)
            SetHEMConfigByKey(HEMConfig.MetadataAutoStart, Me.chkStartEditingStartsMetadata.Checked)
            SetHEMConfigByKey(HEMConfig.MetadataRequiredFields, If(Me.cboMetadataReqFields.SelectedItem Is Nothing, MetadataReqFields, Me.cboMetadataReqFields.SelectedItem.ToString))
            SetHEMConfigByKey(HEMConfig.ToggleSrcFtrAutoStart, Me.chkStartEditingStartsSrcFtr.Checked)
            SetHEMConfigByKey(HEMConfig.MetadataUseDefaultContInfo, Me.chkUseDefContInfo.Checked)

            ' These strings must match the Select Case values in Load, or the saved choice reloads
            ' as the fallback.
            If Me.optCandExplicit.Checked = True Then strRteLoc = "EXPLICIT"
            If Me.optCandOnlyJunct.Checked = True Then strRteLoc = "JUNCTION"
            If Me.optCandOnlyNear.Checked = True Then strRteLoc = "NEAREST"
            If Me.optCandSupress.Checked = True Then strRteLoc = "SUPPRESS"
            SetHEMConfigByKey(HEMConfig.RouteLocationCandidateOpt, strRteLoc)

            'handle Route Location Suppression Method Option 
            If Me.optLocSuppOff.Checked = True Then strRteSupMtd = "OFF"
            If Me.optLocClosest.Checked = True Then strRteSupMtd = "CLOSEST"
            If Me.optLocTopDown.Checked = True Then strRteSupMtd = "TOPOFDOWN"
            If Me.optLocBottomUp.Checked = True Then strRteSupMtd = "BOTTOMOFTOP"
            SetHEMConfigByKey(HEMConfig.RouteLocationSuppMtd, strRteSupMtd)

            'handle Round Events Option 
            SetHEMConfigByKey(HEMConfig.RouteLocationRound, Me.optRndEvts2On.Checked)

            'set the app-level properties from config table values
            ReadConfigProperties()

            ' Reached only when every write and ReadConfigProperties succeed. On error the dialog
            ' stays open with the user's choices.
            Me.Close()
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Closes without writing anything to the config table.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Changes only the controls; nothing is saved until Apply. Because blnLoading is False,
    ''' checking Explicit also runs RouteOptions_CheckedChanged. The suppression and rounding lines
    ''' below still matter when Explicit was already checked and no event fires.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        'set the defaults

        Me.chkAreaEventsNullRchCodeOk.Checked = False
        Me.chkDisplayHEMElements.Checked = True
        Me.chkStartEditingStartsMetadata.Checked = False
        Me.chkStartEditingStartsSrcFtr.Checked = False
        Me.chkValidateAreaEvents.Checked = True

        ' Index 0 is "NHD Default".
        Me.cboMetadataReqFields.SelectedIndex = 0
        Me.optCandExplicit.Checked = True
        Me.optLocSuppOff.Checked = True
        Me.optRndEvts2Off.Checked = True

        Me.chkUseDefContInfo.Checked = False

    End Sub
    ''' <summary>
    ''' Runs for the button losing the check as well as the one gaining it, which is why the
    ''' candidate cases act even when rdo.Checked is False.
    ''' </summary>
    Private Sub RouteOptions_CheckedChanged(sender As Object, e As EventArgs) Handles optCandExplicit.CheckedChanged, optCandOnlyJunct.CheckedChanged, optCandOnlyNear.CheckedChanged, optCandSupress.CheckedChanged, optRndEvts2Off.CheckedChanged, optRndEvts2On.CheckedChanged, optLocClosest.CheckedChanged, optLocTopDown.CheckedChanged, optLocSuppOff.CheckedChanged, optLocBottomUp.CheckedChanged
        'handle the ability to turn on and off suppression method
        'and also to set the default suppression method when coming
        'out of suppress candidate form
        'Added rounding rules here to handle options enabling and disabling
        'after clicking the checkbox - only need to handle checked since 
        'parallel logic occurs in turning them back on when unchecked
        If blnLoading Then Exit Sub

        Dim rdo As System.Windows.Forms.RadioButton = sender
        ' Matches on control Name strings, so renaming a radio button silently drops it from this
        ' logic.
        Select Case rdo.Name
            Case "optCandExplicit"
                Me.optLocSuppOff.Checked = True
                Me.optLocSuppOff.Enabled = True
                Me.optLocClosest.Enabled = False
                Me.optLocTopDown.Enabled = False
                Me.optLocBottomUp.Enabled = False
                If rdo.Checked = True Then
                    'handle round option on explicit
                    Me.optRndEvts2Off.Checked = True
                    Me.optRndEvts2On.Enabled = True
                End If
            Case "optCandOnlyJunct"
                Me.optLocSuppOff.Checked = True
                Me.optLocSuppOff.Enabled = True
                Me.optLocClosest.Enabled = False
                Me.optLocTopDown.Enabled = False
                Me.optLocBottomUp.Enabled = False

                If rdo.Checked = True Then
                    'handle round option on junction
                    Me.optRndEvts2Off.Checked = True
                    Me.optRndEvts2On.Enabled = True

                End If
            Case "optCandOnlyNear"
                Me.optLocSuppOff.Checked = True
                Me.optLocSuppOff.Enabled = True
                Me.optLocClosest.Enabled = False
                Me.optLocTopDown.Enabled = False
                Me.optLocBottomUp.Enabled = False
                ' Nearest forces rounding Off and disables On; the Else branch re-enables On when
                ' Nearest is left.
                If rdo.Checked = True Then
                    Me.optRndEvts2Off.Checked = True
                    Me.optRndEvts2On.Enabled = False
                Else
                    Me.optRndEvts2On.Enabled = True
                End If
            ' Entering suppress moves OFF to Top of Downstream, because OFF is disabled while
            ' suppress is selected.
            Case "optCandSupress"
                'set top of downstream as default if radio button is selected from not selected
                If rdo.Checked = True Then
                    If Me.optLocSuppOff.Checked = True Then
                        'set default to "Top of Downstream" if coming from off
                        Me.optLocTopDown.Checked = True
                    End If
                    Me.optLocSuppOff.Enabled = False
                    Me.optLocClosest.Enabled = True
                    Me.optLocTopDown.Enabled = True
                    Me.optLocBottomUp.Enabled = True

                Else
                    'turn off route suppression mtd so choice not 
                    'available when not needed
                    Me.optLocSuppOff.Checked = True
                    Me.optLocSuppOff.Enabled = True
                    Me.optLocClosest.Enabled = False
                    Me.optLocTopDown.Enabled = False
                    Me.optLocBottomUp.Enabled = False
                End If
                If rdo.Checked = True Then
                    'handle rounding rules
                    Me.optRndEvts2Off.Checked = True
                    Me.optRndEvts2On.Enabled = True
                End If
            Case "optLocClosest"
                'nothing here  
            Case "optLocTopDown"
                'nothing here
            Case "optLocSuppOff"
                'nothing here
            Case "optLocBottomUp"
                'nothing here
            Case "optRndEvts2Off"
                'nothing here  
            Case "optRndEvts2On"
                'nothing here 
        End Select
    End Sub

    Private Sub cmdRouteLocationOptionsHelp_Click(sender As Object, e As EventArgs) Handles cmdRouteLocationOptionsHelp.Click

        ' The help PDF is expected in the application's directory under this fixed name.
        Dim strDirName As String = My.Application.Info.DirectoryPath
        Dim strHelpPDFFileName As String = strDirName & "\" & "HEM_Route_Location_Options_Help" & ".pdf"

        Try

            If System.IO.File.Exists(strHelpPDFFileName) Then
                'open the pdf if it exists
                Dim pdfProcess As New Process
                pdfProcess.StartInfo.FileName = strHelpPDFFileName
                pdfProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                ' Opening the PDF depends on the file association for .pdf, since
                ' StartInfo.FileName is a document, not an executable.
                pdfProcess.Start()
            Else
                MsgBox("Unable to open Route Location Options Help Document.", _
                            MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "HEM")
            End If

        Catch ex As Exception
            MsgBox("Unable to open Route Location Options Help Document.", _
                            MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "HEM")

        End Try

    End Sub
    
    Private Sub chkUseDefContInfo_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseDefContInfo.CheckedChanged
        Try
            'enable/disable set default metadata info button
            Me.cmdSetDefContInfo.Enabled = Me.chkUseDefContInfo.Checked
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the modal default-info dialog over the options form. Finally disposes that dialog,
    ''' even on error.
    ''' </summary>
    Private Sub cmdSetDefContInfo_Click(sender As Object, e As EventArgs) Handles cmdSetDefContInfo.Click

        'open the form to edit the default
        Dim frmDefContInfo As frmMetaDefContInfo
        frmDefContInfo = New frmMetaDefContInfo
        Try
            frmDefContInfo.ShowDialog(New Win32Window(Me.Handle))
        Catch err As System.Runtime.InteropServices.COMException
            showErrorMessage(True, err, "COM Error.", Nothing)
        Catch err As System.Exception
            showErrorMessage(True, err, "HEM Error", Nothing)
        Finally
            frmDefContInfo.Hide()
            frmDefContInfo.Dispose()
        End Try

    End Sub
End Class
