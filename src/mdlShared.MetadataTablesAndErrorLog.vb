' Supports the HEM tools inside ArcMap and its geodatabases. It creates a set of three metadata
' tables and a field helper, qualifies and shortens table names, removes named graphic elements
' from the focus map, and checks that event feature classes have a PERMANENT_IDENTIFIER field. It
' also writes a plain-text error log under My Documents\HEM, creating the folder and file first
' and keeping the file under about 100 KB before each append. Errors from the other routines go
' either to logError alone or to showErrorMessage, which logs and then shows a message box. Option
' Compare Text makes the string comparisons here, including the element-name checks,
' case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.NetworkAnalysis
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

Partial Public Module mdlShared

    ''' <summary>
    ''' Re-entry guard for logError; verifyTempDir calls logError when it fails, and this flag turns
    ''' that nested call into an immediate return instead of endless recursion.
    ''' </summary>
    Private m_bInLogError As Boolean

    ''' <summary>
    ''' Returns True when the three metadata tables exist or have just been created in pFWS, and
    ''' False when a creation returns Nothing or an error is caught. Each missing table is created
    ''' on its own, so if some already exist, only the missing ones are added. A failure partway can
    ''' leave some tables created. The Finally block clears ConfigKeyword and ConfigKeySet on every
    ''' exit, so the next call reads the keyword again.
    ''' </summary>
    Public Function CreateMetadataTableSet(ByVal pFWS As IFeatureWorkspace, ByVal pTab As ITable) As Boolean
        Dim fields As IFields
        Dim fieldsEdit As IFieldsEdit
        Dim new_table As ITable
        Dim UID As UID = New UIDClass
        Dim Owner As String = ""
        Dim pTable As ITable
        Dim pTable2 As ITable
        Dim pTable3 As ITable

        Try
            Dim pDs As IDataset = CType(pTab, IDataset)
            Dim pSQL As ISQLSyntax = CType(pDs.Workspace, ISQLSyntax)
            Dim tname As String = pDs.Name
            Dim cat As String
            Dim sch As String = ""
            Dim own As String
            ' ISQLSyntax.ParseTableName fills database, owner and table in that order, so sch gets
            ' the owner of pTab. For example, "DB.OWNER.TAB" gives "OWNER".
            pSQL.ParseTableName(tname, cat, sch, own)
            Owner = sch


            ' The three lookups use the owner parsed from pTab, not from pFWS, so the tables are
            ' searched for in the same schema as the table passed in.
            pTable = GetTableByName2(c_sFeat2Meta, pFWS, Owner, False)
            pTable2 = GetTableByName2(c_sMetadata, pFWS, Owner, False)
            pTable3 = GetTableByName2(c_sSrcCite, pFWS, Owner, False)

            'If all pass, do Nothing and exit (skip this step)
            If Not (pTable Is Nothing Or pTable2 Is Nothing Or pTable3 Is Nothing) Then
                CreateMetadataTableSet = True
                Exit Function
            End If
            ' The config keyword is only fetched for enterprise (remote) workspaces; ConfigKeySet
            ' lets a keyword already chosen by the caller be kept.
            Dim pWS As IWorkspace = pFWS

            If pWS.Type = esriWorkspaceType.esriRemoteDatabaseWorkspace Then
                If Not ConfigKeySet Then ConfigKeyword = GetConfigKeyword(pFWS)
            End If

            ' CreateTable receives this as its class ID, giving the new tables the plain
            ' geodatabase object behaviour.
            UID.Value = "esriGeoDatabase.Object"

            ' Linking table: each row pairs a PERMANENT_IDENTIFIER with a META_PROCESSID.
            ' META_PROCESSID is the column shared by all three tables.
            If pTable Is Nothing Then

                fields = New FieldsClass
                fieldsEdit = CType(fields, IFieldsEdit)

                fieldsEdit.AddField(MakeField(ehem_FieldName.OBJECTID.ToString, esriFieldType.esriFieldTypeOID, False))
                fieldsEdit.AddField(MakeField(ehem_FieldName.PERMANENT_IDENTIFIER.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.META_PROCESSID.ToString, esriFieldType.esriFieldTypeString, True, 40))


                new_table = pFWS.CreateTable(c_sFeat2Meta, fields, UID, Nothing, ConfigKeyword)

                ' Leaving here returns the default False; the Finally block still runs.
                If new_table Is Nothing Then Exit Function

            End If

            ' Process metadata table. Only PROCESSDESCRIPTION and PROCESSDATE are created
            ' non-nullable, so every insert must supply those two values.
            If pTable2 Is Nothing Then

                fields = New FieldsClass
                fieldsEdit = CType(fields, IFieldsEdit)

                fieldsEdit.AddField(MakeField(ehem_FieldName.OBJECTID.ToString, esriFieldType.esriFieldTypeOID, False))
                fieldsEdit.AddField(MakeField(ehem_FieldName.META_PROCESSID.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.PROCESSDESCRIPTION.ToString, esriFieldType.esriFieldTypeString, False, 4000))
                fieldsEdit.AddField(MakeField(ehem_FieldName.PROCESSDATE.ToString, esriFieldType.esriFieldTypeDate, False, 8))
                fieldsEdit.AddField(MakeField(ehem_FieldName.ATTRIBUTEACCURACYREPORT.ToString, esriFieldType.esriFieldTypeString, True, 1800))
                fieldsEdit.AddField(MakeField(ehem_FieldName.LOGICALCONSISTENCYREPORT.ToString, esriFieldType.esriFieldTypeString, True, 1000))
                fieldsEdit.AddField(MakeField(ehem_FieldName.COMPLETENESSREPORT.ToString, esriFieldType.esriFieldTypeString, True, 2400))
                fieldsEdit.AddField(MakeField(ehem_FieldName.HORIZPOSITIONALACCURACYREPORT.ToString, esriFieldType.esriFieldTypeString, True, 3100))
                fieldsEdit.AddField(MakeField(ehem_FieldName.VERTPOSITIONALACCURACYREPORT.ToString, esriFieldType.esriFieldTypeString, True, 3100))
                fieldsEdit.AddField(MakeField(ehem_FieldName.METADATASTANDARDNAME.ToString, esriFieldType.esriFieldTypeString, True, 100))
                fieldsEdit.AddField(MakeField(ehem_FieldName.METADATASTANDARDVERSION.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.METADATADATE.ToString, esriFieldType.esriFieldTypeDate, True, 8))
                fieldsEdit.AddField(MakeField(ehem_FieldName.DATASETCREDIT.ToString, esriFieldType.esriFieldTypeString, True, 4000))
                fieldsEdit.AddField(MakeField(ehem_FieldName.CONTACTORGANIZATION.ToString, esriFieldType.esriFieldTypeString, True, 100))
                fieldsEdit.AddField(MakeField(ehem_FieldName.ADDRESSTYPE.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.ADDRESS.ToString, esriFieldType.esriFieldTypeString, True, 100))
                fieldsEdit.AddField(MakeField(ehem_FieldName.CITY.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.STATEORPROVINCE.ToString, esriFieldType.esriFieldTypeString, True, 30))
                fieldsEdit.AddField(MakeField(ehem_FieldName.POSTALCODE.ToString, esriFieldType.esriFieldTypeString, True, 20))
                fieldsEdit.AddField(MakeField(ehem_FieldName.CONTACTVOICETELEPHONE.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.CONTACTINSTRUCTIONS.ToString, esriFieldType.esriFieldTypeString, True, 120))
                fieldsEdit.AddField(MakeField(ehem_FieldName.CONTACTEMAILADDRESS.ToString, esriFieldType.esriFieldTypeString, True, 40))

                new_table = pFWS.CreateTable(c_sMetadata, fields, UID, Nothing, ConfigKeyword)

                If new_table Is Nothing Then Exit Function

            End If

            ' Source citation table: all of its fields are nullable. SOURCESCALEDENOMINATOR is the
            ' only integer field, and SOURCECURRENTNESSREFERENCE gets no explicit length because
            ' MakeField skips lengths of 0.
            If pTable3 Is Nothing Then

                fields = New FieldsClass
                fieldsEdit = CType(fields, IFieldsEdit)

                fieldsEdit.AddField(MakeField(ehem_FieldName.OBJECTID.ToString, esriFieldType.esriFieldTypeOID, False))
                fieldsEdit.AddField(MakeField(ehem_FieldName.SOURCE_DATASETID.ToString, esriFieldType.esriFieldTypeString, True, 40))
                fieldsEdit.AddField(MakeField(ehem_FieldName.TITLE.ToString, esriFieldType.esriFieldTypeString, True, 255))
                fieldsEdit.AddField(MakeField(ehem_FieldName.SOURCECITATIONABBREVIATION.ToString, esriFieldType.esriFieldTypeString, True, 255))
                fieldsEdit.AddField(MakeField(ehem_FieldName.ORIGINATOR.ToString, esriFieldType.esriFieldTypeString, True, 400))
                fieldsEdit.AddField(MakeField(ehem_FieldName.PUBLICATIONDATE.ToString, esriFieldType.esriFieldTypeDate, True, 8))
                fieldsEdit.AddField(MakeField(ehem_FieldName.BEGINNINGDATE.ToString, esriFieldType.esriFieldTypeDate, True, 8))
                fieldsEdit.AddField(MakeField(ehem_FieldName.ENDINGDATE.ToString, esriFieldType.esriFieldTypeDate, True, 8))
                fieldsEdit.AddField(MakeField(ehem_FieldName.SOURCECONTRIBUTION.ToString, esriFieldType.esriFieldTypeString, True, 255))
                fieldsEdit.AddField(MakeField(ehem_FieldName.SOURCESCALEDENOMINATOR.ToString, esriFieldType.esriFieldTypeInteger, True))
                fieldsEdit.AddField(MakeField(ehem_FieldName.TYPEOFSOURCEMEDIA.ToString, esriFieldType.esriFieldTypeString, True, 255))
                fieldsEdit.AddField(MakeField(ehem_FieldName.CALENDARDATE.ToString, esriFieldType.esriFieldTypeDate, True, 8))
                fieldsEdit.AddField(MakeField(ehem_FieldName.SOURCECURRENTNESSREFERENCE.ToString, esriFieldType.esriFieldTypeString, True))
                fieldsEdit.AddField(MakeField(ehem_FieldName.META_PROCESSID.ToString, esriFieldType.esriFieldTypeString, True, 40))

                new_table = pFWS.CreateTable(c_sSrcCite, fields, UID, Nothing, ConfigKeyword)

                If new_table Is Nothing Then Exit Function

            End If

            Dim pTableSeq As ITable
            Dim lSeqVal As Integer = 0

            'check sequence table for NRW_NHD_SEQ value
            pTableSeq = GetTableByName2("SEQUENCE", pFWS, "", False)
            If Not pTableSeq Is Nothing Then
                Dim QF As IQueryFilter = New QueryFilter
                QF.WhereClause = "NAME = 'NRW_NHD_SEQ'"
                Dim pCur As ICursor = pTableSeq.Search(QF, False)
                Dim pRow As IRow = pCur.NextRow
                If Not pRow Is Nothing Then
                    If pRow.Fields.FindField("NEXTVALUE") > -1 Then
                        If Not IsDBNull(pRow.Value(pRow.Fields.FindField("NEXTVALUE"))) Then
                            lSeqVal = CInt(pRow.Value(pRow.Fields.FindField("NEXTVALUE")))
                        End If
                    End If
                End If
                ' Releases the cursor at once rather than waiting for garbage collection, so its
                ' underlying COM object is freed promptly.
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pCur)
            End If

            CreateMetadataTableSet = True


        Catch COMexcept As COMException

            ' Both handlers log the error and show it to the user, then return False.
            showErrorMessage(True, COMexcept, "COM Error.")
            Return False

        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error")
            Return False
        Finally

            ConfigKeyword = ""
            ConfigKeySet = False

        End Try

    End Function

    ''' <summary>
    ''' Builds an unattached field definition for IFieldsEdit.AddField. Length is only set when lLen
    ''' is above 0, so OID, integer and default-length fields pass no length. Date fields here
    ''' receive 8.
    ''' </summary>
    Public Function MakeField(ByVal strName As String, ByVal varType As esriFieldType, ByVal bAllowNull As Boolean, Optional ByVal lLen As Long = 0) As IField
        Dim field As ESRI.ArcGIS.Geodatabase.IField
        Dim fieldEdit As IFieldEdit

        fieldEdit = New ESRI.ArcGIS.Geodatabase.Field

        fieldEdit.Name = strName
        fieldEdit.Type = varType
        If lLen > 0 Then fieldEdit.Length = CInt(lLen)
        fieldEdit.IsNullable = bAllowNull
        field = fieldEdit

        Return field
    End Function

    ''' <summary>
    ''' Returns a name for lookups in pWorkspace. On an enterprise workspace, a name with no dot is
    ''' qualified with the connected database and strOwner, and a name with a dot is returned
    ''' unchanged. On other workspaces, everything up to the last dot is removed.
    ''' </summary>
    Public Function GetQualifiedName(ByVal pWorkspace As IWorkspace, ByVal strName As String, ByVal strOwner As String) As String

        If pWorkspace.Type = esriWorkspaceType.esriRemoteDatabaseWorkspace Then

            If InStr(strName, ".", CompareMethod.Text) = 0 Then
                Dim pDCI As IDatabaseConnectionInfo = CType(pWorkspace, IDatabaseConnectionInfo)
                Dim pSQL As ISQLSyntax = CType(pWorkspace, ISQLSyntax)

                Dim DBName As String = pDCI.ConnectedDatabase

                ' The database comes from the live connection, so only the owner has to be
                ' supplied by the caller.
                Return pSQL.QualifyTableName(DBName, strOwner, strName)


            Else
                Return strName
            End If


        Else

            If InStr(strName, ".", CompareMethod.Text) > 0 Then
                ' Trims at the last dot. For example, "DB.OWNER.NHDFlowline" has length 20 and its
                ' last dot at 9, so Right keeps 11 characters: "NHDFlowline". A name without a dot
                ' is left as is.
                strName = Right(strName, Len(strName) - InStrRev(strName, ".", , CompareMethod.Text))
            End If

            Return strName

        End If


    End Function
    ''' <summary>
    ''' Deletes graphic elements from the focus map whose names match any of seven event-related
    ''' names, redrawing the area they covered. pEnv grows to the union of every matched element's
    ''' extent.
    ''' </summary>
    Public Sub ClearSyncElement()
        Try
            Dim pMxDoc As IMxDocument = CType(Application.Document, IMxDocument)
            Dim pActV As IMap = pMxDoc.FocusMap
            Dim pGraCon As IGraphicsContainer = CType(pActV, IGraphicsContainer)
            Dim pElem As IElement
            Dim pEnv As IEnvelope
            ' Reset starts the container enumeration at its first element; Next then returns
            ' Nothing once the end is reached, which ends the loop.
            pGraCon.Reset()
            pElem = pGraCon.Next
            Dim pElemProps As IElementProperties

            Do Until pElem Is Nothing


                pElemProps = CType(pElem, IElementProperties)
                If pElemProps.Name = "NHD_EVENT_ELEMENT" Or pElemProps.Name = "GOX" Or pElemProps.Name = "NHD_SYNC_EVENT" _
                    Or pElemProps.Name = "NHD_EVENT_OVERLAP" Or pElemProps.Name = "NHD_EVENT_GAP" Or pElemProps.Name = "NHD_SPLIT_EVENT" _
                    Or pElemProps.Name = "NHD_MERGE_EVENT" Then

                    If pEnv Is Nothing Then
                        pEnv = pElem.Geometry.Envelope
                    Else
                        pEnv.Union(pElem.Geometry.Envelope)

                    End If
                    ' The accumulated extent is redrawn before each deletion, and again once after
                    ' the loop. If nothing matched, pEnv is Nothing and the final refresh covers
                    ' the whole view's graphics phase.
                    pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

                    pGraCon.DeleteElement(pElem)


                End If
                pElem = pGraCon.Next
            Loop
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

        Catch COMexcept As COMException
            ' Errors are only logged, never shown, so a failed clear is silent to the user.
            logError(COMexcept)

        Catch ex As Exception
            logError(ex)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Clears flags from the Utility Network Analyst extension, then deletes focus-map graphics
    ''' with three of the event names used by ClearSyncElement.
    ''' </summary>
    Public Sub ClearElements()
        Try
            'clear possible active route from utility network
            Dim pNExtFlags As INetworkAnalysisExtFlags
            Dim pNExt As INetworkAnalysisExt
            pNExtFlags = CType(Application.FindExtensionByName("Utility Network Analyst"), INetworkAnalysisExtFlags)
            pNExt = CType(pNExtFlags, INetworkAnalysisExt)
            Dim pFlagDisplay As IFlagDisplay

            ' Flags are only cleared when the extension reports at least one loaded network.
            If pNExt.NetworkCount > 0 Then
                pNExtFlags.ClearFlags()
            End If

            Dim pMxDoc As IMxDocument = CType(Application.Document, IMxDocument)
            Dim pActV As IMap = pMxDoc.FocusMap
            Dim pGraCon As IGraphicsContainer = CType(pActV, IGraphicsContainer)
            Dim pElem As IElement
            Dim pEnv As IEnvelope
            pGraCon.Reset()
            pElem = pGraCon.Next
            Dim pElemProps As IElementProperties

            Do Until pElem Is Nothing

                pElemProps = CType(pElem, IElementProperties)
                If pElemProps.Name = "NHD_EVENT_ELEMENT" Or pElemProps.Name = "GOX" Or pElemProps.Name = "NHD_SYNC_EVENT" Then
                    pGraCon.DeleteElement(pElem)


                End If
                pElem = pGraCon.Next
            Loop
            ' No envelope is passed, so the graphics phase of the whole view is redrawn.
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

        Catch COMexcept As COMException
            logError(COMexcept)

        Catch ex As Exception
            logError(ex)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Drops everything up to and including the first dot. For "OWNER.TABLE", numIndex is 6 and the
    ''' length is 11, so Right keeps 5 characters: "TABLE". A name with no dot gives numIndex 0 and
    ''' is returned whole. A name like "DB.OWNER.T" keeps "OWNER.T".
    ''' </summary>
    Public Function truncName(ByVal objectName As String) As String

        Try
            Dim numIndex As Integer = InStr(objectName, ".", CompareMethod.Text)
            Dim numLen As Integer = Len(objectName)
            Dim retName As String = Right(objectName, numLen - numIndex)

            Return retName

        Catch ex As Exception
            logError(ex)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Creates an empty HEMErrorLog.txt in My Documents\HEM if it is absent. It assumes the folder
    ''' already exists, so logError calls verifyTempDir first. Any error is ignored.
    ''' </summary>
    Private Sub verifyErrorLog()
        Dim strLogFile As String
        Dim di As IO.DirectoryInfo
        Dim fi As IO.FileInfo
        Try

            Dim pf As String
            pf = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            strLogFile = pf & "\HEM\" & "HEMErrorLog.txt"

            fi = New IO.FileInfo(strLogFile)
            If Not fi.Exists Then
                ' Create returns an open stream; closing it at once releases the file so
                ' AppendText can open it later.
                fi.Create().Close()
            End If

        Catch ex As Exception

        Finally
            di = Nothing
            fi = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Keeps the log bounded by deleting it and starting an empty file once it grows past the
    ''' threshold. Errors are ignored.
    ''' </summary>
    Private Sub verifyErrorLogSize()
        Dim strLogFile As String
        Dim fi As IO.FileInfo
        Try

            Dim pf As String
            pf = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            strLogFile = pf & "\HEM\" & "HEMErrorLog.txt"

            fi = New IO.FileInfo(strLogFile)
            'log file larger than 100 KB
            If (fi.Length / 100) / 1000 > 1 Then
                fi.Delete()
                fi = New IO.FileInfo(strLogFile)
                If Not fi.Exists Then
                    fi.Create().Close()
                End If
            End If

        Catch ex As Exception

        Finally
            fi = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Appends one entry to the log file: a timestamp, then either the message alone (when ex is
    ''' Nothing and a message is given) or the optional message followed by the exception's
    ''' declaring type, message and base exception text. A line of asterisks ends each entry. Errors
    ''' inside are swallowed so logging never throws to the caller.
    ''' </summary>
    Public Sub logError(ByVal ex As Exception, Optional ByVal sMessage As String = Nothing)
        Dim strLogFile As String
        Dim di As IO.DirectoryInfo
        Dim fi As IO.FileInfo
        If m_bInLogError Then Exit Sub
        m_bInLogError = True
        Try
            Dim pf As String
            pf = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            strLogFile = pf & "\HEM\" & "HEMErrorLog.txt"

            ' Order matters: the folder must exist before the file is created, and the size check
            ' must run before the append so the new entry lands in a bounded file.
            verifyTempDir()
            verifyErrorLog()
            verifyErrorLogSize()

            fi = New IO.FileInfo(strLogFile)
            If Not fi Is Nothing Then


                Dim sw As System.IO.StreamWriter = fi.AppendText

                sw.WriteLine(Now())
                If ex Is Nothing AndAlso Not String.IsNullOrEmpty(sMessage) Then
                    sw.WriteLine(sMessage)
                Else
                    If Not String.IsNullOrEmpty(sMessage) Then sw.WriteLine(sMessage)
                    sw.WriteLine("From: " & ex.TargetSite.DeclaringType.ToString)
                    sw.WriteLine("Error Message: " & ex.Message)
                    sw.WriteLine("Base Exception: " & ex.GetBaseException.ToString)
                End If

                sw.WriteLine("***************************")
                sw.Close()
            End If


        Catch ex1 As Exception

        Finally
            di = Nothing
            fi = Nothing
            ' Cleared in Finally so that a failed write does not block later logging.
            m_bInLogError = False
        End Try

    End Sub
    ''' <summary>
    ''' Shows a warning message box with the exception message and the current time. When ErrorLog
    ''' is True, it first writes the error (with sMessage if given) to the log and adds the log
    ''' file's location to the box text.
    ''' </summary>
    Public Sub showErrorMessage(ByVal ErrorLog As Boolean, ByVal ex As Exception, Optional ByVal Title As String = "HEM Error.", Optional ByVal sMessage As String = Nothing)

        Try

            Dim sErrorMsg As String
            Dim sEM As String
            If String.IsNullOrEmpty(sMessage) Then
                sEM = ex.Message
            Else
                sEM = String.Format("{0}. {1}", sMessage, ex.Message)
            End If
            If ErrorLog Then
                sErrorMsg = vbCrLf & "For detail error information see: " & vbCrLf
                sErrorMsg = sErrorMsg & "My Documents\HEM\"
                sErrorMsg = sErrorMsg & "HEMErrorLog.txt"
                If String.IsNullOrEmpty(sMessage) Then
                    logError(ex)
                Else
                    logError(ex, sMessage)
                End If
            Else
                sErrorMsg = ""
            End If

            MsgBox("Message --- " & ex.Message & vbCrLf & "Time: " & Now & vbCrLf & sErrorMsg, MsgBoxStyle.Exclamation, Title)

        Catch ex1 As Exception
            ' An error while building or showing the box is logged only.
            logError(ex1)
        End Try

    End Sub
    ''' <summary>
    ''' Creates My Documents\HEM if needed; the log file lives there. A failure is sent to logError,
    ''' whose re-entry guard stops the loop back here.
    ''' </summary>
    Public Sub verifyTempDir()
        Dim strTempDir As String
        Dim di As IO.DirectoryInfo

        Try

            Dim pf As String
            pf = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            strTempDir = pf & "\HEM"


            di = New IO.DirectoryInfo(strTempDir)
            If Not di.Exists Then
                di.Create()
            End If
            di = Nothing

        Catch ex As Exception
            logError(ex)
        Finally
            di = Nothing

        End Try

    End Sub
    'used to run HEM Tools to check if NHD format matches HEM Tools format
    Public Function CheckHEMNHDFormat(ByVal pWorkspace As IWorkspace, Optional ByVal pTableHEMTrack As ITable = Nothing) As Boolean
        ' Returns True when no tracked event name refers to a feature class lacking
        ' PERMANENT_IDENTIFIER. Otherwise it lists the offending classes in a critical message box
        ' and returns False. Errors are shown, logged and also give False.
        Dim pQFilter As IQueryFilter = New QueryFilterClass
        Dim pCur As ICursor
        Dim pRow As IRow
        Dim pFC As IFeatureClass
        Dim pFWS As IFeatureWorkspace

        Dim pDS As IDataset
        Dim pSPL As ISQLSyntax
        Dim sMsg As String = ""

        Try
            pFWS = pWorkspace

            If pTableHEMTrack Is Nothing Then
                ' When no tracking table is passed, it is fetched from the workspace.
                pTableHEMTrack = GetHEMTrackTable(pFWS, Nothing, True)
            End If

            pDS = pTableHEMTrack
            pSPL = pWorkspace

            Dim pName As String = pDS.Name
            Dim cat As String = ""
            Dim Own As String = ""
            Dim table As String = ""

            ' The second out value is the owner of the tracking table; event feature classes are
            ' looked up under that same owner.
            pSPL.ParseTableName(pName, cat, Own, table)


            pQFilter.WhereClause = "EVENT_NAME is not null"
            Dim iCount As Integer = pTableHEMTrack.RowCount(pQFilter)
            ' No rows with an event name means nothing to check, so the format counts as current.
            If iCount = 0 Then
                CheckHEMNHDFormat = True
                Exit Function
            End If

            pCur = pTableHEMTrack.Search(pQFilter, False)
            pRow = pCur.NextRow
            Do Until pRow Is Nothing
                Dim sEventName As String = CStr(pRow.Value(pRow.Fields.FindField("EVENT_NAME")))

                pFC = GetFCByName2(sEventName, pWorkspace, Own)
                ' Event names with no matching feature class are skipped and do not cause a False
                ' result.
                If Not pFC Is Nothing Then
                    If pFC.Fields.FindField("PERMANENT_IDENTIFIER") = -1 Then
                        sMsg = sMsg & sEventName & ", "
                    End If
                End If
                pRow = pCur.NextRow
            Loop

            If sMsg = "" Then
                CheckHEMNHDFormat = True
                Exit Function
            End If
            ' Removes the trailing ", " left by the loop. For example, "A, B, " becomes "A, B".
            sMsg = Left(sMsg, sMsg.Length - 2)

            MsgBox("The following HEM Event Featureclasses need to be upgraded to match the NHD v2.0 data model:" & vbCrLf & sMsg & vbCrLf & vbCrLf & "You must use the ArcCatalog HEM 'Convert HEM Events to latest format' tool before continuing.", MsgBoxStyle.Critical, "Convert HEM Events Needed")


            CheckHEMNHDFormat = False
        Catch COMexcept As COMException
            showErrorMessage(True, COMexcept, "COM Error.")
            Return False

        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error")
            Return False

        Finally
            pCur = Nothing
            pFWS = Nothing
            pQFilter = Nothing
            pCur = Nothing
            pRow = Nothing
            pFC = Nothing
            ' References are cleared first so the forced collection can reclaim the cursor and
            ' other COM wrappers, since the cursor is not released explicitly.
            GC.Collect()

        End Try

    End Function
End Module
