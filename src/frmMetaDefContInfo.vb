' Modal dialog for editing the stored default contact details and default metadata texts. Load
' fills each text box from the configuration store through GetHEMConfigByKey, and Save writes each
' trimmed box back under the same key through SetHEMConfigByKey. Clear only blanks the boxes on
' screen, so nothing is stored until Save is pressed. In the nine metadata boxes, Ctrl+E opens a
' larger editor through GetTextInput, and Tab is turned into focus movement.
Option Strict Off
Option Explicit On


Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework

Public Class frmMetaDefContInfo
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes the dialog without writing anything, so the values already stored stay unchanged.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdSaveDef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveDef.Click
        ' Keys are written one at a time in this order. If a write throws, the keys before it stay
        ' saved and the later ones are not. DialogResult is also not set, so the dialog stays open
        ' after the error message.
        Try
            Dim curVal As String = ""
            'set new values
            curVal = txtContOrg.Text.Trim
            ' Trim means a box holding "  Main St " is stored as "Main St", and a blank box stores
            ' an empty string.
            SetHEMConfigByKey(HEMConfig.ContInfoContOrg, curVal)

            curVal = txtAddType.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoAddType, curVal)

            curVal = txtAddress.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoAddress, curVal)

            curVal = txtCity.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoCity, curVal)

            curVal = txtStatProv.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoState, curVal)

            curVal = txtPostalCode.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoPostalCode, curVal)

            curVal = txtTelephone.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoTelephone, curVal)

            curVal = txtContInstr.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoInstructions, curVal)

            curVal = txtContEmail.Text.Trim
            SetHEMConfigByKey(HEMConfig.ContInfoEmail, curVal)

            'save new values
            curVal = txtProcDesc.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaProcDesc, curVal)

            curVal = txtAttAccRpt.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaAttAccRpt, curVal)

            curVal = txtLogConsistRpt.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaLogicConsistRpt, curVal)

            curVal = txtCompReport.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaCompleteRpt, curVal)

            curVal = txtHorizPosAccRpt.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaHorizPosAccRpt, curVal)

            curVal = txtVertPosAccRpt.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaVertPosAccRpt, curVal)

            curVal = txtMetaName.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaStandardName, curVal)

            curVal = txtMetaVersion.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaStandardVersion, curVal)

            curVal = txtDatsetCredit.Text.Trim
            SetHEMConfigByKey(HEMConfig.MetaDatasetCredit, curVal)

            ' The result ends ShowDialog and keeps the form. Load runs only on first show, so a reused
            ' instance keeps its on-screen text instead of rereading the stored values.
            Me.DialogResult = DialogResult.OK
        Catch ex As System.Runtime.InteropServices.COMException
            ' COM failures and other failures are caught separately only to pass a different
            ' caption to the same error display.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    Private Sub frmMetaDefContInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The boxes are filled in order, so an exception from one read leaves that box and all the
        ' later boxes with their designer text. The form still opens after the error is shown.
        Try
            'set the form values

            txtContOrg.Text = GetHEMConfigByKey(HEMConfig.ContInfoContOrg)
            txtAddType.Text = GetHEMConfigByKey(HEMConfig.ContInfoAddType)
            txtAddress.Text = GetHEMConfigByKey(HEMConfig.ContInfoAddress)
            txtCity.Text = GetHEMConfigByKey(HEMConfig.ContInfoCity)
            txtStatProv.Text = GetHEMConfigByKey(HEMConfig.ContInfoState)
            txtPostalCode.Text = GetHEMConfigByKey(HEMConfig.ContInfoPostalCode)
            txtTelephone.Text = GetHEMConfigByKey(HEMConfig.ContInfoTelephone)
            txtContInstr.Text = GetHEMConfigByKey(HEMConfig.ContInfoInstructions)
            txtContEmail.Text = GetHEMConfigByKey(HEMConfig.ContInfoEmail)

            txtProcDesc.Text = GetHEMConfigByKey(HEMConfig.MetaProcDesc)
            txtAttAccRpt.Text = GetHEMConfigByKey(HEMConfig.MetaAttAccRpt)
            txtLogConsistRpt.Text = GetHEMConfigByKey(HEMConfig.MetaLogicConsistRpt)
            txtCompReport.Text = GetHEMConfigByKey(HEMConfig.MetaCompleteRpt)
            txtHorizPosAccRpt.Text = GetHEMConfigByKey(HEMConfig.MetaHorizPosAccRpt)
            txtVertPosAccRpt.Text = GetHEMConfigByKey(HEMConfig.MetaVertPosAccRpt)
            txtMetaName.Text = GetHEMConfigByKey(HEMConfig.MetaStandardName)
            txtMetaVersion.Text = GetHEMConfigByKey(HEMConfig.MetaStandardVersion)
            txtDatsetCredit.Text = GetHEMConfigByKey(HEMConfig.MetaDatasetCredit)

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Only TextBox controls that sit directly in the two frames are blanked, because Controls
    ''' lists direct children only. Any exception is swallowed without a message.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Try
            Dim txtBox As TextBox
            For Each ctrl As System.Windows.Forms.Control In fraContInfo.Controls
                If TypeOf (ctrl) Is TextBox Then
                    txtBox = ctrl
                    txtBox.Text = ""
                End If
            Next

            For Each ctrl As System.Windows.Forms.Control In fraDefMetadata.Controls
                If TypeOf (ctrl) Is TextBox Then
                    txtBox = ctrl
                    txtBox.Text = ""
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only the nine metadata boxes are wired to this handler, so the contact boxes have neither
    ''' the editor shortcut nor the custom Tab handling.
    ''' </summary>
    Private Sub txtProcDesc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProcDesc.KeyDown, txtAttAccRpt.KeyDown, txtLogConsistRpt.KeyDown, txtCompReport.KeyDown, txtHorizPosAccRpt.KeyDown, txtVertPosAccRpt.KeyDown, txtMetaName.KeyDown, txtMetaVersion.KeyDown, txtDatsetCredit.KeyDown
        Try
            'if editor key combo then open dialog for long value dialog
            If e.KeyCode = Keys.E And e.Control = True Then
                ' Stops the "e" keystroke from also being typed into the box.
                e.SuppressKeyPress = True
                Dim txtBox As TextBox = CType(sender, TextBox)
                Dim textInput As String = GetTextInput(txtBox)
                ' When the editor is cancelled, GetTextInput returns the box's own text, so this
                ' assignment leaves the box unchanged.
                txtBox.Text = textInput

            ElseIf e.KeyCode = Keys.Tab Then
                ' Focus is moved here instead of letting the box handle the Tab key.
                e.Handled = True
                ' The test matches Shift alone. For example, Ctrl+Shift+Tab has other modifiers
                ' too, so it moves focus forward.
                If e.Modifiers = Keys.Shift Then
                    ProcessTabKey(False)
                Else
                    ProcessTabKey(True)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens a modal editor seeded with the box's text and length limit. It returns the edited text
    ''' only when the editor's UseText flag is set, and otherwise returns the box's current text.
    ''' </summary>
    Private Function GetTextInput(ByVal txtBox As TextBox) As String
        Try
            Dim showInputForm As New frmTextInput
            ' Copying MaxLength keeps the editor from accepting more characters than the box can
            ' hold.
            showInputForm.txtInput.MaxLength = txtBox.MaxLength
            showInputForm.txtInput.Text = txtBox.Text
            ' Builds the frame caption from the box's Tag and limit. For example, a Tag of
            ' "Credit" and a MaxLength of 255 give " Credit   Max Char: 255".
            showInputForm.fraText.Text = " " & txtBox.Tag & "   Max Char: " & txtBox.MaxLength
            ' Passing an owner built from this form's handle shows the editor over this dialog.
            showInputForm.ShowDialog(New Win32Window(Me.Handle))
            ' UseText is read into a local before the form is disposed.
            Dim bUseText As Boolean = showInputForm.UseText
            showInputForm.Dispose()

            If bUseText Then
                Return showInputForm.InputText
            Else
                Return txtBox.Text
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Function

End Class
