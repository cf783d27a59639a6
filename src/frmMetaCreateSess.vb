' Creates or edits one metadata record in an ArcMap edit session through this dialog, and links
' source citation records to it by a shared Meta_ProcessID. The caller sets the tables, Editor,
' CallingForm and Type before showing it: EDIT with an EditRow edits, and any other Type creates a
' new record. Load fills the citation grid, then either copies EditRow into the boxes or makes a
' new GUID and, if configured, fills in default values. Saving checks the inputs, builds one value
' array from the boxes, writes it into the row and into the caller's grid, then copies the
' selected citations under the record's Meta_ProcessID. Closing the dialog while Type is CREATE
' deletes the citations stored under the new ID and shows the caller again. Option Compare Text
' makes every =, <> and Select Case string test here ignore case.
Option Compare Text

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI
Imports System.ComponentModel
Imports ESRI.ArcGIS.Editor
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ADF

Public Class frmMetaCreateSess


    ''' <summary>
    ''' Citation table that fills the grid and that citations are read from, copied into and deleted
    ''' from.
    ''' </summary>
    Private _pTable_SourceCitation As ITable
    ''' <summary>
    ''' Table in which the save creates a new metadata row.
    ''' </summary>
    Private _pTable_Metadata As ITable
    ''' <summary>
    ''' Selection dialog that opened this one; its dgMetaSess grid receives the saved values, and it
    ''' is shown again when this dialog hides after a save or closes.
    ''' </summary>
    Private _pDialog_MetaSelSess As frmMetaSelSess
    ''' <summary>
    ''' Edit session that wraps each write in StartOperation and StopOperation or AbortOperation; it
    ''' must be set before any save, delete or citation copy.
    ''' </summary>
    Private _pEditor As IEditor
    Private _pRow As IRow
    Private _sType As String = "" 'EDIT or CREATE
    ''' <summary>
    ''' Filled from the row's OID field by PopulateEditForm.
    ''' </summary>
    Private _iOID As Integer = 0
    ''' <summary>
    ''' Key that links citations to this record: a new GUID made at load for a new record, or the
    ''' row's own Meta_ProcessID when editing.
    ''' </summary>
    Private _sMetaProcessId As String = ""

#Region "Properties"
    Public Property NewMetaProcID As String
        Get
            Return _sMetaProcessId
        End Get
        Set(value As String)
            _sMetaProcessId = value
        End Set
    End Property

    ''' <summary>
    ''' Needed when Type is EDIT; PopulateEditForm does nothing without it, and the save looks the
    ''' row up again by its OID.
    ''' </summary>
    Public Property EditRow As IRow
        Get
            Return _pRow
        End Get
        Set(value As IRow)
            _pRow = value
        End Set
    End Property

    Public Property EditOID As Long
        Get
            Return _iOID
        End Get
        Set(value As Long)
            ' Exposed as Long but stored as Integer, so CInt raises an OverflowException for any
            ' value outside the Integer range.
            _iOID = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Compared without regard to case. Only EDIT selects the edit paths, and only CREATE brings in
    ''' the defaults at load and the citation cleanup on close.
    ''' </summary>
    Public Property Type As String
        Get
            Return _sType
        End Get
        Set(value As String)
            _sType = value
        End Set
    End Property

    Public Property Editor As IEditor
        Get
            Return _pEditor
        End Get
        Set(value As IEditor)
            _pEditor = value
        End Set
    End Property

    Public Property MetadataTable As ITable
        Get
            Return _pTable_Metadata
        End Get
        Set(value As ITable)
            _pTable_Metadata = value
        End Set
    End Property


    Public Property SourceCitationTable As ITable
        Get
            Return _pTable_SourceCitation
        End Get
        Set(value As ITable)
            _pTable_SourceCitation = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before this form closes or saves, because both paths show it again or write into
    ''' its grid.
    ''' </summary>
    Public Property CallingForm As frmMetaSelSess
        Get
            Return _pDialog_MetaSelSess
        End Get
        Set(value As frmMetaSelSess)
            _pDialog_MetaSelSess = value
        End Set
    End Property

