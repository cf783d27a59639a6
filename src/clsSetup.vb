' Holds three ArcGIS add-in classes: one matches a sketched polygon to target waterbody features,
' one defines an ArcMap toolbar, and one is an ArcCatalog command that opens the event table
' manager dialog. For matching, the caller sets InPolygon and TargetArray, then calls SyncPolygon.
' SyncPolygon keeps only the targets that overlap, takes the largest overlap as NewPolygon
' (setting NewReach along the way), and then fills PercentAreaChange and CAC. The command class
' records the selected catalog database in Enabled, reads it in OnClick, and keeps the shared
' dialog in step with later catalog selections through GxSelectionEvents.
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

#Region "clsSyncPolygon"

''' <summary>
''' Caller must set InPolygon and TargetArray (an array of IFeature) before calling SyncPolygon. The
''' results are read back from NewPolygon, NewReach, PercentAreaChange and CAC.
''' </summary>
Public Class clsSyncPolygon

    ''' <summary>
    ''' Overlap score from CalcCAC: intersection area over union area, or -9999 when it cannot be
    ''' computed.
    ''' </summary>
    Private _dCAC As Double
    ''' <summary>
    ''' Percent area difference from CalcPercentAreaChange, rounded to six decimals, or -9999 on
    ''' failure.
    ''' </summary>
    Private _dPercentage As Double
    Private _pArray_Target As ESRI.ArcGIS.esriSystem.IArray
    Private _pFeatureClass_Waterbody As IFeatureClass
    Private _pPolygon_In As IPolygon
    Private _pPolygon_New As IPolygon
    ''' <summary>
    ''' Reach code of the feature with the largest overlap; an empty string when that feature has no
    ''' reach code field or its value is null.
    ''' </summary>
    Private _sReachcode_New As String

    Property CAC() As Double
        Set(ByVal value As Double)
            _dCAC = value
        End Set
        Get
            CAC = _dCAC
        End Get
    End Property

    Property InPolygon() As IPolygon
        Set(ByVal value As IPolygon)
            _pPolygon_In = value
        End Set
        Get
            InPolygon = _pPolygon_In
        End Get
    End Property

    Property NewPolygon() As IPolygon
        Set(ByVal value As IPolygon)
            _pPolygon_New = value
        End Set
        Get
            NewPolygon = _pPolygon_New
        End Get
    End Property

    Property NewReach() As String
        Set(ByVal value As String)
            _sReachcode_New = value
        End Set
        Get
            NewReach = _sReachcode_New
        End Get
    End Property

    Property PercentAreaChange() As Double
        Set(ByVal value As Double)
            _dPercentage = value
        End Set
        Get
            PercentAreaChange = _dPercentage
        End Get
    End Property

    Property TargetArray() As ESRI.ArcGIS.esriSystem.IArray
        Set(ByVal value As ESRI.ArcGIS.esriSystem.IArray)
            _pArray_Target = value
        End Set
        Get
            TargetArray = _pArray_Target
        End Get
    End Property

    Property WaterbodyFC() As IFeatureClass
        Set(ByVal value As IFeatureClass)
            _pFeatureClass_Waterbody = value
        End Set
        Get
            WaterbodyFC = _pFeatureClass_Waterbody
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when at least one target feature overlaps InPolygon with a non-empty 2D
    ''' intersection. Before returning True it sets NewPolygon, then PercentAreaChange, then CAC;
    ''' both calculations read NewPolygon, so that order must hold. Any COM or other error is shown
    ''' to the user and the method returns False.
    ''' </summary>
    Public Function SyncPolygon() As Boolean
        Try

            Dim pWSDelineatedArray As esriSystem.IArray
            pWSDelineatedArray = New esriSystem.Array

            Dim pFeat As IFeature
            Dim pPolygon As IPolygon
            Dim pGeo As IGeometry
            Dim pTopoOlp As ITopologicalOperator2

            Dim l As Long
            For l = 0 To TargetArray.Count - 1

                pFeat = TargetArray.Element(l)
                ' ShapeCopy is used so that simplifying the geometry below cannot alter the stored
                ' feature shape.
                pGeo = pFeat.ShapeCopy
                pPolygon = pGeo

                pTopoOlp = pPolygon
                ' Clearing IsKnownSimple forces Simplify to run in full, so Intersect gets valid
                ' topology. InPolygon is simplified in place on every pass, which changes the
                ' caller's polygon object.
                pTopoOlp.IsKnownSimple = False
                pTopoOlp.Simplify()
                pTopoOlp = InPolygon
                pTopoOlp.IsKnownSimple = False
                pTopoOlp.Simplify()
                Dim pIntPolygon As IPolygon
                pIntPolygon = pTopoOlp.Intersect(pPolygon, esriGeometryDimension.esriGeometry2Dimension)

                ' Intersect can return Nothing or an empty polygon when the shapes only touch or
                ' do not meet. Only features with real area overlap go on to the next step.
                If pIntPolygon IsNot Nothing Then
                    If Not (pIntPolygon.IsEmpty) Then
                        pWSDelineatedArray.Add(pFeat)
                    End If
                End If

                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pGeo)
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pIntPolygon)
            Next

            ' Without any overlap there is nothing to choose from, so the results keep their
            ' previous values.
            If pWSDelineatedArray.Count = 0 Then
                SyncPolygon = False
                Exit Function
            End If

            'get the feature with the largest intersection
            pPolygon = GetLargestIntersectingFeat(pWSDelineatedArray)

            If pPolygon Is Nothing Then
                SyncPolygon = False
                Exit Function
            End If

            If (pPolygon.IsEmpty) Then
                SyncPolygon = False
                Exit Function
            End If

            mdlShared.MakeAware(pPolygon)

            NewPolygon = pPolygon
            PercentAreaChange = CalcPercentAreaChange()
            CAC = CalcCAC()

            SyncPolygon = True

        Catch Com As System.Runtime.InteropServices.COMException
            mdlShared.showErrorMessage(True, Com, "COM Error.")
            SyncPolygon = False
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error")
            SyncPolygon = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Recomputes each intersection with InPolygon and keeps the one with the largest area.
    ''' NewReach is set from the same feature as a side effect. Returns Nothing if no intersection
    ''' is non-empty or if an error occurs.
    ''' </summary>
    Private Function GetLargestIntersectingFeat(ByVal pIntArray As ESRI.ArcGIS.esriSystem.IArray) As IPolygon
        Try
            Dim pIntFeat As IFeature
            Dim pIntGeo As IGeometry
            Dim pIntPoly As IPolygon
            Dim pIntTop As ITopologicalOperator2
            Dim pIntersected As IPolygon

            Dim lFieldIndex As Integer

            ' Starting below any real area means the first non-empty intersection always becomes
            ' the current best. A later one replaces it only when its area is strictly greater, so
            ' on a tie the earlier feature wins.
            Dim dMaxArea As Double = -9999
            Dim pIntArea As IArea
            Dim l As Long

            Dim bFoundReachcodeIx As Boolean = False

            For l = 0 To pIntArray.Count - 1

                pIntFeat = pIntArray.Element(l)

                ' The reach code field index is looked up once, from the first feature only, so
                ' every feature in the array is taken to share that schema.
                If Not bFoundReachcodeIx Then
                    lFieldIndex = pIntFeat.Fields.FindField(DataObjects.ehem_FieldName.REACHCODE.ToString)
                    bFoundReachcodeIx = True
                End If

                pIntGeo = pIntFeat.ShapeCopy
                pIntPoly = pIntGeo

                pIntTop = pIntPoly
                pIntTop.IsKnownSimple = False
                pIntTop.Simplify()
                pIntTop = InPolygon
                pIntTop.IsKnownSimple = False
                pIntTop.Simplify()

                pIntersected = pIntTop.Intersect(pIntPoly, esriGeometryDimension.esriGeometry2Dimension)

                If pIntersected IsNot Nothing Then
                    If Not (pIntersected.IsEmpty) Then
                        pIntArea = pIntersected
                        If pIntArea.Area > dMaxArea Then
                            dMaxArea = pIntArea.Area
                            GetLargestIntersectingFeat = pIntersected
                            ' FindField returns -1 when the field is missing. In that case, or
                            ' when the value is DBNull, NewReach becomes an empty string, so it is
                            ' never left as DBNull.
                            If lFieldIndex > -1 Then
                                If pIntFeat.Value(lFieldIndex) Is DBNull.Value Then
                                    NewReach = ""
                                Else
                                    NewReach = pIntFeat.Value(lFieldIndex)
                                End If
                            Else
                                NewReach = ""
                            End If
                        End If
                    End If
                End If

                ' Only the shape copy is released here. The winning intersection is still
                ' referenced as the return value.
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pIntGeo)

            Next

        Catch Com As System.Runtime.InteropServices.COMException

            mdlShared.showErrorMessage(True, Com, "COM Error.")
            GetLargestIntersectingFeat = Nothing
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error")
            GetLargestIntersectingFeat = Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Absolute difference divided by the larger of the two areas, so the result runs from 0 to 100
    ''' whichever polygon is bigger. Example: an initial area of 100 and a new area of 80 give 20 /
    ''' 100 * 100 = 20; 80 and 100 also give 20. A new area of 0 gives 100.
    ''' </summary>
    Function CalcPercentAreaChange() As Double
        Try

            Dim dPercent As Double
            Dim pArea As IArea
            Dim dArea_Initial As Double
            Dim dArea_New As Double

            pArea = InPolygon
            dArea_Initial = pArea.Area

            ' A zero initial area is reported as -9999 rather than a percentage, because no
            ' meaningful change can be measured from it.
            If dArea_Initial = 0 Then
                CalcPercentAreaChange = -9999
                Exit Function
            End If

            pArea = NewPolygon
            dArea_New = pArea.Area

            dPercent = (Math.Abs(dArea_Initial - dArea_New) / Math.Max(dArea_Initial, dArea_New)) * 100

            CalcPercentAreaChange = Math.Round(dPercent, 6)

        Catch Com As System.Runtime.InteropServices.COMException
            mdlShared.showErrorMessage(True, Com, "COM Error.")
            CalcPercentAreaChange = -9999
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error")
            CalcPercentAreaChange = -9999
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Intersection area divided by union area, giving a value from 0 to 1 when valid and -9999
    ''' otherwise. Because NewPolygon is cut from InPolygon, this works out to roughly area(new) /
    ''' area(in). Example: areas of 100 and 80 give 80 / 100 = 0.8, matching a PercentAreaChange of
    ''' 20.
    ''' </summary>
    Function CalcCAC() As Double
        Try

            Dim pAreaIntersect As IArea
            Dim pAreaUnion As IArea

            Dim pTopOpr As ITopologicalOperator
            pTopOpr = InPolygon

            Dim pPolyIntersect As IPolygon
            pPolyIntersect = pTopOpr.Intersect(NewPolygon, esriGeometryDimension.esriGeometry2Dimension)

            If pPolyIntersect Is Nothing Then
                CalcCAC = -9999
                Exit Function
            End If

            pAreaIntersect = pPolyIntersect
            Dim dAreaIntersect As Double
            dAreaIntersect = pAreaIntersect.Area

            Dim pPolyUnion As IPolygon
            pPolyUnion = pTopOpr.Union(NewPolygon)

            If pPolyUnion Is Nothing Then
                CalcCAC = -9999
                Exit Function
            End If

            pAreaUnion = pPolyUnion
            Dim dAreaUnion As Double
            dAreaUnion = pAreaUnion.Area

            ' A zero union area means both polygons have no area, and the check avoids dividing by
            ' zero.
            If dAreaUnion = 0 Then
                CalcCAC = -9999
                Exit Function
            End If

            Dim dCAC As Double
            dCAC = dAreaIntersect / dAreaUnion

            CalcCAC = dCAC

        Catch Com As System.Runtime.InteropServices.COMException
            mdlShared.showErrorMessage(True, Com, "COM Error.")
            CalcCAC = -9999
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error")
            CalcCAC = -9999
        Finally
        End Try
    End Function

