' Adds a catalog command that converts the NHD point, line and area event feature classes of a
' selected geodatabase into HEM event feature classes. Enabled stores the selected IGxDatabase in
' m_pGxDatabase, and OnClick reads that workspace, so Enabled must have run with a database
' selected before OnClick. OnClick checks the schema, refuses to run again when a HEM_EVENT_TABLES
' table exists, asks for confirmation and then calls ConvertNHDToHEM. ConvertNHDToHEM backs up all
' three NHD classes first and only then builds the three HEM classes, stopping at the first step
' that reports failure. CallNHD2HEM runs the same conversion for callers that supply their own
' workspace and application.
Imports ESRI.ArcGIS
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.SystemUI
Imports System.Diagnostics
Imports System.Windows.Forms
''' <summary>
''' The Guid attribute matches ClassId and is the GUID the registration functions write under
''' HKEY_CLASSES_ROOT\CLSID.
''' </summary>
<Guid("D1F057CB-BB49-4F28-A626-F354354E0A3C"), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdConvertNHDtoHEM")> _
Public NotInheritable Class clsCmdConvertNHDtoHEM
    Inherits BaseCommand

    ''' <summary>
    ''' Holds the hook from OnCreate, or the application given to CallNHD2HEM; it is passed to
    ''' GenerateHemLayers when each HEM class is built.
    ''' </summary>
    Private m_pApp As IApplication
    ''' <summary>
    ''' Set by Enabled to the selected catalog database and reset to Nothing when no database is
    ''' selected; OnClick takes its Workspace from here.
    ''' </summary>
    Private m_pGxDatabase As IGxDatabase

    Public Const ClassId As String = "D1F057CB-BB49-4F28-A626-F354354E0A3C"
    Public Const InterfaceId As String = "6B7E5030-1DDB-4AB7-ABC0-25F8741D3CC7"
    Public Const EventsId As String = "1DDF0767-2543-4AC8-A327-48B860E74E4E"

    Public Sub New()
        MyBase.New()
        m_category = "QUABENO HEM Tools"
        m_caption = "Convert NHD to HEM"
        m_message = "Convert NHD to HEM"
        m_toolTip = "Convert NHD to HEM"
        m_name = "Convert NHD to HEM"

        Try
            ' The image comes from an embedded resource named after the type, here
            ' clsCmdConvertNHDtoHEM.bmp; if it cannot be loaded the error is only traced and the
            ' command has no bitmap.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string produce literal braces, so the key ends in the
        ' registered type's GUID wrapped in { and }.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registering under GxCommands offers the command to catalog applications, which matches
        ' the IGxApplication check in OnCreate.
        ESRI.ArcGIS.ADF.CATIDs.GxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.GxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Enabled only when a database is selected in the catalog application.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim bEnabled As Boolean = False
                ' Cleared on every query so that OnClick never sees a database left over from an
                ' earlier selection.
                m_pGxDatabase = Nothing

                ' Without a hook from OnCreate the jump returns bEnabled while it is still False.
                If m_pApp Is Nothing Then GoTo GetOut

                If TypeOf m_pApp Is IGxApplication Then
                    Dim pGxApplication As IGxApplication = m_pApp
                    Dim pGxObject As IGxObject = pGxApplication.SelectedObject
                    ' Only a database object qualifies; any other selected catalog item leaves the
                    ' command disabled.
                    If TypeOf pGxObject Is IGxDatabase Then
                        m_pGxDatabase = pGxObject
                        bEnabled = True
                    End If

                End If
