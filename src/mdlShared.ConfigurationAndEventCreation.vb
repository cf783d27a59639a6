' Holds module-wide settings and helpers. It locates a per-user copy of the XML configuration in
' the roaming AppData folder, reads and writes its keyed values, exposes the editor task and
' target user controls, and builds event features on routes. ReadConfigProperties drives startup:
' GetConfigfileLocation first settles UseDefaultConfig and the stored path, then GetHEMConfigByKey
' reads each key through HEMConfigFile, which returns the install-folder file whenever
' UseDefaultConfig is True. SetHEMConfigByKey writes only while UseDefaultConfig is False. The
' event builders create a feature, find target fields with GetFieldIndex, fill only those found,
' then call Store; Option Compare Text makes string = and <> here case-insensitive.
Option Compare Text
Option Explicit On
Imports System.Xml
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports System.IO
Imports System.Net.Mail
Imports System.Configuration
Imports System.Configuration.Assemblies
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Editor
Imports System.Text
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile

Partial Public Module mdlShared
#Region "Public Struct"

#End Region

#Region "Public Constants"

#End Region

#Region "Public Enumerations"


#End Region
#Region "Application and Extension References"
    ''' <summary>
    ''' <para> A reference to the ArcCatalog or ArcMap application.</para>
    ''' </summary>
    ''' <value>The application property is set one time in the OnCreate event of the
    ''' form or extension at startup.  All other modules, classes, and property pages
    ''' should access the application property in order to obtain access to any
    ''' of the document, map, layers, etc... in the host application</value>
    ''' <returns>ESRI.ArcGIS.Framework.IApplication</returns>
    ''' <remarks> </remarks>
    Public Property Application() As ESRI.ArcGIS.Framework.IApplication
        Get
            Return m_pApp
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Framework.IApplication)
            m_pApp = Value
        End Set
    End Property
#End Region

#Region "Application Specific Properties"
#Region "Configuration options"


    ''' <summary>
    ''' Lazily loads configuration. An empty backing string means nothing has been read yet, so the
    ''' getter runs ReadConfigProperties, which assigns this property through the setter. The stored
    ''' text is then parsed with Boolean.Parse, which accepts True or False in any letter case.
    ''' </summary>
    Public Property MetadataUseDefaultContInfo() As Boolean
        Get
            If m_sUseDefContInfo = "" Then
                ReadConfigProperties()
            End If
            Return Boolean.Parse(m_sUseDefContInfo)
        End Get
        Set(ByVal Value As Boolean)
            m_sUseDefContInfo = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Switches HEMConfigFile between the install-folder template and the stored per-user path.
    ''' GetConfigfileLocation sets it, and SetHEMConfigByKey refuses to write while it is True.
    ''' </summary>
    Public Property UseDefaultConfig() As Boolean
        Get
            Return m_bUseDefaultConfig
        End Get
        Set(ByVal Value As Boolean)
            m_bUseDefaultConfig = Value
        End Set
    End Property

    Public Property HEMConfigFile() As String
        Get
            ' When UseDefaultConfig is True the getter ignores the stored path and builds the
            ' install-folder path, so a value given to the setter only takes effect once
            ' UseDefaultConfig is False. An exception while reading the application directory
            ' yields an empty string.
            If (UseDefaultConfig) Then
                Try
                    Dim sAppDir As String = ""
                    sAppDir = My.Application.Info.DirectoryPath
                    Return sAppDir & "\HEMConfig.xml"
                Catch ex As Exception
                    Return ""
                End Try
            Else
                Return m_sConfigFile
            End If
        End Get
        Set(ByVal Value As String)
            m_sConfigFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when some configuration file can be read, and sets UseDefaultConfig to say
    ''' which one: False for the per-user copy under AppData\HEM, True for the install-folder
    ''' template. Along the way it may create the folder, copy the template in, and clear a
    ''' read-only flag on the copy.
    ''' </summary>
    Public Function GetConfigfileLocation() As Boolean
        'Get the configfile from apppdata directory
        '   IF the hemconfig dirctory or file exists: use the user file
        '   IF the file does not exist:
        '       If the dir does not exist, create the dir and copy the template file
        '       If the file does not exist, copy the template file
        '   If the copy fails - do not allow user to edit. Use default file

        Try
            Dim sUserAppData As String = ""
            sUserAppData = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            If Not System.IO.Directory.Exists(sUserAppData & "\HEM") Then
                Try
                    System.IO.Directory.CreateDirectory(sUserAppData & "\HEM")
                Catch ex As Exception
                    'In case of error will be using the default location file from install dir
                    UseDefaultConfig = True
                    ' If the folder cannot be created, success depends only on the template
                    ' existing in the install folder.
                    Return System.IO.File.Exists(My.Application.Info.DirectoryPath & "\HEMConfig.xml")
                End Try

            End If

            'create the filepath and name of AppData-HEMConfig.xml
            HEMConfigFile = sUserAppData & "\HEM\HEMConfig.xml"
            ' HEMConfigFile is assigned just before this because CopyHEMConfigFile uses its
            ' current value as the copy destination.
            If Directory.Exists(sUserAppData & "\HEM") Then
                If Not File.Exists(sUserAppData & "\HEM\HEMConfig.xml") Then
                    'copy the file
                    If CopyHEMConfigFile() Then
                        UseDefaultConfig = False
                        ' A copied file can carry the template's read-only attribute, so it is
                        ' cleared here so that later saves by SetHEMConfigByKey can succeed.
                        Dim ReadOnlyFile = New System.IO.FileInfo(sUserAppData & "\HEM\HEMConfig.xml")
                        ' Check if the file is read-only. If so, change it to read/write.
                        If ReadOnlyFile.IsReadOnly Then
                            Try
                                ReadOnlyFile.IsReadOnly = False
                            Catch ex As Exception
                                ' Failing to clear the flag still returns True, but switches to
                                ' the template so that no writes are attempted.
                                UseDefaultConfig = True
                                MsgBox("Cannot change HEMConfig.xml to read/write. You will not be able to change options while this file is read-only." & "File: " & sUserAppData & "\HEM\HEMConfig.xml", vbInformation, "HEM: Config File")
                                Return True
                            End Try
                        End If
                        Return True
                    Else
                        ' With no copy, the template is used read-only and the result reports
                        ' whether it exists.
                        UseDefaultConfig = True
                        If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\HEMConfig.xml") Then
                            Return True
                        Else
                            Return False
                        End If

                    End If
                Else
                    ' The AppData HEMConfig.xml exists. Check if it is read only
                    Dim ReadOnlyFile = New System.IO.FileInfo(sUserAppData & "\HEM\HEMConfig.xml")
                    ' Check if the file is read-only. If so, change it to read/write.
                    If ReadOnlyFile.IsReadOnly Then
                        Try
                            ReadOnlyFile.IsReadOnly = False
                        Catch ex As Exception
                            UseDefaultConfig = True
                            MsgBox("Cannot change HEMConfig.xml to read/write. You will not be able to change options while this file is read-only." & "File: " & sUserAppData & "\HEM\HEMConfig.xml", vbInformation, "HEM: Config File")
                            Return True
                        End Try
                    End If
                    ' An existing per-user copy is reused as is; it is not refreshed from the
                    ' template.
                    UseDefaultConfig = False
                    Return True
                End If

            End If
        Catch ex As Exception
            ' Any unexpected failure clears the stored path. UseDefaultConfig keeps whatever value
            ' it had, and that value decides what HEMConfigFile returns next.
            HEMConfigFile = ""
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the install-folder template over whatever path HEMConfigFile currently returns,
    ''' overwriting an existing file. If the copy fails, the stored path is pointed at the template;
    ''' if the template is missing, the stored path is cleared. In both cases False is returned, and
    ''' GetConfigfileLocation then sets UseDefaultConfig to True.
    ''' </summary>
    Public Function CopyHEMConfigFile() As Boolean
        'Copy the config file from the install directory to the AppData file name
        '   return TRUE if overwritten successfully
        '   return FALSE if overwrite did not happen

        Try
            'setup objects and assign 
            Dim sAppDir As String = ""
            sAppDir = My.Application.Info.DirectoryPath

            If File.Exists(sAppDir & "\HEMConfig.xml") Then
                'File is there to copy
                Try
                    File.Copy(sAppDir & "\HEMConfig.xml", HEMConfigFile, True)
                    Return True
                Catch ex As Exception
                    ' There was an error copying the file to AppData
                    HEMConfigFile = sAppDir & "\HEMConfig.xml"
                    Return False
                End Try
            Else
                HEMConfigFile = ""
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the inner text of the first element named after the enum member anywhere below a
    ''' HEMConfig element; for example, HEMConfig.MetadataAutoStart selects
    ''' //HEMConfig//MetadataAutoStart. A key missing from the current file is copied with its value
    ''' from the install-folder template, appended to the root and saved, so older per-user copies
    ''' gain new keys on first read. Any exception, including a key absent from both files, returns
    ''' an empty string.
    ''' </summary>
    Public Function GetHEMConfigByKey(ByVal sKey As HEMConfig) As String
        Try
            Dim sHemConfigFile As String = HEMConfigFile

            ' A missing file is reported to the user and yields an empty string without consulting
            ' the template.
            If Not File.Exists(sHemConfigFile) Then
                MsgBox("HEM Configuration file not found: " & sHemConfigFile)
                Return ""
            End If

            ' Check key
            Dim pDoc As New XmlDocument
            pDoc.Load(sHemConfigFile)

            Dim pNode = pDoc.SelectSingleNode("//HEMConfig//" & sKey.ToString)
            If pNode Is Nothing Then
                Dim sDefaultFile As String = My.Application.Info.DirectoryPath & "\HEMConfig.xml"
                Dim pDefDoc As New XmlDocument
                pDefDoc.Load(sDefaultFile)
                Dim pDefNode = pDefDoc.SelectSingleNode("//HEMConfig//" & sKey.ToString)
                Dim pAppConfigRoot As XmlNode = pDoc.DocumentElement
                Dim pAppConfigElem As XmlElement = pDoc.CreateElement(sKey.ToString)
                pAppConfigElem.InnerText = pDefNode.InnerText
                pAppConfigRoot.AppendChild(pAppConfigElem)
                pDoc.Save(sHemConfigFile)
                ' Selecting again after the append picks up the new element, so the return line
                ' below serves both branches.
                pNode = pDoc.SelectSingleNode("//HEMConfig//" & sKey.ToString)
            End If
            Return pNode.InnerText.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces the text of an existing key and saves the file. If the key is not present, the file
    ''' is saved with its content unchanged. Errors are shown through showErrorMessage rather than
    ''' raised.
    ''' </summary>
    Public Sub SetHEMConfigByKey(ByVal sKey As HEMConfig, ByVal sValue As String)
        Try
            ' While UseDefaultConfig is True nothing is written; the user is told that the file is
            ' read-only.
            If UseDefaultConfig = True Then
                MsgBox("HEM is using the default HEMConfig.xml. This file is read-only.  " & vbCrLf & HEMConfigFile, MsgBoxStyle.Information, "HEM Configuration")
                Exit Sub
            End If

            Dim sHemConfigFile As String = HEMConfigFile

            If Not File.Exists(sHemConfigFile) Then
                MsgBox("HEM Configuration file not found: " & sHemConfigFile)
                Exit Sub
            End If

            ' set key
            Dim pDoc As New XmlDocument
            pDoc.Load(sHemConfigFile)

            Dim pNode = pDoc.SelectSingleNode("//HEMConfig//" & sKey.ToString)
            If pNode Is Nothing Then
                'do nonthing - node should always be there according to above
            Else
                pNode.InnerText = sValue
            End If
            pDoc.Save(HEMConfigFile)
            pDoc = Nothing
            pNode = Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "Error Setting HEM Configuration", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Loads every cached setting from the configuration. GetConfigfileLocation must run first
    ''' because it decides which file HEMConfigFile points at. Boolean keys are converted with
    ''' CType, so their text must be a value such as True or False; an empty result from a failed
    ''' read makes the conversion throw.
    ''' </summary>
    Public Sub ReadConfigProperties()

        Try
            'Read the HEMConfig.xml file and set defaults
            If Not GetConfigfileLocation() Then
                ' There is a problem reading the HEMConfig.xml file
                MsgBox("Error reading HEMConfig.xml file.", MsgBoxStyle.Information, "HEM Configuration")
                Exit Sub
            End If

            ' Assignments run in order, so an exception on one key leaves that property and every
            ' later one at its previous value, while earlier ones are already updated. This first
            ' assignment goes through the property setter, which fills the backing string that the
            ' getter checks.
            MetadataUseDefaultContInfo = CType(GetHEMConfigByKey(HEMConfig.MetadataUseDefaultContInfo), Boolean)

            MetadataAutoStart = CType(GetHEMConfigByKey(HEMConfig.MetadataAutoStart), Boolean)
            MetadataReqFields = GetHEMConfigByKey(HEMConfig.MetadataRequiredFields)

            DrawHEMElements = CType(GetHEMConfigByKey(HEMConfig.DrawHEMGraphics), Boolean)

            ValidateAreaEvents = CType(GetHEMConfigByKey(HEMConfig.AreaEventsValidate), Boolean)
            AllowNullBlankReach = CType(GetHEMConfigByKey(HEMConfig.AreaEventsAllowNullReachcode), Boolean)

            ToggleSrcFtrAutoStart = CType(GetHEMConfigByKey(HEMConfig.ToggleSrcFtrAutoStart), Boolean)

            RouteLocationCandidateOpt = GetHEMConfigByKey(HEMConfig.RouteLocationCandidateOpt)
            RouteLocationSuppMtd = GetHEMConfigByKey(HEMConfig.RouteLocationSuppMtd)
            RouteLocationRound = CType(GetHEMConfigByKey(HEMConfig.RouteLocationRound), Boolean)


        Catch ex As Exception
            ' There was a problem with HEMConfig.xml so use the default settings instead of reading from XML file
            ' BUt keep going on with the default configuration settings

        End Try

    End Sub

#End Region

#Region "Event Name Editability"
    Public Property GetShiftPressed() As Boolean
        Get
            Return m_pShiftPressed
        End Get
        Set(ByVal Value As Boolean)
            m_pShiftPressed = Value
        End Set
    End Property
#End Region

    Public Property IsSketchDotOnRoute() As Boolean
        Get
            Return m_bSketchDotOnRoute
        End Get
        Set(ByVal Value As Boolean)
            m_bSketchDotOnRoute = Value
        End Set
    End Property

#Region "Sketch Dot"
    Public Property SetSketchPoint() As IPoint
        Get
            Return m_pSketchPoint
        End Get
        Set(ByVal Value As IPoint)
            m_pSketchPoint = Value
        End Set
    End Property
#End Region

#Region "Handle Edit Task"
    ''' <summary>
    ''' Returns the text of the selected target, or an empty string when nothing is selected.
    ''' EditTarget must already exist, for example after a call to GetEditTargetHandle.
    ''' </summary>
    Public Function GetEditTarget() As String
        Dim target As String = String.Empty
        If Not EditTarget.cboEditTarget.SelectedItem Is Nothing Then
            target = EditTarget.cboEditTarget.SelectedItem.ToString
        End If
        Return target
    End Function

    ''' <summary>
    ''' Creates the target control on first use so that a window handle exists, then returns that
    ''' handle as a 32-bit integer. Any failure is logged and 0 is returned.
    ''' </summary>
    Public Function GetEditTargetHandle() As Integer
        Try
            If EditTarget Is Nothing Then EditTarget = New ucEditTarget
            Return EditTarget.Handle.ToInt32
        Catch ex As Exception
            logError(ex, Nothing)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetEditTargetHandle, but for the task control.
    ''' </summary>
    Public Function GetEditTaskHandle() As Integer
        Try
            If EditTask Is Nothing Then EditTask = New ucEditTask
            Return EditTask.Handle.ToInt32
        Catch ex As Exception
            logError(ex, Nothing)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Selects the task by its display text, so the string has to equal one of the items added in
    ''' LoadEditTasks. EditTask must already exist.
    ''' </summary>
    Public Sub SetEditTask(ByVal TaskName As String)
        EditTask.cboEditTask.SelectedItem = TaskName
    End Sub

    Public Sub SetEditTarget(ByVal TargetName As String)

        EditTarget.cboEditTarget.SelectedItem = TargetName
    End Sub


