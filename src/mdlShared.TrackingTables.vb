Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesGDB
Imports System.Reflection
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

Partial Public Module mdlShared

#Region "HEM Tracking Tables"
    ''' <summary>
    ''' Retrieve the 'HEM_EVENT_TABLES Table. 
    ''' If necessary create a HEM_EVENT_TABLES table in this workspace.
    ''' </summary>
    ''' <param name="pFWS">pFWS: IFeatureWorkspace - Feature workspace to search for HEM_EVENT_TABLES table.</param>
    ''' <param name="CallingForm">CallingForm: frmEventTableManager - allows callback if ByRef datasets are added to the workspace, so control is returned.</param>
    ''' <param name="CreateIfMissing">CreateIfMissing: Boolean - Create the HEM_EVENT_TABLES table if not found?</param>
    ''' <returns>ITable: (When Found or Created) reference to existing HEM_EVENT_TABLES ITable</returns>
    Public Function GetHEMTrackTable(pFWS As IFeatureWorkspace, CallingForm As frmEventTableManager, CreateIfMissing As Boolean) As ITable
        Dim sUser As String
        Dim pVWksDS As IDataset
        'If Programmer sets CreateIfMissing TRUE - Then Create the table IF MISSING
        Try
            ' With no workspace the function returns Nothing without searching, so callers must
            ' check the result.
            If pFWS Is Nothing Then Return Nothing
            Dim pWS As IWorkspace = CType(pFWS, IWorkspace)
            sUser = ""
            Dim pHD As ITable = Nothing 'Holds the HEM_EVENT_TABLES table
            ' The owner name is needed because the tracking table is looked up by owner. ArcMap
            ' reads it from a layer's qualified dataset name, and ArcCatalog takes the connected
            ' user of a remote connection.
            If TypeOf m_pApp Is IMxApplication Then
                'ArcMap App
                If pWS.Type = esriWorkspaceType.esriLocalDatabaseWorkspace Then
                    'Find the feature layer whose data lives in this workspace to get the table owner
                    Dim pUID As New UID
                    pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
                    Dim pMXDoc As IMxDocument = CType(m_pApp.Document, IMxDocument)
                    Dim pMap As IMap = pMXDoc.FocusMap
                    ' Passing True searches inside group layers as well, so nested layers can
                    ' supply the owner.
                    Dim pEnumLayer As IEnumLayer = pMap.Layers(pUID, True)
                    pEnumLayer.Reset()
                    Dim pLayer As IFeatureLayer = CType(pEnumLayer.Next, IFeatureLayer)
                    Do While Not pLayer Is Nothing
                        ' A layer whose data source is broken cannot return its feature class, so
                        ' it is skipped.
                        If pLayer.Valid Then
                            pVWksDS = CType(pLayer.FeatureClass, IDataset)
                            ' This compares object references, so only a layer opened through this
                            ' same workspace object matches. Exit Do leaves pVWksDS on that layer.
                            If pVWksDS.Workspace Is pWS Then Exit Do
                        End If
                        pLayer = CType(pEnumLayer.Next, IFeatureLayer)
                    Loop
                    ' Only the owner part of the qualified name is kept. The database and table
                    ' parts are discarded by passing Nothing.
                    If Not pLayer Is Nothing Then Call CType(pVWksDS.Workspace, ISQLSyntax).ParseTableName(pVWksDS.Name, Nothing, sUser, Nothing)
                Else
                    sUser = ""
                End If

            ElseIf TypeOf m_pApp Is IGxApplication Then
                If TypeOf pWS Is IRemoteDatabaseWorkspace Then
                    Dim ConnectionProps As IDatabaseConnectionInfo = DirectCast(pWS, IDatabaseConnectionInfo)
                    sUser = ConnectionProps.ConnectedUser
                Else
                    sUser = ""
                End If
            End If

            ' The table is searched under sUser, which is empty for non-remote workspaces in
            ' ArcCatalog and for non-local workspaces in ArcMap.
            pHD = GetTableByName2("HEM_EVENT_TABLES", pWS, sUser, False)
            ' When the table is missing and CreateIfMissing is False, pHD stays Nothing and no
            ' metadata tables are built.
            If pHD Is Nothing And CreateIfMissing Then
                'Get the workspace configuration keyword to use as a hint to the Geodatabase
                'This presumes that if some other datasets in the workspace are version enabled, then add any new datasets 
                'using that configuration keyword - otherwise take the default.
                ConfigKeyword = GetConfigKeyword(CType(pFWS, IWorkspace))
                ' This records that the keyword has already been chosen, so code that checks
                ' ConfigKeySet does not prompt the user a second time.
                ConfigKeySet = True
                'A configuration keyword is required to instantiate a Version, Release, 
                'Revision or Branch version of a table via the IFeatureWorkspace.CreateTable or 
                'IFeatureWorkspace.OpenTable methods.
                'Create the HEM_EVENT_TABLES table.

                Dim Fields As IFields = New ESRI.ArcGIS.Geodatabase.FieldsClass
                Dim FieldsEdit As IFieldsEdit = CType(Fields, IFieldsEdit)  'Explicit cast because "As" is not used in the object declaration
                FieldsEdit = CType(Fields, IFieldsEdit)

                ' ObjectID
                '
                Dim Field As IField = New ESRI.ArcGIS.Geodatabase.FieldClass
                Dim FieldEdit As IFieldEdit = CType(Field, IFieldEdit)
                ' Column names come from the ehem_FieldName member names, so renaming an enum
                ' member changes the column created here and no longer matches tables made
                ' earlier.
                FieldEdit.Name = ehem_FieldName.OBJECTID.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeOID
                FieldsEdit.AddField(Field)

                'EVENT_NAME Field
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                FieldEdit.Name = ehem_FieldName.EVENT_NAME.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeString
                FieldEdit.Length = 50
                FieldsEdit.AddField(Field)

                'EVENT_TYPE Field
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                FieldEdit.Name = ehem_FieldName.EVENT_TYPE.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeString
                FieldEdit.Length = 15
                FieldsEdit.AddField(Field)

                'MULTIROUTE_YN 
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                FieldEdit.Name = ehem_FieldName.MULTIROUTE_YN.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeString
                ' A single character holds the flag, the same as CONTINUOUS_YN below.
                FieldEdit.Length = 1
                FieldsEdit.AddField(Field)

                'CONTINUOUS_YN
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                FieldEdit.Name = ehem_FieldName.CONTINUOUS_YN.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeString
                FieldEdit.Length = 1
                FieldsEdit.AddField(Field)

                'LAST_SYNC_DATE Field 
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                FieldEdit.Name = ehem_FieldName.LAST_SYNC_DATE.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeDate
                FieldsEdit.AddField(Field)

                'HEM_TO_NHD_VERSION_DATE Field
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                ' The column is named after the enum member HEMTONHDDATE, not after the heading
                ' above.
                FieldEdit.Name = ehem_FieldName.HEMTONHDDATE.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeDate
                FieldsEdit.AddField(Field)

                'COMMENTS Field
                '
                Field = New ESRI.ArcGIS.Geodatabase.FieldClass
                FieldEdit = CType(Field, IFieldEdit)
                FieldEdit.Name = ehem_FieldName.COMMENTS.ToString
                FieldEdit.Type = esriFieldType.esriFieldTypeString
                FieldEdit.Length = 200
                FieldsEdit.AddField(Field)

                'Create the HEM_EVENT_TABLES table
                Dim pTableUID As New UID
                ' The plain geodatabase object class is used, and no class extension is passed to
                ' CreateTable.
                pTableUID.Value = "esriGeoDatabase.Object"
                ' An empty ConfigKeyword leaves storage to the geodatabase default. If creation
                ' fails it throws, and the Catch returns Nothing.
                Dim table As ITable = pFWS.CreateTable("HEM_EVENT_TABLES", Fields, pTableUID, Nothing, ConfigKeyword)
                pHD = table
            End If

            ' This runs for a table that was found as well as one just created, so the metadata
            ' set is checked on every successful call. A failure only shows a message, and pHD is
            ' still returned.
            If Not pHD Is Nothing Then
                If Not CreateMetadataTableSet(CType(pFWS, IFeatureWorkspace), pHD) Then
                    MsgBox("Could NOT create Metadata table set for this workspace.", MsgBoxStyle.Information, "HEM: Create Metadata Tables")
                End If
            End If
            Return pHD
        Catch ex As System.Runtime.InteropServices.COMException
            logError(ex, Nothing)
            Return Nothing
        Catch ex As Exception
            logError(ex, Nothing)
            Return Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Open the Config Keyword Dialog Form and capture value of user selected keyword.
    ''' This Keyword is used to set where new tables/datasets will be stored in a geodatabase.
    ''' Storage Location is driven by Knowing IF Default Location was used or a User Specified Keyword.
    ''' </summary>
    ''' <param name="pWS">pWS: IWorkspace - Target database workspace for new datasets.</param>
    ''' <returns>String: User selected Configuration Keyword stored in this geodatabase.</returns>
    Public Function GetConfigKeyword(pWS As IWorkspace) As String
        Dim frmConfig As frmGetConfigKeyword
        Dim sKey As String
        Try
            'Get the workspace configuration keyword to use as a hint to the Geodatabase
            'This presumes that if some other datasets in the workspace are version enabled, then add any new datasets 
            'using that configuration keyword - otherwise take the default.
            sKey = ""
            ' Only local database workspaces are offered a keyword. Every other workspace gets an
            ' empty string, which means the default storage.
            If pWS.Type = esriWorkspaceType.esriLocalDatabaseWorkspace Then
                'Fill form to ask if a Configuration Keyword should be used.
                frmConfig = New frmGetConfigKeyword
                '--ConfigurationKeyword implementations are not guaranteed to return the keywords 
                '--in any particular order.
                frmConfig.cboKeyword.Items.Clear()
                Dim pWkProps As IWorkspaceProperties = CType(pWS, IWorkspaceProperties)
                Dim cKeyProp As IWorkspaceProperty = pWkProps.Property(CType(1, esriWorkspacePropertyGroupType), 6)
                ' Keywords are listed only when the workspace reports the property as supported.
                ' Otherwise the combo stays empty and no dialog is shown.
                If cKeyProp.IsSupported Then
                    Dim cnfWks As IWorkspaceConfiguration = CType(pWS, IWorkspaceConfiguration)
                    Dim enumWksConfigKwd As IEnumConfigurationKeyword = cnfWks.ConfigurationKeywords
                    Dim cnfKwd As IConfigurationKeyword = enumWksConfigKwd.Next
                    Do Until cnfKwd Is Nothing
                        frmConfig.cboKeyword.Items.Add(cnfKwd.Name)
                        cnfKwd = enumWksConfigKwd.Next
                    Loop
                    ' Sorting after the list is filled orders the names the enumeration returned,
                    ' so the user always sees them alphabetically.
                    frmConfig.cboKeyword.Sorted = True
                End If
                If frmConfig.cboKeyword.Items.Count > 0 Then   '--no need to display anything if no Keywords to chose from
                    ' The dialog is owned by the host application window, so it stays modal over
                    ' that window.
                    frmConfig.ShowDialog(New Win32Window(m_pApp.hWnd))   'HWND parent of this dialog
                    frmConfig.Dispose()
                    ' If the user cancels, sKey remains empty and the default keyword is used.
                    If frmConfig.OK Then sKey = Trim(frmConfig.Keyword)
                    Return sKey
                End If
            End If
            Return ""
        Catch ex As System.Runtime.InteropServices.COMException
            ' On any error the user sees a message and an empty keyword is returned, so table
            ' creation falls back to the default storage.
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return ""
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return ""
        Finally
            'Nothing to do
        End Try
    End Function

    ''' <summary>
    ''' Test to see if the Meta Data table set exists.  If not then create them.
    ''' This set of three tables is associated with an existing EventTable.
    ''' </summary>
    ''' <param name="pFWS"></param>
    ''' <param name="pTab"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Review code for MDSYS pre-9.1 version Oracle 
    ''' </remarks>
    Public Function CreateMetadataTableSet_OLD(pFWS As IFeatureWorkspace, pTab As ITable) As Boolean
        Try

            Dim pFields As IFieldsEdit
            Dim pTable As ITable = pTab
            Dim pNewTable As ITable
            Dim pOID As IFields
            Dim pID As New UID
            Dim pF2MTable As ITable = Nothing
            Dim pMDTable As ITable = Nothing
            Dim pSrcTable As ITable = Nothing
            Dim pDataset As IDataset = CType(pTab, IDataset)
            Dim sName As String
            Dim sServer As String = ""
            Dim sDB As String = ""
            Dim sUser As String = ""
            ' ParseTableName fills database, owner and table in that order. sServer gets the
            ' database, sDB the owner and sUser the table name, so the lookups below search the
            ' tracking table's owner.
            Call CType(pDataset.Workspace, ISQLSyntax).ParseTableName(pDataset.Name, sServer, sDB, sUser)
            'TEST IF TABLES APPEAR TO EXIST
            pF2MTable = GetTableByName2(c_sFeat2Meta, CType(pFWS, IWorkspace), sDB, False)
            pMDTable = GetTableByName2(c_sMetadata, CType(pFWS, IWorkspace), sDB, False)
            pSrcTable = GetTableByName2(c_sSrcCite, CType(pFWS, IWorkspace), sDB, False)
            If Not pF2MTable Is Nothing And Not pMDTable Is Nothing And Not pSrcTable Is Nothing And Not pTable Is Nothing Then
                Return True
            End If
            Dim pWS As IWorkspace = CType(pFWS, IWorkspace)
            ' The user is prompted only for local database workspaces, and only when
            ' GetHEMTrackTable has not already chosen a keyword in this run.
            If pWS.Type = esriWorkspaceType.esriLocalDatabaseWorkspace Then
                '--Do Config Dialog if Config Keyword for Version Enabled Databases is not yet known--
                'Get the workspace configuration keyword to use as a hint to the Geodatabase
                'This presumes that if some other datasets in the workspace are version enabled, then add any new datasets 
                'using that configuration keyword - otherwise take the default.
                If Not ConfigKeySet Then ConfigKeyword = GetConfigKeyword(CType(pFWS, IWorkspace))
            End If
            pID.Value = "esriGeoDatabase.Object"
            ' Each of the three tables is created only if it is missing, and existing ones are
            ' left untouched. The first failed create returns False, so the tables after it are
            ' not attempted.
            If pF2MTable Is Nothing Then
                '--F2M Table is missing, so create it using FEATURE_ID in Feat_To_Meta as FACID, not OBJECTID
                '--Standard Table is: OBJECTID, You can trace a point back to a Feature...  
                '-- Feature_Type  & FEATURE_ID = (EVENT_ID), RCH_ID if NHD, All 1-10 digit numbers (PRIMARY KEY)
                '-- Metadata_ProcessID would need to exist, it is (EVENT_ID) within METADATA assoc. w/ FEATURE_TYPE & FEATURE_ID
                pOID = New FieldsClass
                ' The same IFields object that receives the fields through pFields is later passed
                ' to CreateTable as pOID.
                pFields = CType(pOID, IFieldsEdit)   '--This assignment is the object 
                pFields.AddField(MakeField("ObjectID", esriFieldType.esriFieldTypeOID, False, 0))
                pFields.AddField(MakeField("Permanent_Identifier", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("Meta_ProcessID", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("ComID", esriFieldType.esriFieldTypeInteger, True, 0))
                pFields.AddField(MakeField("DuuID", esriFieldType.esriFieldTypeInteger, True, 0))
                'Create the Feat_To_Meta table
                pNewTable = pFWS.CreateTable(c_sFeat2Meta, pOID, pID, Nothing, ConfigKeyword)
                If pNewTable Is Nothing Then Return False
            End If

            '--- IF METADATA table is missing - Create it
            If pMDTable Is Nothing Then
                ' A new FieldsClass is created for each table, so fields from the previous table
                ' are not carried over.
                pOID = New FieldsClass
                pFields = CType(pOID, IFieldsEdit)  'Since WE HAVE to cast, we maybe do not need to put AS IFieldsEdit
                pFields.AddField(MakeField("ObjectID", esriFieldType.esriFieldTypeOID, False, 0))
                pFields.AddField(MakeField("DuuID", esriFieldType.esriFieldTypeInteger, False, 0))
                pFields.AddField(MakeField("Meta_ProcessID", esriFieldType.esriFieldTypeString, True, 40))

                pFields.AddField(MakeField("ProcessDescription", esriFieldType.esriFieldTypeString, False, 4000))
                pFields.AddField(MakeField("ProcessDate", esriFieldType.esriFieldTypeDate, False, 8))

                pFields.AddField(MakeField("AttributeAccuracyReport", esriFieldType.esriFieldTypeString, True, 1800))
                pFields.AddField(MakeField("LogicalConsistencyReport", esriFieldType.esriFieldTypeString, True, 1000))
                pFields.AddField(MakeField("CompletenessReport", esriFieldType.esriFieldTypeString, True, 2400))
                pFields.AddField(MakeField("HorizPositionalAccuracyReport", esriFieldType.esriFieldTypeString, True, 3100))
                pFields.AddField(MakeField("VertPositionalAccuracyReport", esriFieldType.esriFieldTypeString, True, 3100))

                pFields.AddField(MakeField("MetadataStandardName", esriFieldType.esriFieldTypeString, True, 100))
                pFields.AddField(MakeField("MetadataStandardVersion", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("MetadataDate", esriFieldType.esriFieldTypeDate, True, 8))

                pFields.AddField(MakeField("DataSetCredit", esriFieldType.esriFieldTypeString, True, 4000))
                pFields.AddField(MakeField("ContactOrganization", esriFieldType.esriFieldTypeString, True, 100))
                pFields.AddField(MakeField("AddressType", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("Address", esriFieldType.esriFieldTypeString, True, 100))
                pFields.AddField(MakeField("City", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("StateOrProvince", esriFieldType.esriFieldTypeString, True, 30))
                pFields.AddField(MakeField("PostalCode", esriFieldType.esriFieldTypeString, True, 20))
                pFields.AddField(MakeField("ContactVoiceTelephone", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("ContactInstructions", esriFieldType.esriFieldTypeString, True, 120))
                pFields.AddField(MakeField("ContactEmailAddress", esriFieldType.esriFieldTypeString, True, 40))

                pNewTable = pFWS.CreateTable(c_sMetadata, pOID, pID, Nothing, ConfigKeyword)
                If pNewTable Is Nothing Then Return False
            End If
            If pSrcTable Is Nothing Then
                'create this table
                pOID = New FieldsClass
                pFields = CType(pOID, IFieldsEdit)
                pFields.AddField(MakeField("ObjectID", esriFieldType.esriFieldTypeOID, False, 0))
                pFields.AddField(MakeField("Source_DatasetID", esriFieldType.esriFieldTypeString, True, 40))
                pFields.AddField(MakeField("Title", esriFieldType.esriFieldTypeString, True, 255))
                pFields.AddField(MakeField("SourceCitationAbbreviation", esriFieldType.esriFieldTypeString, True, 255))
                pFields.AddField(MakeField("Originator", esriFieldType.esriFieldTypeString, True, 400))
                pFields.AddField(MakeField("PublicationDate", esriFieldType.esriFieldTypeDate, True, 8))
                pFields.AddField(MakeField("BeginningDate", esriFieldType.esriFieldTypeDate, True, 8))
                pFields.AddField(MakeField("EndingDate", esriFieldType.esriFieldTypeDate, True, 8))
                pFields.AddField(MakeField("SourceContribution", esriFieldType.esriFieldTypeString, True, 255))
                pFields.AddField(MakeField("SourceScaleDenominator", esriFieldType.esriFieldTypeInteger, True, 0))
                pFields.AddField(MakeField("TypeofSourceMedia", esriFieldType.esriFieldTypeString, True, 255))
                pFields.AddField(MakeField("CalendarDate", esriFieldType.esriFieldTypeDate, True, 8))
                pFields.AddField(MakeField("SourceCurrentnessReference", esriFieldType.esriFieldTypeString, True, 0))
                pFields.AddField(MakeField("DuuID", esriFieldType.esriFieldTypeInteger, False, 0))
                pFields.AddField(MakeField("Meta_ProcessID", esriFieldType.esriFieldTypeString, True, 40))

                pNewTable = pFWS.CreateTable(c_sSrcCite, pOID, pID, Nothing, ConfigKeyword)
                If pNewTable Is Nothing Then Return False
            End If

            'Sub to determine DUUID from Table NHDMETADATA pre v. 2.0 code 
            'It is looking for what value DUUID is set to??
            Dim DUUID As Integer = -200
            Dim pTable2 As ITable = DirectCast(GetTableByName2("NHDMetadata", CType(pFWS, IWorkspace), sDB, False), ITable)
            If Not pTable2 Is Nothing Then
                Dim pQryFilter As IQueryFilter
                pQryFilter = New QueryFilter
                Dim pCursor As ICursor = Nothing
                Dim pRow As IRow
                Try
                    pQryFilter.WhereClause = "DUUID = -200"
                    pCursor = pTable2.Search(pQryFilter, False)
                    pRow = pCursor.NextRow
                    Do Until pRow Is Nothing
                        If pRow.Fields.FindField("DuuID") > -1 Then
                            If Not IsDBNull(pRow.Value(pRow.Fields.FindField("DuuID"))) Then
                                DUUID = -201
                            End If
                        End If
                        pRow = pCursor.NextRow
                    Loop
                Catch ex As Exception
                    DUUID = -200
                Finally
                    pQryFilter = Nothing
                    If Not pCursor Is Nothing Then ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pCursor)
                    pCursor = Nothing
                    pRow = Nothing
                    GC.Collect()
                End Try
            End If

            If Not pF2MTable Is Nothing And Not pMDTable Is Nothing And Not pSrcTable Is Nothing And Not pTable Is Nothing Then
                Return True
            Else
                pFields = Nothing
                pOID = Nothing
                pNewTable = Nothing
                pID = Nothing
                Return True
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
            ' Whatever the outcome, the keyword and its flag are cleared on exit, so the next
            ' table creation asks for a keyword again.
            ConfigKeyword = ""                    '--NOT SURE
            ConfigKeySet = False                  '--NOT SURE
        End Try
    End Function

#End Region


End Module