#End Region

    Private Sub cmdEdit_Click(sender As System.Object, e As System.EventArgs) Handles cmdEdit.Click
        Try
            ' Exactly one selected citation is required, because GetSrcCiteRow is asked only for
            ' selection index 0.
            If dgvSrcCite.SelectedRows.Count = 0 Then
                MsgBox("Must select one metadata record for editing.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            ElseIf dgvSrcCite.SelectedRows.Count > 1 Then
                MsgBox("Must select only one metadata record for editing.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            Else
                Dim pRow As IRow
                pRow = GetSrcCiteRow(0)
                ' Opens the citation dialog in edit mode on that row, passing this form as
                ' CallingForm; this form hides while that dialog is open.
                Dim pDialog_sc As New frmMetaSrcCite
                pDialog_sc.CallingForm = Me
                pDialog_sc.EditRow = pRow
                pDialog_sc.Text = "Edit Source Citation Record"
                pDialog_sc.cmdOK.Text = "Save"
                pDialog_sc.Type = "EDIT"
                pDialog_sc.Editor = Editor
                pDialog_sc.SrcCiteTab = Table_SourceCitation
                Me.Hide()
                ' Shown modeless, owned by the ArcMap main window through its handle.
                pDialog_sc.Show(New Win32Window(Application.hWnd))

            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

    Private Sub cmdCreateSrcCit_Click(sender As System.Object, e As System.EventArgs) Handles cmdCreateSrcCit.Click
        Try
            Dim pDialog_sc As New frmMetaSrcCite
            pDialog_sc.CallingForm = Me
            pDialog_sc.SrcCiteTab = Me.SourceCitationTable
            pDialog_sc.Editor = Editor
            ' Passes the current NewMetaProcID, which exists from load onward for a new record,
            ' before any metadata row is stored.
            pDialog_sc.MetaProcID = NewMetaProcID

            Me.Hide()
            pDialog_sc.Show(New Win32Window(Application.hWnd))

        Catch ex As Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)

        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)

        Finally
        End Try
    End Sub

    Private Sub frmMetaCreateSess_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Shows the selection dialog again whether the close came from Cancel, the title bar or
        ' code.
        Me.CallingForm.Show(New Win32Window(Application.hWnd))
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Close raises FormClosing, which may delete the new record's citations, and then
        ' FormClosed, which shows the caller again.
        Me.Close()
    End Sub

#Region "KeyDown Events"
    Private Sub txtNoEditor_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtProcDate.KeyDown, txtTelephone.KeyDown, txtPostalCode.KeyDown, txtContEmail.KeyDown, txtAddType.KeyDown, txtStatProv.KeyDown, txtMetaDate.KeyDown
        If e.KeyCode = Keys.Tab Then
            'supresses the default windows handling of the tab key
            e.Handled = True
            If e.Modifiers = Keys.Shift Then
                'supports going backwards in tab stop order
                ProcessTabKey(False)
            Else
                'moves to the next control in tab order after current control
                ProcessTabKey(True)
            End If
        End If

    End Sub

    Private Sub txtProcDesc_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtProcDesc.KeyDown, txtDataCredit.KeyDown, txtMetaStdVer.KeyDown, txtMetaStdName.KeyDown, txtVertAcc.KeyDown, txtHorAcc.KeyDown, txtCompRpt.KeyDown, txtLogConsistRpt.KeyDown, txtAttAccRpt.KeyDown, txtContOrg.KeyDown, txtContInstr.KeyDown, txtAddress.KeyDown, txtCity.KeyDown
        'launch the text editor is the Control E keys are pressed
        If e.KeyCode = Keys.E And e.Control Then
            ' Ctrl+E opens the larger text editor. Suppressing the key press keeps the E out of
            ' the box, and the returned text replaces the contents; that text is the old text if
            ' the editor is cancelled.
            e.SuppressKeyPress = True
            Dim pTextBox As System.Windows.Forms.TextBox
            Dim sTxt As String
            pTextBox = CType(sender, TextBox)
            sTxt = GetTextInput(pTextBox)
            pTextBox.Text = sTxt
        ElseIf e.KeyCode = Keys.Tab Then
            'supresses the default windows handling of the tab key
            e.Handled = True
            If e.Modifiers = Keys.Shift Then
                'supports going backwards in tab stop order
                ProcessTabKey(False)
            Else
                'moves to the next control in tab order after current control
                ProcessTabKey(True)
            End If
        End If
    End Sub
#End Region

#Region "KeyPress Events"
    'do not insert a tab character
    Private Sub txtProcDesc_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtProcDesc.KeyPress, txtContOrg.KeyPress, txtAddType.KeyPress, txtStatProv.KeyPress, txtCity.KeyPress, txtAddress.KeyPress, txtTelephone.KeyPress, txtPostalCode.KeyPress, txtContEmail.KeyPress, txtContInstr.KeyPress, txtProcDate.KeyPress, txtDataCredit.KeyPress, txtMetaStdVer.KeyPress, txtMetaStdName.KeyPress, txtVertAcc.KeyPress, txtHorAcc.KeyPress, txtCompRpt.KeyPress, txtLogConsistRpt.KeyPress, txtAttAccRpt.KeyPress, txtMetaDate.KeyPress
        ' Works with the KeyDown handlers: they move focus on Tab, and this drops the tab
        ' character so it never reaches the text.
        If e.KeyChar = Convert.ToChar(Keys.Tab) Then
            e.Handled = True
        End If
    End Sub
