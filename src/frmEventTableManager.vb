Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' ArcCatalog window that lists, adds and deletes the HEM event tables of a geodatabase.
''' </summary>
''' <remarks>One shared instance lives in Dialog_EventTableManager while it is open. The catalog
''' selection handler in clsToolEventTableManager points it at another database by setting
''' m_pGxDatabaseConnected and m_pWorkspace, clearing m_pTableHEM and calling LoadEventTableTree.
''' The list is the HEM_EVENT_TABLES tracking table; new classes are made by GenerateHemLayers,
''' which also writes their tracking row.</remarks>
Public Class frmEventTableManager

    ''' <summary>
    ''' The HEM_EVENT_TABLES table of m_pWorkspace as last read; Nothing when the workspace has none
    ''' yet or after the selection handler disconnected it.
    ''' </summary>
    Public m_pTableHEM As ITable
    Public m_pGxDatabaseConnected As IGxDatabase
    Public m_pWorkspace As IWorkspace

    Private m_pApp As IApplication
    ''' <summary>
    ''' The workspace the tree was last filled from; a different one closes the Add New panel,
    ''' whose feature dataset list belongs to the old one.
    ''' </summary>
    Private m_pListedWorkspace As IWorkspace

    ''' <summary>
    ''' The event types GenerateHemLayers builds, in the order the type list shows them.
    ''' </summary>
    Private Shared ReadOnly m_sEventTypes() As String = {"POINT", "POINTSONPOINTS", "LINE", "AREA"}
    Private Const m_sNoFeatureDataset As String = "<none>"
    Private Const m_sTitle As String = "HEM: Event Table Manager"

    Public Sub New(ByVal pApp As IApplication, ByVal pWorkspace As IWorkspace)
        InitializeComponent()
        m_pApp = pApp
        m_pWorkspace = pWorkspace
        cboNewType.Items.AddRange(m_sEventTypes)
        fraNew.Visible = False
    End Sub

#Region "Form events"
    Private Sub frmEventTableManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadEventTableTree()
    End Sub

    Private Sub frmEventTableManager_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The command keeps one shared dialog; a closed one must not be reused by the next click.
        If mdlShared.Dialog_EventTableManager Is Me Then mdlShared.Dialog_EventTableManager = Nothing
    End Sub

    Private Sub menuAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddNew.Click
        Try
            If m_pWorkspace Is Nothing Then
                MsgBox("Select a geodatabase in the Catalog tree first.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            txtNewName.Text = ""
            cboNewType.SelectedIndex = 0
            chkNewMulti.Checked = False
            chkNewContinuous.Checked = False
            LoadFeatureDatasetList()
            fraNew.Visible = True
            txtNewName.Focus()
        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub menuDeleteMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeleteMain.Click
        Try
            Dim sEventName As String = SelectedEventName()
            If sEventName = "" Then
                MsgBox("Select the event featureclass to delete in the list.", MsgBoxStyle.Information, m_sTitle)
                Exit Sub
            End If
            If MsgBox("Delete the event featureclass " & sEventName & ", its ""_M"" route table if it has one, and its row in HEM_EVENT_TABLES?" & vbCrLf & vbCrLf & _
                      "The features are lost; this cannot be undone.", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, m_sTitle) <> MsgBoxResult.Yes Then Exit Sub

            Cursor.Current = Cursors.WaitCursor
            DeleteEventFeatureClass(sEventName)
            Cursor.Current = Cursors.Default
        Catch comEx As COMException
            Cursor.Current = Cursors.Default
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub menuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRefresh.Click
        ' Rereads the tracking table, so classes added or removed elsewhere show up.
        m_pTableHEM = Nothing
        LoadEventTableTree()
    End Sub

    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        Try
            Dim pFDS As IFeatureDataset = Nothing
            Dim sFDS As String = CStr(cboNewFeatureDataset.SelectedItem)
            If sFDS <> "" AndAlso sFDS <> m_sNoFeatureDataset Then
                pFDS = CType(m_pWorkspace, IFeatureWorkspace).OpenFeatureDataset(sFDS)
            End If

            Cursor.Current = Cursors.WaitCursor
            Dim pFC As IFeatureClass = AddNewEventFeatureClass(txtNewName.Text, CStr(cboNewType.SelectedItem), _
                                                                chkNewMulti.Checked, chkNewContinuous.Checked, pFDS)
            Cursor.Current = Cursors.Default
            If pFC IsNot Nothing Then fraNew.Visible = False
        Catch comEx As COMException
            Cursor.Current = Cursors.Default
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    Private Sub cmdCancelNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelNew.Click
        fraNew.Visible = False
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Fills tvEFC with one node per row of HEM_EVENT_TABLES in m_pWorkspace, each with its type,
    ''' route and sync details below it. Opening the list never creates the tracking table: a
    ''' database without one (an NHD checkout that NHD to HEM has not converted yet, for example)
    ''' stays as it is until a class is added.
    ''' </summary>
    Public Sub LoadEventTableTree()
        Try
            tvEFC.BeginUpdate()
            tvEFC.Nodes.Clear()

            ' A reconnect from the command's second click sets only the Gx database.
            If m_pGxDatabaseConnected IsNot Nothing Then
                Dim pConnected As IWorkspace = m_pGxDatabaseConnected.Workspace
                If pConnected IsNot Nothing AndAlso pConnected IsNot m_pWorkspace Then
                    m_pWorkspace = pConnected
                    m_pTableHEM = Nothing
                End If
            End If

            If m_pWorkspace IsNot m_pListedWorkspace Then fraNew.Visible = False
            m_pListedWorkspace = m_pWorkspace
            If m_pWorkspace Is Nothing Then
                lblWorkspace.Text = "No geodatabase selected."
                menuAddNew.Enabled = False
                menuDeleteMain.Enabled = False
                Exit Sub
            End If
            menuAddNew.Enabled = True
            menuDeleteMain.Enabled = True

            m_pTableHEM = GetHEMTrackTable(CType(m_pWorkspace, IFeatureWorkspace), Me, False)
            If m_pTableHEM Is Nothing Then
                lblWorkspace.Text = m_pWorkspace.PathName & vbCrLf & "No HEM_EVENT_TABLES table yet: Add New creates it."
                Exit Sub
            End If

            Dim sOwner As String = GetTrackTableOwner()
            Dim pWS2 As IWorkspace2 = CType(m_pWorkspace, IWorkspace2)
            Dim pEventNodes As New List(Of TreeNode)
            Dim pQF As IQueryFilter = New QueryFilter
            pQF.WhereClause = ehem_FieldName.EVENT_NAME.ToString & " is not null"
            Using pComReleaser As New ComReleaser
                Dim pCursor As ICursor = m_pTableHEM.Search(pQF, False)
                pComReleaser.ManageLifetime(pCursor)
                Dim pRow As IRow = pCursor.NextRow
                Do Until pRow Is Nothing
                    Dim sEventName As String = RowText(pRow, ehem_FieldName.EVENT_NAME)
                    Dim bMulti As Boolean = (UCase(RowText(pRow, ehem_FieldName.MULTIROUTE_YN)) = "Y")
                    Dim bExists As Boolean = pWS2.NameExists(esriDatasetType.esriDTFeatureClass, GetQualifiedName(m_pWorkspace, sEventName, sOwner))

                    Dim pNode As New TreeNode(sEventName)
                    pNode.Name = sEventName
                    pNode.Tag = sEventName
                    If Not bExists Then pNode.Text = sEventName & " (featureclass not found)"
                    pNode.Nodes.Add("Type: " & RowText(pRow, ehem_FieldName.EVENT_TYPE))
                    pNode.Nodes.Add("Multi-route: " & IIf(bMulti, "Yes", "No"))
                    pNode.Nodes.Add("Continuous: " & IIf(UCase(RowText(pRow, ehem_FieldName.CONTINUOUS_YN)) = "Y", "Yes", "No"))
                    If bMulti Then
                        Dim sRouteTable As String = sEventName & "_M"
                        If Not pWS2.NameExists(esriDatasetType.esriDTTable, GetQualifiedName(m_pWorkspace, sRouteTable, sOwner)) Then sRouteTable &= " (not found)"
                        pNode.Nodes.Add("Route table: " & sRouteTable)
                    End If
                    If RowText(pRow, ehem_FieldName.LAST_SYNC_DATE) <> "" Then pNode.Nodes.Add("Last sync: " & RowText(pRow, ehem_FieldName.LAST_SYNC_DATE))
                    If RowText(pRow, ehem_FieldName.HEMTONHDDATE) <> "" Then pNode.Nodes.Add("HEM to NHD: " & RowText(pRow, ehem_FieldName.HEMTONHDDATE))
                    If RowText(pRow, ehem_FieldName.COMMENTS) <> "" Then pNode.Nodes.Add("Comments: " & RowText(pRow, ehem_FieldName.COMMENTS))
                    pEventNodes.Add(pNode)
                    pRow = pCursor.NextRow
                Loop
            End Using
            ' Events are listed by name; the detail lines keep their order.
            pEventNodes.Sort(Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            tvEFC.Nodes.AddRange(pEventNodes.ToArray())
            lblWorkspace.Text = m_pWorkspace.PathName & vbCrLf & pEventNodes.Count & " event featureclass(es) in HEM_EVENT_TABLES."

        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
            tvEFC.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a HEM event featureclass in m_pWorkspace through GenerateHemLayers, which also adds
    ''' its "_M" route table when bMulti is set and its HEM_EVENT_TABLES row. The tracking table
    ''' and the metadata tables are created first when the workspace has none.
    ''' </summary>
    ''' <param name="sEventName">New featureclass name: a letter, then letters, digits or "_"; not ending in "_M".</param>
    ''' <param name="sType">"POINT", "POINTSONPOINTS", "LINE" or "AREA".</param>
    ''' <param name="bMulti">Multi-route: reach codes and measures go to the "_M" table.</param>
    ''' <param name="bContinuous">Continuous events (checked by the continuous QC).</param>
    ''' <param name="pFDS">Feature dataset to create the class in; its spatial reference is used. With
    ''' Nothing the class goes to the workspace root and GenerateHemLayers asks for the spatial
    ''' reference.</param>
    ''' <returns>The new featureclass; Nothing when refused, cancelled or failed (a message says why,
    ''' except for a cancelled spatial reference).</returns>
    Public Function AddNewEventFeatureClass(ByVal sEventName As String, ByVal sType As String, ByVal bMulti As Boolean, _
                                            ByVal bContinuous As Boolean, Optional ByVal pFDS As IFeatureDataset = Nothing) As IFeatureClass
        Try
            If m_pWorkspace Is Nothing Then
                MsgBox("Select a geodatabase in the Catalog tree first.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If

            sEventName = Trim(sEventName)
            sType = UCase(Trim(sType))
            If Not Regex.IsMatch(sEventName, "^[A-Za-z][A-Za-z0-9_]*$") Then
                MsgBox("Enter a name that starts with a letter and holds only letters, digits and underscores.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If
            ' Code throughout the tools takes a class whose name ends in "_M" for the route table
            ' of a multi-route event.
            If sEventName.EndsWith("_M", StringComparison.OrdinalIgnoreCase) Then
                MsgBox("An event featureclass name may not end in ""_M"": that ending marks the route table of a multi-route event.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If
            If Array.IndexOf(m_sEventTypes, sType) < 0 Then
                MsgBox("Choose the event type: POINT, POINTSONPOINTS, LINE or AREA.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If

            ' The tracking table (and the metadata tables) are made here, outside the transaction
            ' GenerateHemLayers opens for the tracking row; the keyword is asked at most once.
            m_pTableHEM = GetHEMTrackTable(CType(m_pWorkspace, IFeatureWorkspace), Me, True)
            If m_pTableHEM Is Nothing Then
                MsgBox("Could not open or create the HEM_EVENT_TABLES table in this geodatabase.", MsgBoxStyle.Exclamation, m_sTitle)
                Return Nothing
            End If

            Dim sListed As String = FindTrackedName(sEventName)
            If sListed <> "" Then
                MsgBox("The event featureclass " & sListed & " is already listed in HEM_EVENT_TABLES.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If
            Dim sOwner As String = GetTrackTableOwner()
            If DatasetExists(sEventName, sOwner) Then
                MsgBox("A featureclass or table named " & sEventName & " already exists in this geodatabase.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If
            If bMulti AndAlso DatasetExists(sEventName & "_M", sOwner) Then
                MsgBox("A table named " & sEventName & "_M already exists in this geodatabase; a multi-route event needs that name for its route table.", MsgBoxStyle.Information, m_sTitle)
                Return Nothing
            End If

            Dim pSpatialReference As ISpatialReference = Nothing
            If pFDS IsNot Nothing Then pSpatialReference = CType(pFDS, IGeoDataset).SpatialReference

            Dim pFC As IFeatureClass = mdlSharedNew.GenerateHemLayers(m_pApp, m_pWorkspace, sEventName, sType, bMulti, bContinuous, pSpatialReference, pFDS)

            If pFC Is Nothing Then
                ' GenerateHemLayers may stop after it made the class, before the tracking row is
                ' written; a class no row lists is removed again so the name stays free.
                If FindTrackedName(sEventName) = "" Then RemoveUntrackedDatasets(sEventName, bMulti, sOwner)
            End If

            LoadEventTableTree()
            If pFC IsNot Nothing Then
                Dim pNodes() As TreeNode = tvEFC.Nodes.Find(sEventName, False)
                If pNodes.Length > 0 Then tvEFC.SelectedNode = pNodes(0)
            End If
            Return pFC

        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes an event featureclass listed in HEM_EVENT_TABLES, its "_M" route table when the row
    ''' marks it multi-route, and its tracking row. A listed class that no longer exists only loses
    ''' its row.
    ''' </summary>
    ''' <param name="sEventName">The EVENT_NAME of the tracking row (any case).</param>
    ''' <returns>True when the class and its row are gone.</returns>
    Public Function DeleteEventFeatureClass(ByVal sEventName As String) As Boolean
        Try
            If m_pWorkspace Is Nothing Then Return False
            If m_pTableHEM Is Nothing Then m_pTableHEM = GetHEMTrackTable(CType(m_pWorkspace, IFeatureWorkspace), Me, False)
            If m_pTableHEM Is Nothing Then
                MsgBox("This geodatabase has no HEM_EVENT_TABLES table.", MsgBoxStyle.Information, m_sTitle)
                Return False
            End If

            Dim bMulti As Boolean = False
            Dim sListed As String = FindTrackedName(Trim(sEventName), bMulti)
            If sListed = "" Then
                MsgBox(sEventName & " is not listed in HEM_EVENT_TABLES.", MsgBoxStyle.Information, m_sTitle)
                Return False
            End If

            Dim sOwner As String = GetTrackTableOwner()
            Dim pFC As IFeatureClass = GetFCByName2(sListed, m_pWorkspace, sOwner)
            If pFC IsNot Nothing Then
                ' Throws with the table's name when the geodatabase refuses, for example while
                ' ArcMap holds a lock on the class.
                DeleteESRITable(CType(pFC, ITable))
                pFC = Nothing
                If DatasetExists(sListed, sOwner) Then
                    MsgBox("The featureclass " & sListed & " could not be deleted; it may be in use. HEM_EVENT_TABLES is left unchanged.", MsgBoxStyle.Exclamation, m_sTitle)
                    Return False
                End If
            End If

            If bMulti Then
                Dim sRouteTable As String = sListed & "_M"
                Dim pRouteTable As ITable = GetTableByName2(sRouteTable, m_pWorkspace, sOwner, False)
                ' GetTableByName2 keeps what it opens; the deleted table must not be handed out later.
                If HemObjectsDict IsNot Nothing AndAlso HemObjectsDict.Contains(sRouteTable) Then HemObjectsDict.Remove(sRouteTable)
                If pRouteTable IsNot Nothing Then DeleteESRITable(pRouteTable)
            End If

            Dim pQF As IQueryFilter = New QueryFilter
            ' Single quotes in the name are doubled inside the literal.
            pQF.WhereClause = ehem_FieldName.EVENT_NAME.ToString & " = '" & Replace(sListed, "'", "''") & "'"
            m_pTableHEM.DeleteSearchedRows(pQF)

            LoadEventTableTree()
            Return True

        Catch comEx As COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
            LoadEventTableTree()
            Return False
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            LoadEventTableTree()
            Return False
        End Try
    End Function
#End Region

#Region "Private helpers"
    ''' <summary>
    ''' The EVENT_NAME of the selected event node, or of the event a selected detail line belongs
    ''' to; "" when nothing is selected.
    ''' </summary>
    Private Function SelectedEventName() As String
        Dim pNode As TreeNode = tvEFC.SelectedNode
        If pNode Is Nothing Then Return ""
        Do While pNode.Parent IsNot Nothing
            pNode = pNode.Parent
        Loop
        If pNode.Tag Is Nothing Then Return ""
        Return CStr(pNode.Tag)
    End Function

    ''' <summary>
    ''' The EVENT_NAME as HEM_EVENT_TABLES holds it when a row matches sEventName without regard to
    ''' case (geodatabase names ignore case); "" when none does. bMulti returns its MULTIROUTE_YN.
    ''' </summary>
    Private Function FindTrackedName(ByVal sEventName As String, Optional ByRef bMulti As Boolean = False) As String
        bMulti = False
        If m_pTableHEM Is Nothing Then Return ""
        Dim pQF As IQueryFilter = New QueryFilter
        pQF.WhereClause = ehem_FieldName.EVENT_NAME.ToString & " is not null"
        Using pComReleaser As New ComReleaser
            Dim pCursor As ICursor = m_pTableHEM.Search(pQF, False)
            pComReleaser.ManageLifetime(pCursor)
            Dim pRow As IRow = pCursor.NextRow
            Do Until pRow Is Nothing
                Dim sName As String = RowText(pRow, ehem_FieldName.EVENT_NAME)
                If String.Equals(sName, sEventName, StringComparison.OrdinalIgnoreCase) Then
                    bMulti = (UCase(RowText(pRow, ehem_FieldName.MULTIROUTE_YN)) = "Y")
                    Return sName
                End If
                pRow = pCursor.NextRow
            Loop
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' The owner the tracking table is stored under; event classes live under the same owner. ""
    ''' in local geodatabases.
    ''' </summary>
    Private Function GetTrackTableOwner() As String
        Dim sDB As String = ""
        Dim sOwner As String = ""
        Dim sTable As String = ""
        If m_pTableHEM Is Nothing Then Return ""
        If m_pWorkspace.Type <> esriWorkspaceType.esriRemoteDatabaseWorkspace Then Return ""
        CType(m_pWorkspace, ISQLSyntax).ParseTableName(CType(m_pTableHEM, IDataset).Name, sDB, sOwner, sTable)
        Return sOwner
    End Function

    Private Function DatasetExists(ByVal sName As String, ByVal sOwner As String) As Boolean
        Dim pWS2 As IWorkspace2 = CType(m_pWorkspace, IWorkspace2)
        Dim sQualified As String = GetQualifiedName(m_pWorkspace, sName, sOwner)
        Return pWS2.NameExists(esriDatasetType.esriDTFeatureClass, sQualified) OrElse _
               pWS2.NameExists(esriDatasetType.esriDTTable, sQualified)
    End Function

    ''' <summary>
    ''' Deletes what a failed GenerateHemLayers left behind: the class and its "_M" table, when no
    ''' tracking row lists them.
    ''' </summary>
    Private Sub RemoveUntrackedDatasets(ByVal sEventName As String, ByVal bMulti As Boolean, ByVal sOwner As String)
        Try
            Dim pFC As IFeatureClass = GetFCByName2(sEventName, m_pWorkspace, sOwner)
            If pFC IsNot Nothing Then DeleteESRITable(CType(pFC, ITable))
            If bMulti Then
                Dim pRouteTable As ITable = GetTableByName2(sEventName & "_M", m_pWorkspace, sOwner, False)
                If HemObjectsDict IsNot Nothing AndAlso HemObjectsDict.Contains(sEventName & "_M") Then HemObjectsDict.Remove(sEventName & "_M")
                If pRouteTable IsNot Nothing Then DeleteESRITable(pRouteTable)
            End If
        Catch ex As Exception
            logError(ex, "Event Table Manager: could not remove the incomplete event featureclass " & sEventName)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the feature dataset choice of the Add New panel with the datasets of m_pWorkspace.
    ''' </summary>
    Private Sub LoadFeatureDatasetList()
        cboNewFeatureDataset.Items.Clear()
        cboNewFeatureDataset.Items.Add(m_sNoFeatureDataset)
        Dim pEnumDatasetName As IEnumDatasetName = m_pWorkspace.DatasetNames(esriDatasetType.esriDTFeatureDataset)
        If pEnumDatasetName IsNot Nothing Then
            pEnumDatasetName.Reset()
            Dim pDatasetName As IDatasetName = pEnumDatasetName.Next
            Do Until pDatasetName Is Nothing
                cboNewFeatureDataset.Items.Add(pDatasetName.Name)
                pDatasetName = pEnumDatasetName.Next
            Loop
        End If
        cboNewFeatureDataset.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The value of a tracking-table field as text; "" for a missing field or a null.
    ''' </summary>
    Private Shared Function RowText(ByVal pRow As IRow, ByVal eField As ehem_FieldName) As String
        Dim iField As Integer = pRow.Fields.FindField(eField.ToString)
        If iField < 0 Then Return ""
        Dim oValue As Object = pRow.Value(iField)
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
        Return Trim(CStr(oValue))
    End Function
#End Region

End Class
