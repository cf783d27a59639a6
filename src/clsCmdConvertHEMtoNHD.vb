Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms
Imports System.Diagnostics

<Guid("C8026D28-DDCF-4BFF-964B-2494724287CC")> _
<ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdConvertHEMtoNHD")> _
Public NotInheritable Class clsCmdConvertHEMtoNHD
    Inherits BaseCommand

    Private m_pApp As IApplication
    Private m_pGxDatabase As IGxDatabase
    Private m_pWorkspace As IWorkspace
    Private m_pHEMEventTables As ITable

    Private m_sSummaryText As String
    Private m_sGeomType As String
    Private m_List_ChangedPermID As List(Of String)

    ' The CLSID and ProgID for toolbars and commands listed in .ESRI.xml files
    Public Const ClassId As String = "C8026D28-DDCF-4BFF-964B-2494724287CC"
    Public Const InterfaceId As String = "74415285-84ED-498C-B643-669A3D3239FE"
    Public Const EventsId As String = "4B495223-05E7-4E7C-BB6E-8E437DF3B57F"

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registers the class in the GxCommands category so the catalog application can list the
        ' command.
        GxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        GxCommands.Unregister(regKey)
    End Sub

    Public Sub New()
        MyBase.m_category = "PNW HEM Tools"
        MyBase.m_caption = "Convert HEM to NHD"
        MyBase.m_message = "Convert HEM to NHD"
        MyBase.m_toolTip = "Convert HEM to NHD"
        MyBase.m_name = "Convert HEM to NHD"

        Try
            ' The bitmap is an embedded resource named after the class, clsCmdConvertHEMtoNHD.bmp.
            ' If it is missing, the command still loads, only without an icon.
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim bEnable As Boolean = False
                ' The cached database is cleared on every query, so it only holds a database that
                ' was selected when Enabled last ran.
                m_pGxDatabase = Nothing
                If Not m_pApp Is Nothing Then
                    If TypeOf m_pApp Is IGxApplication Then
                        Dim pGxApplication As IGxApplication
                        pGxApplication = CType(m_pApp, IGxApplication)

                        Dim pGxObject As IGxObject
                        pGxObject = pGxApplication.SelectedObject

                        If TypeOf pGxObject Is IGxDatabase Then
                            m_pGxDatabase = CType(pGxObject, IGxDatabase)
                            bEnable = True
                        End If
                    Else

                    End If
                End If
                ' On an exception this assignment is skipped and the property returns False.
                Enabled = bEnable
            Catch eCom As COMException
                showErrorMessage(True, eCom, "COM Error.", Nothing)
            Catch eProd As Exception
                showErrorMessage(True, eProd, "HEM Error", Nothing)
            Finally
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            m_pApp = hook

            If TypeOf hook Is IGxApplication Then
                ' Only a catalog application (IGxApplication) sets m_enabled to True.
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            ' m_pGxDatabase is read below without a null check; only Enabled sets it.
            m_List_ChangedPermID = New List(Of String)

            'Ensure that the database is actually a valid NHD database
            If IsValidNHDCheckout(m_pGxDatabase.Workspace) = False Then
                MsgBox("You must select a valid NHD 2.2 database.")
                Exit Sub
            End If

            Dim pGxApplication As IGxApplication
            Dim pGxObject As IGxObject
            Dim pGxDatabase As IGxDatabase
            Dim pWorkspace As IWorkspace = Nothing

            'Get selected database
            pGxApplication = m_pApp
            ' The selection is read again here, and the conversion uses this workspace rather than
            ' the cached one.
            pGxObject = pGxApplication.SelectedObject

            If TypeOf pGxObject Is IGxDatabase Then
                pGxDatabase = CType(pGxObject, IGxDatabase)
                pWorkspace = pGxDatabase.Workspace

                'Set the table object to the selected table
                Dim pWorkspace2 As IWorkspace2 = CType(pWorkspace, IWorkspace2)
                Dim bHEMExists As Boolean = pWorkspace2.NameExists(esriDatasetType.esriDTTable, "HEM_EVENT_TABLES")

                If bHEMExists = False Then
                    MsgBox("ERROR: The HEM_EVENT_TABLES table does not exist.", MsgBoxStyle.Critical, "Convert to NHD")
                    Exit Sub
                Else
                    m_pHEMEventTables = GetTableByName("HEM_EVENT_TABLES", pWorkspace, "")
                End If
                'Sample Dates ---------------------------------------------------------
                'Determine whether the HEM data has already been converted to NHD format
                Dim bDataAlreadyConverted As Boolean = True
                bDataAlreadyConverted = CheckForHEMConversion()
                ' False means the data was already converted or the check itself failed.
                If bDataAlreadyConverted = False Then
                    MsgBox("HEM data has already been converted to NHD format.  You may not convert again.", MsgBoxStyle.OkOnly, "HEM: Convert HEM to NHD")
                    Exit Sub
                End If
                '----------------------------------------------------------------------
                'Warn that the user will not be able to edit the HEM Event Tables once converted.
                If vbOK = MsgBox("IMPORTANT: You will not be able to edit the HEM event tables once they have been converted to NHD format." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.OkCancel) Then

                    'Sample Dates --------------------------------------------------------------------------------------------------------
                    'Initialize the text summary
                    m_sSummaryText = "SUMMARY OF HEM TO NHD CONVERSION"
                    m_sSummaryText += vbCrLf + "---------------------------------------------------"
                    ' Now is joined with &, so the time is written in the current culture's
                    ' format.
                    m_sSummaryText += vbCrLf + "HEM to NHD conversion started at " & Now

                    'Perform the conversion --------------------------------------------------------------------------------------------
                    Dim bGoodConversion As Boolean = ConvertHEMToNHD(pWorkspace)
                    If bGoodConversion = False Then
                        'The user has already been notified of the error, so just exit.
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                        MsgBox("ConvertHEMtoNHD main function failed!")

                        ' Clearing the dates after a failure lets the user run the conversion
                        ' again.
                        ResetHEMtoNHDDateField()
                        Exit Sub
                    Else
                        'Notify that the conversion was completed.
                        MsgBox("HEM to NHD conversion was successful.", MsgBoxStyle.OkOnly, "HEM: Convert HEM to NHD")

                        'Sample Dates -------------------------------------------------------------------------------------------------------
                        'Add the date-time stamp to the summary text
                        m_sSummaryText += vbCrLf + "HEM to NHD conversion ended at " & Now

                        'Display the summary message
                        Dim fFCRep As New frmTextReport
                        fFCRep.Application = m_pApp
                        fFCRep.txtTextReport.Text = m_sSummaryText
                        fFCRep.Text = "HEM: Convert HEM to NHD Summary"
                        ' Win32Window makes the report modal to the application window.
                        fFCRep.ShowDialog(New Win32Window(m_pApp.hWnd))
                        fFCRep.Dispose()

                    End If
                Else
                    'If they selected no, just exit.
                    Exit Sub
                End If
            Else
                MsgBox("Must select a database.", MsgBoxStyle.Information, "HEM: Convert HEM to NHD")
            End If

        Catch eCom As COMException
            showErrorMessage(True, eCom, "COM Error.", Nothing)
        Catch eProd As Exception
            showErrorMessage(True, eProd, "HEM Error", Nothing)
        End Try
    End Sub

    Public Function CallHEM2NHD(ByVal pWS As IWorkspace, ByVal pApp As IApplication) As Boolean
        Try
            ' Same flow as OnClick for callers that supply their own workspace and application.
            ' Every refusal returns False, and exceptions are swallowed without a message.
            If pWS Is Nothing Then Return False

            If pApp Is Nothing Then Exit Function
            m_pApp = pApp

            'Ensure that the database is actually a valid NHD database
            If IsValidNHDCheckout(pWS) = False Then
                MsgBox("You must select a valid NHD 2.2 database.")
                Exit Function
            End If
            ' An existing list is kept, so identifiers from an earlier call on this instance are
            ' also passed to the metadata copy.
            If m_List_ChangedPermID Is Nothing Then m_List_ChangedPermID = New List(Of String)

            'Set the table object to the selected table
            Dim pWorkspace2 As IWorkspace2 = CType(pWS, IWorkspace2)
            Dim bHEMExists As Boolean = pWorkspace2.NameExists(esriDatasetType.esriDTTable, "HEM_EVENT_TABLES")

            If bHEMExists = False Then
                MsgBox("ERROR: The HEM_EVENT_TABLES table does not exist.", MsgBoxStyle.Critical, "Convert to NHD")
                Exit Function
            Else
                m_pHEMEventTables = GetTableByName("HEM_EVENT_TABLES", pWS, "")
            End If
            'Sample Dates ---------------------------------------------------------
            'Determine whether the HEM data has already been converted to NHD format
            Dim iHEMTablesFieldCount As Integer = m_pHEMEventTables.Fields.FieldCount
            Dim bDataAlreadyConverted As Boolean = True
            bDataAlreadyConverted = CheckForHEMConversion()
            If bDataAlreadyConverted = False Then
                MsgBox("HEM data has already been converted to NHD format.  You may not convert again.", MsgBoxStyle.OkOnly, "HEM: Convert HEM to NHD")
                Exit Function
            End If
            '----------------------------------------------------------------------
            'Warn that the user will not be able to edit the HEM Event Tables once converted.
            If vbOK = MsgBox("IMPORTANT: You will not be able to edit the HEM event tables once they have been converted to NHD format." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.OkCancel) Then

                'Sample Dates --------------------------------------------------------------------------------------------------------
                'Initialize the text summary
                m_sSummaryText = "SUMMARY OF HEM TO NHD CONVERSION"
                m_sSummaryText += vbCrLf + "---------------------------------------------------"
                m_sSummaryText += vbCrLf + "HEM to NHD conversion started at " & Now

                'Perform the conversion --------------------------------------------------------------------------------------------
                Dim bGoodConversion As Boolean = ConvertHEMToNHD(pWS)
                If bGoodConversion = False Then
                    'The user has already been notified of the error, so just exit.
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                    MsgBox("ConvertHEMtoNHD main function failed!")

                    ResetHEMtoNHDDateField()
                    Return False
                Else
                    'Notify that the conversion was completed.
                    MsgBox("HEM to NHD conversion was successful.", MsgBoxStyle.OkOnly, "HEM: Convert HEM to NHD")

                    'Sample Dates -------------------------------------------------------------------------------------------------------
                    'Add the date-time stamp to the summary text
                    m_sSummaryText += vbCrLf + "HEM to NHD conversion ended at " & Now

                    'Display the summary message
                    Dim fFCRep As New frmTextReport
                    fFCRep.Application = m_pApp
                    fFCRep.txtTextReport.Text = m_sSummaryText
                    fFCRep.Text = "HEM: Convert HEM to NHD Summary"
                    fFCRep.ShowDialog(New Win32Window(m_pApp.hWnd))
                    fFCRep.Dispose()

                    Return True
                End If
            End If

            Return False
        Catch eCom As COMException
            Return False
        Catch eProd As Exception
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Converts selected feature class to EVENT_NAME feature classes specified in HEM_EVENT_TABLES
    ''' </summary>
    ''' <param name="pFeatWorkspace">Workspace containing feature classes.</param>
    ''' <returns>True on completion.</returns>
    Public Function ConvertHEMToNHD(ByVal pFeatWorkspace As IFeatureWorkspace) As Boolean
        Dim pWorkspaceEdit As IWorkspaceEdit = Nothing
        Try
            Dim pWorkspace2 As IWorkspace2 = CType(pFeatWorkspace, IWorkspace2)
            m_pWorkspace = CType(pFeatWorkspace, IWorkspace)
            ' All three classes and their date stamps share one edit session and one edit
            ' operation. The changes are saved only by StopEditing(True), after every class has
            ' succeeded; the Finally discards them after an early return or an error.
            CType(pFeatWorkspace, IWorkspaceEdit).StartEditing(True)
            pWorkspaceEdit = CType(pFeatWorkspace, IWorkspaceEdit)
            pWorkspaceEdit.StartEditOperation()

            'Set the hard-coded information to vars
            Dim sNHDPointEventFC As String = "NHDPointEventFC"
            Dim sNHDLineEventFC As String = "NHDLineEventFC"
            Dim sNHDAreaEventFC As String = "NHDAreaEventFC"
            Dim sHEMPointEventFC As String = "HEMPointEventFC"
            Dim sHEMLineEventFC As String = "HEMLineEventFC"
            Dim sHEMAreaEventFC As String = "HEMAreaEventFC"

            'Put the FCs to be converted into a dictionary object to be used for later processing
            Dim pDictEventFCs As New Dictionary(Of String, String)
            ' Key is the NHD target class and value the HEM source class; Dictionary.Add rejects a
            ' duplicate key.
            pDictEventFCs.Add(sNHDPointEventFC, sHEMPointEventFC)
            pDictEventFCs.Add(sNHDLineEventFC, sHEMLineEventFC)
            pDictEventFCs.Add(sNHDAreaEventFC, sHEMAreaEventFC)

            'Process each feature class found in the pDictEventFCs dictionary object
            Dim sGeomType As String
            For Each kvp As KeyValuePair(Of String, String) In pDictEventFCs
                ' Only the NHD class name is checked for existence; the HEM class named by the
                ' value is opened without a check.
                If pWorkspace2.NameExists(esriDatasetType.esriDTFeatureClass, kvp.Key) = True Then
                    Dim pFC_NHD As IFeatureClass = GetFCByName(kvp.Key, pFeatWorkspace)
                    Dim pFC_HEM As IFeatureClass = GetFCByName(kvp.Value, pFeatWorkspace)

                    ' The keys are fixed, so one of these cases always sets sGeomType.
                    Select Case kvp.Key
                        Case "NHDPointEventFC"
                            sGeomType = "point"
                        Case "NHDLineEventFC"
                            sGeomType = "line"
                        Case "NHDAreaEventFC"
                            sGeomType = "area"
                    End Select

                    If MoveDataFromHEMToNHD(pFC_HEM, pFC_NHD, kvp.Value, sGeomType) = False Then
                        Return False
                    End If
                Else
                    'Sample Dates ----------------------------------------------------------------------------------------------------
                    'Add to summary text
                    m_sSummaryText += vbCrLf + String.Format("There was not a {0} feature class to convert.", kvp.Value)
                End If
            Next

            ' Runs once, after all three classes, with every Permanent_Identifier that was added
            ' or changed; skipped when nothing changed.
            If m_List_ChangedPermID.Count > 0 Then CopyHEMToNHDRelatedMetadata(m_List_ChangedPermID, pFeatWorkspace)

            'Sample Dates -------------------------------------------------------------------------------------------------------
            pWorkspaceEdit.StopEditOperation()
            pWorkspaceEdit.StopEditing(True)

            Return True
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
            If pWorkspaceEdit IsNot Nothing AndAlso pWorkspaceEdit.IsBeingEdited() Then
                pWorkspaceEdit.AbortEditOperation()
                pWorkspaceEdit.StopEditing(False)
            End If
        End Try
    End Function
    Private Function MoveDataFromHEMToNHD(ByVal pFC_HEM As IFeatureClass, ByVal pFC_NHD As IFeatureClass, ByVal sName_EventFC_HEM As String, ByVal sGeomType As String) As Boolean
        ' m_sGeomType must be set before the helpers run, because each writes it into its summary
        ' line. The steps run in a fixed order, and each must return True before the next starts.
        ' The first failure shows a message naming the geometry type, for example "line deletions
        ' failed!". It then returns False before the date is stamped in HEM_EVENT_TABLES.
        Try
            '   ***Sample Dates***
            m_sGeomType = sGeomType

            'Move data from the HEM feature class to the NHD feature class
            '1)  Delete any NHD features from NHD that are no longer in HEM
            If DeleteFromNHD(pFC_HEM, pFC_NHD) = False Then
                System.Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox(String.Format("{0} deletions failed!", sGeomType))
                Return False
            End If

            '2)  Modify any existing NHD feature that segment length has changed in HEM
            If UpdateNHDFromHEM(pFC_HEM, pFC_NHD) = False Then
                System.Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox(String.Format("{0} modifications failed!", sGeomType))
                Return False
            End If

            '3)  Add any new HEM features to NHD
            If AddToNHD(pFC_HEM, pFC_NHD) = False Then
                System.Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox(String.Format("{0} additions failed!", sGeomType))
                Return False
            End If

            '4)  Update HEM_EVENT_TABLES with the current date
            If UpdateHEMEventTables(sName_EventFC_HEM) = False Then
                System.Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox("Update of HEM_EVENT_TABLES failed!")
                Return False
            End If

            ' Reached only after the conversion date has been stamped for this event class.
            Return True
        Catch ex As Exception
            ' Wraps the error with the HEM class name. The catch in ConvertHEMToNHD shows it and
            ' returns False, so StopEditing(True) is never reached.
            Throw New System.ApplicationException(String.Format("Unable to move data from HEM to NHD for {0}", sName_EventFC_HEM), ex)
        End Try
    End Function
    Private Function AddToNHD(ByVal pFeatureClass_HEM As IFeatureClass, ByVal pFeatureClass_NHD As IFeatureClass) As Boolean
        Dim iCount_AddedFeatures As Integer = 0
        Dim pQF As New QueryFilterClass
        Try
            'index of Permanent_Identifier in pFeatureClass_HEM
            Dim iIndex_PermID As Integer = pFeatureClass_HEM.FindField("Permanent_Identifier")

            Dim sPermID As String
            Using comReleaser As New ComReleaser
                Dim iFC_HEM As IFeatureCursor = pFeatureClass_HEM.Search(Nothing, False)
                ' Insert(True) asks for a buffered insert cursor, which is why the Flush calls are
                ' needed.
                Dim iFC_NHD As IFeatureCursor = pFeatureClass_NHD.Insert(True)
                comReleaser.ManageLifetime(iFC_HEM)
                comReleaser.ManageLifetime(iFC_NHD)

                'Loop through each HEM feature to see if it exists in NHD
                Dim pFeature_HEM As IFeature = iFC_HEM.NextFeature
                Dim iFeatureCount As Integer = 0
                While (pFeature_HEM IsNot Nothing)

                    'If HEM feature does not exist in NHD then add it
                    sPermID = pFeature_HEM.Value(iIndex_PermID)
                    ' Single quotes are doubled so the value stays one SQL string literal, for
                    ' example O'Neil becomes 'O''Neil'.
                    pQF.WhereClause = String.Format("Permanent_Identifier = '{0}'", Replace(sPermID, "'", "''"))
                    Dim pSelectionSet As ISelectionSet = pFeatureClass_NHD.Select(pQF, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, m_pWorkspace)
                    ' A HEM feature is added only when no NHD feature has its
                    ' Permanent_Identifier; features that already match were handled by
                    ' UpdateNHDFromHEM.
                    If pSelectionSet.Count = 0 Then
                        Dim pFeatureBuffer As IFeatureBuffer = pFeatureClass_NHD.CreateFeatureBuffer
                        CopyFeature(pFeature_HEM, pFeatureBuffer, False)
                        iFC_NHD.InsertFeature(pFeatureBuffer)
                        iFeatureCount += 1
                        ' For 2,500 new features this flushes at 1,000 and 2,000, and the Flush
                        ' after the loop writes the remaining 500.
                        If iFeatureCount > 0 AndAlso (iFeatureCount Mod 1000 = 0) Then iFC_NHD.Flush()
                        ' No Contains check here. UpdateNHDFromHEM has already run for this class
                        ' and queued only identifiers that had an NHD match, so within one class
                        ' the two sets do not overlap.
                        m_List_ChangedPermID.Add(sPermID)
                        iCount_AddedFeatures += 1
                        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatureBuffer)
                    End If
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature_HEM)
                    pFeature_HEM = iFC_HEM.NextFeature
                End While
                iFC_NHD.Flush()
            End Using

            'Sample Dates --------------------------------------------------------------------
            'Add to summary text
            m_sSummaryText += vbCrLf + "Number of added " & m_sGeomType & " features: " & iCount_AddedFeatures

            'Sample Dates --------------------------------------------------------------------
            Return True
        Catch ex As Exception
            Throw New System.ApplicationException("Unable to add features from HEM to NHD")
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when no HEM_EVENT_TABLES row has a HEMtoNHDDate. It also returns False
    ''' when any error occurs, so callers refuse to convert in both cases.
    ''' </summary>
    Private Function CheckForHEMConversion() As Boolean
        Try

            'Get the HEMtoNHDDate field in the HEM_EVENT_TABLES, and if
            'the HEMtoNHDDate field is populated then the data has been converted
            'so we won't allow another conversion.
            Dim pFields As IFields = m_pHEMEventTables.Fields
            Dim sAddDateField As String = "HEMtoNHDDate"
            Dim iDateField As Integer = pFields.FindField(sAddDateField)
            ' When the date field is missing, it is added as a nullable date. Existing rows then
            ' start null, so the first run is allowed.
            If iDateField = -1 Then
                Dim pETFieldClass As IField = New Field
                Dim pETFieldEdit As IFieldEdit = CType(pETFieldClass, IFieldEdit)
                pETFieldEdit.Name_2 = sAddDateField
                pETFieldEdit.Type_2 = esriFieldType.esriFieldTypeDate
                pETFieldEdit.IsNullable_2 = True
                m_pHEMEventTables.AddField(pETFieldClass)
            End If

            'Test the dates to determine whether this is the first time conversion
            Dim pQueryFilter As IQueryFilter = New QueryFilter
            ' Any one stamped row blocks a new conversion of every event class, not just the one
            ' stamped.
            pQueryFilter.WhereClause = String.Format("{0} IS NOT NULL", sAddDateField)
            Using comReleaser As New ComReleaser
                Dim pSelectionSet As ISelectionSet
                pSelectionSet = m_pHEMEventTables.Select(pQueryFilter, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, m_pWorkspace)
                comReleaser.ManageLifetime(pSelectionSet)
                Dim iHEMEventTables_SelectionSet_Count As Integer = pSelectionSet.Count
                If iHEMEventTables_SelectionSet_Count > 0 Then
                    Return False
                End If
            End Using
            Return True
        Catch eCom As COMException
            showErrorMessage(True, eCom, "COM Error.", Nothing)
            Return False
        Catch eProd As Exception
            showErrorMessage(True, eProd, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Deletes features from NHD feature class using the HEM feature class to determine which features
    ''' from NHD should be deleted.
    ''' </summary>
    ''' <param name="pHEMFC">Feature class containing the features to be deleted from NHD</param>
    ''' <param name="pNHDFC">Feature class to have it's features deleted</param>
    ''' <returns>'True' upon completion.</returns>
    Private Function DeleteFromNHD(ByVal pHEMFC As IFeatureClass, ByVal pNHDFC As IFeatureClass) As Boolean
        Try
            Dim pQueryFilter As IQueryFilter
            Dim sValue As String
            Dim iFCursor As IFeatureCursor
            Dim pFeature As IFeature
            Dim pFields As IFields
            Dim iDeleteCount As Integer = 0

            Dim iPermIDFieldIndexOfNHD As Integer = pNHDFC.FindField("Permanent_Identifier")
            Using comReleaser As New ComReleaser
                ' Each NHD feature costs one Select against HEM. An NHD feature is deleted only
                ' when no HEM feature has its Permanent_Identifier.
                iFCursor = pNHDFC.Search(Nothing, False)
                comReleaser.ManageLifetime(iFCursor)
                pFeature = iFCursor.NextFeature()
                'Loop through each NHD feature...
                While pFeature IsNot Nothing
                    sValue = pFeature.Value(iPermIDFieldIndexOfNHD)
                    pQueryFilter = New QueryFilter
                    pQueryFilter.WhereClause = String.Format("Permanent_Identifier = '{0}'", Replace(sValue, "'", "''"))

                    'Check if the feature's PermID is in HEM.  If it is not, delete it
                    Dim pSelectionSet As ISelectionSet
                    pSelectionSet = pHEMFC.Select(pQueryFilter, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, m_pWorkspace)
                    ' Each per-feature selection set is held by the ComReleaser until the Using
                    ' block ends.
                    comReleaser.ManageLifetime(pSelectionSet)
                    If pSelectionSet.Count = 0 Then
                        'Perform a delete of the NHD feature
                        pFeature.Delete()
                        iDeleteCount += 1
                    End If
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature)
                    pFeature = iFCursor.NextFeature
                End While
            End Using

            'Sample Dates --------------------------------------------------------------------------------------------------
            'Add to summary text
            m_sSummaryText += vbCrLf + "Number of deleted " & m_sGeomType & " features: " & iDeleteCount

            'Sample Dates -------------------------------------------------------------------------------------------------
            Return True
        Catch eCom As COMException
            showErrorMessage(True, eCom, "COM Error.", Nothing)
            Return False
        Catch eProd As Exception
            showErrorMessage(True, eProd, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Resets the HEMtoNHD Date field.  This function is called from the main error routine.
    ''' </summary>
    ''' <returns>'True' upon completion.</returns>
    Private Function ResetHEMtoNHDDateField() As Boolean
        ' Runs after a failed conversion and sets HEMtoNHDDate to null on every row.
        ' CheckForHEMConversion refuses any run while one date is set.
        Try
            'Reset the HEMtoNHDDate field
            Dim pCursor As ICursor
            Dim pRow As IRow
            pCursor = m_pHEMEventTables.Search(Nothing, False)
            pRow = pCursor.NextRow()
            Do While Not pRow Is Nothing
                pRow.Value(m_pHEMEventTables.Fields.FindField("HEMtoNHDDate")) = System.DBNull.Value
                pRow.Store()
                pRow = pCursor.NextRow
            Loop
            pCursor = Nothing
            pRow = Nothing
            ' This cursor is not under a ComReleaser; dropping the references and collecting lets
            ' its COM objects go.
            GC.Collect()
            Return True
        Catch eCom As COMException
            showErrorMessage(True, eCom, "COM Error.", Nothing)
            Return False
        Catch eProd As Exception
            showErrorMessage(True, eProd, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Updates the HEM_EVENT_TABLES with the date that the user converted the data in the HEM to NHD data structure.
    ''' </summary>
    ''' <remarks>ArcMap is stuck in an editing state without a call to IRow.Store() at the end of the loop.</remarks>
    Private Function UpdateHEMEventTables(ByVal sHEMFCName As String) As Boolean
        'Sample Dates-------------------------------------------------------------------------------------------------------------------
        'Insert conversion date into the HEM_EVENT_TABLES table
        Dim pQueryFilter As New QueryFilter

        Try
            Dim pCursor As ICursor
            Dim pRowBuffer As IRow
            Dim ordHEMtoNHDDate As Integer = m_pHEMEventTables.FindField("HEMtoNHDDate")
            ' EVENT_NAME is matched against the HEM class name passed in, for example
            ' HEMLineEventFC, the name GenerateHemLayers wrote in the tracking row. Every matching
            ' row gets the current time, and no matching row still returns True.
            pQueryFilter.WhereClause = String.Format("EVENT_NAME = '{0}'", sHEMFCName)
            Using rc As New ComReleaser
                pCursor = m_pHEMEventTables.Search(pQueryFilter, False)
                rc.ManageLifetime(pCursor)
                pRowBuffer = pCursor.NextRow()
                Do While Not pRowBuffer Is Nothing
                    pRowBuffer.Value(ordHEMtoNHDDate) = Now
                    ' Each row is written with Store; the remark above ties this call to leaving
                    ' the edit state.
                    pRowBuffer.Store()
                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRowBuffer)
                    pRowBuffer = pCursor.NextRow
                Loop
            End Using
            Return True
        Catch ex As Exception
            Throw New System.ApplicationException("Unable to update HEMEventTables.", ex)
        End Try
    End Function
    ''' <summary>
    ''' This updates the attributes and the geometry of an NHD feature based on the HEM feature if they both have a match based
    ''' on the Permanent_Identifier field
    ''' </summary>
    ''' <remarks>This function does not add a feature that is in the HEM feature class and not in the NHD feature class</remarks>
    Private Function UpdateNHDFromHEM(ByVal pHEMFC As IFeatureClass, ByVal pNHDFC As IFeatureClass) As Boolean
        Try
            Dim iUpdateCount_Attributes As Integer = 0
            Dim iUpdateCount_Geom As Integer = 0

            'For each feature in the HEM feature class, find its matching feature in the NHD feature class based on
            'a match of the Permanent_Identifier field.

            Dim iFCursor_NHD As IFeatureCursor
            Dim bHasChangedAttributes As Boolean
            Dim bHasChangedGeom As Boolean
            Dim iFieldCount As Integer
            Dim iColumnIndex As Integer
            Dim iIndex_PermID As Integer
            Dim iIndex As Integer

            Dim pFeature_NHD As IFeature
            Dim pFields_NHD As IFields
            Dim pQF As New QueryFilterClass
            Dim sPermID As String

            pFields_NHD = pNHDFC.Fields

            Dim pFields_HEM As IFields
            pFields_HEM = pHEMFC.Fields
            iFieldCount = pFields_HEM.FieldCount()

            'index of Permanent_Identifier in pHEMFC
            iColumnIndex = pHEMFC.FindField("Permanent_Identifier")

            Using comReleaser As New ComReleaser
                Dim iFC_HEM As IFeatureCursor = pHEMFC.Search(Nothing, False)
                comReleaser.ManageLifetime(iFC_HEM)

                'Loop through each HEM feature to see if it exists in NHD
                Dim pFeature_HEM As IFeature = iFC_HEM.NextFeature
                Dim pSelectionSet As ISelectionSet
                While (pFeature_HEM IsNot Nothing)

                    bHasChangedAttributes = False
                    bHasChangedGeom = False

                    sPermID = pFeature_HEM.Value(iColumnIndex)
                    pQF.WhereClause = String.Format("Permanent_Identifier = '{0}'", Replace(sPermID, "'", "''"))
                    pSelectionSet = pNHDFC.Select(pQF, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, m_pWorkspace)
                    ' Two or more NHD features with one Permanent_Identifier stop the whole pass.
                    ' Exit Function returns the default False, so the modifications are reported
                    ' as failed and the conversion stops.
                    If pSelectionSet.Count > 1 Then
                        MsgBox("ERROR: More than 1 NHD features exist with this Permanent_Identifier" & sPermID)
                        Exit Function
                    ElseIf pSelectionSet.Count = 1 Then

                        'this should be an update cursor because we are modifying the feature
                        pSelectionSet.Search(Nothing, False, iFCursor_NHD)
                        comReleaser.ManageLifetime(iFCursor_NHD)
                        pFeature_NHD = iFCursor_NHD.NextFeature()

                        'Check if the geometry of the NHD feature needs to be updated
                        Dim pRelationalOperator As IRelationalOperator
                        pRelationalOperator = pFeature_HEM.Shape
                        ' Equals compares the two shapes spatially, not by reference.
                        If pRelationalOperator.Equals(pFeature_NHD.Shape) = False Then
                            ' ShapeCopy gives the NHD feature its own geometry, so releasing geom
                            ' below leaves the HEM feature's shape alone.
                            Dim geom As IGeometry = pFeature_HEM.ShapeCopy
                            pFeature_NHD.Shape = geom
                            pFeature_NHD.Store()
                            bHasChangedGeom = True
                            iUpdateCount_Geom += 1
                            ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(geom)
                        End If

                        'loop each column in pFeature_HEM and update pFeature_NHD
                        For iIndex = 2 To iFieldCount - 1
                            Dim sFieldName As String = pFields_HEM.Field(iIndex).Name

                            If pFeature_HEM.Fields.Field(iIndex).Type = pFeature_NHD.Fields.Field(pFields_NHD.FindField(sFieldName)).Type Then
                                ' When exactly one side is null, the HEM value is copied, and that
                                ' includes writing a null over a value. When both are null nothing
                                ' changes. Only when both hold values are they compared with <>.
                                If (Not IsDBNull(pFeature_HEM.Value(iIndex)) And IsDBNull(pFeature_NHD.Value(pFields_NHD.FindField(sFieldName)))) _
                                    Or (IsDBNull(pFeature_HEM.Value(iIndex)) And Not IsDBNull(pFeature_NHD.Value((pFields_NHD.FindField(sFieldName))))) Then
                                    pFeature_NHD.Value(pFields_NHD.FindField(sFieldName)) = pFeature_HEM.Value(iIndex)
                                    pFeature_NHD.Store()
                                    bHasChangedAttributes = True
                                    ' An attribute change also sets the geometry flag, so the
                                    ' Permanent_Identifier is queued for the metadata copy even
                                    ' when the shape is unchanged. iUpdateCount_Geom is not raised
                                    ' here, so the "modified" count reflects shape changes only.
                                    bHasChangedGeom = True
                                Else
                                    If Not IsDBNull(pFeature_NHD.Value(pFields_NHD.FindField(sFieldName))) And Not IsDBNull(pFeature_HEM.Value(iIndex)) Then
                                        If pFeature_NHD.Value(pFields_NHD.FindField(sFieldName)) <> pFeature_HEM.Value(iIndex) Then
                                            ' Only this branch checks Editable; a null transition
                                            ' above is written without that check.
                                            If pFeature_NHD.Fields.Field(pFeature_NHD.Fields.FindField(sFieldName)).Editable Then
                                                pFeature_NHD.Value(pFields_NHD.FindField(sFieldName)) = pFeature_HEM.Value(iIndex)
                                                pFeature_NHD.Store()
                                                bHasChangedAttributes = True
                                                bHasChangedGeom = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pRelationalOperator)
                        ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature_NHD)
                    End If
                    ' Counts features, not fields: a feature with three changed attributes adds
                    ' one.
                    If bHasChangedAttributes Then
                        iUpdateCount_Attributes += 1
                    End If
                    If bHasChangedGeom Then
                        'Check if the feature has already been modified and written to the summary
                        If m_List_ChangedPermID.Contains(sPermID) = False Then
                            m_List_ChangedPermID.Add(sPermID)
                        End If
                    End If

                    ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeature_HEM)
                    pFeature_HEM = iFC_HEM.NextFeature

                End While
            End Using

            'Sample Dates---------------------------------------------------------------------------------------------------------------------
            'Write to the summary text variable
            m_sSummaryText += vbCrLf + "Number of modified " & m_sGeomType & " features: " & iUpdateCount_Geom
            m_sSummaryText += vbCrLf + "Number of " & m_sGeomType & " features with modified attributes: " & iUpdateCount_Attributes
            Return True
        Catch eCom As COMException
            showErrorMessage(True, eCom, "COM Error.", Nothing)
            Return False
        Catch eProd As Exception
            showErrorMessage(True, eProd, "HEM Error", Nothing)
            Return False
        Finally
        End Try
    End Function

End Class
