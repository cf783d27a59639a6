' Lets the user pick, preview, create, edit and copy metadata records for a metadata session in an
' ArcMap edit workspace, with string equality tests (such as the process ID match) ignoring case
' under Option Compare Text. On load the form finds the tracking table and uses its owner to open
' the three metadata tables into shared variables. It then finds the editor extension and fills
' the grid with metadata rows sorted by object ID, reselecting any process IDs already in the
' shared session list. In every grid row, cell 0 holds the object ID and cell 1 the process ID,
' and the buttons read those cells to get rows back from the table. OK replaces the session list
' with the selected process IDs, while Cancel, or closing with an empty list, turns the session
' off by running a command-bar command. Application and EditWorkspace must be set before the form
' is shown, since Load uses both.
Option Compare Text

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor

Public Class frmMetaSelSess

#Region "Class Member Variables"

    '------------------------------
    'Local constants
    '------------------------------
    Private Const c_sFeat2Meta As String = "HEMFeatureToMetadata"
    ''' <summary>
    ''' The table names here are looked up in the edit workspace under the tracking table's owner,
    ''' and Load closes the form if any of them is missing.
    ''' </summary>
    Private Const c_sMetadata As String = "HEMMetadata"
    Private Const c_sSrcCite As String = "HEMSourceCitation"

    '------------------------------
    ' ArcObject Variables
    '------------------------------
    Private m_pApp As IApplication
    ''' <summary>
    ''' Tracking table found for the edit workspace in Load. Only its qualified name is used, to get
    ''' the owner that qualifies the three metadata table lookups.
    ''' </summary>
    Private m_pHEMTrackTab As ITable

    ''' <summary>
    ''' Workspace whose tables Load searches. The caller must set it through EditWorkspace before
    ''' the form loads.
    ''' </summary>
    Private m_pEditWS As IWorkspace
    ''' <summary>
    ''' Editor that brackets copy writes in edit operations. Load overwrites it with the editor
    ''' extension found in the application, so any value the caller sets before load is replaced.
    ''' </summary>
    Private m_pEditor As IEditor

#End Region

