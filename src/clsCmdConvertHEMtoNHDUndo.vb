' Provides an ArcCatalog command, also callable directly through CallUndoConversion, that rolls
' back what a HEM-to-NHD conversion wrote into a selected geodatabase. Both entry points run the
' same checks in the same order: the HEM_EVENT_TABLES table must exist, at least one of its rows
' must carry a HEMtoNHDDate, and the user must confirm. UndoConvertHEMToNHD then works inside one
' edit session. It replaces the converted point, line and area event features with their _Backup
' copies, cleans metadata and the processing organization parameter, and clears the dates.
' Progress lines accumulate in m_sSummaryText and are shown in a report dialog at the end.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry


''' <summary>
''' Exposed to COM under the ClassId, InterfaceId and EventsId constants below and the ProgId given
''' here; the registration functions add the class to the ArcCatalog (Gx) command category so it can
''' be placed on catalog toolbars.
''' </summary>
<ComClass(clsCmdConvertHEMtoNHDUndo.ClassId, clsCmdConvertHEMtoNHDUndo.InterfaceId, clsCmdConvertHEMtoNHDUndo.EventsId), _
ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdConvertHEMtoNHDUndo")> _
Public NotInheritable Class clsCmdConvertHEMtoNHDUndo
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    ''' <summary>
    ''' Database chosen in the catalog tree, refreshed every time Enabled is read; OnClick takes its
    ''' first workspace check from here, so it relies on Enabled having run against the current
    ''' selection.
    ''' </summary>
    Private m_pGxDatabase As IGxDatabase
    ''' <summary>
    ''' Host application, taken from the OnCreate hook or from the CallUndoConversion argument;
    ''' Enabled and OnClick need it to be an IGxApplication, and its hWnd parents the summary
    ''' dialog.
    ''' </summary>
    Private m_pApp As IApplication
    ''' <summary>
    ''' Report text built up across one run: the entry point writes the header and start time,
    ''' UndoConvertHEMToNHD appends one line per completed step, and the end time is added only on
    ''' success.
    ''' </summary>
    Private m_sSummaryText As String
    ''' <summary>
    ''' The HEM_EVENT_TABLES table, opened by the entry point before CheckForHEMConversion and
    ''' ResetHEMtoNHDDateField run, since both use it without opening it themselves.
    ''' </summary>
    Private m_pHEMEventTables As ITable

#Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identities; registered clients and category entries refer to these values, so
    ''' changing them makes the command a different COM class.
    ''' </summary>
    Public Const ClassId As String = "36DD1DCF-DE0F-466C-BCCB-57AAB8D52ECC"
    Public Const InterfaceId As String = "5F32DE4C-EE53-4FE7-B9EB-32389C186864"
    Public Const EventsId As String = "75E1C52A-19EF-4ECC-BA39-C67886A229DC"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Invoked when the assembly is registered for COM; ComVisible(False) keeps the method itself
    ''' out of the COM interface.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are format escapes, so a GUID g yields the key
        ' HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.GxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds exactly the same key as registration so that the entry removed is the one that
        ' was added.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.GxCommands.Unregister(regKey)
    End Sub
#End Region
#End Region

    Public Sub New()

        ' Category, caption, message and tooltip are the texts the framework shows for the
        ' command; m_name is its internal command name.
        MyBase.m_category = "HEM" ' localizable text 
        MyBase.m_caption = "Rolls back the changes to the NHD dataset made by the Convert HEM to NHD tool." ' localizable text 
        MyBase.m_message = "Undo Convert HEM to NHD" '  localizable 
        MyBase.m_toolTip = "Undo Convert HEM to NHD" '  localizable 
        MyBase.m_name = "ConvertHEMtoNHDUndo"

        Try
            ' The icon is an embedded resource named after the class, here
            ' clsCmdConvertHEMtoNHDUndo.bmp, looked up relative to this type. If it is missing the
            ' error is only traced and the command still loads without a bitmap.
            Dim bitmapResourceName = Me.GetType().Name & ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    ''' <summary>
    ''' Evaluated repeatedly by the framework. It clears m_pGxDatabase first and sets it again only
    ''' when the catalog selection is a database, so a stale selection never survives; a missing
    ''' hook, a host other than ArcCatalog or any exception leaves the command disabled.
    ''' </summary>
    Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim bEnable As Boolean = False

                m_pGxDatabase = Nothing
                If m_pApp Is Nothing Then Return False

                If TypeOf m_pApp Is IGxApplication Then
                    Dim pApp As IGxApplication = m_pApp
                    Dim pObj As IGxObject = pApp.SelectedObject
                    If TypeOf pObj Is IGxDatabase Then
                        m_pGxDatabase = pObj
                        bEnable = True
                    End If
                Else
                    '..ArcMap not supported
                End If

                Return bEnable
            Catch ex As System.Runtime.InteropServices.COMException
                Return False
            Catch ex As Exception
                Return False
            Finally
            End Try

        End Get
    End Property