#End Region

    Private Sub cmdCreate_Click(sender As System.Object, e As System.EventArgs) Handles cmdCreate.Click

        Try
            Try
                ' Nothing is written unless VerifyInputs passes; it shows its own message for the
                ' first problem.
                If VerifyInputs() = False Then
                    Exit Sub
                End If

                Dim pRow As IRow
                Dim i As Integer
                Dim oValue As Object()
                Dim sMsg As String
                Dim sInput As String
                Dim sMetaProcId As String = ""

                'edit the record
                Editor.StartOperation()
                ' Type is tested after the operation starts, so both branches run inside the one
                ' edit operation that the handlers below abort on failure.
                If UCase(Type) = "EDIT" Then
                    'edit the existing record
                    pRow = GetMetadataRow(EditRow.OID)
                    ' If no row matches, GetMetadataRow returns Nothing after its own message, so
                    ' reading OID here throws and the inner handler aborts the operation.
                    oValue = GetMetaArray(pRow.OID)
                    ' Overwrites the caller's first selected grid row, so the caller must have one
                    ' selected; Take trims the 24-slot array to the grid's column count, so column
                    ' order must equal slot order.
                    CallingForm.dgMetaSess.SelectedRows(0).SetValues(oValue.Take(CallingForm.dgMetaSess.ColumnCount).ToArray())

                Else
                    'creating a new record
                    pRow = MetadataTable.CreateRow
                    ' The new row's OID is read at once, so it goes into slot 0 and into the
                    ' caller's new grid row before any field is stored.
                    oValue = GetMetaArray(pRow.OID)
                    CallingForm.dgMetaSess.Rows.Add(oValue.Take(CallingForm.dgMetaSess.ColumnCount).ToArray())
                End If

                'fill it with values from the form
                For i = 1 To pRow.Fields.FieldCount - 1
                    ' Slot 0, the OID, is skipped. Slot i is written to field i, so GetMetaArray's
                    ' slot order must match the metadata table's field order, and the table can
                    ' have at most 24 fields.
                    sInput = CStr(oValue(i))
                    CalcInputValueToRow(pRow, i, sInput)
                Next i
                pRow.Store()
                ' The metadata row is committed in its own operation before the citations are
                ' copied, so a later citation failure does not undo the saved record.
                Editor.StopOperation("Create Metadata")

                ' Slot 1 holds NewMetaProcID: the new GUID for a new record, or the existing ID
                ' for an edit.
                sMetaProcId = CStr(oValue(1))

                'Update source citation
                UpdateSourceCitation(sMetaProcId)

                If UCase(Type) = "EDIT" Then
                    sMsg = "Metadata record has been updated." & vbNewLine & vbNewLine & "OID: " & oValue(0) & vbNewLine & "Meta_ProcessID:  " & oValue(1)
                Else
                    sMsg = "New Metadata record added to table." & vbNewLine & vbNewLine & "OID: " & oValue(0) & vbNewLine & "Meta_ProcessID:  " & oValue(1)
                End If

                oValue = Nothing

                ' This form is hidden, not closed, so FormClosing does not run here and the
                ' citations under the new ID are kept.
                Me.Hide()
                ' For a new record, the row just appended is the last one, so the selection is
                ' cleared and that row is scrolled to and selected. With 5 rows, that is index 4.
                If (_pDialog_MetaSelSess.dgMetaSess.Rows.Count > 0) And UCase(Type) <> "EDIT" Then
                    _pDialog_MetaSelSess.dgMetaSess.ClearSelection()
                    _pDialog_MetaSelSess.dgMetaSess.FirstDisplayedScrollingRowIndex = _pDialog_MetaSelSess.dgMetaSess.Rows.Count - 1
                    _pDialog_MetaSelSess.dgMetaSess.Rows(_pDialog_MetaSelSess.dgMetaSess.Rows.Count - 1).Selected = True
                End If
                _pDialog_MetaSelSess.Show()

                MsgBox(sMsg, MsgBoxStyle.Information, "HEM Metadata")

            Catch ex As System.Runtime.InteropServices.COMException
                showErrorMessage(True, ex, "COM Error.", Nothing)
                ' The operation started above is aborted in both handlers, so a failure while
                ' filling or storing leaves no row behind. An error from AbortOperation itself
                ' goes to the outer handlers.
                Editor.AbortOperation()
            Catch ex As Exception
                showErrorMessage(True, ex, "HEM Error", Nothing)
                Editor.AbortOperation()
            Finally
            End Try

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub

    Private Sub frmMetaCreateSess_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'if user created in session metadata then deleted in form
        'remove any source information.
        If Type = "CREATE" Then
            ' This deletes every citation linked to NewMetaProcID through its Meta_ProcessID. It
            ' runs only when Type is CREATE, so an empty Type skips it.
            RemoveSrcCite(NewMetaProcID)
        End If

    End Sub

    Private Sub frmMetaCreateSess_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            ' These tips only help the user; validation messages name a box by its Tag, not by
            ' these tips.
            tTip.SetToolTip(txtProcDesc, "Explanation of the process, including parameters or tolerance.")
            tTip.SetToolTip(txtProcDate, "Date when the process was completed.")
            tTip.SetToolTip(txtAttAccRpt, "Explanation of entities and assignments of values in dataset.")
            tTip.SetToolTip(txtLogConsistRpt, "Explanation of fidelity of relationships in dataset, and tests used.")
            tTip.SetToolTip(txtCompRpt, "Information about omission, criteria, definitions used to derive dataset.")
            tTip.SetToolTip(txtHorAcc, "Horizontal coordinate measurements and description of tests used.")
            tTip.SetToolTip(txtVertAcc, "Vertical coordinate measurements and description of tests used.")
            tTip.SetToolTip(txtMetaStdName, "Name of the metadata standard used to document the dataset.")
            tTip.SetToolTip(txtMetaStdVer, "Identification of the version of the metadata standard used to document the dataset.")
            tTip.SetToolTip(txtMetaDate, "Date the metadata was last created or updated.")
            tTip.SetToolTip(txtDataCredit, "Recognition of those who contributed to the dataset.")
            tTip.SetToolTip(txtContOrg, "Name or organization to which  type of contact applies.")
            tTip.SetToolTip(txtAddType, "Information provided about the address, i.e. mailing, physical, etc.")
            tTip.SetToolTip(txtAddress, "Address line for the address.")
            tTip.SetToolTip(txtCity, "City of the address.")
            tTip.SetToolTip(txtStatProv, "State or province of the address.")
            tTip.SetToolTip(txtPostalCode, "Zip or other postal code of the address.")
            tTip.SetToolTip(txtTelephone, "Telephone number to reach organization or individual.")
            tTip.SetToolTip(txtContInstr, "Supplemental instructions to contact organization or individual.")
            tTip.SetToolTip(txtContEmail, "Email address to reach contact organization or individual.")
            tTip.SetToolTip(cmdCreate, "Create or save metadata record.")
            tTip.SetToolTip(cmdCreateSrcCit, "Create source citation record.")
            tTip.SetToolTip(cmdEdit, "Edit source citation record.")
            tTip.SetToolTip(cmdCancel, "Close metadata form.")

            Cursor.Current = Cursors.WaitCursor
            ' DoEvents lets the wait cursor and the form paint before the grid is filled from the
            ' whole citation table.
            System.Windows.Forms.Application.DoEvents()
            PopulateDataGridView()
            Cursor.Current = Cursors.Default
            'if a row is selected, populate the form with the values
            If UCase(Type) = "EDIT" Then
                ' Fills the boxes from EditRow and sets NewMetaProcID to the row's own ID, so
                ' copied citations link to the existing record.
                PopulateEditForm()
            Else
                ' Any Type other than EDIT gets a new GUID, which is also the ID that the close
                ' handler deletes citations by.
                NewMetaProcID = GetNewGuid()
            End If

            ' Defaults need both the configuration flag and a Type of CREATE, so any other
            ' non-EDIT Type gets a new ID but blank boxes.
            If (MetadataUseDefaultContInfo = True) And Type = "CREATE" Then
                'if option is set in configuration, use the default configuration contact information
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
                txtCompRpt.Text = GetHEMConfigByKey(HEMConfig.MetaCompleteRpt)
                txtHorAcc.Text = GetHEMConfigByKey(HEMConfig.MetaHorizPosAccRpt)
                txtVertAcc.Text = GetHEMConfigByKey(HEMConfig.MetaVertPosAccRpt)
                txtMetaStdName.Text = GetHEMConfigByKey(HEMConfig.MetaStandardName)
                txtMetaStdVer.Text = GetHEMConfigByKey(HEMConfig.MetaStandardVersion)
                txtDataCredit.Text = GetHEMConfigByKey(HEMConfig.MetaDatasetCredit)

                ' Both dates start as today in MM/dd/yyyy, the same form that ProcessDate and
                ' GetValue produce.
                txtProcDate.Text = Format(Now, "MM/dd/yyyy")
                txtMetaDate.Text = Format(Now, "MM/dd/yyyy")

            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Sub
    Private Sub ValidateTextBox(pBox As TextBox)
        Try

            ' Marks a blank or whitespace-only box with the error provider and moves focus back to
            ' it. errProv.Clear removes every error on the form, not only this box's, so leaving
            ' any filled box clears the marks on other boxes.
            If pBox.Text.Trim = "" Then
                errProv.SetError(pBox, "Metadata field can not be blank.")
                pBox.Focus()
            Else
                errProv.Clear()

            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ValidateTextBox(pBox As MaskedTextBox)
        Try

            ' An empty date mask shows only its slashes and spaces, so this exact text means
            ' nothing was typed; a partly typed date is not marked here.
            If pBox.Text = "  /  /" Then
                errProv.SetError(pBox, "Metadata field can not be blank.")
                pBox.Focus()

            Else
                errProv.Clear()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub TextBox_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles txtProcDesc.Validating, txtContOrg.Validating, txtAddType.Validating, txtStatProv.Validating, txtCity.Validating, txtAddress.Validating, txtTelephone.Validating, txtPostalCode.Validating, txtContEmail.Validating, txtContInstr.Validating, txtDataCredit.Validating, txtMetaStdVer.Validating, txtMetaStdName.Validating, txtVertAcc.Validating, txtHorAcc.Validating, txtCompRpt.Validating, txtLogConsistRpt.Validating, txtAttAccRpt.Validating
        Try
            Dim pBox As TextBox
            Dim sName As String
            Dim sReqFields As String

            pBox = CType(sender, TextBox)
            sName = pBox.Name
            ' ToUpper and Option Compare Text let the setting match in any case. Any value other
            ' than the two below leaves every box except the description optional.
            sReqFields = MetadataReqFields.ToUpper

            'process description is required for all
            If sName = "txtProcDesc" Then
                ValidateTextBox(pBox)
                Exit Sub
            End If

            'contact fields are required
            If sReqFields = "CONTACT FIELDS REQUIRED" Then
                ' Under CONTACT FIELDS REQUIRED only these nine contact boxes are checked; the
                ' report and standard boxes are not.
                Select Case sName
                    Case "txtContOrg", "txtAddType", "txtCity", "txtAddress", "txtContEmail", "txtContInstr", "txtPostalCode", "txtStatProv", "txtTelephone"
                        ValidateTextBox(pBox)
                End Select
            End If

            'all fields are required
            If sReqFields = "ALL FIELDS REQUIRED" Then
                ValidateTextBox(pBox)
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub MaskedBox_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles txtProcDate.Validating, txtMetaDate.Validating
        Try
            Dim pBox As MaskedTextBox
            Dim sName As String
            Dim sReqFields As String

            ' Only the two date boxes reach here, and the metadata date is checked only when every
            ' field is required.
            pBox = CType(sender, MaskedTextBox)
            sName = pBox.Name
            sReqFields = MetadataReqFields.ToUpper

            'process date is required for all
            If sName = "txtProcDate" Then
                ValidateTextBox(pBox)
                Exit Sub
            End If

            'all fields are required
            If sReqFields = "ALL FIELDS REQUIRED" Then
                ValidateTextBox(pBox)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub RemoveSrcCite(sID As String)

        Try
            Dim pQf As IQueryFilter
            pQf = New QueryFilter
            ' Doubling each single quote keeps the ID inside the SQL literal; for example, ab'c
            ' becomes 'ab''c'.
            pQf.WhereClause = "Meta_ProcessID = '" & Replace(sID, "'", "''") & "'"

            Editor.StartOperation()
            ' Deletes every matching row in one call, inside its own edit operation; an ID that
            ' matches no row deletes nothing.
            SourceCitationTable.DeleteSearchedRows(pQf)
            Editor.StopOperation("Delete Source Citation")

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub
    Private Sub PopulateEditForm()
        Try
            Dim ipos As Long
            Dim sCol As String
            Dim sVal As String = ""
            Dim sKey As String
            Dim sOIDField As String

            ' Without EditRow the boxes stay blank, and NewMetaProcID keeps its current value,
            ' because Load makes no GUID in EDIT mode.
            If EditRow Is Nothing Then
                Exit Sub
            End If

            'loop through and find the matching fields in the form and populate the values
            sKey = ""
            ' Fields are matched to boxes by name, not position; the OID field's name comes from
            ' the table so that case matches whatever it is called.
            sOIDField = EditRow.Table.OIDFieldName

            For ipos = 0 To EditRow.Fields.FieldCount - 1
                sKey = EditRow.Fields.Field(CInt(ipos)).Name
                sVal = GetValue(CInt(ipos), EditRow)
                ' GetValue already turns DBNull into empty text and dates into MM/dd/yyyy; a
                ' stored literal NULL text, in any case, is also shown blank.
                If UCase(sVal) = "NULL" Then
                    sVal = ""
                End If

                ' Names are matched without regard to case, and fields with no matching case are
                ' ignored.
                Select Case UCase(sKey)
                    ' A blank OID makes CLng throw, which ends the loop through the handler, so
                    ' boxes for later fields stay unfilled.
                    Case sOIDField : EditOID = CLng(sVal)
                    Case "META_PROCESSID" : NewMetaProcID = sVal
                    ' SelectionLength 0 keeps the long description from showing as selected.
                    Case "PROCESSDESCRIPTION" : txtProcDesc.Text = sVal : txtProcDesc.SelectionLength = 0
                    Case "PROCESSDATE" : txtProcDate.Text = sVal
                    Case "ATTRIBUTEACCURACYREPORT" : txtAttAccRpt.Text = sVal
                    Case "LOGICALCONSISTENCYREPORT" : txtLogConsistRpt.Text = sVal
                    Case "COMPLETENESSREPORT" : txtCompRpt.Text = sVal
                    Case "HORIZPOSITIONALACCURACYREPORT" : txtHorAcc.Text = sVal
                    Case "VERTPOSITIONALACCURACYREPORT" : txtVertAcc.Text = sVal
                    Case "METADATASTANDARDNAME" : txtMetaStdName.Text = sVal
                    Case "METADATASTANDARDVERSION" : txtMetaStdVer.Text = sVal
                    Case "METADATADATE" : txtMetaDate.Text = sVal
                    Case "DATASETCREDIT" : txtDataCredit.Text = sVal

                    Case "CONTACTORGANIZATION" : txtContOrg.Text = sVal
                    Case "ADDRESSTYPE" : txtAddType.Text = sVal
                    Case "ADDRESS" : txtAddress.Text = sVal
                    Case "CITY" : txtCity.Text = sVal
                    Case "STATEORPROVINCE" : txtStatProv.Text = sVal
                    Case "POSTALCODE" : txtPostalCode.Text = sVal
                    Case "CONTACTVOICETELEPHONE" : txtTelephone.Text = sVal
                    Case "CONTACTINSTRUCTIONS" : txtContInstr.Text = sVal
                    Case "CONTACTEMAILADDRESS" : txtContEmail.Text = sVal
                End Select
            Next ipos

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

    Private Function GetMetadataRow(lOID As Long) As IRow
        Dim pRow As IRow
        Dim pCursor As ICursor
        Dim pQf As IQueryFilter

        pQf = New QueryFilter
        Try

            ' Filters on exactly one OID; for example, OID 42 gives '<OID field> = 42'. The
            ' non-recycling cursor keeps the returned row valid after the cursor is released.
            pQf.WhereClause = Table_Metadata.OIDFieldName & " = " & lOID
            pCursor = Table_Metadata.Search(pQf, False)
            pRow = pCursor.NextRow()

            If pRow Is Nothing Then
                'If there is no row in which the object_id field equals the val, then return nothing.
                MsgBox("No metadata record found for OID: " & lOID, MsgBoxStyle.Information, "HEM: Metadata")
                ' Returns Nothing after telling the user; the function also falls through to
                ' Nothing after an error has been shown.
                Return Nothing
            End If

            Return pRow
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            pQf = Nothing
            pCursor = Nothing
            ' Dropping the references and forcing a collection releases the COM cursor promptly.
            GC.Collect()

        End Try

    End Function

    Private Function GetSrcCiteRowArray(iIdx As Long) As Object
        Try
            Dim pRow As IRow
            ' Fifteen slots, filled in citation field order; UpdateSourceCitation reads slot 1 as
            ' the source dataset ID and slot 13 as the Meta_ProcessID.
            Dim oValue(14) As Object
            Dim sInput As String
            Dim i As Integer

            'get the source citation record
            pRow = GetSrcCiteRow(iIdx)

            'fill it with values from the record
            For i = 0 To pRow.Fields.FieldCount - 1
                sInput = GetValue(i, pRow)
                oValue(i) = sInput
            Next

            ' Returns Nothing when the selection has no matching table row or an error occurs, and
            ' UpdateSourceCitation skips such entries.
            Return oValue

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try

    End Function
    Private Function GetSrcCiteRow(iIdx As Long) As IRow
        Dim pRow As IRow
        Dim pCursor As ICursor
        Dim pQf As IQueryFilter
        Dim lOID As Long

        pQf = New QueryFilter
        Try
            'get the selected object ID for the source citation row
            If dgvSrcCite.SelectedRows.Count = 0 Then
                Return Nothing
            End If

            ' iIdx indexes SelectedRows, not the grid's rows. Cell 0 is taken as the OID, because
            ' the grid is filled in field order starting with field 0.
            lOID = CLng(dgvSrcCite.SelectedRows(CInt(iIdx)).Cells(0).Value)

            pQf.WhereClause = SourceCitationTable.OIDFieldName & " = " & lOID
            pCursor = SourceCitationTable.Search(pQf, False)
            pRow = pCursor.NextRow()

            If pRow Is Nothing Then
                'If there is no row in which the object_id field equals the val, then return nothing.
                Return Nothing
            End If

            pQf = Nothing
            pCursor = Nothing

            Return pRow

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
            pCursor = Nothing
            pQf = Nothing
            GC.Collect()
        End Try

    End Function

    Private Sub UpdateSourceCitation(sMetaProcID As String)
        Try
            'if the source citation record has changed relate it to
            'that record as well.
            Dim pSrcCite As IRow
            Dim oValue(14) As Object
            Dim sInput As String
            Dim i As Integer, iSrcSelected As Integer

            Editor.StartOperation()
            ' Copies each selected citation, all inside one edit operation; a citation that cannot
            ' be read comes back as Nothing and is skipped.
            For iSrcSelected = 0 To dgvSrcCite.SelectedRows.Count - 1
                oValue = CType(GetSrcCiteRowArray(iSrcSelected), Object())
                If oValue Is Nothing Then
                    Continue For
                End If

                ' When editing, a citation that already carries this ID is left alone. One that
                ' carries another ID is copied, not moved, so the original stays linked to its own
                ' record.
                If UCase(Type) = "EDIT" Then
                    'If the Meta_ProcessID changes, Update source citations
                    'just create a new record set the meta_processid then store
                    'the record
                    If sMetaProcID <> oValue(13) Then
                        'create a new source citation record
                        pSrcCite = SourceCitationTable.CreateRow
                        'fill it with values from the existing record
                        For i = 1 To pSrcCite.Fields.FieldCount - 1
                            'replace the new record values with existing values except the MetaProcID
                            sInput = CType(oValue(i), String)
                            ' Field 0 is skipped. The link field gets the record's ID and the
                            ' dataset ID gets a new GUID, so the copy shares neither with its
                            ' source; every other field is copied by position from the array.
                            If UCase(pSrcCite.Fields.Field(i).Name) = "META_PROCESSID" Then
                                pSrcCite.Value(i) = sMetaProcID
                            ElseIf UCase(pSrcCite.Fields.Field(i).Name) = "SOURCE_DATASETID" Then
                                pSrcCite.Value(i) = GetNewGuid()
                            Else
                                CalcInputValueToRow(pSrcCite, i, sInput)
                            End If

                        Next i
                        pSrcCite.Store()
                    End If

                Else
                    'we are creating a new metadata record source citation.
                    'check to see if the source citation already exists, if
                    'it does then do not add the source citation again.

                    'get the source citation values and metadataprocessID
                    Dim sSrcDataID As String = ""
                    ' Slot 1 is used as the citation's source dataset ID for the duplicate check.
                    sSrcDataID = CStr(oValue(1))

                    ' A citation already linked to this ID with that dataset ID is not copied
                    ' again.
                    If SourceCiteExists(sMetaProcID, sSrcDataID) = False Then

                        'create a new source citation record
                        pSrcCite = SourceCitationTable.CreateRow
                        'fill it with values from the existing record
                        For i = 1 To pSrcCite.Fields.FieldCount - 1
                            'replace the new record values with existing values except the MetaProcID
                            sInput = CType(oValue(i), String)
                            If UCase(pSrcCite.Fields.Field(i).Name) = "META_PROCESSID" Then
                                pSrcCite.Value(i) = sMetaProcID
                            ElseIf UCase(pSrcCite.Fields.Field(i).Name) = "SOURCE_DATASETID" Then
                                pSrcCite.Value(i) = GetNewGuid()
                            Else
                                CalcInputValueToRow(pSrcCite, i, sInput)
                            End If

                        Next i
                        ' Same copy rule as in the edit branch: the new ID in the link field, a
                        ' new GUID in the dataset field, and the other fields by position.
                        pSrcCite.Store()
                    End If
                End If

            Next
            ' On error the message is shown and the operation is still stopped, not aborted, so
            ' copies stored before the failure remain.
            Editor.StopOperation("Update SourceCitation")


        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Editor.StopOperation("Update SourceCitation")
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Editor.StopOperation("Update SourceCitation")
        Finally
        End Try
    End Sub

    Private Function SourceCiteExists(sMetaProcID As String, sSrcDataID As String) As Boolean
        Dim pQF As IQueryFilter
        Try
            pQF = New QueryFilter
            pQF.WhereClause = "META_PROCESSID = '" & Replace(sMetaProcID, "'", "''") & "' AND SOURCE_DATASETID = '" & Replace(sSrcDataID, "'", "''") & "'"
            ' Counts the rows that match both IDs. Any error returns False, which the caller
            ' treats as not existing, so the copy goes ahead.
            If Me.SourceCitationTable.RowCount(pQF) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function ProcessDate(sDate As String) As String

        Try
            ' Text that IsDate accepts under the current culture becomes a zero-padded MM/dd/yyyy
            ' string; anything else, including an empty or partial mask, becomes an empty string.
            If IsDate(sDate) Then
                sDate = Format(CDate(sDate), "MM/dd/yyyy")
                Return sDate
            Else
                Return ""
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Function


    Private Function GetMetaArray(lOID As Long) As Object
        Try
            ' Builds the 24-slot array that the save writes field by field and shows in the
            ' caller's grid: slot 0 is the OID, slot 1 is NewMetaProcID, then come the trimmed
            ' boxes in table field order with both dates normalized. Slots 22 and 23 stay Nothing.
            Dim oValue(23) As Object
            'get the metadata values
            oValue(0) = lOID
            oValue(1) = NewMetaProcID
            oValue(2) = Trim(txtProcDesc.Text)
            oValue(3) = ProcessDate(Trim(txtProcDate.Text))
            oValue(4) = Trim(txtAttAccRpt.Text)
            oValue(5) = Trim(txtLogConsistRpt.Text)
            oValue(6) = Trim(txtCompRpt.Text)
            oValue(7) = Trim(txtHorAcc.Text)
            oValue(8) = Trim(txtVertAcc.Text)
            oValue(9) = Trim(txtMetaStdName.Text)
            oValue(10) = Trim(txtMetaStdVer.Text)
            oValue(11) = ProcessDate(Trim(txtMetaDate.Text))
            oValue(12) = Trim(txtDataCredit.Text)

            oValue(13) = Trim(txtContOrg.Text)
            oValue(14) = Trim(txtAddType.Text)
            oValue(15) = Trim(txtAddress.Text)
            oValue(16) = Trim(txtCity.Text)
            oValue(17) = Trim(txtStatProv.Text)
            oValue(18) = Trim(txtPostalCode.Text)
            oValue(19) = Trim(txtTelephone.Text)
            oValue(20) = Trim(txtContInstr.Text)
            oValue(21) = Trim(txtContEmail.Text)

            Return oValue

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try

    End Function
    Private Function GetTextInput(txtBox As TextBox) As String
        Dim sInput As String
        Try

            Dim pDialog_ti As New frmTextInput
            ' Opens the larger editor modally over this form, with the same length limit and text.
            ' Its frame caption shows the Tag and the limit; for example, Tag X and limit 255 give
            ' ' X   Max Char: 255'.
            pDialog_ti.txtInput.MaxLength = txtBox.MaxLength
            pDialog_ti.txtInput.Text = txtBox.Text
            pDialog_ti.fraText.Text = " " & txtBox.Tag & "   Max Char: " & txtBox.MaxLength
            pDialog_ti.ShowDialog(New Win32Window(Me.Handle))

            ' When UseText is false the original text is returned, so the caller's assignment
            ' leaves the box unchanged.
            If pDialog_ti.UseText Then
                sInput = pDialog_ti.InputText
            Else
                sInput = txtBox.Text
            End If
            pDialog_ti.Dispose()

            Return sInput


        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)

        End Try

    End Function

    ''' <summary>
    ''' Loads every citation row into dgvSrcCite, sorted by OID ascending, one grid row per table
    ''' row with the values as text in field order.
    ''' </summary>
    Public Sub PopulateDataGridView()
        Dim pRow As IRow
        Dim i As Long
        Dim lPosOID As Long
        Dim sOID As String
        Dim oValue As Object()
        Dim pCursor As ICursor
        Dim pTabSort As ITableSort

        Try
            i = 0
            lPosOID = 0
            sOID = ""

            'Sort the table on the OID field.
            pTabSort = New TableSort
            ' TableSort orders the whole table without a filter; Sort(Nothing) runs it with no
            ' cancel tracker.
            With pTabSort
                .Fields = SourceCitationTable.OIDFieldName
                .Ascending(SourceCitationTable.OIDFieldName) = True
                .Table = SourceCitationTable
            End With
            'Sort the table.
            pTabSort.Sort(Nothing)
            'Get the sorted table.
            pCursor = pTabSort.Rows
            pRow = pCursor.NextRow()

            Do Until pRow Is Nothing
                oValue = CType(GetGridRowArray(pRow), Object())
                dgvSrcCite.Rows.Add(oValue)

                ' The grid selects the first added row by default, so the selection is cleared
                ' once and nothing is selected until the user picks citations.
                If i = 0 Then
                    dgvSrcCite.ClearSelection()
                End If

                If UCase(Type) = "EDIT" Then
                End If

                oValue = Nothing
                i = i + 1
                'move to the next record in the cursor
                pRow = pCursor.NextRow()
            Loop
            If lPosOID > 0 Then
                'if the edit record is not selected within the loop then set it selected
                If Not (dgvSrcCite.Rows.Count < lPosOID) Then
                    dgvSrcCite.FirstDisplayedScrollingRowIndex = CInt(lPosOID)
                End If
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            pCursor = Nothing
            pRow = Nothing
            pTabSort = Nothing
            ' Releases the COM cursor and sort in the same way as the row lookups.
            GC.Collect()
        End Try

    End Sub
    ''' <summary>
    ''' Turns one field value into text: DBNull becomes empty, date fields become MM/dd/yyyy, and
    ''' anything else uses ToString. After a reported error it returns Nothing.
    ''' </summary>
    Private Function GetValue(x As Integer, pRow As IRow) As String
        Try
            Dim sValue As String
            If Not IsDBNull(pRow.Value(x)) Then
                'check for field type DATE
                If pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDate Then
                    Dim pDate As Date
                    pDate = CDate(pRow.Value(x))
                    sValue = Format(pDate, "MM/dd/yyyy")
                Else
                    sValue = pRow.Value(x).ToString
                End If
            Else
                sValue = ""
            End If

            Return sValue

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try


    End Function
    Private Function GetGridRowArray(pRow As IRow) As Object
        Try
            ' Twenty-three slots, one per field; the grid columns take them in this order, so cell
            ' 0 holds field 0.
            Dim oValue(22) As Object
            Dim sInput As String
            Dim i As Integer

            'fill it with values from the record
            For i = 0 To pRow.Fields.FieldCount - 1
                sInput = GetValue(i, pRow)
                oValue(i) = sInput
            Next

            Return oValue

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure, showing a message and
    ''' returning False; True means the save may proceed.
    ''' </summary>
    Private Function VerifyInputs() As Boolean

        Try
            'Verify that the required values are not Null

            If Trim(txtProcDesc.Text) = "" Then
                MsgBox("Process Description must be set.", MsgBoxStyle.Information, "HEM Metadata")
                Return False
            End If

            ' The process date must parse as a date, so an empty mask fails here.
            If Not IsDate(txtProcDate.Text) Then
                MsgBox("Process Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                Return False
            End If

            ' Removing the slashes and trimming tests whether anything was typed: the empty mask '
            ' /  /' becomes empty and passes, while anything typed must be a valid date.
            If Trim(Replace(txtMetaDate.Text, "/", "")) <> "" Then
                If Not IsDate(txtMetaDate.Text) Then
                    MsgBox("Metadata Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            End If

            If MetadataReqFields.ToUpper = "CONTACT FIELDS REQUIRED" Or MetadataReqFields.ToUpper = "ALL FIELDS REQUIRED" Then
                ' Only TextBox controls placed directly in the contact frame are checked, in the
                ' frame's control order, and the message names the box by its Tag. MaskedTextBox
                ' controls are not TextBox instances, so they are skipped.
                For Each pControl As Control In fraContInfo.Controls
                    If TypeOf (pControl) Is System.Windows.Forms.TextBox Then
                        If pControl.Text.Trim = "" Then
                            MsgBox(pControl.Tag & " cannot be blank.", MsgBoxStyle.Information, "HEM Metadata")
                            pControl.Focus()
                            Return False
                        End If

                    End If
                Next
            End If

            ' Under ALL FIELDS REQUIRED the other frame's boxes must be filled too, and the
            ' metadata date, optional above, must now be present and valid.
            If MetadataReqFields.ToUpper = "ALL FIELDS REQUIRED" Then
                For Each pControl As Control In fraOther.Controls
                    If TypeOf (pControl) Is System.Windows.Forms.TextBox Then
                        If pControl.Text.Trim = "" Then
                            MsgBox(pControl.Tag & " cannot be blank.", MsgBoxStyle.Information, "HEM Metadata")
                            pControl.Focus()
                            Return False
                        End If
                    End If
                Next

                If Trim(Replace(txtMetaDate.Text, "/", "")) <> "" Then
                    If Not IsDate(txtMetaDate.Text) Then
                        MsgBox("Metadata Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                        Return False
                    End If
                Else
                    MsgBox("Metadata Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If

            End If

            Return True

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function


End Class