#Region "Class Properties"

    'Some class properties exposed on the form - make sure to set these
    '--------------------------------------------------------------------
    ' Public Class Properties - some Editor values used on the form
    '--------------------------------------------------------------------
    Public Property Editor() As IEditor
        Get
            Editor = m_pEditor
        End Get
        Set(ByVal pEdit As IEditor)
            m_pEditor = pEdit
        End Set
    End Property

    ''' <summary>
    ''' Supplies the parent window handle for every dialog shown from here, the editor extension
    ''' lookup in Load, and the document's command bars when the session ends. All of these throw if
    ''' it is not set.
    ''' </summary>
    Public Property Application() As IApplication
        Get
            Application = m_pApp
        End Get
        Set(ByVal papp As IApplication)
            m_pApp = papp
        End Set
    End Property

    Public Property EditWorkspace() As IWorkspace
        Get
            EditWorkspace = m_pEditWS
        End Get
        Set(ByVal Value As IWorkspace)
            m_pEditWS = Value
        End Set
    End Property

#End Region

#Region "Control Event Procedures"
    'Following are the control event and support functions for this form.

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click

        ' Builds one plain-text report for all selected rows, then passes headings and field
        ' labels to SetRTBTextProp in the report window before showing it modally.
        Try

            Dim pFrm As frmTextReport

            Dim sID As String = ""
            Dim sText As String = ""
            Dim sFN As String
            Dim iFld As Integer

            Dim s As Integer

            ' The title and long-date strings here are passed again to SetRTBTextProp below, so
            ' changing one without the other makes them differ.
            sText = "Metadata Report" & vbCr & FormatDateTime(Now, DateFormat.LongDate) & vbCrLf & vbCrLf

            For s = 0 To dgMetaSess.SelectedRows.Count - 1
                ' Cell 1 of each selected grid row holds the process ID, and QueryMetadataTab
                ' receives it with the accumulated text. Rows are visited in SelectedRows order,
                ' which need not be grid order.
                sID = (dgMetaSess.SelectedRows(s).Cells(1).Value).ToString
                QueryMetadataTab(sID, sText)
                sText = sText & "------------------- END METADATA RECORD ------------------------" & vbCr & vbCr & vbCr
            Next s

            pFrm = New frmTextReport
            pFrm.Application = m_pApp
            pFrm.Width = 830
            pFrm.txtTextReport.Text = sText
            pFrm.Text = "HEM: Metadata Report"
            pFrm.SetRTBTextProp(pFrm.txtTextReport, "Metadata Report", Color.Black, True, False, False)
            pFrm.SetRTBTextProp(pFrm.txtTextReport, FormatDateTime(Now, DateFormat.LongDate) & "  ", Color.Black, True, False, False)
            ' Field labels start at field 1, so field 0 of the metadata table gets no label. Each
            ' label is passed as the field name followed by a colon and a space.
            For iFld = 1 To Table_Metadata.Fields.FieldCount - 1
                sFN = Table_Metadata.Fields.Field(iFld).Name
                pFrm.SetRTBTextProp(pFrm.txtTextReport, sFN & ": ", Color.Black, True, False, False)
            Next
            pFrm.SetRTBTextProp(pFrm.txtTextReport, "Source Citation for Meta_ProcessID:", Color.Black, True, False, False)

            ' The same labelling is done for the source citation table's fields, again starting at
            ' field 1.
            For iFld = 1 To Table_SourceCitation.Fields.FieldCount - 1
                sFN = Table_SourceCitation.Fields.Field(iFld).Name
                pFrm.SetRTBTextProp(pFrm.txtTextReport, sFN & ": ", Color.Black, True, False, False)
            Next

            ' Puts the caret at the very start so the report opens scrolled to its top.
            pFrm.txtTextReport.Select(0, 0)
            ' The selection form hides while the modal report runs and is shown again afterwards,
            ' owned by the ArcMap window. DoEvents lets the hide take effect before the modal loop
            ' starts.
            Me.Hide()
            System.Windows.Forms.Application.DoEvents()
            pFrm.ShowDialog()
            pFrm.Dispose()
            Me.Show(New Win32Window(m_pApp.hWnd))

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click

        ' Opens the create form non-modally in CREATE mode and hands it this form as CallingForm,
        ' along with the editor and both tables. This form is hidden and is not shown again here.
        Try

            Dim pCreateDialog As New frmMetaCreateSess

            Me.Hide()
            pCreateDialog.Type = "CREATE"
            pCreateDialog.CallingForm = Me
            pCreateDialog.Editor = Editor
            pCreateDialog.SourceCitationTable = Table_SourceCitation
            pCreateDialog.MetadataTable = Table_Metadata
            pCreateDialog.Show(New Win32Window(m_pApp.hWnd))

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try

    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        ' True only while an edit operation opened by this method is still open, so the handlers
        ' below abort only that operation and never one left by other code.
        Dim bCopyOp As Boolean = False
        Try
            Dim pSrcRow As IRow
            Dim sMetaProcID As String = ""
            Dim sNewMetaProcID As String = ""
            Dim pNewMetaRow As IRow
            Dim x As Integer = 1

            ' An empty grid and an empty selection get separate messages, and both leave before
            ' any edit operation starts.
            If dgMetaSess.Rows.Count = 0 Then
                MsgBox("No metadata records available to copy.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            If dgMetaSess.SelectedRows.Count = 0 Then
                MsgBox("No metadata record(s) selected to copy. Must select at least one record.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            ' Each selected grid row is fetched back from the metadata table by its object ID,
            ' then copied field by field into a new row of the same table.
            For lMeta As Long = 0 To dgMetaSess.SelectedRows.Count - 1

                pSrcRow = GetSelectedMetaSessRow(lMeta)
                ' The source process ID is read by field name before copying, so that its source
                ' citation rows can be found and copied after the new row is stored.
                If pSrcRow IsNot Nothing AndAlso pSrcRow.Fields.FindField("META_PROCESSID") > -1 Then sMetaProcID = CType(pSrcRow.Value(pSrcRow.Fields.FindField("META_PROCESSID")), String)

                If pSrcRow Is Nothing = False Then
                    ' Each metadata copy is its own edit operation. It is stopped before the
                    ' citations are copied, so that CopySourceCitation can open its own
                    ' operations.
                    m_pEditor.StartOperation()
                    bCopyOp = True
                    pNewMetaRow = Table_Metadata.CreateRow
                    Dim aRow() As Object
                    Dim rowAdded As Integer
                    ' The loop starts at field 1, which leaves field 0 to the new row. Source and
                    ' target come from the same table, so index x names the same field in both.
                    For x = 1 To pNewMetaRow.Fields.FieldCount - 1

                        ' The process ID gets a fresh value from GetNewGuid instead of the
                        ' source's value, so the copy and its citation copies link to their own
                        ' key.
                        If pNewMetaRow.Fields.Field(x).Name.ToUpper = "META_PROCESSID" Then
                            sNewMetaProcID = GetNewGuid()
                            pNewMetaRow.Value(x) = sNewMetaProcID

                        Else
                            pNewMetaRow.Value(x) = pSrcRow.Value(x)

                        End If
                    Next
                    pNewMetaRow.Store()
                    m_pEditor.StopOperation("Copy Metadata")
                    bCopyOp = False
                    ' If CopySourceCitation fails, its own handler reports the error, and the
                    ' metadata copy stored above stays in place.
                    CopySourceCitation(sMetaProcID, sNewMetaProcID)

                    'Add copy to the datagrid - scroll to it and give it focus
                    aRow = GetGridRowArray(pNewMetaRow)
                    ' The array holds one value per table field. Resizing it to the grid's column
                    ' count drops the extra fields or pads with Nothing, so Rows.Add gets one
                    ' value per column. For example, with 12 fields and 10 columns, values 0 to 9
                    ' are kept.
                    ReDim Preserve aRow(dgMetaSess.ColumnCount - 1)
                    rowAdded = dgMetaSess.Rows.Add(aRow)
                    dgMetaSess.Update()
                    aRow = Nothing

                End If
            Next lMeta
            ' Selection moves to the last row added, which is the last copy, and the grid scrolls
            ' it into view.
            dgMetaSess.ClearSelection()

            dgMetaSess.Rows(dgMetaSess.Rows.Count - 1).Selected = True
            If dgMetaSess.Rows.Count > 0 Then dgMetaSess.FirstDisplayedScrollingRowIndex = dgMetaSess.Rows.Count - 1

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            ' Abandons an edit operation that may still be open if the copy failed partway.
            If bCopyOp Then Editor.AbortOperation()
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            If bCopyOp Then Editor.AbortOperation()
        Finally

        End Try

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click

        ' Edit works on exactly one selected row. That row and its process ID go to the same form
        ' used for Create, set to EDIT mode with its button relabelled.
        Try

            Dim pMetaData As frmMetaCreateSess
            Dim pSelMetaRow As IRow
            Dim sMetaProcID As String = ""

            If dgMetaSess.SelectedRows.Count = 0 Then
                MsgBox("Must select one metadata record for editing.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            ElseIf dgMetaSess.SelectedRows.Count > 1 Then
                MsgBox("Must select only one metadata record for editing.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            ' GetSelectedMetaSessRow returns Nothing if no table row has the grid's object ID.
            ' That case lands in the general handler here.
            pSelMetaRow = GetSelectedMetaSessRow(0)
            If pSelMetaRow.Fields.FindField("Meta_ProcessID") > -1 Then sMetaProcID = CType(pSelMetaRow.Value(pSelMetaRow.Fields.FindField("Meta_ProcessID")), String)

            pMetaData = New frmMetaCreateSess
            pMetaData.CallingForm = Me
            pMetaData.NewMetaProcID = sMetaProcID
            pMetaData.EditRow = pSelMetaRow
            pMetaData.Text = "Edit Metadata Record"
            pMetaData.cmdCreate.Text = "Save Edits"
            pMetaData.Type = "EDIT"
            pMetaData.Editor = Editor
            pMetaData.SourceCitationTable = Table_SourceCitation
            pMetaData.MetadataTable = Table_Metadata
            Me.Hide()
            ' Shown non-modally and owned by the ArcMap window. This form stays hidden and is not
            ' shown again here.
            pMetaData.Show(New Win32Window(m_pApp.hWnd))

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try

            Dim s As Integer
            Dim sMetaProcID As String = ""

            If dgMetaSess.SelectedRows.Count = 0 Then
                MsgBox("Must select at least one metadata record.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            ' The shared session list is replaced rather than extended: it is cleared, then filled
            ' from cell 1 of each selected row.
            CurrentMetaProcIDList.Clear()
            For s = 0 To dgMetaSess.SelectedRows.Count - 1
                sMetaProcID = (dgMetaSess.SelectedRows(s).Cells(1).Value).ToString
                CurrentMetaProcIDList.Add(sMetaProcID)
            Next

            ' Closing raises FormClosing, which finds the list non-empty and so leaves the
            ' metadata session on.
            Me.Close()
            ' Clears the shared reference to this dialog, as FormClosing does as well.
            Dialog_MetaSelSession = Nothing

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    Private Sub frmMetaSelSess_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Tell the HEM commands that we are out of fitting metadata session
        If CurrentMetaProcIDList.Count = 0 And metadataSessionOn = True Then

            ' The session ends only when nothing was chosen while a session was on. The flag is
            ' cleared first, then the metadata command is found on the command bars by its UID
            ' with subtype 1 and executed.
            metadataSessionOn = False

            Dim pItem As ICommandItem
            Dim cmdBars As ICommandBars
            Dim pParentUID As New UID
            ' Reads the Application property, so closing the form throws here if Application was
            ' never set and a session is on.
            cmdBars = Me.Application.Document.CommandBars
            pParentUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds"
            pParentUID.SubType = 1

            pItem = cmdBars.Find(pParentUID, False, False)
            pItem.Execute()

        End If

        ' Cleared on every close, so the shared variable never refers to a closed dialog.
        Dialog_MetaSelSession = Nothing

    End Sub

    Private Sub frmMetaSelSess_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            tTip.SetToolTip(Me.cmdOK, "Sets selected rows for current metadata session.")
            tTip.SetToolTip(Me.cmdCreate, "Opens form to create new metadata record.")
            tTip.SetToolTip(Me.cmdEdit, "Opens form to edit selected metadata record.")
            tTip.SetToolTip(Me.cmdCopy, "Copies selected metadata record(s).")
            tTip.SetToolTip(Me.cmdCacel, "Closes select metadata form.")
            tTip.SetToolTip(Me.cmdPreview, "Display metadata for selected row(s).")

            ' The wait cursor covers the table lookups and grid fill, and it is reset again in
            ' PopulateDataGridView's Finally block.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Without the tracking table there is no owner name to qualify the other table
            ' lookups, so the form closes at once.
            m_pHEMTrackTab = GetHEMTrackTable(EditWorkspace, Nothing, False)
            If m_pHEMTrackTab Is Nothing Then
                MsgBox("Could not find HEM tracking table for this edit workspace.", MsgBoxStyle.Information, "HEM: Metadata")
                Me.Close()
                Exit Sub
            End If

            'Get component names from HEM track table
            Dim pDataset As IDataset
            Dim pSQLSyntax As ISQLSyntax
            Dim sDBName As String
            Dim sFullName As String
            Dim sOwner As String = ""
            Dim sTableName As String

            ' ParseTableName splits the tracking table's full name into database, owner and table
            ' parts, and only the owner is used below.
            pDataset = m_pHEMTrackTab
            pSQLSyntax = pDataset.Workspace
            sFullName = pDataset.Name
            pSQLSyntax.ParseTableName(sFullName, sDBName, sOwner, sTableName)

            'Store these tables in session variables - unique object for this workspace
            'So, no storing tables in cache, etc. as is possible across data sources
            Table_FeatureToMetadata = GetTableByName2(c_sFeat2Meta, EditWorkspace, sOwner, True)
            ' Each lookup is qualified with the tracking table's owner, so the metadata tables are
            ' taken from the same owner as the tracking table.
            Table_Metadata = GetTableByName2(c_sMetadata, EditWorkspace, sOwner, True)
            Table_SourceCitation = GetTableByName2(c_sSrcCite, EditWorkspace, sOwner, True)

            ' Each missing table shows its own message, closes the form and stops loading before
            ' the editor lookup and grid fill.
            If Table_FeatureToMetadata Is Nothing Then
                MsgBox("Could not find HEMFeatureToMetadata table in this edit workspace.", MsgBoxStyle.Information, "HEM: Metadata")
                Me.Close()
                Exit Sub
            End If
            If Table_Metadata Is Nothing Then
                MsgBox("Could not find HEMMetadata table in this edit workspace.", MsgBoxStyle.Information, "HEM: Metadata")
                Me.Close()
                Exit Sub

            End If
            If Table_SourceCitation Is Nothing Then
                MsgBox("Could not find HEMSourceCitation table in this edit workspace.", MsgBoxStyle.Information, "HEM: Metadata")
                Me.Close()
                Exit Sub

            End If

            'Editor variable
            Dim pUID As New UID
            ' The editor extension is found by its class ID and cast to IEditor. It replaces any
            ' editor set before load, and it is the one Copy uses for edit operations.
            pUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            Editor = CType(m_pApp.FindExtensionByCLSID(pUID), IEditor)

            ' Lets pending window messages run so the form can paint before the grid is filled.
            System.Windows.Forms.Application.DoEvents()

            'The metadata table goes into the gridview for select/edit/copy
            PopulateDataGridView(dgMetaSess, Table_Metadata)

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    Private Sub cmdCacel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCacel.Click

        ' Runs the same session-ending check as FormClosing before closing. Because the flag is
        ' cleared here first, the check in FormClosing does nothing after it, so the command runs
        ' only once.
        If CurrentMetaProcIDList.Count = 0 And metadataSessionOn = True Then

            metadataSessionOn = False

            Dim pItem As ICommandItem
            Dim cmdBars As ICommandBars
            Dim pParentUID As New UID
            cmdBars = Me.Application.Document.CommandBars
            pParentUID.Value = "VELVATEC.EVVALIN.DORDEZO.clsMetadataCmds"
            pParentUID.SubType = 1

            pItem = cmdBars.Find(pParentUID, False, False)
            pItem.Execute()

        End If

        Me.Close()
        Dialog_MetaSelSession = Nothing

    End Sub

#End Region

#Region "Support Functions"

    Public Sub New()
        MyBase.New

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Returns the table row behind the iIdx-th selected grid row. It returns Nothing after a
    ''' message when nothing is selected or no row has that object ID, and also after any error.
    ''' </summary>
    Private Function GetSelectedMetaSessRow(ByVal iIdx As Long) As IRow

        Dim pFeatRow As IRow = Nothing
        Dim pCursor As ICursor = Nothing

        Dim pFilter As IQueryFilter = New QueryFilter
        Dim lRowID As Long

        Try

            If dgMetaSess.SelectedRows.Count = 0 Then
                MsgBox("Must select one metadata record.", MsgBoxStyle.Information, "HEM: Metadata")
                Return Nothing
            End If

            ' Cell 0 holds the object ID, converted to Long and put straight into the where
            ' clause. For example, OID 42 with an OID field named OBJECTID gives OBJECTID = 42.
            lRowID = (dgMetaSess.SelectedRows(iIdx).Cells(0).Value)

            pFilter.WhereClause = Table_Metadata.OIDFieldName & " = " & lRowID
            ' A non-recycling cursor, so the row returned stays usable after the cursor reference
            ' is dropped.
            pCursor = Table_Metadata.Search(pFilter, False)
            pFeatRow = pCursor.NextRow
            If pFeatRow Is Nothing = True Then
                MsgBox("No metadata record found for OID: " & lRowID, MsgBoxStyle.Information, "HEM: Metadata")
                Return Nothing
            End If

            pFilter = Nothing
            pCursor = Nothing

            Return pFeatRow

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            ' Clearing the locals in Finally does not change the value already returned by the
            ' Return above.
            pCursor = Nothing
            pFeatRow = Nothing
            pFilter = Nothing
            GC.Collect()
        End Try

    End Function

    ''' <summary>
    ''' Appends every row of pTab to pDGV in object ID order, then reselects rows whose process IDs
    ''' are in the session list. Existing grid rows are not cleared first.
    ''' </summary>
    Private Sub PopulateDataGridView(ByVal pDGV As System.Windows.Forms.DataGridView, ByVal pTab As ITable)

        Dim pCursor As ICursor
        Dim pRow As IRow
        Dim aRow() As Object
        Dim lTargetRow As Long = -1
        Dim pTableSort As ITableSort

        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' TableSort orders by the OID field ascending, so the grid lists rows by increasing
            ' object ID.
            pTableSort = New TableSort
            With pTableSort
                .Fields = pTab.OIDFieldName
                .Ascending(pTab.OIDFieldName) = True
                .Table = pTab
            End With
            pTableSort.Sort(Nothing)

            pCursor = pTableSort.Rows
            pRow = pCursor.NextRow
            Do Until pRow Is Nothing

                aRow = GetGridRowArray(pRow)
                ' One value per grid column: the fields after the last column are not shown.
                ReDim Preserve aRow(pDGV.ColumnCount - 1)
                pDGV.Rows.Add(aRow)
                aRow = Nothing
                pRow = pCursor.NextRow

            Loop

            ' The selection steps use dgMetaSess directly, which is the grid Load passes in.
            dgMetaSess.ClearSelection()

            'Select previously chosen rows
            If CurrentMetaProcIDList.Count <> 0 Then

                Dim r As Integer
                Dim sMetaProcID As String = ""

                For r = 0 To dgMetaSess.Rows.Count - 1
                    ' Cell 1 holds the process ID. Each row whose ID is in the session list is
                    ' selected, so reopening the form shows the previous choice.
                    sMetaProcID = CStr(dgMetaSess.Rows(r).Cells(1).Value)
                    If InCurrMetaIDList(sMetaProcID) = True Then
                        ' Remembers the first matching row for scrolling. A match on row 0
                        ' sets 0, and no scroll is needed because that row is already at the
                        ' top.
                        If lTargetRow = -1 Then lTargetRow = r
                        dgMetaSess.Rows(r).Selected = True
                    End If
                Next


            End If

            ' Scrolls so the first matched row is at the top. For example, matches at rows 5 and 9
            ' scroll to row 5.
            If lTargetRow > 0 Then
                If dgMetaSess.Rows.Count >= lTargetRow Then dgMetaSess.FirstDisplayedScrollingRowIndex = lTargetRow
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            pCursor = Nothing
            pRow = Nothing
            pTableSort = Nothing
            GC.Collect()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Checks the session list one entry at a time. Both sides are trimmed and, under Option
    ''' Compare Text, compared without case, so " abc" matches "ABC". Errors return False.
    ''' </summary>
    Private Function InCurrMetaIDList(ByVal sID As String) As Boolean

        Try

            Dim lOID As Integer
            Dim sCurrID As String

            For lOID = 0 To CurrentMetaProcIDList.Count - 1

                sCurrID = CurrentMetaProcIDList.Item(lOID).ToString
                If Trim(sCurrID) = Trim(sID) Then Return True
            Next

            Return False

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' DBNull becomes an empty string, date fields keep only a month/day/year string, and other
    ''' types use ToString. Errors show a message and return Nothing.
    ''' </summary>
    Private Function GetValue(ByVal x As Integer, ByVal pRow As IRow) As String

        'Return the string representation of the value for the field in
        'column x of the specified row

        Try

            Dim sPath As String
            Dim dtDate As Date

            If IsDBNull(pRow.Value(x)) = False Then
                If pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDate Then
                    dtDate = pRow.Value(x)
                    sPath = Format(dtDate, "MM/dd/yyyy")
                Else
                    sPath = pRow.Value(x).ToString
                End If
            Else
                sPath = ""
            End If

            Return sPath

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Function

    Private Sub CopySourceCitation(ByVal sOrigID As String, ByVal sNewID As String)

        '-----------------------------------------------------------------------------
        ' Copy the source citation associated with this metadata record
        ' The original Meta_ProcesssID may actually have multiple source citation 
        ' rows associated with it.  
        '-----------------------------------------------------------------------------

        Dim pRow As IRow
        Dim pNewRow As IRow
        Dim pCursor As ICursor
        Dim x As Integer
        Dim iFld As Integer
        Dim aRowVals(12) As Object
        Dim sCurVal As String
        Dim bCiteOp As Boolean = False

        Try

            ' GetOrigSrcCite returns Nothing both after an error and when no citation rows match,
            ' so a metadata record without citations copies nothing here.
            pCursor = GetOrigSrcCite(sOrigID)
            If pCursor Is Nothing Then Exit Sub

            pRow = pCursor.NextRow

            While pRow Is Nothing = False

                ' Values come back as strings from GetGridRowArray, with nulls empty and dates as
                ' MM/dd/yyyy, and CalcInputValueToRow sets each one into its field.
                aRowVals = GetGridRowArray(pRow)
                If aRowVals Is Nothing = False Then

                    ' One edit operation per citation row. If a later row fails, earlier rows stay
                    ' stored and only the open operation is aborted.
                    Editor.StartOperation()
                    bCiteOp = True
                    pNewRow = Table_SourceCitation.CreateRow
                    ' Both rows come from the source citation table, so iFld names the same field
                    ' in the array and in the new row. Field 0 is left to the new row.
                    For iFld = 1 To pNewRow.Fields.FieldCount - 1
                        sCurVal = aRowVals(iFld)

                        ' The copy points at the new metadata process ID, so it belongs to the
                        ' copied record and not the original.
                        If UCase(pNewRow.Fields.Field(iFld).Name) = "META_PROCESSID" Then
                            pNewRow.Value(iFld) = sNewID
                        Else
                            CalcInputValueToRow(pNewRow, iFld, sCurVal)
                        End If

                    Next
                    pNewRow.Store()
                    Editor.StopOperation("Copy SourceCitation")
                    bCiteOp = False

                End If

                pRow = pCursor.NextRow
            End While

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            If bCiteOp Then Editor.AbortOperation()
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            If bCiteOp Then Editor.AbortOperation()
        Finally
            pCursor = Nothing
            pNewRow = Nothing
            pRow = Nothing
            GC.Collect()

        End Try

    End Sub

    Private Function GetOrigSrcCite(ByVal sID As String) As ICursor

        Dim pFilter As IQueryFilter = New QueryFilter
        Dim pCursor As ICursor

        Try

            ' Single quotes in the ID are doubled so the value stays one SQL string literal. For
            ' example, ab'c becomes 'ab''c'.
            pFilter.WhereClause = "Meta_ProcessID = '" & Replace(sID, "'", "''") & "'"
            pCursor = Table_SourceCitation.Search(pFilter, False)
            ' RowCount runs a second query with the same filter. Zero matches returns Nothing
            ' instead of an empty cursor, which CopySourceCitation tests for.
            If Table_SourceCitation.RowCount(pFilter) < 1 Then
                Return Nothing
            Else
                Return pCursor
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
            pCursor = Nothing
            pFilter = Nothing
            GC.Collect()
        End Try

    End Function

    ''' <summary>
    ''' Builds an array with one string per field, in field order with index 0 included, using
    ''' GetValue. It returns Nothing on error, and CopySourceCitation tests for that before writing.
    ''' </summary>
    Private Function GetGridRowArray(ByVal pRow As IRow) As Object

        Try

            Dim aRowVals() As Object
            Dim x As Integer
            Dim sVal As String

            ReDim aRowVals(pRow.Fields.FieldCount - 1)
            For x = 0 To pRow.Fields.FieldCount - 1

                sVal = GetValue(x, pRow)
                aRowVals(x) = sVal

            Next
            Return aRowVals

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        Finally
        End Try

    End Function

#End Region

End Class