End Class

#End Region

#Region "clsToolbarHEM"
''' <summary>
''' COM-visible so the ArcGIS framework can create the toolbar by its ProgId and class GUID.
''' </summary>
<ComClass(clsToolbarHEM.ClassId, clsToolbarHEM.InterfaceId, clsToolbarHEM.EventsId), System.Runtime.InteropServices.ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolbarHEM")> _
Public NotInheritable Class clsToolbarHEM
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar
    Public Const ClassId As String = "F6555466-B945-45BB-BFEB-DCD34FDC3056"
    Public Const InterfaceId As String = "13BF4357-846B-4C52-A802-54C66332AD3D"
    Public Const EventsId As String = "0B72CBEE-D169-410F-B92C-996DAD23B4B8"

#Region "COM Registration Function(s)"
    <System.Runtime.InteropServices.ComRegisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' Writes the class's CLSID key into the ArcMap command bar component category, which lets
    ''' ArcMap list the toolbar. Unregistration removes it again.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' Each AddItem names a command by ProgId, and the buttons appear in the same order as the
    ''' calls. Each named command must itself be registered for its button to be created.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Call these in order of how you want them to appear on the toolbar
        AddItem("VELVATEC.EVVALIN.DORDEZO.clsToolSelectEvent")
        AddItem("VELVATEC.EVVALIN.DORDEZO.clsToolHEMSketcher10")
        AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdEditTask")
        AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdEditTarget")
        AddItem("VELVATEC.EVVALIN.DORDEZO.clsCmdEditTools")
        AddItem("VELVATEC.EVVALIN.DORDEZO.menuHelp")

    End Sub
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Hydro Event Management Tools"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Internal toolbar identifier; only the Caption is shown to users.
            Return "DORDEZO_Toolbar_2"
        End Get
    End Property

End Class
#End Region

#Region "clsToolEventTableManager"
<ComClass(clsToolEventTableManager.ClassId, clsToolEventTableManager.InterfaceId, clsToolEventTableManager.EventsId)> _
<System.Runtime.InteropServices.ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolEventTableManager")> _
Public Class clsToolEventTableManager
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    ''' <summary>
    ''' Set only when the hook is the ArcCatalog application. While it is Nothing, Enabled returns
    ''' False, so OnClick's use of it relies on that gate.
    ''' </summary>
    Private m_pApp As ESRI.ArcGIS.Framework.IApplication
    ''' <summary>
    ''' Written on each Enabled poll and read by OnClick, so it reflects whatever catalog object was
    ''' selected when the button state was last checked.
    ''' </summary>
    Private m_pGxDatabase As ESRI.ArcGIS.Catalog.IGxDatabase
    ''' <summary>
    ''' Assigned in OnClick. From that point catalog selection changes are routed to
    ''' GxSelectionEvents_OnSelectionChanged.
    ''' </summary>
    Private WithEvents GxSelectionEvents As ESRI.ArcGIS.Catalog.GxSelection

    Public Const ClassId As String = "90D15B38-0F80-4BAE-8433-3FCCB2002A4D" 'CLSID
    Public Const InterfaceId As String = "E0A71262-E5B4-4BF2-A454-66124A20F5DC" 'Interface
    Public Const EventsId As String = "5C7F00B9-E8A1-4A82-97AC-283606EC92B5" 'Events

    Public Sub New()
        MyBase.New()
        Dim sCaption As String

        m_category = "HEM Tools" 'localizable text
        sCaption = "Event Table Manager"
        m_caption = sCaption

        m_message = "Event Table Manager" 'localizable text

        m_toolTip = "Event Featureclass Manager" 'localizable text
        m_name = "clsToolEventTableManager" 'unique id, non-localizable

        Try
            'get the bitmap from the same dll as this class
            Dim sBitmap As String
            sBitmap = "imgHEMETManager.bmp"
            ' Loads the bitmap as an embedded resource resolved against this type. A missing
            ' resource raises ArgumentException, and the command then shows no icon.
            m_bitmap = New System.Drawing.Bitmap(Me.GetType(), sBitmap)
        Catch ex As System.ArgumentException
            'invalid bitmap
            m_bitmap = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the shared dialog tied to the current catalog selection. When a database is selected,
    ''' the dialog is reconnected to its workspace and its tree is reloaded. When anything else is
    ''' selected, the connection is dropped, the tree is cleared and the add and delete menus are
    ''' disabled. Nothing happens if the dialog has not been created yet.
    ''' </summary>
    Private Sub GxSelectionEvents_OnSelectionChanged(ByVal Selection As ESRI.ArcGIS.Catalog.IGxSelection, ByRef initiator As Object) Handles GxSelectionEvents.OnSelectionChanged
        Dim pGxApp As ESRI.ArcGIS.CatalogUI.IGxApplication
        Dim pGxObj As ESRI.ArcGIS.Catalog.IGxObject
        pGxApp = m_pApp
        pGxObj = pGxApp.SelectedObject

        If TypeOf pGxObj Is ESRI.ArcGIS.Catalog.IGxDatabase Then

            m_pGxDatabase = pGxObj
            Dim pWorkspace As IWorkspace

            pWorkspace = m_pGxDatabase.Workspace

            If pWorkspace IsNot Nothing Then
                If mdlShared.Dialog_EventTableManager IsNot Nothing Then

                    ' The loaded table is cleared before the new workspace is set, so the dialog
                    ' never keeps a table from the previous connection.
                    mdlShared.Dialog_EventTableManager.m_pTableHEM = Nothing 'Only Connect to one Version of 1 Table at a Time
                    mdlShared.Dialog_EventTableManager.m_pGxDatabaseConnected = m_pGxDatabase
                    mdlShared.Dialog_EventTableManager.m_pWorkspace = pWorkspace
                    mdlShared.Dialog_EventTableManager.LoadEventTableTree()

                    mdlShared.Dialog_EventTableManager.menuAddNew.Enabled = True
                    mdlShared.Dialog_EventTableManager.menuDeleteMain.Enabled = True

                    mdlShared.Dialog_EventTableManager.Activate()
                End If
            End If
        Else
            m_pGxDatabase = Nothing
            If mdlShared.Dialog_EventTableManager IsNot Nothing Then
                mdlShared.Dialog_EventTableManager.m_pTableHEM = Nothing

                mdlShared.Dialog_EventTableManager.m_pGxDatabaseConnected = Nothing
                mdlShared.Dialog_EventTableManager.m_pWorkspace = Nothing
                mdlShared.Dialog_EventTableManager.tvEFC.Nodes.Clear()

                mdlShared.Dialog_EventTableManager.menuAddNew.Enabled = False
                mdlShared.Dialog_EventTableManager.menuDeleteMain.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The framework polls this to decide whether the button is usable. Each poll first clears
    ''' m_pGxDatabase and then captures the selected database, so the command is enabled only while
    ''' a catalog database is selected. On error it returns 0, which converts to False.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim bEnabled As Boolean = False
                m_pGxDatabase = Nothing
                'Validate the application match
                If m_pApp Is Nothing Then Return False
                If TypeOf m_pApp Is ESRI.ArcGIS.CatalogUI.IGxApplication Then
                    Dim pGxApp As ESRI.ArcGIS.CatalogUI.IGxApplication
                    Dim pGxObj As ESRI.ArcGIS.Catalog.IGxObject
                    pGxApp = m_pApp
                    pGxObj = pGxApp.SelectedObject

                    If TypeOf pGxObj Is ESRI.ArcGIS.Catalog.IGxDatabase Then
                        m_pGxDatabase = pGxObj
                        bEnabled = True
                    End If

                Else
                    'ArcMap App
                End If
                Return bEnabled

            Catch Com As System.Runtime.InteropServices.COMException
                mdlShared.showErrorMessage(True, Com, "COM Error.")
                Return 0
            Catch ex As Exception
                mdlShared.showErrorMessage(True, ex, "HEM Error")
                Return 0
            Finally
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A hook of any other application type is ignored, which leaves m_pApp as Nothing and the
    ''' command disabled.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        If hook Is Nothing Then Exit Sub
        If TypeOf hook Is ESRI.ArcGIS.ArcCatalog.Application Then
            m_pApp = hook
        End If
    End Sub

    ''' <summary>
    ''' Creates the manager dialog once and shows it owned by the ArcCatalog main window. Later
    ''' clicks reuse the existing dialog, point it at the current database, reload its tree and
    ''' bring it forward. The configuration keyword and its flag are reset on every click.
    ''' </summary>
    Public Overrides Sub OnClick()

        Try
            Dim pGxApp As ESRI.ArcGIS.CatalogUI.IGxApplication
            Dim pWorkspace As IWorkspace = Nothing

            pGxApp = m_pApp
            GetHEMApp = m_pApp

            ' Reassigning the WithEvents field moves the event subscription to the current
            ' selection object.
            GxSelectionEvents = pGxApp.Selection

            If m_pGxDatabase IsNot Nothing Then
                pWorkspace = m_pGxDatabase.Workspace
            End If

            'Set the Keyword
            ConfigKeyword = ""
            ConfigKeySet = False

            If pWorkspace IsNot Nothing Then

                ' The dialog is stored in the shared module field, so one instance serves every
                ' click and every selection change event.
                If Dialog_EventTableManager Is Nothing Then
                    Dialog_EventTableManager = New frmEventTableManager(m_pApp, pWorkspace)
                    Dialog_EventTableManager.m_pGxDatabaseConnected = m_pGxDatabase
                    Dialog_EventTableManager.Show(New Win32Window(m_pApp.hWnd))
                Else
                    Dialog_EventTableManager.m_pGxDatabaseConnected = m_pGxDatabase
                    Dialog_EventTableManager.LoadEventTableTree()
                    Dialog_EventTableManager.Activate()
                End If
            End If
            ' Lets pending window messages run so the newly shown or activated dialog paints
            ' before control returns to the application.
            System.Windows.Forms.Application.DoEvents()

        Catch Com As System.Runtime.InteropServices.COMException
            mdlShared.showErrorMessage(True, Com, "COM Error.")
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "HEM Error")
        Finally
        End Try
    End Sub

End Class
#End Region