#End Region

#Region "UI Loads"
    ''' <summary>
    ''' Rebuilds the task list from scratch so that repeated calls do not duplicate entries, then
    ''' selects the first entry, Create Point Event, as the default.
    ''' </summary>
    Public Sub LoadEditTasks()
        ' Add edit task items to combobox
        EditTask.cboEditTask.Items.Clear()
        EditTask.cboEditTask.Items.Add("Create Point Event")
        EditTask.cboEditTask.Items.Add("Update Point Event")
        EditTask.cboEditTask.Items.Add("Create Line Event")
        EditTask.cboEditTask.Items.Add("Update Line Event")
        EditTask.cboEditTask.Items.Add("Create Area Event - Entire Waterbody")
        EditTask.cboEditTask.Items.Add("Create Area Event - Partial Waterbody")
        EditTask.cboEditTask.Items.Add("Update Area Event")
        EditTask.cboEditTask.Items.Add("Create Multiple Events Upstream")
        EditTask.cboEditTask.Items.Add("Create Multiple Events Downstream")
        EditTask.cboEditTask.Items.Add("Copy Event")
        EditTask.cboEditTask.Items.Add("Delete Event")
        EditTask.cboEditTask.Items.Add("Merge Events")
        EditTask.cboEditTask.Items.Add("Split Event")
        EditTask.cboEditTask.Items.Add("Measure Linear Distance")
        EditTask.cboEditTask.Items.Add("Go X Distance")
        If EditTask.cboEditTask.Items.Count > 0 Then EditTask.cboEditTask.SelectedIndex = 0
    End Sub