GetOut:
                Return bEnabled
            Catch comEx As System.Runtime.InteropServices.COMException
                ' After either handler the property returns no explicit value, so it yields the
                ' Boolean default, False.
                showErrorMessage(True, comEx, "COM Error.", Nothing)
            Catch ex As System.Exception
                showErrorMessage(True, ex, "HEM Error", Nothing)
            Finally

            End Try

        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Exit Sub
        Me.m_pApp = hook
        ' The hook is stored whatever its type, but m_enabled is True only when the host is a
        ' catalog application.
        If TypeOf hook Is IGxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Execute the command.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub OnClick()
        Try  '---------------------EXCEPTION HANDLER---------------------

            ' The checks run in order, schema first, then the single-run guard, then user
            ' confirmation, so nothing in the database changes unless all three pass.
            If Not IsValidNHDCheckout(m_pGxDatabase.Workspace) Then
                MsgBox("Schema version is not supported.")
                Exit Sub
            End If

            'Only run one time
            Dim pHEMTable As ITable = GetTableByName("HEM_EVENT_TABLES", m_pGxDatabase.Workspace, "")
            If Not pHEMTable Is Nothing Then
                MsgBox("NHD2HEM has already been run for this database. If you wish to re-do edits then use the 'Undo NHD2HEM' tool.", MsgBoxStyle.Information, "HEM: NHD2HEM")
                Exit Sub
            End If

            ' Cancel, or closing the dialog, returns something other than Ok and exits before any
            ' change is made.
            If MsgBoxResult.Ok <> MsgBox("This tool will convert the NHDPointEventFC, NHDLineEventFC, and NHDAreaEventFC feature classes to " & vbCrLf & _
                                         "HEMPointEventFC, HEMLineEventFC, and HEMAreaEventFC feature classes. " & vbCrLf & vbCrLf & _
                                             "Do you wish to proceed?", MsgBoxStyle.OkCancel) Then Exit Sub

            ' The cursor is put back to the default on success, on failure and in both exception
            ' handlers.
            Cursor.Current = Cursors.WaitCursor
            If ConvertNHDToHEM(m_pGxDatabase.Workspace) Then
                Cursor.Current = Cursors.Default
                MsgBox("Convert NHD to HEM complete!")
            Else
                Cursor.Current = Cursors.Default
                MsgBox("Convert NHD to HEM failed!")
            End If

        Catch comEx As System.Runtime.InteropServices.COMException
            Cursor.Current = Cursors.Default
            showErrorMessage(True, comEx, "COM Error.", Nothing)
        Catch ex As System.Exception
            Cursor.Current = Cursors.Default
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Lets other code run the conversion on a workspace it already holds; pApp replaces m_pApp so
    ''' GenerateHemLayers uses the caller's application.
    ''' </summary>
    Public Function CallNHD2HEM(ByVal pWS As IWorkspace, pApp As IApplication) As Boolean
        Try
            If pWS Is Nothing Then
                CallNHD2HEM = False
                Exit Function
            ElseIf pApp Is Nothing Then
                Exit Function
            End If
            m_pApp = pApp
            If Not IsValidNHDCheckout(pWS) Then
                MsgBox("You must select a valid NHD 2.2 database.")
                Exit Function
            End If
            CallNHD2HEM = ConvertNHDToHEM(pWS)

        Catch ex As System.Runtime.InteropServices.COMException
            ' Assigning Nothing to a Boolean result gives False, so an exception here surfaces
            ' only as a False return, with no message shown.
            CallNHD2HEM = Nothing
        Catch ex As System.Exception
            CallNHD2HEM = Nothing
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Each helper shows its own error message and returns False, so a False here means the first
    ''' failing step ended the run; backups already made remain in the workspace.
    ''' </summary>
    Public Function ConvertNHDToHEM(ByVal pWS As IWorkspace) As Boolean
        Try
            If pWS Is Nothing Then
                Return False
            End If
            'Backup the NHD feature classes.
            If BackupNHDFeatureClass("NHDPointEventFC", pWS) = False Then
                Return False
            End If
            If BackupNHDFeatureClass("NHDLineEventFC", pWS) = False Then
                Return False
            End If
            If BackupNHDFeatureClass("NHDAreaEventFC", pWS) = False Then
                Return False
            End If

            'Create the new HEM feature classes and stock their contents.
            If CreateHEMFeatureClass("NHDPointEventFC", "HEMPointEventFC", pWS) = False Then
                Return False
            End If
            If CreateHEMFeatureClass("NHDLineEventFC", "HEMLineEventFC", pWS) = False Then
                Return False
            End If
            If CreateHEMFeatureClass("NHDAreaEventFC", "HEMAreaEventFC", pWS) = False Then
                Return False
            End If

            Return True
        Catch comEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try
    End Function