#Region "Undo Convert Function"

    ''' <summary>
    ''' Entry point for callers that already hold a workspace. Nothing for either argument exits
    ''' with the default False before any message; otherwise it runs the same validation,
    ''' confirmation, undo and report sequence as OnClick and returns True only when the undo
    ''' succeeded and the report was shown. Exceptions are swallowed and reported as False.
    ''' </summary>
    Public Function CallUndoConversion(ByVal pWS As IWorkspace, ByVal pApp As IApplication) As Boolean
        Dim pWSExists As IWorkspace2
        Try

            If pWS Is Nothing Then Exit Function
            If pApp Is Nothing Then Exit Function
            m_pApp = pApp

            'check that a valid thing was selected in the catalog
            If IsValidNHDCheckout(pWS) = False Then
                MsgBox("You must select a valid NHD 2.2 database.")
                Return False
            End If

            ' The hourglass is cleared on every exit path by the Finally block, including the
            ' early returns below.
            SetHourglass(True)

            'check if HEM_EVENT_TABLE exists
            Dim pTblExists As Boolean
            pWSExists = pWS
            ' The table is checked by name through IWorkspace2 before GetTableByName opens it, so
            ' a database without HEM data stops here with a message.
            pTblExists = pWSExists.NameExists(esriDatasetType.esriDTTable, "HEM_EVENT_TABLES")
            If pTblExists = False Then
                MsgBox("ERROR: The HEM_EVENT_TABLES table does not exist.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Convert to NHD")
                Return False
            End If
            m_pHEMEventTables = GetTableByName("HEM_EVENT_TABLES", pWS, "")
            Dim FieldCount As Integer
            FieldCount = m_pHEMEventTables.Fields.FieldCount

            Dim bConversionStarted As Boolean = True
            ' CheckForHEMConversion returns True when no HEM event row has a HEMtoNHDDate, meaning
            ' there is nothing to undo; it also returns True when it fails, so an error stops the
            ' tool here as well.
            bConversionStarted = CheckForHEMConversion(pWS)
            If bConversionStarted = True Then
                MsgBox("HEM data has not been converted to NHD format.", MsgBoxStyle.OkOnly, "HEM: Undo Convert HEM to NHD")
                Return False
            End If
            ' Anything but OK, including closing the box, cancels before any data is touched.
            If vbOK <> MsgBox("IMPORTANT: This tool will undo the changes to the NHD data " &
                "that you made with the Convert HEM to NHD Tool." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.OkCancel) Then Return False


            ' The summary restarts on each run, so text from a previous run is discarded.
            m_sSummaryText = "SUMMARY OF UNDO HEM TO NHD CONVERSION"
            m_sSummaryText += vbCrLf & "---------------------------------------------------"
            m_sSummaryText += vbCrLf & "Undo HEM to NHD conversion started at " & Now()
            ' On failure the edit session has already been ended without saving inside
            ' UndoConvertHEMToNHD, so only the cursor and the message remain to handle here.
            If UndoConvertHEMToNHD(pWS) = False Then
                Cursor.Current = Cursors.Default
                MsgBox("UndoConvertHEMtoNHD main function failed!")
                SetHourglass(False)
                Return False
            End If

            MsgBox("Undo HEM to NHD conversion was successful.", MsgBoxStyle.OkOnly, "HEM: Undo Convert HEM to NHD")
            m_sSummaryText += vbCrLf & "Undo HEM to NHD conversion ended at " & Now()

            ' The report is modal and owned by the application window; it is disposed explicitly
            ' because a form shown with ShowDialog is not disposed when it closes.
            Dim frmTextOutput As New frmTextReport
            frmTextOutput.Application = m_pApp
            frmTextOutput.txtTextReport.Text = m_sSummaryText
            frmTextOutput.Text = "HEM: Undo Convert HEM to NHD Summary"
            frmTextOutput.ShowDialog(New Win32Window(m_pApp.hWnd))
            frmTextOutput.Dispose()
            Return True

        Catch ex As System.Runtime.InteropServices.COMException
            SetHourglass(False)
            Return False
        Catch ex As Exception
            SetHourglass(False)
            Return False
        Finally
            SetHourglass(False)
            pWS = Nothing
            pWSExists = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Called once when the framework creates the command. The hook is kept even when it is not an
    ''' ArcCatalog application, but Enabled then reports False because it tests the type again.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        If hook IsNot Nothing Then
            m_pApp = hook

            If TypeOf hook Is IGxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Runs the undo against the database selected in ArcCatalog. It validates the database cached
    ''' by Enabled, then rereads the current selection to get the workspace it actually edits.
    ''' Errors are shown through showErrorMessage instead of being returned, and the hourglass is
    ''' reset in Finally.
    ''' </summary>
    Public Overloads Overrides Sub OnClick()
        Dim pWS As IWorkspace = Nothing
        Try
            ' A False result shows the NHD 2.2 message and stops before the selection is read
            ' again.
            If IsValidNHDCheckout(m_pGxDatabase.Workspace) = False Then
                MsgBox("You must select a valid NHD 2.2 database.")
                Return
            End If
            Dim pGxApp As IGxApplication
            pGxApp = m_pApp
            Dim pGxObj As IGxObject
            pGxObj = pGxApp.SelectedObject

            'get the workspace of the selected database
            Dim pSelectedGx As IGxDatabase
            ' The selection may have changed since Enabled ran; anything but a database stops with
            ' a message.
            If TypeOf pGxObj Is IGxDatabase Then
                pSelectedGx = pGxObj

                pWS = pSelectedGx.Workspace
            Else
                MsgBox("Must select a database.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "HEM: Undo Convert HEM to NHD")
                Return
            End If

            SetHourglass(True)

            'check if HEM_EVENT_TABLE exists
            Dim pWSExists As IWorkspace2
            Dim pTblExists As Boolean
            pWSExists = pWS
            pTblExists = pWSExists.NameExists(esriDatasetType.esriDTTable, "HEM_EVENT_TABLES")
            If pTblExists = False Then
                MsgBox("ERROR: The HEM_EVENT_TABLES table does not exist.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Convert to NHD")
                Return
            End If
            m_pHEMEventTables = GetTableByName("HEM_EVENT_TABLES", pWS, "")
            Dim FieldCount As Integer
            FieldCount = m_pHEMEventTables.Fields.FieldCount

            Dim bConversionStarted As Boolean = True
            bConversionStarted = CheckForHEMConversion(pWS)
            If bConversionStarted = True Then
                MsgBox("HEM data has not been converted to NHD format.", MsgBoxStyle.OkOnly, "HEM: Undo Convert HEM to NHD")
                Return
            End If
            If vbOK <> MsgBox("IMPORTANT: This tool will undo the changes to the NHD data " &
                "that you made with the Convert HEM to NHD Tool." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.OkCancel) Then Return


            m_sSummaryText = "SUMMARY OF UNDO HEM TO NHD CONVERSION"
            m_sSummaryText += vbCrLf & "---------------------------------------------------"
            m_sSummaryText += vbCrLf & "Undo HEM to NHD conversion started at " & Now()
            ' Same sequence as CallUndoConversion: header and start time first, then the undo, and
            ' the report only when it succeeds.
            If UndoConvertHEMToNHD(pWS) = False Then
                Cursor.Current = Cursors.Default
                MsgBox("UndoConvertHEMtoNHD main function failed!")
                SetHourglass(False)
                Return
            End If

            MsgBox("Undo HEM to NHD conversion was successful.", MsgBoxStyle.OkOnly, "HEM: Undo Convert HEM to NHD")
            m_sSummaryText += vbCrLf & "Undo HEM to NHD conversion ended at " & Now()

            Dim frmTextOutput As New frmTextReport
            frmTextOutput.Application = m_pApp
            frmTextOutput.txtTextReport.Text = m_sSummaryText
            frmTextOutput.Text = "HEM: Undo Convert HEM to NHD Summary"
            frmTextOutput.ShowDialog(New Win32Window(m_pApp.hWnd))
            frmTextOutput.Dispose()
            'update completed

            'cleanup
            SetHourglass(False)
        Catch ex As System.Runtime.InteropServices.COMException
            ' COM errors and other errors are reported under different titles; the hourglass is
            ' reset in the handler and again in Finally.
            showErrorMessage(True, ex, "COM Error.", Nothing)
            SetHourglass(False)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            SetHourglass(False)
        Finally
            SetHourglass(False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a nullable date field HEMtoNHDDate to HEM_EVENT_TABLES when it is missing, so the query
    ''' below always has a column to test, then counts rows whose date is set. Example: with 3 dated
    ''' rows it returns False and the undo may proceed; with none it returns True. Errors are shown
    ''' and also return True, which callers treat as nothing to undo.
    ''' </summary>
    Private Function CheckForHEMConversion(pWorkspace As IWorkspace) As Boolean
        'check if any HEM features have been migrated yet. If a HEMtoNHDDate has been entered already then by definition,
        'Convert HEM to NHD function must have already built the NHDReplace feature classes and
        'we cannot let the user redo the conversion without first undoing any previous conversion.
        Dim pFields As IFields
        Dim qf As IQueryFilter
        Dim pFieldEdit As IFieldEdit
        Dim pField As IField
        Dim pFieldsEdit As IFieldsEdit
        Dim pSelSet As ISelectionSet

        Try
            pFields = m_pHEMEventTables.Fields
            Dim iHEMEventFieldIDX As Integer = pFields.FindField("HEMtoNHDDate")
            If iHEMEventFieldIDX = -1 Then
                pField = New Field
                pFieldsEdit = pFields
                pFieldEdit = pField
                pFieldEdit.Name = "HEMtoNHDDate"
                pFieldEdit.Type = esriFieldType.esriFieldTypeDate
                pFieldEdit.IsNullable = True
                m_pHEMEventTables.AddField(pField)
            End If
            qf = New QueryFilter
            qf.WhereClause = "HEMtoNHDDate IS NOT NULL"
            ' The selection is used only for its count.
            pSelSet = m_pHEMEventTables.Select(qf, esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.esriSelectionOptionNormal, pWorkspace)
            Dim iSelCount As Integer
            iSelCount = pSelSet.Count

            If iSelCount > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return True
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return True
        Finally
            pFieldsEdit = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Sets HEMtoNHDDate back to null on every row of HEM_EVENT_TABLES, the last data step of the
    ''' undo, so that CheckForHEMConversion later finds no dated rows. It runs inside the edit
    ''' session of UndoConvertHEMToNHD, so its row writes are saved or discarded together with the
    ''' rest.
    ''' </summary>
    Private Function ResetHEMtoNHDDateField() As Boolean
        'clear out the data we stored in this temp field in the ConvertHEMtoNHD tool
        Dim pCursor As ICursor
        Dim pRow As IRow

        Try
            ' A Nothing filter returns every row; recycling is off, so each NextRow yields a
            ' separate row object that can be stored.
            pCursor = m_pHEMEventTables.Search(Nothing, False)
            pRow = pCursor.NextRow
            While pRow IsNot Nothing
                ' The field index is looked up again for each row; the field exists because
                ' CheckForHEMConversion added it if it was missing.
                pRow.Value(m_pHEMEventTables.Fields.FindField("HEMtoNHDDate")) = DBNull.Value
                pRow.Store()
                pRow = pCursor.NextRow
            End While

            Return True
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
            System.GC.Collect()
        End Try
    End Function
    ''' <summary>
    ''' Performs the rollback in a fixed order: point, line and area event feature classes, then
    ''' metadata, processing parameters and the HEMtoNHDDate values. Only when every step succeeds
    ''' are the operation and edit session stopped with saving; any False result or exception
    ''' returns False and nothing is saved.
    ''' </summary>
    Private Function UndoConvertHEMToNHD(pFeatWorkspace As IFeatureWorkspace) As Boolean
        Dim pWSEdit As IWorkspaceEdit
        Dim pWorkspace As IWorkspace
        Try
            ' The same workspace object is used through three interfaces: IWorkspace2 for name
            ' checks, IWorkspaceEdit for the edit session and IFeatureWorkspace for opening
            ' classes.
            pWorkspace = pFeatWorkspace
            Dim pWorkspace2 As IWorkspace2
            pWorkspace2 = pFeatWorkspace
            pWSEdit = pFeatWorkspace
            ' The edit session is started with undo/redo enabled and wrapped in one edit
            ' operation. The catch blocks and the Finally stop editing without saving, so an
            ' exception or an early return discards every change made so far.
            pWSEdit.StartEditing(True)
            pWSEdit.StartEditOperation()

            'buffers for input and output row values
            Dim pOutBuffer As IFeatureBuffer
            Dim pInsertCursor As IFeatureCursor

            'restore the three event feature classes from their backups
            Dim pEventFC As IFeatureClass
            Dim pEventFCBackup As IFeatureClass
            Dim pEventQF As IQueryFilter
            ' Each event class is processed only when it exists; its _Backup class is opened
            ' without a separate existence check.
            If pWorkspace2.NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, "NHDPointEventFC") Then
                pEventFCBackup = GetFCByName2("NHDPointEventFC_Backup", pFeatWorkspace, "")
                pEventFC = GetFCByName2("NHDPointEventFC", pFeatWorkspace, "")

                pEventQF = New QueryFilter
                ' Features with a Permanent_Identifier are deleted through an update cursor and
                ' the identified backup features are then inserted, so rows whose
                ' Permanent_Identifier is null stay as they were.
                pEventQF.WhereClause = "Permanent_Identifier is not null"
                Dim pFeatureCursor As IFeatureCursor
                pFeatureCursor = pEventFC.Update(pEventQF, False)
                Dim pFeature As IFeature
                pFeature = pFeatureCursor.NextFeature
                While pFeature IsNot Nothing
                    pFeatureCursor.DeleteFeature
                    pFeature = pFeatureCursor.NextFeature
                End While

                ' Dropping the cursor and forcing a collection lets its COM object be released
                ' before the insert cursor opens on the same class.
                pFeatureCursor = Nothing
                System.GC.Collect()

                'get old values out of the Backup fc and put them back into the real fc
                Dim pBackupQF As IQueryFilter
                pBackupQF = New QueryFilter
                pBackupQF.WhereClause = "Permanent_Identifier is not null"
                Dim pFCBackupCursor As IFeatureCursor
                ' pBackupQF selects every backup feature that has a Permanent_Identifier, and each
                ' of those is read and copied.
                pFCBackupCursor = pEventFCBackup.Search(pBackupQF, False)

                ' Insert(True) buffers the inserts, so the Flush below writes whatever is still
                ' buffered; a fresh feature buffer is created for each copied feature.
                pInsertCursor = pEventFC.Insert(True)
                'transfer all values from Backup fc
                pFeature = pFCBackupCursor.NextFeature
                While pFeature IsNot Nothing
                    pOutBuffer = pEventFC.CreateFeatureBuffer
                    ' A failed copy ends the whole undo, not just this feature class.
                    If Not CopyFeature(pFeature, pOutBuffer, False) Then Return False
                    pInsertCursor.InsertFeature(pOutBuffer)
                    pFeature = pFCBackupCursor.NextFeature
                End While

                pInsertCursor.Flush()
                pInsertCursor = Nothing
                System.GC.Collect()

                m_sSummaryText += vbCrLf & "Completed rolling back changes to NHDPointEventFC"
            End If

            ' Same delete-then-restore steps as for points, applied to line events.
            If pWorkspace2.NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, "NHDLineEventFC") Then
                pEventFCBackup = GetFCByName2("NHDLineEventFC_Backup", pFeatWorkspace, "")
                pEventFC = GetFCByName2("NHDLineEventFC", pFeatWorkspace, "")

                pEventQF = New QueryFilter
                pEventQF.WhereClause = "Permanent_Identifier is not null"
                Dim pFeatureCursor As IFeatureCursor
                pFeatureCursor = pEventFC.Update(pEventQF, False)
                Dim pFeature As IFeature
                pFeature = pFeatureCursor.NextFeature
                While pFeature IsNot Nothing
                    pFeatureCursor.DeleteFeature
                    pFeature = pFeatureCursor.NextFeature
                End While

                pFeatureCursor = Nothing
                System.GC.Collect()

                'get old values out of the Backup fc and put them back into the real fc
                Dim pBackupQF As IQueryFilter
                pBackupQF = New QueryFilter
                pBackupQF.WhereClause = "Permanent_Identifier is not null"
                Dim pFCBackupCursor As IFeatureCursor
                pFCBackupCursor = pEventFCBackup.Search(pBackupQF, False)

                pInsertCursor = pEventFC.Insert(True)
                'transfer all values from Backup fc 
                pFeature = pFCBackupCursor.NextFeature
                While pFeature IsNot Nothing
                    pOutBuffer = pEventFC.CreateFeatureBuffer
                    If Not CopyFeature(pFeature, pOutBuffer, False) Then Return False
                    pInsertCursor.InsertFeature(pOutBuffer)
                    pFeature = pFCBackupCursor.NextFeature
                End While

                pInsertCursor.Flush()
                pInsertCursor = Nothing
                System.GC.Collect()
                m_sSummaryText += vbCrLf & "Completed rolling back changes to NHDLineEventFC"
            End If

            ' Same steps for area events; a class absent from the database is skipped and gets no
            ' summary line.
            If pWorkspace2.NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, "NHDAreaEventFC") Then
                pEventFCBackup = GetFCByName2("NHDAreaEventFC_Backup", pFeatWorkspace, "")
                pEventFC = GetFCByName2("NHDAreaEventFC", pFeatWorkspace, "")

                pEventQF = New QueryFilter
                pEventQF.WhereClause = "Permanent_Identifier is not null"
                Dim pFeatureCursor As IFeatureCursor
                pFeatureCursor = pEventFC.Update(pEventQF, False)
                Dim pFeature As IFeature
                pFeature = pFeatureCursor.NextFeature
                While pFeature IsNot Nothing
                    pFeatureCursor.DeleteFeature
                    pFeature = pFeatureCursor.NextFeature
                End While

                pFeatureCursor = Nothing
                System.GC.Collect()

                'get old values out of the Backup fc and put them back into the real fc
                Dim pBackupQF As IQueryFilter
                pBackupQF = New QueryFilter
                pBackupQF.WhereClause = "Permanent_Identifier is not null"
                Dim pFCBackupCursor As IFeatureCursor
                pFCBackupCursor = pEventFCBackup.Search(pBackupQF, False)

                pInsertCursor = pEventFC.Insert(True)
                'transfer all values from Backup fc
                pFeature = pFCBackupCursor.NextFeature
                While pFeature IsNot Nothing
                    pOutBuffer = pEventFC.CreateFeatureBuffer
                    If Not CopyFeature(pFeature, pOutBuffer, False) Then Return False
                    pInsertCursor.InsertFeature(pOutBuffer)
                    pFeature = pFCBackupCursor.NextFeature
                End While

                pInsertCursor.Flush()
                pInsertCursor = Nothing
                System.GC.Collect()
                m_sSummaryText += vbCrLf & "Completed rolling back changes to NHDAreaEventFC"
            End If

            'clean the metadata records that were inserted
            Dim bMetadataCleaned As Boolean
            bMetadataCleaned = RemoveHEMMetadataToNHD(pFeatWorkspace)
            ' A failed metadata cleanup shows its own message and ends the undo with False.
            If bMetadataCleaned = False Then
                MsgBox("Delete Metadata function failed!")
                Return False
            End If
            m_sSummaryText += vbCrLf & "Cleaned up the NHD Metadata tables."

            'reset the processing organization in NHDProcessingParameters
            If UpdateNHDProcessingParameters(pFeatWorkspace) = False Then
                ' The processing parameter row is written inside this edit session, so when this
                ' step fails the restored features are discarded along with it.
                MsgBox("UpdateNHDProcessingParameters function failed!")
                Return False
            End If
            m_sSummaryText += vbCrLf & "Cleaned up the NHD Processing Parameters table."

            'clear the conversion dates in the HEM_EVENT_TABLES
            If ResetHEMtoNHDDateField() = False Then Return False

            ' Stopping the operation and then the session with True is the only path that saves.
            pWSEdit.StopEditOperation()
            pWSEdit.StopEditing(True)

            Return True

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            pWSEdit.StopEditOperation()
            pWSEdit.StopEditing(False)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            pWSEdit.StopEditOperation()
            pWSEdit.StopEditing(False)
            Return False
        Finally
            ' Reached with editing still active only after an early return; after a save or a
            ' catch block IsBeingEdited is already False and this is skipped.
            If pWSEdit IsNot Nothing AndAlso pWSEdit.IsBeingEdited() Then
                pWSEdit.AbortEditOperation()
                pWSEdit.StopEditing(False)
            End If
            pWorkspace = Nothing
            System.GC.Collect()
        End Try
    End Function
    ''' <summary>
    ''' Sets the ParameterValue of the Processing_Organization row in NHDProcessingParameters to a
    ''' single space. It requires exactly one such row: with 0 or 2 matches it returns False, which
    ''' makes UndoConvertHEMToNHD abandon the whole undo.
    ''' </summary>
    Private Function UpdateNHDProcessingParameters(pWorkspace As IWorkspace) As Boolean
        'find the Processing_Organization row in the NHDProcessingParameters table and clear its value
        Dim pNHDProcessingParametersTable As ITable
        Dim pQF As IQueryFilter
        Dim pSelSet As ISelectionSet
        Dim pCursor As ICursor
        Dim pRow As IRow

        Try
            'update the processingOrganization value
            pNHDProcessingParametersTable = GetTableByName("NHDProcessingParameters", pWorkspace, "")

            pQF = New ESRI.ArcGIS.Geodatabase.QueryFilter
            pQF.WhereClause = "ParameterName = 'Processing_Organization'"
            pSelSet = pNHDProcessingParametersTable.Select(pQF, esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.esriSelectionOptionNormal, pWorkspace)
            If pSelSet.Count = 1 Then
                ' The selection's own cursor reads the one selected row; a Nothing filter takes
                ' the whole selection.
                pSelSet.Search(Nothing, False, pCursor)
                pRow = pCursor.NextRow
                ' A single space is written rather than null, so the parameter holds a blank value
                ' after the undo.
                pRow.Value(pNHDProcessingParametersTable.Fields.FindField("ParameterValue")) = " "
                pRow.Store()
            Else
                Return False
            End If

            Return True

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
            System.GC.Collect()
        End Try
    End Function

#End Region

End Class