#End Region
#End Region

#Region "RouteMeasureEvent"
#Region "Create Located FEatures from Event"
    ''' <summary>
    ''' Finds the network edge element under a point and the relative position along that element.
    ''' Complex edges are looked up by location with FindEdgeEID; a simple edge has a single EID.
    ''' QueryIDs then fills lSubID, which a simple edge uses to fetch its element geometry, while a
    ''' complex edge fetches by EID. dPercent is a ratio from 0 to 1; for example, a point 30 units
    ''' along a 120-unit element gives 0.25. pOutPoint is filled in place, so the caller must pass
    ''' an existing point.
    ''' </summary>
    Private Sub QuerySubIDPercent(ByVal pNF As INetworkFeature, ByVal pPoint As IPoint, ByRef lSubID As Long, ByRef dPercent As Double, ByVal pOutPoint As IPoint, ByVal pInMeas As Double, Optional ByVal pRtGeom As IPolyline = Nothing)
        Dim lEID As Long
        Dim pNetFeat As INetworkFeature
        Dim pNetElements As INetElements
        Dim lUserClassID As Long
        Dim lUserID As Long
        Dim pComplexNF As IComplexNetworkFeature
        Dim pSimpleNF As ISimpleNetworkFeature
        Dim pComplexEdge As IComplexEdgeFeature = Nothing
        Dim pSimpleEdge As ISimpleEdgeFeature
        Dim pEdgeFeat As IEdgeFeature
        Dim pPolyline As IPolyline
        Dim dDistFromCurve As Double
        Dim bRightSide As Boolean
        Dim pTempPoint As IPoint = New PointClass
        Try
            If TypeOf pNF Is IComplexNetworkFeature Then
                pComplexNF = CType(pNF, IComplexNetworkFeature)
                lEID = pComplexNF.FindEdgeEID(pPoint)
            Else
                pSimpleNF = CType(pNF, ISimpleNetworkFeature)
                pSimpleEdge = CType(pSimpleNF, ISimpleEdgeFeature)
                lEID = pSimpleEdge.EID
            End If
            pNetFeat = pNF
            pNetElements = CType(pNetFeat.GeometricNetwork.Network, INetElements)
            pNetElements.QueryIDs(CInt(lEID), esriElementType.esriETEdge, lUserClassID, lUserID, lSubID)
            If TypeOf pNF Is IComplexNetworkFeature Then
                pComplexEdge = CType(pNF, IComplexEdgeFeature)
                pPolyline = CType(pComplexEdge.GeometryForEID(CInt(lEID)), IPolyline)
            Else
                pEdgeFeat = CType(pNF, IEdgeFeature)
                pPolyline = CType(pEdgeFeat.GeometryForEdgeElement(CInt(lSubID)), IPolyline)
            End If
            ' A negative pInMeas means the location comes from pPoint: the point is snapped to the
            ' element and its ratio is measured directly.
            If pInMeas < 0 Then
                pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, True, pOutPoint, dPercent, dDistFromCurve, bRightSide)
            Else
                ' Otherwise pInMeas is a percentage along pRtGeom, so 40 becomes ratio 0.4. That
                ' route point is then projected onto the edge element to get the ratio along the
                ' element, which differs from 0.4 when the element covers only part of the route.
                ' pRtGeom must be supplied in this branch.
                pPolyline = pRtGeom
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, pInMeas / 100, True, pOutPoint)
                If TypeOf pNF Is IComplexNetworkFeature Then
                    pPolyline = CType(pComplexEdge.GeometryForEID(CInt(lEID)), IPolyline)
                Else
                    pPolyline = CType(pEdgeFeat.GeometryForEdgeElement(CInt(lSubID)), IPolyline)
                End If
                pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pOutPoint, True, pTempPoint, dPercent, dDistFromCurve, bRightSide)
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            ' Errors are shown, not raised, so the ByRef outputs may hold partial results.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates and stores a point event at the input location, with the given reach code and
    ''' measure. Only X, Y and the spatial reference of the cloned input are copied into a fresh
    ''' point, so any Z or M values are not carried into the event shape. The reach code and measure
    ''' are written only when GetFieldIndex finds their fields (an index above -1).
    ''' </summary>
    Private Function CreateHEMEvent_Point(ByVal pGeometry_In As IGeometry, ByVal pFeatureClass_Event As IFeatureClass, ByVal pAppTable_Event As DataObjects.ApplicationTable, ByVal sRouteId_Start As String, ByVal dMeasure As Double) As IFeature
        Dim pPoint, pInPoint As IPoint
        Dim iReachIdx As Integer = -1
        Dim iMeasIdx As Integer = -1
        Dim pTable As ITable = CType(pFeatureClass_Event, ITable)
        pPoint = New PointClass
        pInPoint = CType(Clone(CType(pGeometry_In, IClone)), IPoint)
        pPoint.X = pInPoint.X
        pPoint.Y = pInPoint.Y
        pPoint.SpatialReference = pInPoint.SpatialReference
        pPoint.Project(pInPoint.SpatialReference)
        Dim pFeature As IFeature = pFeatureClass_Event.CreateFeature
        pFeature.Shape = pPoint
        sRouteId_Start = sRouteId_Start
        iReachIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.REACHCODE)
        iMeasIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.MEASURE)
        If iReachIdx > -1 Then pFeature.Value(iReachIdx) = sRouteId_Start
        If iMeasIdx > -1 Then pFeature.Value(iMeasIdx) = dMeasure
        pFeature.Store()
        Return pFeature
    End Function

    ''' <summary>
    ''' Creates and stores a line event whose from and to reach codes come from the start and end
    ''' flags. The input polyline goes through Clone, then MakeAware and Simplify, before it becomes
    ''' the shape.
    ''' </summary>
    Private Function CreateHEMEvent_Line_Multiroute(ByVal pGeometry_In As IGeometry, ByVal pFeatureClass_Event As IFeatureClass, ByVal pEMFlag_Start As clsEMFlag, ByVal pEMFlag_End As clsEMFlag, ByVal pAppTable_Event As DataObjects.ApplicationTable) As IFeature
        Dim pFeature As IFeature
        Dim pPolyline As IPolyline
        Dim sRouteStart, sRouteEnd As String
        Dim iFReachIdx, iTReachIdx, iFMeasIdx, iTMeasIdx As Integer
        Dim pTable As ITable = CType(pFeatureClass_Event, ITable)
        pFeature = pFeatureClass_Event.CreateFeature
        pPolyline = CType(Clone(CType(pGeometry_In, IClone)), IPolyline)
        pPolyline.SpatialReference = pGeometry_In.SpatialReference
        pPolyline.Project(pGeometry_In.SpatialReference)
        MakeAware(pPolyline, False, False)
        Simplify(CType(pPolyline, ITopologicalOperator2))
        sRouteStart = pEMFlag_Start.Route
        sRouteEnd = pEMFlag_End.Route
        pFeature.Shape = pPolyline
        iFReachIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.FREACHCODE)
        iTReachIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.TREACHCODE)
        iFMeasIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.FMEASURE)
        iTMeasIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.TMEASURE)
        If iFReachIdx > -1 Then pFeature.Value(iFReachIdx) = sRouteStart
        If iTReachIdx > -1 Then pFeature.Value(iTReachIdx) = sRouteEnd
        ' Route codes compare case-insensitively under Option Compare Text. On a single route the
        ' smaller flag measure becomes the from measure; for example, start 72.4 and end 10.1 give
        ' from 10.1 and to 72.4.
        If sRouteStart = sRouteEnd Then
            If pEMFlag_Start.GetPointMeas > pEMFlag_End.GetPointMeas Then
                If iFMeasIdx > -1 Then pFeature.Value(iFMeasIdx) = pEMFlag_End.GetPointMeas
                If iTMeasIdx > -1 Then pFeature.Value(iTMeasIdx) = pEMFlag_Start.GetPointMeas
            Else
                If iFMeasIdx > -1 Then pFeature.Value(iFMeasIdx) = pEMFlag_Start.GetPointMeas
                If iTMeasIdx > -1 Then pFeature.Value(iTMeasIdx) = pEMFlag_End.GetPointMeas
            End If
        Else
            ' Across routes, when the final reach collection holds exactly one reach, both reach
            ' codes and both measures come from that reach, overriding the flag routes written
            ' above. Otherwise the flag measures are written in flag order, unsorted. The
            ' Collection is 1-based.
            Dim pReachColl As Collection = GetFinalReachColl
            If pReachColl.Count = 1 Then
                Dim pReach As clsReach = CType(pReachColl(1), clsReach)
                If iFReachIdx > -1 Then pFeature.Value(iFReachIdx) = pReach.ReachCode
                If iTReachIdx > -1 Then pFeature.Value(iTReachIdx) = pReach.ReachCode
                If iFMeasIdx > -1 Then pFeature.Value(iFMeasIdx) = pReach.FMeas
                If iTMeasIdx > -1 Then pFeature.Value(iTMeasIdx) = pReach.TMeas
            Else
                If iFMeasIdx > -1 Then pFeature.Value(iFMeasIdx) = pEMFlag_Start.GetPointMeas
                If iTMeasIdx > -1 Then pFeature.Value(iTMeasIdx) = pEMFlag_End.GetPointMeas
            End If
        End If
        pFeature.Store()
        Return pFeature
    End Function

    ''' <summary>
    ''' Creates one stored line event per reach in the final reach collection and returns a where
    ''' clause that selects them by permanent identifier. sEventID ends up holding the identifier of
    ''' the last feature created, and NewHemFeatArray is replaced with a new array of the created
    ''' features.
    ''' </summary>
    Private Function CreateHEMEvent_Line_SingleRoute(ByVal pFeatureClass_Event As IFeatureClass, ByVal pAppTable_Event As DataObjects.ApplicationTable, ByRef sEventID As String) As String
        Dim pFeature As IFeature
        Dim pPolyline As IPolyline
        Dim pReachColl As Collection
        Dim pReach As clsReach
        Dim i As Integer
        Dim sbWhere As New StringBuilder
        Dim iReachIdx, iFMeasIdx, iTMeasIdx As Integer
        Dim pTable As ITable = CType(pFeatureClass_Event, ITable)
        iReachIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.REACHCODE)
        iFMeasIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.FMEASURE)
        iTMeasIdx = GetFieldIndex(pTable, pAppTable_Event, DataObjects.ehem_FieldName.TMEASURE)
        pReachColl = GetFinalReachColl
        sbWhere.Append(String.Format("{0} = '", DataObjects.ehem_FieldName.PERMANENT_IDENTIFIER.ToString))
        NewHemFeatArray = New ArrayClass
        For i = 1 To pReachColl.Count
            pReach = CType(pReachColl(i), clsReach)
            ' Reaches whose from and to measures match after rounding to five decimals are skipped
            ' as zero length. For example, 12.345671 and 12.345674 both round to 12.34567 and
            ' produce no feature.
            If Math.Abs(Math.Round(pReach.FMeas, 5) - Math.Round(pReach.TMeas, 5)) > Double.Epsilon Then
                pFeature = pFeatureClass_Event.CreateFeature
                pPolyline = CType(pReach.Geometry, IPolyline)
                MakeAware(pPolyline, False, False)
                Simplify(CType(pPolyline, ITopologicalOperator2))
                pFeature.Shape = pPolyline
                If iReachIdx > -1 Then pFeature.Value(iReachIdx) = pReach.ReachCode
                If iFMeasIdx > -1 Then pFeature.Value(iFMeasIdx) = pReach.FMeas
                If iTMeasIdx > -1 Then pFeature.Value(iTMeasIdx) = pReach.TMeas
                ' CalcAttributes is called before Store, and its result is taken as the event
                ' identifier for the clause.
                sEventID = CalcAttributes(pFeature, pReach.ReachCode, "", pAppTable_Event)
                pFeature.Store()
                NewHemFeatArray.Add(pFeature)
                ' Each identifier closes the open quote and opens another term, so identifiers A
                ' and B give PERMANENT_IDENTIFIER = 'A' OR PERMANENT_IDENTIFIER = 'B' OR
                ' PERMANENT_IDENTIFIER = '.
                sbWhere.Append(String.Format("{0}' OR {1} = '", sEventID, DataObjects.ehem_FieldName.PERMANENT_IDENTIFIER.ToString))
            End If
        Next
        ' The final quote closes the trailing empty term. With no features created, the clause is
        ' just PERMANENT_IDENTIFIER = ''.
        sbWhere.Append("'")
        Return sbWhere.ToString
    End Function
#End Region


#End Region
End Module