#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Rebuilds one HEM class from one NHD class: it reads the NHD shape type and spatial
    ''' reference, drops any existing HEM class and its tracking rows, creates the new class in the
    ''' Hydrography dataset through GenerateHemLayers, then copies domains and features across.
    ''' </summary>
    Private Function CreateHEMFeatureClass(ByVal sNHD_FCName As String, ByVal sHEM_FCName As String, ByVal pWS As IWorkspace) As Boolean
        Try
            Dim pFWS As IFeatureWorkspace = pWS
            Dim pWS2 As IWorkspace2 = pWS
            Dim pFDS As IFeatureDataset = pFWS.OpenFeatureDataset("Hydrography")
            Dim pNHDFC As IFeatureClass = Nothing
            pNHDFC = pFWS.OpenFeatureClass(sNHD_FCName)
            ' The spatial reference is read from the shape field's geometry definition so the new
            ' class uses the same coordinate system as the NHD class.
            Dim pFld As IField = pNHDFC.Fields.Field(pNHDFC.FindField(pNHDFC.ShapeFieldName))
            Dim pSpRef As ISpatialReference = pFld.GeometryDef.SpatialReference

            Dim sShapeType As String   'HEM requires the shapetype to create new events
            ' For example a polyline class gives LINE and a polygon class gives AREA; other
            ' geometry types match no case.
            Select Case pNHDFC.ShapeType
                Case esriGeometryType.esriGeometryPoint
                    sShapeType = "POINT"
                Case esriGeometryType.esriGeometryPolyline
                    sShapeType = "LINE"
                Case esriGeometryType.esriGeometryPolygon
                    sShapeType = "AREA"
            End Select

            'Create the new HEM feature class through HEM
            Dim pTrackTable As ITable
            Dim pFC As IFeatureClass
            'Delete the existing HEM feature class if it is present.
            If pWS2.NameExists(esriDatasetType.esriDTFeatureClass, sHEM_FCName) = True Then
                Dim pDS As IDataset = pFWS.OpenFeatureClass(sHEM_FCName)
                pDS.Delete()
            End If
            'Make sure we can edit the HEM_EVENT_TABLES table
            pTrackTable = Nothing
            pTrackTable = GetHEMTrackTable(pFWS, Nothing, False)
            If Not pTrackTable Is Nothing Then
                'Remove any reference to the HEM feature class being rebuilt from the HEM_EVENT_TABLES.
                Dim QF As IQueryFilter = New QueryFilterClass
                ' Single quotes are doubled, so a name such as A'B gives EVENT_NAME = 'A''B' and
                ' cannot close the SQL literal early.
                QF.WhereClause = "EVENT_NAME = '" & Replace(sHEM_FCName, "'", "''") & "'"
                pTrackTable.DeleteSearchedRows(QF)
            End If

            ' The new class has to exist before domains and features can be copied into it; the
            ' two False flags and the dataset are passed through as given.
            pFC = mdlSharedNew.GenerateHemLayers(m_pApp, pWS, sHEM_FCName, sShapeType, False, _
                                                 False, pSpRef, pFDS)
            ' Domains are copied before features; the domain copy's result is not checked, while a
            ' False from the feature copy fails this class.
            mdlSharedNew.CopyFeatureClassDomains(pNHDFC, pFC)
            If mdlSharedNew.CopyFeatureClassFeatures(pNHDFC, pFC, Nothing) = False Then Return (False)

            Return (True)
        Catch comEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Copies one NHD class to a sibling with a _Backup suffix in the Hydrography dataset, for
    ''' example NHDLineEventFC to NHDLineEventFC_Backup, first replacing any earlier backup of that
    ''' name.
    ''' </summary>
    Private Function BackupNHDFeatureClass(ByVal sFCName As String, ByVal pWS As IWorkspace) As Boolean
        Try
            Dim pFWS As IFeatureWorkspace = pWS
            Dim pWS2 As IWorkspace2 = pWS
            Dim pFDS As IFeatureDataset = pFWS.OpenFeatureDataset("Hydrography")
            Dim pNHDFC As IFeatureClass = Nothing
            pNHDFC = pFWS.OpenFeatureClass(sFCName)
            Dim sBackupName As String = sFCName & "_Backup"
            'Need to delete _Backup before copying something with an existing name.
            If pWS2.NameExists(esriDatasetType.esriDTFeatureClass, sBackupName) = True Then
                Dim pDS As IDataset = pFWS.OpenFeatureClass(sBackupName)
                pDS.Delete()
            End If

            ' A False from the copy is passed straight up so ConvertNHDToHEM stops before any HEM
            ' class is built.
            If mdlSharedNew.CopyFeatureClass(sBackupName, pNHDFC, pFWS, pFDS) = False Then Return (False)

            Return (True)
        Catch comEx As System.Runtime.InteropServices.COMException
            showErrorMessage(True, comEx, "COM Error.", Nothing)
            Return False
        Catch ex As System.Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return False
        Finally

        End Try
    End Function

#End Region

End Class
