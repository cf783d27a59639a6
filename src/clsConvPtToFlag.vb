' Converts points from the map's selected point layer into edge flags or barriers on the utility
' network analysis extension's current geometric network. OnClick checks the layer, asks
' frmFlagBarrier whether to make flags or barriers, then calls SetSymbols. SetSymbols stores the
' extension and a marker symbol in the class fields, and OnClick reads both of them afterwards.
' Each point is snapped to its nearest network edge with a tolerance converted from pixels by
' Pixels2MapUnits. Option Compare Text makes plain string comparisons in this file
' case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports System.Drawing

<ComClass(clsConvPtToFlag.ClassId, clsConvPtToFlag.InterfaceId, clsConvPtToFlag.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsConvPtToFlag")> _
Public NotInheritable Class clsConvPtToFlag
    Inherits BaseCommand

#Region "Private Variables"
    Private m_application As IApplication
    ''' <summary>
    ''' Assigned by SetSymbols on every click; OnClick reads it only after that call.
    ''' </summary>
    Private m_pUtilityNetworkAnalysisExt As IUtilityNetworkAnalysisExt
    ''' <summary>
    ''' Green square for flags, red X for barriers. It is replaced on each click and stays Nothing
    ''' if the choice was neither word.
    ''' </summary>
    Private m_pFlagSymbol As ISimpleMarkerSymbol
#End Region

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "D0C89DE1-0CD7-4766-ADDE-40F58164620F"
    Public Const InterfaceId As String = "2A868D93-46F0-478A-8586-2FC1E2534C5A"
    Public Const EventsId As String = "18F1A681-5EAF-4619-92C6-2AAAF1C138F5"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

    Public Sub New()
        MyBase.New()
        m_category = "HEM"
        m_caption = "Convert Points to Flags/Barriers"
        m_message = "Convert Points to Flags/Barriers"
        m_toolTip = "Convert Points to Flags/Barriers"
        m_name = "HEM_ConvertPointsToFlags"
        Try
            ' The embedded bitmap resource is looked up by the class's type name plus ".bmp". If
            ' loading fails, the message is traced and the button keeps no image.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' obtain instance of my global variable so I can use the application definition
        If Not hook Is Nothing Then
            ' The command is enabled only when hosted in ArcMap. A Nothing hook leaves both the
            ' application field and the enabled flag untouched.
            m_application = CType(hook, IApplication)

            'Disable if it is not ArcMap
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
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
        ' Declared outside the Try so the Finally block can release the cursor even when the loop
        ' throws.
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Try
            Dim pDocument As IMxDocument = CType(m_application.Document, IMxDocument)
            Dim pActiveView As IActiveView = CType(pDocument.FocusMap, IActiveView)
            Dim pLayer As IFeatureLayer = TryCast(pDocument.SelectedLayer, IFeatureLayer)
            ' This test must come before the Nothing test. A group layer is not an IFeatureLayer,
            ' so TryCast already returned Nothing, and without this order the user would see the
            ' generic message instead.
            If TypeOf pDocument.SelectedLayer Is IGroupLayer Then
                MsgBox("A group layer is selected in the maps TOC. You need to  select a single point layer in the map's TOC.", MsgBoxStyle.Information, "HEM: Convert to Flag/Barrier")
                Return
            ElseIf pLayer Is Nothing Then
                MsgBox("Must select a single point layer in the map's TOC.", MsgBoxStyle.Information, "HEM: Convert to Flag/Barrier")
                Return
            ElseIf pLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryPoint Then
                MsgBox("Must select a single point layer in the map's TOC.", MsgBoxStyle.Information, "HEM: Convert to Flag/Barrier")
                Return
            End If
            Dim pFeatureSelection As IFeatureSelection = CType(pLayer, IFeatureSelection)
            If pFeatureSelection Is Nothing Then
                MsgBox("Must select point layer in the map's TOC.", MsgBoxStyle.Information, "HEM: Convert to Flag/Barrier")
                Return
            End If
            ' The default form instance is shown modally. Its FlagOrBarrier value is read after it
            ' closes, and a blank or whitespace-only value ends the command with no changes.
            frmFlagBarrier.ShowDialog(New Win32Window(CType(m_application, IApplication).hWnd))
            If String.IsNullOrEmpty(frmFlagBarrier.FlagOrBarrier.Trim) = True Then
                Return
            End If
            ' Must run before the next line, because it is what fills
            ' m_pUtilityNetworkAnalysisExt.
            SetSymbols(frmFlagBarrier.FlagOrBarrier.Trim)
            Dim pNetworkAnalysisExt As INetworkAnalysisExt = m_pUtilityNetworkAnalysisExt
            Dim pNetworkAnalysisExtFlags As INetworkAnalysisExtFlags = pNetworkAnalysisExt
            Dim pPointToEID As IPointToEID = New PointToEID
            With pPointToEID
                .GeometricNetwork = pNetworkAnalysisExt.CurrentNetwork
                .SourceMap = pDocument.FocusMap
                ' The extension's snap tolerance is in pixels, and PointToEID needs map units. For
                ' example, 5 pixels at 3 map units per pixel gives a tolerance of 15.
                .SnapTolerance = Pixels2MapUnits(pNetworkAnalysisExt.SnapTolerance, pActiveView)
            End With
            ' With no features selected, every feature in the layer's class is converted;
            ' otherwise only the selected ones are.
            If pFeatureSelection.SelectionSet.Count = 0 Then
                pFeatureCursor = pLayer.FeatureClass.Search(Nothing, True)
            Else
                pFeatureSelection.SelectionSet.Search(Nothing, True, pFeatureCursor)
            End If
            Dim pNetElements As INetElements = CType(pNetworkAnalysisExt.CurrentNetwork.Network, INetElements)
            Dim lFeatureClassID As Long
            Dim lCount As Integer = 0
            Dim lNoFlagsCount As Integer = 0
            Dim pFeature As IFeature = pFeatureCursor.NextFeature
            Dim dPercent As Double
            Dim pQueryPoint As IPoint, pClosestPoint As IPoint
            Dim lEID As Long, lFID As Long, lSID As Long
            While Not pFeature Is Nothing
                ' ShapeCopy is used so that projecting the point below does not alter the
                ' feature's stored geometry.
                pQueryPoint = CType(pFeature.ShapeCopy, IPoint)
                ' Is compares object identity. Any point whose spatial reference is not the same
                ' object as the map's is projected into the map's reference before snapping.
                If pQueryPoint.SpatialReference Is pDocument.FocusMap.SpatialReference = False Then
                    pQueryPoint.Project(pDocument.FocusMap.SpatialReference)
                    pQueryPoint.SpatialReference = pDocument.FocusMap.SpatialReference
                End If
                ' Returns the nearest edge's EID, the closest point on that edge, and how far
                ' along the edge that point lies.
                pPointToEID.GetNearestEdge(pQueryPoint, lEID, pClosestPoint, dPercent)
                ' A point with no valid edge within the snap tolerance is only counted in
                ' lNoFlagsCount and reported after the loop.
                If pNetElements.IsValidElement(lEID, esriElementType.esriETEdge) = True Then
                    ' Resolves the network element into the feature class ID, feature ID and sub
                    ' ID that identify the flag's edge.
                    pNetElements.QueryIDs(lEID, esriElementType.esriETEdge, lFeatureClassID, lFID, lSID)
                    Dim pEdgeFlagDisplay As IFlagDisplay = New EdgeFlagDisplay
                    With pEdgeFlagDisplay
                        .FeatureClassID = lFeatureClassID
                        .FID = lFID
                        .SubID = lSID
                        .Geometry = pClosestPoint
                        .Symbol = CType(m_pFlagSymbol, ISymbol)
                    End With
                    ' The same object is viewed through IEdgeFlagDisplay so its position along the
                    ' edge can be set.
                    Dim pEdgeFlag As IEdgeFlagDisplay = pEdgeFlagDisplay
                    pEdgeFlag.Percentage = dPercent
                    ' Any answer other than FLAG, compared trimmed and uppercased, adds a barrier.
                    If frmFlagBarrier.FlagOrBarrier.ToUpper.Trim = "FLAG" Then
                        pNetworkAnalysisExtFlags.AddEdgeFlag(pEdgeFlag)
                    Else
                        Dim pNetworkAnalysisExtBarriers As INetworkAnalysisExtBarriers = pNetworkAnalysisExt
                        pNetworkAnalysisExtBarriers.AddEdgeBarrier(pEdgeFlag)
                    End If
                    lCount += 1
                    ' Pane 0 of the status bar shows a running count as each flag or barrier is
                    ' added.
                    m_application.StatusBar.Message(0) = CStr(lCount) & " edge flags/barriers added."
                Else
                    lNoFlagsCount += 1
                End If
                pFeature = pFeatureCursor.NextFeature
            End While
            ' Redraws only the graphics phase, which is enough for the new flags and barriers to
            ' appear.
            pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
            If lNoFlagsCount > 0 Then
                MsgBox("Could not create network flag or barrier from " & lNoFlagsCount & " of the points.", MsgBoxStyle.Information, "HEM: Convert Points to Flag/Barrier")
            End If
        Catch COMExcept As COMException
            showErrorMessage(True, COMExcept, "COM Error.", Nothing)
        Catch excep As Exception
            showErrorMessage(True, excep, "HEM Error", Nothing)
        Finally
            If Not pFeatureCursor Is Nothing Then
                ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatureCursor)
            End If
        End Try
    End Sub

    '''<summary>Convert a pixel distance to map units</summary> 
    '''<param name="lPixelDistance">A Long Integer. The distance in pixels.</param>  
    '''<param name="pActiveView">An IActiveView interface. Additional info for the active data frame.</param>     
    '''<return>A Double.</return>   
    Private Function Pixels2MapUnits(ByVal lPixelDistance As Long, ByVal pActiveView As IActiveView) As Double
        ' Map units per pixel is the visible extent's width divided by the device frame's width in
        ' pixels. For example, 2000 map units across 500 pixels gives 4, so 10 pixels becomes 40.
        Dim sMapUnits As Double

        Try
            Dim pDisplayTrans As IDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
            Dim displayDeviceRectangle As tagRECT = CType(pDisplayTrans.DeviceFrame, tagRECT)
            'pixels in x direction within the display rectangle for the view
            Dim lWidth As Long = displayDeviceRectangle.right - displayDeviceRectangle.left
            Dim pEnv As IEnvelope = pDisplayTrans.VisibleBounds
            Dim dWidth As Double = pEnv.Width
            ' A Long divisor here still gives floating-point division, so a zero-width frame
            ' yields an infinite or NaN result instead of throwing.
            Dim pixelExtent As Double = dWidth / lWidth

            sMapUnits = CDbl(lPixelDistance) * pixelExtent

            Return (sMapUnits)

        Catch COMExcept As COMException
            ' On any exception the function returns 0, so the snap tolerance becomes zero rather
            ' than the click failing.
            sMapUnits = 0
        Catch ex As Exception
            sMapUnits = 0
        Finally
        End Try
    End Function

    Private Sub SetSymbols(ByVal sType As String)
        Dim pUID As UID = New UID
        Dim pColor As IRgbColor
        Dim pMarkerSym As ISimpleMarkerSymbol
        Try
            'get the network analysis extension
            pUID.Value = "esriEditorExt.UtilityNetworkAnalysisExt"
            ' The extension is found by its ProgID string, and the result is cast to the utility
            ' network interface that OnClick uses.
            m_pUtilityNetworkAnalysisExt = CType(m_application.FindExtensionByCLSID(pUID), IUtilityNetworkAnalysisExt)

            ' ToUpper makes the check case-insensitive. A value matching neither branch leaves
            ' pMarkerSym unassigned, so Nothing is stored below.
            If sType.ToUpper = "FLAG" Then
                pColor = New RgbColor
                With pColor
                    .Red = 0
                    .Green = 255
                    .Blue = 0
                End With
                pMarkerSym = New SimpleMarkerSymbol
                With pMarkerSym
                    .Color = pColor
                    .Style = esriSimpleMarkerStyle.esriSMSSquare
                    .Outline = False
                    .Size = 10
                End With
            ElseIf sType.ToUpper = "BARRIER" Then
                pColor = New RgbColor
                With pColor
                    .Red = 255
                    .Green = 0
                    .Blue = 0
                End With
                pMarkerSym = New SimpleMarkerSymbol
                With pMarkerSym
                    .Color = pColor
                    .Style = esriSimpleMarkerStyle.esriSMSCross
                    .Outline = False
                    ' Rotating the cross by 45 degrees draws it as an X, which tells barriers
                    ' apart from the square flags.
                    .Angle = 45
                    .Size = 16
                End With
            End If
            m_pFlagSymbol = pMarkerSym

            pUID = Nothing
            pColor = Nothing
            pMarkerSym = Nothing
        Catch COMExcept As COMException
            showErrorMessage(True, COMExcept, "COM Error.", Nothing)
        Catch excep As Exception
            showErrorMessage(True, excep, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

End Class
