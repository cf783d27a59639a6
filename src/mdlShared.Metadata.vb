' Reads and writes the links between map features and metadata processing records, and builds a
' text report of that metadata for the selected events. Link rows in the feature-to-metadata table
' pair a feature's PERMANENT_IDENTIFIER with a META_PROCESSID. AssignMetadata runs CalcIDValues
' and then CalcFeatureToMeta for each edit-selected feature to add those rows, and
' RemoveIDFromFeat2Meta deletes them. DisplayMetadata walks the map selection and calls
' AddMetadataInfo, then QueryMetadataTab and GetSrcCiteFromMetaProcID, and all three append to one
' ByRef report string. The three metadata tables are kept in module-level fields that
' AddMetadataInfo opens or reopens and the other routines read.
Option Compare Text

Imports System.Data.SqlClient
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.NetworkAnalysis
Imports System.Drawing
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.ADF

Partial Public Module mdlShared

    'Metadata
    Public Property UpdateWholeReachFeature As Boolean
    ''' <summary>
    ''' Gate flag: while False, RemoveIDFromFeat2Meta and CalcIDValues return without touching the
    ''' link table.
    ''' </summary>
    Public Property metadataSessionOn As Boolean

    ''' <summary>
    ''' Reads and writes the module's Workspace_Edit field directly, so a new value is visible at
    ''' once to any code using that field.
    ''' </summary>
    Public Property EditWorkspace() As ESRI.ArcGIS.Geodatabase.IWorkspace
        Get
            EditWorkspace = Workspace_Edit
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geodatabase.IWorkspace)
            Workspace_Edit = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the module-level m_pApp, which DisplayMetadata uses to own the report form's window.
    ''' </summary>
    Public Property GetHEMApp() As ESRI.ArcGIS.Framework.IApplication
        Get
            GetHEMApp = m_pApp
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Framework.IApplication)
            m_pApp = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps a module-level flag. Nothing in this file reads or sets it.
    ''' </summary>
    Public Property ReachSMDateTableErrorShown() As Boolean
        Get
            Return _bReachSMDateTableErrorShown
        End Get
        Set(ByVal value As Boolean)
            _bReachSMDateTableErrorShown = value
        End Set
    End Property

    ''' <summary>
    ''' Writes text input into column x of pRow, converted to that column's type. Blank or
    ''' unparseable text becomes DBNull, and columns of any other type are left unchanged.
    ''' </summary>
    Sub CalcInputValueToRow(pRow As ESRI.ArcGIS.Geodatabase.IRow, x As Integer, sInput As String)
        Try
            If pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDouble Then
                If Trim(sInput) = "" Then
                    pRow.Value(x) = System.DBNull.Value
                Else
                    If IsNumeric(Trim(sInput)) Then
                        ' "1.5e3" passes IsNumeric and is stored as 1500.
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
                        ' CInt rounds halves to even, so "2.5" stores 2. A value past the Integer
                        ' range, such as "3000000000", throws OverflowException and ends in the
                        ' general handler, leaving the column unchanged.
                        pRow.Value(x) = CInt(Trim(sInput))
                    Else
                        pRow.Value(x) = System.DBNull.Value
                    End If
                End If
            ElseIf pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeDate Then

                ' The date test uses the untrimmed input, unlike the other branches.
                If IsDate(sInput) Then
                    pRow.Value(x) = CDate(sInput)
                Else
                    pRow.Value(x) = System.DBNull.Value
                End If
            ElseIf pRow.Fields.Field(x).Type = esriFieldType.esriFieldTypeString Then

                ' Option Compare Text makes this test case-insensitive, so "null" and "Null" also
                ' become DBNull.
                If Trim(sInput) = "" Or Trim(sInput) = "NULL" Then
                    pRow.Value(x) = System.DBNull.Value
                Else
                    pRow.Value(x) = Trim(sInput)
                End If
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            ' Errors are reported and swallowed, so callers get no signal that the value was not
            ' written.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    '************************ Functions for Metadata **************************

    Sub RemoveIDFromFeat2Meta(sPermID As String)
        Dim i As Long = 0
        Dim qfFeatToMeta As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter
        Try
            ' Does nothing unless a metadata session is on and the link table has been opened.
            If metadataSessionOn = False Then Exit Sub
            If Table_FeatureToMetadata Is Nothing Then Exit Sub

            ' Link rows are keyed by permanent identifier. Every link row for that ID is deleted.
            qfFeatToMeta.WhereClause = "PERMANENT_IDENTIFIER = '" & Replace(sPermID, "'", "''") & "'"
            Table_FeatureToMetadata.DeleteSearchedRows(qfFeatToMeta)
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            qfFeatToMeta = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds link rows for one identifier, but only when both the sync and import QC flags are off
    ''' and a metadata session is on.
    ''' </summary>
    Sub CalcIDValues(sPermID As String)
        Try
            If Not (SyncQCIsOn = False And ImportQCIsOn = False) Then Exit Sub
            If metadataSessionOn = False Then Exit Sub

            '----------- Add Feature to Metadata records -------------
            CalcFeatureToMeta(sPermID)
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Links every feature in the editor's selection to the current metadata process IDs and
    ''' reports how many features gained at least one new link row.
    ''' </summary>
    Sub AssignMetadata(pEditor As ESRI.ArcGIS.Editor.IEditor)
        Dim bStartedEditing As Boolean
        Dim pEnumFeat As ESRI.ArcGIS.Geodatabase.IEnumFeature
        Dim pFeat As ESRI.ArcGIS.Geodatabase.IFeature
        Dim lCount As Integer = 0
        Dim lLinks As Integer
        Dim sPermId As String = String.Empty
        ' Needed so the code can tell whether the caller already has an edit operation open.
        Dim pWsEdit As IWorkspaceEdit2 = CType(pEditor.EditWorkspace, IWorkspaceEdit2)

        Try

            pEnumFeat = pEditor.EditSelection()
            pEnumFeat.Reset()

            ' Opens an operation only when none is open, so a caller's own operation is joined
            ' rather than nested. Only an operation opened here is aborted or stopped.
            If Not pWsEdit.IsInEditOperation Then
                pEditor.StartOperation()
                bStartedEditing = True
            End If

            pFeat = pEnumFeat.Next

            Do Until pFeat Is Nothing
                If pFeat.Fields.FindField("PERMANENT_IDENTIFIER") > -1 Then
                    ' If a feature has no PERMANENT_IDENTIFIER field, sPermId keeps the value from
                    ' the previous feature.
                    sPermId = CStr(pFeat.Value(pFeat.Fields.FindField("PERMANENT_IDENTIFIER")))
                End If

                ' Counts only the features for which new link rows were written.
                lLinks = Table_FeatureToMetadata.RowCount(Nothing)
                CalcIDValues(sPermId)
                ' Example: with three selected features where two get new links and one was
                ' already fully linked, the count ends at 2.
                If Table_FeatureToMetadata.RowCount(Nothing) > lLinks Then lCount = lCount + 1

                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeat)
                pFeat = pEnumFeat.Next
            Loop

            MsgBox("Metadata records assigned to " & CStr(lCount) & " HEM events.", MsgBoxStyle.Information, "HEM: Metadata")
        Catch ex As System.Runtime.InteropServices.COMException
            ' After an abort the workspace is no longer in an operation, so the Finally block
            ' skips StopOperation.
            If bStartedEditing Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            If bStartedEditing Then pEditor.AbortOperation()
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            ' On success, the operation opened here is committed with the undo label "Set
            ' Metadata".
            If bStartedEditing Then
                If pWsEdit.IsInEditOperation Then
                    pEditor.StopOperation("Set Metadata")
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the dataset behind pTable when the geodatabase allows it. When CanDelete is False it
    ''' returns without deleting and without any error.
    ''' </summary>
    Sub DeleteESRITable(pTable As ESRI.ArcGIS.Geodatabase.ITable)
        ' Check input
        Dim sTableName As String = String.Empty

        Try

            If pTable Is Nothing Then
                Throw New ArgumentNullException("Input table(pTable)")
            End If

            Dim pDs As ESRI.ArcGIS.Geodatabase.IDataset
            pDs = pTable

            sTableName = pDs.Name

            ' Ok to delete?
            If pDs.CanDelete Then
                pDs.Delete()
            End If

        Catch ex As System.Exception
            ' Every failure, including the null-argument check above, is rethrown as
            ' ApplicationException. The table name is blank if the failure came before the name
            ' was read.
            Throw New System.ApplicationException(String.Format("Unable to delete table {0}", sTableName))
        End Try

    End Sub

    ' *********************************************************************************
    ' Metada listed below 
    ' *********************************************************************************

    Sub DisplayMetadata()
        ' Builds a report for each selected event in the focus map and shows it in a modal text
        ' form with its labels formatted.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim pEnumFeat As ESRI.ArcGIS.Geodatabase.IEnumFeature
        Dim pEnumFeatSetup As ESRI.ArcGIS.Geodatabase.IEnumFeatureSetup
        Dim sMetaFieldName As String
        Dim i As Integer
        Dim lEvents As Integer = 0
        Dim pFeat As ESRI.ArcGIS.Geodatabase.IFeature

        Try

            Dim sMetadataRpt As String = ""

            Dim sDate As String = FormatDateTime(Now(), DateFormat.LongDate)
            sMetadataRpt = "Metadata Report" & vbNewLine & sDate & vbNewLine & vbNewLine

            pMxDoc = CType(Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            pMap = pMxDoc.FocusMap

            If pMap.LayerCount = 0 Then
                MsgBox("Must have data in map and have events selected.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            pEnumFeat = CType(pMap.FeatureSelection, ESRI.ArcGIS.Geodatabase.IEnumFeature)
            pEnumFeatSetup = CType(pEnumFeat, ESRI.ArcGIS.Geodatabase.IEnumFeatureSetup)
            ' Loads all field values for the selected features, not only the fields the selection
            ' was built with.
            pEnumFeatSetup.AllFields = True
            pEnumFeat.Reset()

            pFeat = pEnumFeat.Next
            If pFeat Is Nothing Then
                MsgBox("Must select events to display their metadata.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            Do Until pFeat Is Nothing

                ' Only features whose class has both Permanent_Identifier and EVENTDATE count as
                ' events. Other selected features are skipped silently.
                If pFeat.Class.Fields.FindField("Permanent_Identifier") > 0 And _
                    pFeat.Class.Fields.FindField("EVENTDATE") > 0 Then

                    ' Gather meta for selected event
                    If AddMetadataInfo(pFeat, sMetadataRpt) = False Then Exit Sub
                    lEvents = lEvents + 1

                End If

                pFeat = pEnumFeat.Next
            Loop

            ' Without an event in the selection the metadata tables may never have been opened.
            If lEvents = 0 Then
                MsgBox("Must select events to display their metadata.", MsgBoxStyle.Information, "HEM: Metadata")
                Exit Sub
            End If

            ' Releases the map references before the modal form opens.
            pEnumFeat = Nothing : pEnumFeatSetup = Nothing : pFeat = Nothing
            pMap = Nothing : pMxDoc = Nothing

            'Print values
            Dim frmMetaReport As New frmTextReport
            With frmMetaReport
                .Application = m_pApp
                .Width = 830
                .txtTextReport.Text = sMetadataRpt
                .Text = "HEM: Metadata Report"

                ' Each call passes text that AddMetadataInfo wrote into the report, so those
                ' labels receive the given text properties. These strings must match the report
                ' text for the formatting to apply.
                .SetRTBTextProp(.txtTextReport, "Metadata Report", Color.Black, True, False, False)
                .SetRTBTextProp(.txtTextReport, sDate, Color.Black, True, False, False)
                .SetRTBTextProp(.txtTextReport, "Featureclass: ", Color.Black, True, False, False)
                .SetRTBTextProp(.txtTextReport, "OID: ", Color.Black, True, False, False)
                .SetRTBTextProp(.txtTextReport, "Permanent_Identifier: ", Color.Black, True, False, False)
                .SetRTBTextProp(.txtTextReport, "Metadata Records: ", Color.Black, True, False, False)
                .SetRTBTextProp(.txtTextReport, "No metadata records found for ComID: ", Color.Black, True, False, False)

                ' Starts at field 1 to match GetMetadataFromRow, which skips field 0. The label
                ' text is the field name plus ": ", as written in each report line.
                For i = 1 To Table_Metadata.Fields.FieldCount - 1
                    sMetaFieldName = Table_Metadata.Fields.Field(i).Name
                    .SetRTBTextProp(.txtTextReport, sMetaFieldName & ": ", Color.Black, True, False, False)
                Next

                'Source Citation
                .SetRTBTextProp(.txtTextReport, "Source Citation for Meta_ProcessID:", Color.Black, True, False, False)

                For i = 1 To Table_SourceCitation.Fields.FieldCount - 1
                    sMetaFieldName = Table_SourceCitation.Fields.Field(i).Name
                    .SetRTBTextProp(.txtTextReport, sMetaFieldName & ": ", Color.Black, True, False, False)
                Next

                .txtTextReport.Select(0, 0)
                ' Shown modally with the application window as owner, then disposed once the user
                ' closes it.
                .ShowDialog(New Win32Window(m_pApp.hWnd))
                .Dispose()
            End With

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Appends one feature's header and all its linked metadata to sRpt. It returns False only when
    ''' a required table is missing, the feature has no identifier field, or an error occurs.
    ''' </summary>
    Function AddMetadataInfo(pFeat As ESRI.ArcGIS.Geodatabase.IFeature, ByRef sRpt As String) As Boolean
        Dim pDS As IDataset = pFeat.Class
        Dim sMetaProcID As String = ""
        Dim pRow As ESRI.ArcGIS.Geodatabase.IRow
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pQF As ESRI.ArcGIS.Geodatabase.QueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilterClass
        Dim pMetaDS As ESRI.ArcGIS.Geodatabase.IDataset
        Dim sPermID As String = ""

        Try
            Dim sCatalog As String = "", sSchema As String = "", sTable As String = ""
            Dim sDS As String = pDS.Name
            Dim pWsSQL As ESRI.ArcGIS.Geodatabase.ISQLSyntax = pDS.Workspace

            ' Splits the feature class's qualified name so its schema can be used to find the
            ' metadata tables. The parentheses pass a copy of sDS, so only the three output
            ' strings change.
            pWsSQL.ParseTableName((sDS), sCatalog, sSchema, sTable)

            'metadata table
            If Table_Metadata Is Nothing Then
                Table_Metadata = GetTableByName2((c_sMetadata), pDS.Workspace, sSchema, False)
                If Table_Metadata Is Nothing Then
                    MsgBox("Could not find HEMMetadata table. No metadata will be displayed.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            Else
                pMetaDS = Table_Metadata
                ' Is compares object references, so two workspace objects for the same database
                ' still cause a reopen.
                If (pDS.Workspace Is pMetaDS.Workspace) = False Then
                    Table_Metadata = GetTableByName2((c_sMetadata), pDS.Workspace, sSchema, False)
                    If Table_Metadata Is Nothing Then
                        MsgBox("Could not find HEMMetadata table. No metadata will be displayed.", MsgBoxStyle.Information, "HEM Metadata")
                        Return False
                    End If
                End If
            End If

            'FeatureToMetadata
            If Table_FeatureToMetadata Is Nothing Then
                Table_FeatureToMetadata = GetTableByName2((c_sFeat2Meta), pDS.Workspace, sSchema, False)
                If Table_FeatureToMetadata Is Nothing Then
                    MsgBox("Could not find HEMFeatureToMetadata table. No metadata will be displayed.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            Else
                pMetaDS = Table_FeatureToMetadata
                If (pDS.Workspace Is pMetaDS.Workspace) = False Then
                    Table_FeatureToMetadata = GetTableByName2((c_sFeat2Meta), pDS.Workspace, sSchema, False)
                    If Table_FeatureToMetadata Is Nothing Then
                        MsgBox("Could not find HEMFeatureToMetadata table. No metadata will be displayed.", MsgBoxStyle.Information, "HEM Metadata")
                        Return False
                    End If
                End If
            End If

            'Source Citation
            If Table_SourceCitation Is Nothing Then
                Table_SourceCitation = GetTableByName2((c_sSrcCite), pDS.Workspace, sSchema, False)
                If Table_SourceCitation Is Nothing Then
                    MsgBox("Could not find HEMSourceCitation table. No metadata will be displayed.", MsgBoxStyle.Information, "HEM Metadata")
                    Return False
                End If
            Else
                pMetaDS = Table_SourceCitation
                If (pDS.Workspace Is pMetaDS.Workspace) = False Then
                    Table_SourceCitation = GetTableByName2((c_sSrcCite), pDS.Workspace, sSchema, False)
                    If Table_SourceCitation Is Nothing Then
                        MsgBox("Could not find HEMSourceCitation table. No metadata will be displayed.", MsgBoxStyle.Information, "HEM Metadata")
                        Return False
                    End If
                End If
            End If

            ' The filter matches every link row for this identifier. Quotes are doubled, so "O'B"
            ' becomes 'O''B'.
            If pFeat.Fields.FindField("Permanent_Identifier") > -1 Then
                sPermID = pFeat.Value(pFeat.Fields.FindField("Permanent_Identifier"))
                pQF.WhereClause = "Permanent_Identifier = '" & Replace(sPermID, "'", "''") & "'"
            Else
                Return False
            End If

            ' This line's labels are the strings DisplayMetadata formats later. The count shown is
            ' the number of link rows for the identifier.
            sRpt = sRpt & "Featureclass:  " & pDS.BrowseName & vbCrLf & "OID:  " & pFeat.OID & vbCrLf & _
                "Permanent_Identifier:  " & sPermID & vbCrLf & "Metadata Records:  " & Table_FeatureToMetadata.RowCount(pQF) _
                & vbCrLf & vbCrLf & vbCrLf

            ' When there are no links, the feature still gets a header, a notice and an end
            ' marker, and the result is True so the caller goes on to the next event.
            If Table_FeatureToMetadata.RowCount(pQF) = 0 Then
                sRpt = sRpt & "No metadata records found for ComID: " & sPermID & vbCrLf & vbCrLf
                sRpt = sRpt & "------------------- END METADATA RECORD ------------------------" & vbCrLf & vbCrLf & vbCrLf
                Return True
            End If

            ' Each link row adds its metadata and citations followed by one END METADATA RECORD
            ' marker.
            pCursor = Table_FeatureToMetadata.Search(pQF, False)
            pRow = pCursor.NextRow

            Do Until pRow Is Nothing

                If pRow.Fields.FindField("Meta_ProcessID") > -1 Then
                    ' If the link table has no Meta_ProcessID field, the query uses the previous
                    ' row's value, or "" for the first row.
                    sMetaProcID = CStr(pRow.Value(pRow.Fields.FindField("Meta_ProcessID")))
                End If

                ' Get Metadata from Metadata table
                QueryMetadataTab(sMetaProcID, sRpt)

                sRpt = sRpt & "------------------- END METADATA RECORD ------------------------" & vbCrLf & vbCrLf & vbCrLf
                pRow = pCursor.NextRow
            Loop

            Return True
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
            pCursor = Nothing : pDS = Nothing : pQF = Nothing : pRow = Nothing
            pMetaDS = Nothing

            ' Forces a full garbage collection on every call, so the cost grows with the number of
            ' selected events.
            System.GC.Collect()
        End Try

    End Function

    ''' <summary>
    ''' Appends every metadata row that has the given process ID to sRpt. After each row it appends
    ''' that ID's source citations.
    ''' </summary>
    Sub QueryMetadataTab(ByVal sMetaProcID As String, ByRef sRpt As String)
        Dim pMetaRow As ESRI.ArcGIS.Geodatabase.IRow
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pQF As ESRI.ArcGIS.Geodatabase.QueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilterClass
        Dim sMetadata As String

        Try

            pQF.WhereClause = "META_PROCESSID = '" & Replace(sMetaProcID, "'", "''") & "'"

            pCursor = Table_Metadata.Search(pQF, False)
            pMetaRow = pCursor.NextRow

            ' Citations are looked up by process ID rather than by row, so two metadata rows with
            ' the same ID both print the same citation block.
            Do Until pMetaRow Is Nothing
                sMetadata = GetMetadataFromRow(pMetaRow)
                sRpt = sRpt & sMetadata
                sMetadata = ""

                sMetadata = GetSrcCiteFromMetaProcID(sMetaProcID)
                sRpt = sRpt & sMetadata

                pMetaRow = pCursor.NextRow
            Loop

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            pCursor = Nothing : pQF = Nothing : pMetaRow = Nothing

            System.GC.Collect()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an indented block with every source citation row for a process ID. It returns an
    ''' empty string when the table is not open or an error occurs.
    ''' </summary>
    Function GetSrcCiteFromMetaProcID(ByVal sMetaProcID As String) As String
        Dim pMetaRow As ESRI.ArcGIS.Geodatabase.IRow
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pQF As ESRI.ArcGIS.Geodatabase.QueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilterClass
        Dim sMetadata As String = ""
        Dim sSrcCite As String = ""

        Try
            If Table_SourceCitation Is Nothing Then Return ""

            pQF.WhereClause = "Meta_ProcessID = '" & Replace(sMetaProcID, "'", "''") & "'"

            ' Zero matches give a one-line notice instead of citations. Otherwise the header
            ' states the match count, which is queried a second time here.
            If Table_SourceCitation.RowCount(pQF) = 0 Then
                Return "    No Source Citation records found for Meta_ProcessID: " & sMetaProcID & vbCrLf & vbCrLf
            Else
                sSrcCite = "    Source Citation for Meta_ProcessID: " & sMetaProcID & "   " _
                    & CStr(Table_SourceCitation.RowCount(pQF)) & " records found." & vbCrLf & vbCrLf
            End If

            pCursor = Table_SourceCitation.Search(pQF, False)
            pMetaRow = pCursor.NextRow

            Do Until pMetaRow Is Nothing
                ' True indents every field line by four spaces so citations sit under their
                ' metadata record.
                sMetadata = GetMetadataFromRow(pMetaRow, True)
                sSrcCite = sSrcCite & sMetadata

                sSrcCite = sSrcCite & "    ------------ END SOURCE CITATION ---------------" & vbCrLf & vbCrLf
                pMetaRow = pCursor.NextRow
            Loop

            Return sSrcCite

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return ""
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return ""
        Finally
            pCursor = Nothing : pQF = Nothing : pMetaRow = Nothing

            System.GC.Collect()
        End Try

    End Function

    ''' <summary>
    ''' Formats each field of a row except index 0 as "NAME:  value" followed by a blank line. Nulls
    ''' print as &lt;Null&gt; and other values are trimmed.
    ''' </summary>
    Function GetMetadataFromRow(pRow As ESRI.ArcGIS.Geodatabase.IRow, Optional bSrcCite As Boolean = False) As String
        Try
            Dim i As Integer
            Dim sMetaFieldName As String
            Dim sMetaFieldVal As String
            Dim sMetadata As String

            ' Example: fields OBJECTID, SOURCE="abc " and STATUS=null give "SOURCE:  abc" and
            ' "STATUS:  <Null>", each followed by a blank line.
            For i = 1 To pRow.Fields.FieldCount - 1 'first field is always an objectid field

                sMetaFieldName = pRow.Fields.Field(i).Name & ":  "
                If IsDBNull(pRow.Value(i)) Then
                    sMetaFieldVal = "<Null>"
                Else
                    sMetaFieldVal = Trim(CStr(pRow.Value(i)))
                End If

                If bSrcCite Then
                    sMetadata = sMetadata & "    " & sMetaFieldName & sMetaFieldVal & vbCrLf & vbCrLf
                Else
                    ' sMetadata starts as Nothing, which VB concatenation treats as empty text. A
                    ' row with only field 0 returns Nothing, and callers append that as empty.
                    sMetadata = sMetadata & sMetaFieldName & sMetaFieldVal & vbCrLf & vbCrLf
                End If

            Next

            Return sMetadata

        Catch ex As System.Runtime.InteropServices.COMException
            ' After an error the function falls through and returns Nothing, which appends as
            ' empty text in the callers.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Adds one link row for each process ID in CurrentMetaProcIDList that is not yet paired with
    ''' sPermID. Example: with list {A, B} and A already linked, only a B row is created.
    ''' </summary>
    Sub CalcFeatureToMeta(sPermID As String)
        Dim pRow As ESRI.ArcGIS.Geodatabase.IRow
        Dim sMetaProcID As String

        Try

            ' When sync QC is running, no links are created, even if this sub is called directly.
            If SyncQCIsOn Then Return

            'This is for FeatureToMetadata dbase, which houses comids and metaprocIDs
            For i = 0 To CurrentMetaProcIDList.Count - 1

                sMetaProcID = CurrentMetaProcIDList.Item(i)

                '-------------------- CHECK IF COMID/METAPROCID COMBO EXIST -------------------------------
                '--- Loop thru all metadata records and add all metaprocid to the list
                '--- as there could be multiple records at different times with different meta information
                If FeatureToMetaExists(sMetaProcID, sPermID) Then Continue For

                '--- CreateRow
                '--- Skip this if records already exist
                pRow = Table_FeatureToMetadata.CreateRow
                ' A missing column is skipped, and the row is still stored with that value unset.
                If pRow.Fields.FindField("META_PROCESSID") > -1 Then
                    pRow.Value(pRow.Fields.FindField("META_PROCESSID")) = sMetaProcID
                End If

                If pRow.Fields.FindField("PERMANENT_IDENTIFIER") > -1 Then
                    pRow.Value(pRow.Fields.FindField("PERMANENT_IDENTIFIER")) = sPermID
                End If

                ' Each row is stored at once. An exception stops the loop, but rows already stored
                ' stay, and remaining IDs are not processed.
                pRow.Store()
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRow)
            Next

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Tests whether a link row already pairs this process ID with this identifier. Quotes in both
    ''' values are doubled.
    ''' </summary>
    Function FeatureToMetaExists(sMetaProcID As String, sPermID As String) As Boolean

        Try

            Dim pQF As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter
            pQF.WhereClause = "META_PROCESSID = '" & Replace(sMetaProcID, "'", "''") & "' AND PERMANENT_IDENTIFIER = '" & Replace(sPermID, "'", "''") & "'"

            If Table_FeatureToMetadata.RowCount(pQF) = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            ' An error returns False, so CalcFeatureToMeta goes on to create the row.
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Sets the wait cursor or restores the default cursor by assigning Cursor.Current.
    ''' </summary>
    Sub SetHourglass(bOn As Boolean)

        If bOn Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If

    End Sub

End Module
