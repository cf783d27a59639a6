' Lets the user create or edit one source-citation record in a geodatabase table, and mirrors the
' result in the calling form's grid. The caller sets the table, editor, calling form, mode and,
' for an edit, the row through the properties before the form loads; Load then copies that row's
' values into the text boxes. On OK the inputs are checked and packed by GetCiteArray into an
' array whose positions follow the table's field order. That array is shown in the grid, converted
' field by field into the row inside one edit operation, and stored. Option Compare Text makes
' string "=" and Select Case comparisons in this file case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports System.ComponentModel

Public Class frmMetaSrcCite

    ''' <summary>
    ''' The form that opened this one; it is shown again when this form closes, and its dgvSrcCite
    ''' grid receives the new or changed values.
    ''' </summary>
    Private _pDialog_MetaCreateSess As frmMetaCreateSess
    ''' <summary>
    ''' The source-citation table; cmdOK_Click creates new rows in it.
    ''' </summary>
    Private _pTable_SourceCitation As ITable
    ''' <summary>
    ''' The edit session that wraps each save in a StartOperation/StopOperation pair.
    ''' </summary>
    Private _pEditor As IEditor
    ''' <summary>
    ''' The row being edited, or Nothing when a new citation is being created; GetCiteArray uses
    ''' this to decide whether to make a new GUID.
    ''' </summary>
    Private _pRow_Edit As IRow
    ''' <summary>
    ''' The mode; "EDIT" (any case) updates EditRow and the selected grid row, and any other value
    ''' creates a new row.
    ''' </summary>
    Private _sType As String = ""
    Private _sMetaProcessId As String = ""
    ''' <summary>
    ''' Holds the process ID written to array slot 13. In edit mode PopulateEditForm overwrites it
    ''' with the row's META_PROCESSID value.
    ''' </summary>
    Property MetaProcID() As String
        Get
            Return _sMetaProcessId
        End Get
        Set(ByVal value As String)
            _sMetaProcessId = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads, because PopulateEditForm reads it during Load.
    ''' </summary>
    Property EditRow() As IRow
        Get
            Return _pRow_Edit
        End Get
        Set(ByVal value As IRow)
            _pRow_Edit = value
        End Set
    End Property
    Property Type() As String
        Get
            Return _sType
        End Get
        Set(ByVal value As String)
            _sType = value
        End Set
    End Property

    Property Editor() As IEditor
        Get
            Editor = _pEditor
        End Get
        Set(ByVal value As IEditor)
            _pEditor = value
        End Set
    End Property
    Property CallingForm() As frmMetaCreateSess
        Get
            CallingForm = _pDialog_MetaCreateSess
        End Get
        Set(ByVal value As frmMetaCreateSess)
            _pDialog_MetaCreateSess = value
        End Set
    End Property
    Property SrcCiteTab() As ITable
        Get
            SrcCiteTab = _pTable_SourceCitation
        End Get
        Set(ByVal value As ITable)
            _pTable_SourceCitation = value
        End Set
    End Property
    ''' <summary>
    ''' No edit operation is open at this point, so closing needs nothing undone; the form is hidden
    ''' rather than disposed, so its field values stay in place.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ''Show the parent form.
        _pDialog_MetaCreateSess.Show()
        Me.Hide()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If Not VerifyInputs() Then Exit Sub

            ' The two Catch blocks call AbortOperation, so a step that fails leaves no row behind.
            ' The early Exit Sub happens before the operation starts, so it needs no
            ' AbortOperation.
            Editor.StartOperation()
            Dim vValues() As Object
            Dim pRow As IRow
            ' Edit mode overwrites the grid row that is currently selected, so the caller must
            ' leave exactly the row being edited selected in dgvSrcCite.
            If UCase(Type) = "EDIT" Then
                pRow = EditRow
                vValues = GetCiteArray(pRow.OID)
                CallingForm.dgvSrcCite.SelectedRows(0).SetValues(vValues)
            Else
                ' CreateRow gives the new row its OID before any values are set, so the OID can go
                ' into array slot 0 and the grid.
                pRow = SrcCiteTab.CreateRow
                vValues = GetCiteArray(pRow.OID)
                CallingForm.dgvSrcCite.Rows.Add(vValues)
            End If

            Dim x As Integer
            Dim sInputValue As String

            ' Field index x takes array slot x, so the table's fields must be in the array's
            ' order: OID, Source_DatasetID, Title and so on, with the process ID at 13. Field 0 is
            ' skipped because the OID cannot be written. If GetCiteArray caught an error it
            ' returned Nothing, and the indexing here throws into the Catch blocks below.
            For x = 1 To pRow.Fields.FieldCount - 1  ''One is the OID value
                sInputValue = vValues(x)
                CalcInputValueToRow(pRow, x, sInputValue)
            Next

            pRow.Store()
            ' The same operation label is used for both new and edited citations.
            Editor.StopOperation("Create SourceCitation")

            Dim sMsg As String
            If UCase(Type) = "EDIT" Then
                sMsg = "Source Citation has been updated." & vbNewLine & vbNewLine & "OID: " & vValues(0) & vbNewLine & "Source_DatasetID:  " & vValues(1)
            Else
                sMsg = "New Source Citation added to table." & vbNewLine & vbNewLine & "OID: " & vValues(0) & vbNewLine & "Source_DatasetID:  " & vValues(1)
            End If

            vValues = Nothing
            Me.Hide()

            ' Only after an insert is the new last grid row scrolled into view and selected; an
            ' edit keeps the existing selection.
            If _pDialog_MetaCreateSess.dgvSrcCite.Rows.Count > 0 And Not UCase(Type) = "EDIT" Then
                _pDialog_MetaCreateSess.dgvSrcCite.ClearSelection()
                _pDialog_MetaCreateSess.dgvSrcCite.FirstDisplayedScrollingRowIndex = _pDialog_MetaCreateSess.dgvSrcCite.Rows.Count - 1
                _pDialog_MetaCreateSess.dgvSrcCite.Rows(_pDialog_MetaCreateSess.dgvSrcCite.Rows.Count - 1).Selected = True
            End If

            MsgBox(sMsg, MsgBoxStyle.Information, "HEM Metadata")
            ''Show the parent form.
            _pDialog_MetaCreateSess.Show()

        Catch pCom As System.Runtime.InteropServices.COMException
            showErrorMessage(True, pCom, "COM Error.", Nothing)
            Editor.AbortOperation()
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Editor.AbortOperation()
        Finally
        End Try
    End Sub

    Private Sub txtOriginator_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOriginator.KeyDown, txtSrcCiteAbbrev.KeyDown, txtSrcCont.KeyDown, txtSrcCurrRef.KeyDown, txtTitle.KeyDown, txtTypeMedia.KeyDown
        ' Ctrl+E opens a larger text entry dialog for the box. SuppressKeyPress stops the "e" from
        ' also being typed into the box.
        If e.KeyCode = Keys.E And e.Control = True Then
            e.SuppressKeyPress = True

            Dim pTextBox As TextBox
            Dim sText As String = ""

            pTextBox = CType(sender, TextBox)

            sText = GetTextInput(pTextBox)

            ' A blank result from the dialog, whether from cancelling or from entering only
            ' spaces, leaves the box unchanged, so the dialog cannot be used to clear a field.
            If Not sText.Trim = "" Then
                pTextBox.Text = sText
            End If

        ElseIf e.KeyCode = Keys.Tab Then
            e.Handled = True

            If e.Modifiers = Keys.Shift Then
                ProcessTabKey(False)
            Else
                ProcessTabKey(True)
            End If
        End If
    End Sub

    Private Sub txtPubDate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPubDate.KeyDown, txtCalDate.KeyDown, txtBegDate.KeyDown, txtEndDate.KeyDown, txtSrcScaDenom.KeyDown
        If e.KeyCode = Keys.Tab Then
            e.Handled = True

            If e.Modifiers = Keys.Shift Then
                ProcessTabKey(False)
            Else
                ProcessTabKey(True)
            End If
        End If
    End Sub

    Private Sub txtBegDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBegDate.KeyPress, txtSrcScaDenom.KeyPress, txtOriginator.KeyPress, txtSrcCiteAbbrev.KeyPress, txtTitle.KeyPress, txtPubDate.KeyPress, txtCalDate.KeyPress, txtSrcCurrRef.KeyPress, txtTypeMedia.KeyPress, txtSrcCont.KeyPress, txtEndDate.KeyPress
        ' Drops the tab character that still arrives at KeyPress, so it never lands in the text.
        If e.KeyChar = Convert.ToChar(Keys.Tab) Then e.Handled = True
    End Sub

    Private Sub frmMetaSrcCite_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            tTip.SetToolTip(txtTitle, "Name by which the dataset is known.")
            tTip.SetToolTip(txtSrcCiteAbbrev, "Short form alias for source citation. ")
            tTip.SetToolTip(txtOriginator, "Name of an organization or individual that developed the dataset.")
            tTip.SetToolTip(txtPubDate, "Date the dataset is published or made available for release.")
            tTip.SetToolTip(txtBegDate, "First year of the event (if range of dates applies).")
            tTip.SetToolTip(txtEndDate, "Last year of the event (if range of dates applies).")
            tTip.SetToolTip(txtSrcCont, "Brief statement identifying information contributed by source to dataset.")
            tTip.SetToolTip(txtSrcScaDenom, "Denomination of representative fraction on a map.")
            tTip.SetToolTip(txtTypeMedia, "The medium of the source dataset, i.e. paper, CD-ROM, online, etc.")
            tTip.SetToolTip(txtCalDate, "The year (if single date applies).")
            tTip.SetToolTip(txtSrcCurrRef, "The basis on which the source time period of content information of the source dataset is determined.")
            tTip.SetToolTip(cmdOK, "Create or save source citation record.")
            tTip.SetToolTip(cmdCancel, "Close source citation form.")

            ' Runs after the tooltips are set. For a new citation EditRow is Nothing, so the boxes
            ' stay empty.
            PopulateEditForm()

        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    Private Sub TextBox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTitle.Validating, txtSrcCiteAbbrev.Validating, txtOriginator.Validating, txtSrcCurrRef.Validating, txtTypeMedia.Validating, txtSrcCont.Validating

        Try
            Dim txt As TextBox = CType(sender, TextBox)
            Dim sMetadataReqField As String

            sMetadataReqField = MetadataReqFields.ToUpper

            ' Blank checks only apply when the MetadataReqFields setting is "ALL FIELDS REQUIRED";
            ' otherwise leaving a box is never blocked here.
            If sMetadataReqField = "ALL FIELDS REQUIRED" Then
                ValidateTextBox(txt)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub MaskedBox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPubDate.Validating, txtBegDate.Validating, txtEndDate.Validating, txtSrcScaDenom.Validating, txtCalDate.Validating
        Try
            Dim txt As MaskedTextBox = CType(sender, MaskedTextBox)
            Dim sMetadataReqField As String

            sMetadataReqField = MetadataReqFields.ToUpper

            If sMetadataReqField = "ALL FIELDS REQUIRED" Then
                ValidateTextBox(txt)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Marks a blank box with the error provider and returns focus to it. A non-blank box clears
    ''' every error on the provider, not just this box's error.
    ''' </summary>
    Private Sub ValidateTextBox(ByVal pBox As System.Windows.Forms.TextBox)
        Try
            If pBox.Text.Trim = "" Then
                errProv.SetError(pBox, "Metadata field can not be blank.")
                pBox.Focus()
            Else
                errProv.Clear()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ValidateTextBox(ByVal pBox As System.Windows.Forms.MaskedTextBox)
        Try
            ' A masked date box with nothing typed holds only its separators and spaces, so this
            ' exact text counts as blank, along with text that trims to empty.
            If pBox.Text = "  /  /" Then
                errProv.SetError(pBox, "Metadata field can not be blank.")
                pBox.Focus()
            ElseIf pBox.Text.Trim = "" Then
                errProv.SetError(pBox, "Metadata field can not be blank.")
                pBox.Focus()
            Else
                errProv.Clear()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function VerifyInputs() As Boolean
        Try
            ' Stripping the slashes and trimming turns an untouched mask such as "  /  /" into "",
            ' so an empty date is allowed. Any other text must parse: for example "13/45/2020"
            ' fails IsDate and the save stops.
            If Trim(Replace(txtPubDate.Text, "/", "")) <> "" Then
                If Not IsDate(txtPubDate.Text) Then
                    MsgBox("Publication Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            End If

            If Trim(Replace(txtBegDate.Text, "/", "")) <> "" Then
                If Not IsDate(txtBegDate.Text) Then
                    MsgBox("Beginning Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            End If


            If Trim(Replace(txtEndDate.Text, "/", "")) <> "" Then
                If Not IsDate(txtEndDate.Text) Then
                    MsgBox("Ending Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            End If


            If Trim(Replace(txtCalDate.Text, "/", "")) <> "" Then
                If Not IsDate(txtCalDate.Text) Then
                    MsgBox("Calendar Date must be set to a valid date.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            End If

            Dim sMetaReqField As String

            sMetaReqField = MetadataReqFields.ToUpper

            If sMetaReqField = "ALL FIELDS REQUIRED" Then
                ' txtSrcScaDenom is a MaskedTextBox, which does not derive from TextBox, so the
                ' loop below would skip it; it is checked on its own here.
                If txtSrcScaDenom.Text.Trim = "" Then
                    MsgBox("Source Scale Denomination cannot be blank.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If

                ''Check for blank textbox values
                Dim ctrl As Control
                ' Each plain TextBox in the frame must be non-blank. Its Tag supplies the field
                ' name used in the message, and the first blank box found gets focus.
                For Each ctrl In fraSrcCite.Controls
                    If TypeOf ctrl Is TextBox Then
                        If ctrl.Text.Trim = "" Then
                            MsgBox(ctrl.Tag & " cannot be blank.", MsgBoxStyle.Information, "HEM Metadata")
                            ctrl.Focus()
                            Return False
                        End If
                    End If
                Next
            End If

            Return True

        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
            Return False
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try
    End Function

    Private Sub PopulateEditForm()
        Try
            ' For a new citation there is no row to read, and the form opens empty.
            If EditRow Is Nothing Then Exit Sub
            Dim sInputValue As String
            Dim i As Long
            Dim sFieldName As String = ""
            Dim sOIDFieldName As String = EditRow.Table.OIDFieldName

            For i = 0 To EditRow.Fields.FieldCount - 1
                sFieldName = EditRow.Fields.Field(i).Name
                sInputValue = GetValue(i, EditRow)

                ' Fields with no matching case are ignored, such as the OID and Source_DatasetID.
                ' Either scale field name fills the same box, so tables that use either spelling
                ' load.
                Select Case UCase(sFieldName)

                    Case "META_PROCESSID"
                        MetaProcID = sInputValue
                    Case "TITLE"
                        txtTitle.Text = sInputValue
                    Case "SOURCECITATIONABBREVIATION"
                        txtSrcCiteAbbrev.Text = sInputValue
                    Case "ORIGINATOR"
                        txtOriginator.Text = sInputValue
                    Case "PUBLICATIONDATE"
                        txtPubDate.Text = sInputValue
                    Case "BEGINNINGDATE"
                        txtBegDate.Text = sInputValue
                    Case "ENDINGDATE"
                        txtEndDate.Text = sInputValue
                    Case "SOURCECONTRIBUTION"
                        txtSrcCont.Text = sInputValue
                    Case "SOURCESCALEDENOMINATION"
                        txtSrcScaDenom.Text = sInputValue
                    Case "SOURCESCALEDENOMINATOR"
                        txtSrcScaDenom.Text = sInputValue
                    Case "TYPEOFSOURCEMEDIA"
                        txtTypeMedia.Text = sInputValue
                    Case "CALENDARDATE"
                        txtCalDate.Text = sInputValue
                    Case "SOURCECURRENTNESSREFERENCE"
                        txtSrcCurrRef.Text = sInputValue
                End Select
            Next i
        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Turns one field of a row into the text shown in the form. Null becomes "", and a date
    ''' becomes MM/dd/yyyy so it fits the date boxes and passes IsDate again on save. If an error is
    ''' caught, the function ends without a Return and the caller gets Nothing.
    ''' </summary>
    Private Function GetValue(ByVal x As Integer, ByVal pRow As IRow) As String
        Dim sInputValue As String = ""
        Dim dDate As DateTime

        Try

            If Not IsDBNull(pRow.Value(x)) Then
                If pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDate Then
                    dDate = CType(pRow.Value(x), DateTime)
                    sInputValue = Format(dDate, "MM/dd/yyyy")
                Else
                    sInputValue = pRow.Value(x).ToString
                End If
            Else
                sInputValue = ""
            End If

            Return sInputValue
        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the row whose OID equals lOID, or Nothing after a message when no row matches.
    ''' Passing False to Search gives a non-recycling cursor, so the returned row stays valid after
    ''' the cursor is released.
    ''' </summary>
    Private Function GetSrcCiteRow(ByVal lOID As Long) As IRow

        ''Get Source Citation row based on OID value
        Dim pRow As IRow
        Dim pCursor As ICursor
        Dim pQf As IQueryFilter = New QueryFilter

        Try
            pQf.WhereClause = SrcCiteTab.OIDFieldName & " = " & lOID

            pCursor = SrcCiteTab.Search(pQf, False)
            pRow = pCursor.NextRow

            If pRow Is Nothing Then
                MsgBox("No source citation record found for OID: " & CStr(lOID), MsgBoxStyle.Information, "HEM: Metadata")
                Return Nothing
            Else
                Return pRow
            End If

        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            ' The Return value is already taken before Finally runs, so clearing pRow here does
            ' not change what the caller receives; this block only drops the references so the COM
            ' cursor can be released.
            pCursor = Nothing
            pRow = Nothing
            pQf = Nothing
            System.GC.Collect()
        End Try
    End Function
    ''' <summary>
    ''' Converts one form string into field x of the row according to the field type; field types
    ''' not handled here are left as they were. Blank or unparsable input becomes DBNull instead of
    ''' raising an error, so a bad value is silently stored as null.
    ''' </summary>
    Private Sub CalcInputValueToRow(ByVal pRow As IRow, ByVal x As Integer, ByVal sInput As String)

        Try
            If pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDouble Then
                If Trim(sInput) = "" Then
                    pRow.Value(x) = System.DBNull.Value
                Else
                    If IsNumeric(Trim(sInput)) Then
                        pRow.Value(x) = CDbl(Trim(sInput))
                    Else
                        pRow.Value(x) = System.DBNull.Value
                    End If
                End If
            ElseIf pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeInteger Then
                If Trim(sInput) = "" Then
                    pRow.Value(x) = System.DBNull.Value
                Else
                    If IsNumeric(Trim(sInput)) Then
                        ' CInt rounds rather than truncates: for example "12.7" is stored as 13.
                        pRow.Value(x) = CInt(Trim(sInput))
                    Else
                        pRow.Value(x) = System.DBNull.Value
                    End If
                End If
            ElseIf pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDate Then
                ' GetCiteArray has already turned an invalid date into "", so IsDate fails and the
                ' field is set to null.
                If IsDate(sInput) Then
                    pRow.Value(x) = CDate(sInput)
                Else
                    pRow.Value(x) = System.DBNull.Value
                End If
            ElseIf pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeString Then
                If Trim(sInput) = "" Then
                    pRow.Value(x) = System.DBNull.Value
                Else
                    pRow.Value(x) = Trim(sInput)
                End If
            End If

        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Shows a modal text dialog for a box, using the box's MaxLength and Tag as its limit and
    ''' label. It returns the edited text only when the dialog's UseText flag is set, and otherwise
    ''' "".
    ''' </summary>
    Private Function GetTextInput(ByVal txtBox As TextBox) As String
        Try

            Dim frm As New frmTextInput
            Dim sText As String = ""

            ''Make sure the text input form has got the right text box settings.
            frm.txtInput.MaxLength = txtBox.MaxLength
            frm.txtInput.Text = txtBox.Text
            frm.fraText.Text = " " & txtBox.Tag & "   Max Char: " & txtBox.MaxLength

            frm.ShowDialog(New Win32Window(Me.Handle))

            If frm.UseText Then
                sText = frm.InputText
            Else
                sText = ""
            End If
            frm.Dispose()

            Return sText

        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Builds the row of values shared by the grid and the table; slot 0 is the OID, and slots 1 to
    ''' 13 follow the table's field order. Slots 14 and 15 exist but are never filled. Invalid date
    ''' text becomes "" so the grid never shows it and the row stores null.
    ''' </summary>
    Private Function GetCiteArray(ByVal lOID As Long) As Object
        Try

            Dim vCite(15) As Object
            vCite(0) = lOID
            ' A new citation gets a new GUID; an edit keeps the row's own Source_DatasetID.
            If EditRow Is Nothing Then
                vCite(1) = GetNewGuid()
            Else
                ' Reads field index 1 of the edited row, so Source_DatasetID must be the second
                ' field.
                vCite(1) = GetValue(1, EditRow)
            End If
            vCite(2) = txtTitle.Text
            vCite(3) = txtSrcCiteAbbrev.Text
            vCite(4) = txtOriginator.Text
            If IsDate(txtPubDate.Text) Then
                vCite(5) = txtPubDate.Text
            Else
                vCite(5) = ""
            End If
            If IsDate(txtBegDate.Text) Then
                vCite(6) = txtBegDate.Text
            Else
                vCite(6) = ""
            End If
            If IsDate(txtEndDate.Text) Then
                vCite(7) = txtEndDate.Text
            Else
                vCite(7) = ""
            End If
            vCite(8) = txtSrcCont.Text
            vCite(9) = txtSrcScaDenom.Text
            vCite(10) = txtTypeMedia.Text
            If IsDate(txtCalDate.Text) Then
                vCite(11) = txtCalDate.Text
            Else
                vCite(11) = ""
            End If
            vCite(12) = txtSrcCurrRef.Text
            vCite(13) = MetaProcID

            Return vCite

        Catch pCom As System.Runtime.InteropServices.COMException

            showErrorMessage(True, pCom, "COM Error.", Nothing)
        Catch ex As Exception

            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try
    End Function

#Region "Not used code"
    Private Sub txtTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTitle.TextChanged

    End Sub
#End Region

End Class
