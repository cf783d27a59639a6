Option Compare Text
Imports Microsoft.VisualBasic.FileIO
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF 'for UID class
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcCatalog
Imports System.IO
Imports System.IO.Path
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Public Class frmSrcFeatID

  Private Sub frmSrcFeatID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    Try
      Dim strLine As String
      Dim table As ITable 'table

      ' With no input type, nothing is loaded and SrcFeatIDCancel is not reset.
      If SrcFeatIDInputType = "" Then Exit Sub

      ' Only cmdCancel sets this True, so clear it for this showing.
      SrcFeatIDCancel = False     'set cancel to false

      'Load
      chkUniqueIDs.Checked = UniqueSourceFeatureId 'load enforcement setting
      If SrcFeatIDInputType.ToUpper = "TEXT" Then

        Dim strFile As New FileStream(SrcFeatIDWSPath & "\" & SrcFeatIDInputName, FileMode.Open, FileAccess.Read) ' file as stream
        Dim strRead As New StreamReader(strFile)
        strRead.BaseStream.Seek(0, SeekOrigin.Begin)

        While strRead.Peek > -1 'read lines to end of file
          strLine = strRead.ReadLine
          ' Lines of 101 or more characters are skipped, matching the 100-character limit. Empty
          ' lines are still added.
          If strLine.Length < 101 Then cboSrcID.Items.Add(strLine) 'add line
        End While
        strFile.Close()

      ElseIf SrcFeatIDInputType.ToUpper = "DBF" Then

        Dim pWorkspaceFactory As IWorkspaceFactory = New ShapefileWorkspaceFactoryClass
        Dim pFeatureWorkspace As IFeatureWorkspace 'workspace
        Dim pPropertySet As IPropertySet = New PropertySetClass
        pPropertySet.SetProperty("DATABASE", SrcFeatIDWSPath)
        pFeatureWorkspace = pWorkspaceFactory.Open(pPropertySet, 0)

        Try
          table = pFeatureWorkspace.OpenTable(SrcFeatIDInputName) 'open table
        Catch ex As Exception
        End Try

        ' The inner Catch leaves table Nothing when OpenTable fails, so both cases end here.
        If table Is Nothing Then
          MsgBox("No DBF or TXT selected for SourceFeatureID.", MsgBoxStyle.Information, _
                 "HEM")
          Exit Sub
        End If

        'Validate table:
        If table.Fields.FindField(SrcFeatIDFieldName) = -1 Then 'check for field
          MsgBox("Table must have field: " & SrcFeatIDFieldName & ". Field not found." & _
                 vbCrLf & "Table: " & SrcFeatIDWSPath & "\" & SrcFeatIDInputName, _
                 MsgBoxStyle.Information, "HEM: Feature_SourceID")
          Exit Sub
        End If

        'read
        Dim pCursor As ICursor 'cursor for table search
        Dim pRow As IRow 'row to add
        Dim value As String 'lines read

        pCursor = table.Search(Nothing, False) 'open search
        Try
          pRow = pCursor.NextRow 'get first row

          Do Until pRow Is Nothing 'read rows

            'Store field values as program variables
            value = pRow.Value(pRow.Fields.FindField(SrcFeatIDFieldName))
            If value.Length < 101 Then cboSrcID.Items.Add(value) 'add line

            pRow = pCursor.NextRow 'get next row

          Loop
        Finally
          ComReleaser.ReleaseCOMObject(pCursor)
        End Try

      Else 'shapefile, featureclass or layer
        'future use
      End If

      'End reading ===============================================================
      cboSrcID.DroppedDown = False
      cboSrcID.Refresh()
      'load existing value
      If SrcFeatID.Trim <> "" Then
        ' Under Option Compare Text a case-insensitive exact match selects the list item;
        ' otherwise the trimmed value becomes free text.
        If cboSrcID.FindStringExact(SrcFeatID) > -1 Then 'if value is in box
          cboSrcID.SelectedIndex = cboSrcID.FindStringExact(SrcFeatID)
        Else
          cboSrcID.Text = SrcFeatID.Trim 'else load program variable
        End If
      End If

      cboSrcID.DroppedDown = False
      cboSrcID.Refresh()
      ' Focus goes to cmdPrevious because entering cboSrcID drops its list open.
      cmdPrevious.Select()

    Catch COMExc As COMException

      'handles ESRI errors in VB and VBA
      showErrorMessage(True, COMExc, "COM Error.", Nothing)

    Catch excError As Exception

      'handles VB errors
      showErrorMessage(True, excError, "HEM Error", Nothing)

    Finally

    End Try

  End Sub

  Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    Try
      SrcFeatureID() 'save value
    Catch COMExc As COMException

      'handles ESRI errors in VB and VBA
      showErrorMessage(True, COMExc, "COM Error.", Nothing)

    Catch excError As Exception

      'handles VB errors
      showErrorMessage(True, excError, "HEM Error", Nothing)

    Finally

    End Try
  End Sub


  Private Sub cboSrcID_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSrcID.DoubleClick
    Try
      SrcFeatureID() 'save value
    Catch COMExc As COMException

      'handles ESRI errors in VB and VBA
      showErrorMessage(True, COMExc, "COM Error.", Nothing)

    Catch excError As Exception

      'handles VB errors
      showErrorMessage(True, excError, "HEM Error", Nothing)

    Finally

    End Try
  End Sub

  Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
    Try

      ' Use Previous keeps the current SrcFeatID and skips the uniqueness check.
      If SrcFeatID.Trim = "" Then
        MsgBox("No Source_FeatureID currently set.")
        Exit Sub
      End If

      'Record user choice
      Me.DialogResult = DialogResult.OK
    Catch excError As Exception
      'handles VB errors

    End Try
  End Sub

  ''' <summary>
  ''' Checks run in order: uniqueness, list membership, then length. Any Exit Sub leaves the dialog
  ''' open and SrcFeatID unchanged; only a value passing all three is stored.
  ''' </summary>
  Private Sub SrcFeatureID()

    Try

      'Record user choice
      Dim value As String = "" 'user value

      'enforce uniqueness of SourceFeatureID
      If UniqueSourceFeatureId = True Then

        value = cboSrcID.Text
        ' Blank text skips the duplicate check.
        If value.Trim <> "" Then

          Dim pQueryFilter As IQueryFilter = New QueryFilterClass
          ' Doubling single quotes keeps an apostrophe inside the SQL string literal, e.g. O'Neil
          ' becomes 'O''Neil'.
          pQueryFilter.WhereClause = "Source_FeatureID = '" & value.Replace("'", "''") & "'"

          'Check EVENT BaseSpatial feature class for duplicates.
          Dim pFeatureClass As IFeatureClass
          ' If the EVENT feature class is not found, nothing is saved and the dialog stays open.
          pFeatureClass = GetFCFromTOC("EVENT", CStr(EditTarget.cboEditTarget.SelectedItem), Nothing, False)

          If pFeatureClass Is Nothing Then 'check for valid value
            Exit Sub
          End If

          ' Any existing feature with this ID blocks it, including the feature now being edited.
          If pFeatureClass.FeatureCount(pQueryFilter) > 0 Then 'check for duplicates

            MsgBox("SourceFeatureID is not unique to this featureclass. Please enter another value.", _
                   MsgBoxStyle.Information, _
                   "HEM: Source_FeatureID")
            Exit Sub

          End If

        End If

      End If

      'validate source id choice
      If cboSrcID.SelectedIndex = -1 Then

        'If no index chosen
        value = cboSrcID.Text
        ' Empty text with no selection closes nothing and shows no message.
        If value = "" Then
          Exit Sub
        Else
          ' NOFILE has no list to compare against, so no prompt.
          If SrcFeatIDInputType = "NOFILE" Then 'do not notify if no file being used.
          Else
            If MsgBox("You are about to add an ID that does not" & _
                      " appear in the list. Do you want to continue?", MsgBoxStyle.YesNo, _
                      "HEM Source_FeatureID") = MsgBoxResult.No Then
              Exit Sub
            End If
          End If
        End If

      Else 'else an index chosen
        value = cboSrcID.SelectedItem 'get user value
      End If

      'enforce max character length, 100.
      'when user specified a value. blank values pass.
      '-------------------------
      If value.Length > 100 Then
        ' Applies to typed text; loaded list items are already at most 100 characters.
        MsgBox("Exceeds 100 character limit.", _
               MsgBoxStyle.Exclamation, "HEM: Source_FeatureID")
        Exit Sub
      End If

      'record user input
      SrcFeatID = value
      ' The result ends ShowDialog and keeps the form and its values for the caller.
      Me.DialogResult = DialogResult.OK

    Catch COMExc As COMException

      'handles ESRI errors in VB and VBA
      showErrorMessage(True, COMExc, "COM Error.", Nothing)

    Catch excError As Exception

      'handles VB errors
      showErrorMessage(True, excError, "HEM Error", Nothing)

    Finally

    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Try
      SrcFeatIDCancel = True

      Me.DialogResult = DialogResult.Cancel

    Catch COMExc As COMException

      'handles ESRI errors in VB and VBA
      showErrorMessage(True, COMExc, "COM Error.", Nothing)

    Catch excError As Exception

      'handles VB errors
      showErrorMessage(True, excError, "HEM Error", Nothing)

    Finally

    End Try
  End Sub

  Private Sub cboSrcID_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSrcID.Enter
    cboSrcID.DroppedDown = True
  End Sub

  Private Sub cboSrcID_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboSrcID.KeyDown
    Try
      If cboSrcID.DroppedDown = False Then cboSrcID.DroppedDown = True

    Catch excError As Exception

    End Try
  End Sub

  Private Sub cboSrcID_KeyUp1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboSrcID.KeyUp
    AutoCompleteCombo_KeyUp(sender, e)
  End Sub

  Private Sub cboSrcID_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSrcID.Leave
    AutoCompleteCombo_Leave(sender)
  End Sub

  Public Sub AutoCompleteCombo_KeyUp(ByVal cbo As ComboBox, ByVal e As KeyEventArgs)
    Select Case e.KeyCode
      ' Navigation, Tab and Enter keys are left alone so autocomplete does not override them.
      Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Delete
      Case Keys.Tab, Keys.Enter, Keys.Return
      Case Else

    'Store text typed
    Dim enteredText As String = cbo.Text

    'Search its position in the ComboBox
    Dim index As Integer = cbo.FindString(enteredText)

    ' FindString is a prefix match.
    If index >= 0 Then
      'If found, store a copy of it
      Dim auxObj As Object = cbo.Items(index)

      'Get the text associated with the first matching entry found
      Dim firstString As String = cbo.GetItemText(auxObj)
      'Then store which part of the string was automatically added
      Dim highlightedString As String = firstString.Substring(enteredText.Length)

      'Select the item matching what was typed
      cbo.SelectedIndex = index

      'Leave the Text property with what the user typed 
      cbo.Text = enteredText
      'and highlight the part automatically added
      ' NOTE: This must be done after we set the text property
      cbo.SelectionStart = enteredText.Length
      ' Typing "AB" with first item "ABC12" selects that item, keeps "AB", and highlights "C12"
      ' (start 2, length 3).
      cbo.SelectionLength = highlightedString.Length
    End If
    End Select
  End Sub

  Public Sub AutoCompleteCombo_Leave(ByVal cbo As ComboBox)
    Dim index As Integer = cbo.FindStringExact(cbo.Text)

    ' With no exact match this is -1, so typed text counts as not in the list.
    cbo.SelectedIndex = index
  End Sub

  Private Sub chkUniqueIDs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUniqueIDs.CheckedChanged
    Try
      ' Saved on every toggle, even if the dialog is later cancelled.
      UniqueSourceFeatureId = chkUniqueIDs.Checked


    Catch excError As Exception
    End Try
  End Sub
End Class
