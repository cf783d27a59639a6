Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' Catalog command "Convert HEM Events to latest format": gives every event featureclass listed in
''' HEM_EVENT_TABLES, and the "_M" route table of a multi-route event, the text
''' PERMANENT_IDENTIFIER field of the current event model and fills it.
''' </summary>
''' <remarks>Older event classes identified their rows by a GUID field named ID. A class that has
''' one keeps those values as its PERMANENT_IDENTIFIER, so links from "_M" rows and metadata stay
''' intact; a class without one gets a new GUID per row. An "_M" table is filled only from its own ID
''' field, because a new GUID there would link to no event. CheckHEMNHDFormat sends users here when
''' it finds a class without PERMANENT_IDENTIFIER. The result is shown in frmTextReport.</remarks>
<Guid("6BE8C4FD-B78B-4323-874B-1E998D920BD0"), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsUpdateToGUID")> _
Public NotInheritable Class clsUpdateToGUID
    Inherits BaseCommand

    Private m_pApp As IApplication
    Private m_pGxDatabase As IGxDatabase

    Public Const ClassId As String = "6BE8C4FD-B78B-4323-874B-1E998D920BD0"
    Public Const InterfaceId As String = "BFFBAE13-1897-4F67-B5D6-995AD9878CFB"
    Public Const EventsId As String = "43EB8DB7-BC88-4276-89E2-3D954D81B135"

    Private Const m_sTitle As String = "HEM: Convert HEM Events to latest format"

    ''' <summary>
    ''' One table to bring up to date: an event featureclass or its "_M" route table.
    ''' </summary>
    Private Class EventTableItem
        Public Name As String
        Public Table As ITable
        ''' <summary>True when the table has a GUID field named ID to take the identifiers from.</summary>
        Public FromID As Boolean
        ''' <summary>True for an event featureclass: rows without an ID value get a new GUID.</summary>
        Public NewGuids As Boolean
    End Class

    Public Sub New()
        MyBase.New()
        m_category = "HEM"
        m_caption = "Convert HEM Events to latest format"
        m_message = "Add and fill PERMANENT_IDENTIFIER in the HEM event featureclasses of the selected geodatabase"
        m_toolTip = "Convert HEM Events to latest format"
        m_name = "HEM_UpdateToGUID"

        Try
            ' The bitmap resource is named after the type, "clsUpdateToGUID.bmp". Without it the
            ' command shows its caption only.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registering under GxCommands offers the command in catalog applications.
        GxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        GxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Enabled only when a database is selected in the catalog application.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim bEnabled As Boolean = False
                ' Cleared on every poll so a database that is no longer selected is not kept.
                ' OnClick uses whatever the last poll stored here.
                m_pGxDatabase = Nothing
                If m_pApp Is Nothing Then Return False

                If TypeOf m_pApp Is IGxApplication Then
                    Dim pGxApplication As IGxApplication = m_pApp
                    Dim pGxObject As IGxObject = pGxApplication.SelectedObject
                    If TypeOf pGxObject Is IGxDatabase Then
                        m_pGxDatabase = pGxObject
                        bEnabled = True
                    End If
                End If
                Return bEnabled
            Catch comEx As COMException
                showErrorMessage(True, comEx, "COM Error.", Nothing)
                Return False
            Catch ex As System.Exception
                showErrorMessage(True, ex, "HEM Error", Nothing)
                Return False
            End Try
        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Exit Sub
        ' The hook is kept for any application, but the command starts enabled only in a catalog
        ' application.
        Me.m_pApp = hook
        If TypeOf hook Is IGxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation, brings the event tables of the selected database up to date and shows
    ''' what was done.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            If m_pGxDatabase Is Nothing OrElse m_pGxDatabase.Workspace Is Nothing Then
                MsgBox("Must select a database.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            Dim pWorkspace As IWorkspace = m_pGxDatabase.Workspace
            GetHEMApp = m_pApp

            ' The tracking table is not created here: a database without one has no HEM events.
            Dim pTrackTable As ITable = GetHEMTrackTable(CType(pWorkspace, IFeatureWorkspace), Nothing, False)
            If pTrackTable Is Nothing Then
                MsgBox("This database has no HEM_EVENT_TABLES table, so it holds no HEM event featureclasses.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If

            If MsgBoxResult.Ok <> MsgBox("This tool adds the text field PERMANENT_IDENTIFIER to every HEM event featureclass (and ""_M"" route table) " & _
                                         "listed in HEM_EVENT_TABLES that lacks it, and fills it from the GUID field ID, or with a new GUID where there is none." & vbCrLf & vbCrLf & _
                                         "The featureclasses must not be in use. Do you wish to proceed?", MsgBoxStyle.OkCancel, m_sTitle) Then Exit Sub

            Cursor.Current = Cursors.WaitCursor
            Dim sReport As String = ""
            UpdateEventTables(pWorkspace, pTrackTable, sReport)
            Cursor.Current = Cursors.Default

            Dim fReport As New frmTextReport
            fReport.Application = m_pApp
            fReport.txtTextReport.Text = sReport
            fReport.Text = "HEM: Convert HEM Events to latest format Summary"
            ' Win32Window makes the report modal to the application window.
            fReport.ShowDialog(New Win32Window(m_pApp.hWnd))
            fReport.Dispose()

        Catch comEx As COMException
            Cursor.Current = Cursors.Default
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As System.Exception
            Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Gives every event featureclass in pTrackTable, and the "_M" table of each multi-route event,
    ''' a filled text PERMANENT_IDENTIFIER. Tables that already have one only get their empty
    ''' values filled. Fields are added first, each under an exclusive schema lock; the values are
    ''' then written in one edit session, saved only when every table succeeded.
    ''' </summary>
    ''' <param name="pWorkspace">The geodatabase holding the event classes.</param>
    ''' <param name="pTrackTable">Its HEM_EVENT_TABLES table.</param>
    ''' <param name="sReport">Returns the text of the summary report.</param>
    ''' <returns>True when every listed table is up to date afterwards.</returns>
    Public Function UpdateEventTables(ByVal pWorkspace As IWorkspace, ByVal pTrackTable As ITable, ByRef sReport As String) As Boolean
        Dim pWorkspaceEdit As IWorkspaceEdit = Nothing
        Dim bEditing As Boolean = False
        Dim bAllDone As Boolean = True
        sReport = "Convert HEM Events to latest format" & vbCrLf & pWorkspace.PathName & vbCrLf & _
                  "Started at " & Now & vbCrLf & vbCrLf

        Try
            ' Event classes are stored under the owner of the tracking table.
            Dim sDB As String = ""
            Dim sOwner As String = ""
            Dim sTable As String = ""
            CType(pWorkspace, ISQLSyntax).ParseTableName(CType(pTrackTable, IDataset).Name, sDB, sOwner, sTable)

            '1. Find the tables and give them the field.
            Dim pItems As New List(Of EventTableItem)
            Dim pQF As IQueryFilter = New QueryFilter
            pQF.WhereClause = ehem_FieldName.EVENT_NAME.ToString & " is not null"
            Dim pEvents As New List(Of KeyValuePair(Of String, Boolean))
            Using pComReleaser As New ComReleaser
                Dim pCursor As ICursor = pTrackTable.Search(pQF, False)
                pComReleaser.ManageLifetime(pCursor)
                Dim iName As Integer = pCursor.FindField(ehem_FieldName.EVENT_NAME.ToString)
                Dim iMulti As Integer = pCursor.FindField(ehem_FieldName.MULTIROUTE_YN.ToString)
                Dim pRow As IRow = pCursor.NextRow
                Do Until pRow Is Nothing
                    Dim bMulti As Boolean = False
                    If iMulti >= 0 AndAlso Not IsDBNull(pRow.Value(iMulti)) Then bMulti = (UCase(Trim(CStr(pRow.Value(iMulti)))) = "Y")
                    pEvents.Add(New KeyValuePair(Of String, Boolean)(Trim(CStr(pRow.Value(iName))), bMulti))
                    pRow = pCursor.NextRow
                Loop
            End Using

            If pEvents.Count = 0 Then
                sReport &= "HEM_EVENT_TABLES lists no event featureclasses." & vbCrLf
                Return True
            End If

            For Each pEvent As KeyValuePair(Of String, Boolean) In pEvents
                Dim pFC As IFeatureClass = GetFCByName2(pEvent.Key, pWorkspace, sOwner)
                If pFC Is Nothing Then
                    sReport &= pEvent.Key & ": featureclass not found, skipped." & vbCrLf
                    Continue For
                End If
                Dim pItem As New EventTableItem With {.Name = pEvent.Key, .Table = CType(pFC, ITable), _
                                                      .FromID = HasGUIDIDField(pFC), .NewGuids = True}
                If AddPermanentIdentifier(pItem, sReport) Then pItems.Add(pItem) Else bAllDone = False

                If pEvent.Value Then
                    Dim sRouteTable As String = pEvent.Key & "_M"
                    Dim pRouteTable As ITable = GetTableByName2(sRouteTable, pWorkspace, sOwner, False)
                    If pRouteTable Is Nothing Then
                        sReport &= sRouteTable & ": route table not found, skipped." & vbCrLf
                        Continue For
                    End If
                    Dim iID As Integer = pRouteTable.FindField("ID")
                    Dim pRouteItem As New EventTableItem With {.Name = sRouteTable, .Table = pRouteTable, .NewGuids = False, _
                                                               .FromID = (iID >= 0 AndAlso pRouteTable.Fields.Field(iID).Type = esriFieldType.esriFieldTypeGUID)}
                    If AddPermanentIdentifier(pRouteItem, sReport) Then pItems.Add(pRouteItem) Else bAllDone = False
                End If
            Next

            '2. Fill the empty identifiers.
            If pItems.Count > 0 Then
                pWorkspaceEdit = CType(pWorkspace, IWorkspaceEdit)
                pWorkspaceEdit.StartEditing(False)
                bEditing = True
                pWorkspaceEdit.StartEditOperation()
                For Each pItem As EventTableItem In pItems
                    If Not FillPermanentIdentifier(pItem, sReport) Then bAllDone = False
                Next
                pWorkspaceEdit.StopEditOperation()
                pWorkspaceEdit.StopEditing(True)
                bEditing = False
            End If

            sReport &= vbCrLf & IIf(bAllDone, "All listed event featureclasses are up to date.", "Some tables could not be updated; see above.") & vbCrLf
            Return bAllDone

        Catch comEx As COMException
            sReport &= vbCrLf & "Failed: " & comEx.Message & vbCrLf
            showErrorMessage(True, comEx, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            sReport &= vbCrLf & "Failed: " & ex.Message & vbCrLf
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally
            ' A failure while filling discards every value written in this run; the fields added
            ' in step 1 stay and are filled by the next run.
            If bEditing Then
                Try
                    pWorkspaceEdit.StopEditing(False)
                Catch ex As System.Exception
                    logError(ex, "Convert HEM Events to latest format: stopping the edit session failed.")
                End Try
                sReport &= "The identifier values of this run were discarded." & vbCrLf
            End If
            sReport &= "Ended at " & Now & vbCrLf
        End Try
    End Function
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Adds the nullable String(40) PERMANENT_IDENTIFIER to pItem's table when it has none. The
    ''' field is nullable so it can be added to a table that already holds rows.
    ''' </summary>
    ''' <returns>False when the table cannot take the field, or has one of another type.</returns>
    Private Function AddPermanentIdentifier(ByVal pItem As EventTableItem, ByRef sReport As String) As Boolean
        Dim sField As String = ehem_FieldName.PERMANENT_IDENTIFIER.ToString
        Dim iField As Integer = pItem.Table.FindField(sField)
        If iField >= 0 Then
            If pItem.Table.Fields.Field(iField).Type <> esriFieldType.esriFieldTypeString Then
                sReport &= pItem.Name & ": " & sField & " exists with type " & pItem.Table.Fields.Field(iField).Type.ToString & ", not text; left unchanged." & vbCrLf
                Return False
            End If
            Return True
        End If

        Dim pSchemaLock As ISchemaLock = CType(pItem.Table, ISchemaLock)
        Try
            pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)
        Catch ex As System.Exception
            sReport &= pItem.Name & ": could not lock the schema (in use?); skipped." & vbCrLf
            logError(ex, "Convert HEM Events to latest format: no exclusive schema lock on " & pItem.Name)
            Return False
        End Try
        Try
            pItem.Table.AddField(MakeField(sField, esriFieldType.esriFieldTypeString, True, 40))
            sReport &= pItem.Name & ": " & sField & " added." & vbCrLf
            Return True
        Catch ex As System.Exception
            sReport &= pItem.Name & ": adding " & sField & " failed: " & ex.Message & vbCrLf
            logError(ex, "Convert HEM Events to latest format: AddField on " & pItem.Name)
            Return False
        Finally
            pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
        End Try
    End Function

    ''' <summary>
    ''' Writes PERMANENT_IDENTIFIER in every row of pItem's table that has none: the row's ID GUID
    ''' when pItem.FromID, otherwise (and for a null ID) a new GUID when pItem.NewGuids. Must run in
    ''' an edit operation.
    ''' </summary>
    Private Function FillPermanentIdentifier(ByVal pItem As EventTableItem, ByRef sReport As String) As Boolean
        Dim sField As String = ehem_FieldName.PERMANENT_IDENTIFIER.ToString
        Dim iFromID As Integer = 0
        Dim iNew As Integer = 0
        Dim iLeft As Integer = 0

        Dim pQF As IQueryFilter = New QueryFilter
        pQF.WhereClause = sField & " is null or " & sField & " = ''"
        Using pComReleaser As New ComReleaser
            Dim pCursor As ICursor = pItem.Table.Update(pQF, False)
            pComReleaser.ManageLifetime(pCursor)
            Dim iField As Integer = pCursor.FindField(sField)
            Dim iID As Integer = -1
            If pItem.FromID Then iID = pCursor.FindField("ID")
            Dim pRow As IRow = pCursor.NextRow
            Do Until pRow Is Nothing
                Dim sValue As String = ""
                If iID >= 0 Then sValue = GuidText(pRow.Value(iID))
                If sValue <> "" Then
                    iFromID += 1
                ElseIf pItem.NewGuids Then
                    sValue = GetNewGuid()
                    iNew += 1
                End If
                If sValue <> "" Then
                    pRow.Value(iField) = sValue
                    pCursor.UpdateRow(pRow)
                Else
                    iLeft += 1
                End If
                pRow = pCursor.NextRow
            Loop
        End Using

        If iFromID + iNew + iLeft = 0 Then
            sReport &= pItem.Name & ": every row already has a " & sField & "." & vbCrLf
        Else
            sReport &= pItem.Name & ": " & iFromID & " row(s) filled from ID, " & iNew & " row(s) given a new GUID"
            If iLeft > 0 Then sReport &= ", " & iLeft & " row(s) left empty (no ID to link them to their event)"
            sReport &= "." & vbCrLf
        End If
        Return (iLeft = 0)
    End Function

    ''' <summary>
    ''' A GUID value as the braced upper-case text GetNewGuid makes; other text is returned trimmed
    ''' (at most 40 characters), a null as "".
    ''' </summary>
    Private Shared Function GuidText(ByVal oValue As Object) As String
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
        Dim pGuid As Guid
        If TypeOf oValue Is Guid Then Return UCase("{" & CType(oValue, Guid).ToString & "}")
        Dim sValue As String = Trim(CStr(oValue))
        If Guid.TryParse(sValue, pGuid) Then Return UCase("{" & pGuid.ToString & "}")
        If sValue.Length > 40 Then sValue = sValue.Substring(0, 40)
        Return sValue
    End Function
#End Region

End Class
