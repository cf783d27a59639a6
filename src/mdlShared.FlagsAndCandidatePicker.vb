Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System
Imports System.Windows.Forms

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.NetworkAnalysis
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display


Partial Module mdlShared

#Region "Module-Level Variables, Shared Global Variables, Form Objects"

#End Region

    Public Function MakeFlag(ByVal pFeatureClass As IFeatureClass, ByVal pPoint As IPoint, ByVal dTolerance As Double _
        , ByVal pApplication As IApplication, ByVal iType As Integer, ByVal dMeasure_In As Double) As IFlagDisplay
        Try
            Dim iHEMRedge As Integer
            Dim pQueryEnv As IEnvelope
            Dim pFeature As IFeature
            Dim pWorkspace As IWorkspace
            Dim pCollection_Candidates As New VB.Collection
            Dim iRefMeasure As Double   'used to receive percentage value from route location generation
            Dim pFlagDisplay As IFlagDisplay    'generated as output
            Dim route As String
            Dim sType_RouteLocation As String
            Dim sType_RouteLocation_Supp As String
            Dim sReachCode As String
            Dim iRouteID As Integer
            Dim pMarkerSymbol As IMarkerSymbol
            Dim pNewFlag As IFlagDisplay
            Dim pNewPoint As IPoint
            Dim pEMFlag As clsEMFlag
            Dim pEdgeFlagDisplay As IEdgeFlagDisplay
            Dim pMxDoc As IMxDocument
            Dim pNGeom_GenPoint As IPoint
            Dim pSourceRoute As IPolyline

            ' This assignment comes before any other use, so the GetHEMApp calls in the selection
            ' routines act on this application.
            GetHEMApp = pApplication

            pMxDoc = pApplication.Document
            pWorkspace = RouteWorkspace

            pQueryEnv = pPoint.Envelope
            ' With asRatio False the expansion is additive on every side. A point's empty envelope
            ' with tolerance 5 becomes a 10 by 10 search square centred on the point.
            pQueryEnv.Expand(dTolerance, dTolerance, False)
            'query for candidates, they will be added to empty colllection     
            'This is returning the first found value that returns the largest number of candidates
            'Nothing special is being done to account for multiple routes.  The existing code seems
            'to get in the ballpark, which might be fine for this project
            QueryCandidates(pQueryEnv, pFeatureClass, pCollection_Candidates)
            ' With no line inside the search square no flag is created.
            If pCollection_Candidates.Count = 0 Then
                'no candidate lines, exit sub
                Return Nothing
            End If

            'Compare candidate count, if more than one, select candidate based on route_location_option 
            If pCollection_Candidates.Count > 1 Then

                ' Option Compare Text makes these option comparisons case-insensitive, so
                ' "explicit" matches "EXPLICIT".
                sType_RouteLocation = RouteLocationCandidateOpt
                '-------------------------------------------------------------------------------- Option "Explicit Only"
                If sType_RouteLocation = "EXPLICIT" Then    ' Route location option is EXPLICIT only
                    '-------------------------------------------------------------------------------- Option "Junction Based"
                ElseIf sType_RouteLocation = "JUNCTION" Then 'if opted for junction based, remove near candidate
                    Dim pColl_RemoveNear As New VB.Collection
                    For i = 1 To pCollection_Candidates.Count
                        Dim pCandidate As clsCandidate = pCollection_Candidates.Item(i)
                        Dim sDesc As String = pCandidate.Desc
                        Select Case VB.UCase(VB.Left(sDesc, 4))
                            Case "FROM"
                                pColl_RemoveNear.Add(pCandidate)

                            Case "TO E"
                                pColl_RemoveNear.Add(pCandidate)

                        End Select
                    Next
                    If pColl_RemoveNear.Count > 0 Then
                        pCollection_Candidates = pColl_RemoveNear
                    End If
                    '-------------------------------------------------------------------------------- Option "NEAREST ONLY"
                ElseIf sType_RouteLocation = "NEAREST" Then
                    Dim pColl_RemoveNotNear As New VB.Collection
                    'remove non near (from and to events)
                    For i = 1 To pCollection_Candidates.Count
                        Dim pCandidate As clsCandidate = pCollection_Candidates.Item(i)
                        Dim sDesc As String = pCandidate.Desc
                        Select Case VB.UCase(VB.Left(sDesc, 4))
                            Case "NEAR"
                                pColl_RemoveNotNear.Add(pCandidate)

                        End Select
                    Next
                    ' As with the junction option, an empty filter result keeps every candidate.
                    If pColl_RemoveNotNear.Count > 0 Then
                        pCollection_Candidates = pColl_RemoveNotNear
                    End If
                    '-------------------------------------------------------------------------------- Option "SUPPRESSED"
                ElseIf sType_RouteLocation = "SUPPRESS" Then
                    'suppressed
                    Dim pColl_SuppressRoute As VB.Collection
                    sType_RouteLocation_Supp = RouteLocationSuppMtd
                    ' Each method applies its two tie-breakers in a different order. CLOSEST
                    ' narrows by distance and then by top-of-down. TOPOFDOWN and BOTTOMOFTOP
                    ' narrow by position and then by distance. An unrecognised method leaves the
                    ' candidates unfiltered.
                    Select Case sType_RouteLocation_Supp
                        Case Is = "CLOSEST"

                            pColl_SuppressRoute = GetClosestPointInCandidates(pPoint, pCollection_Candidates)
                            If pColl_SuppressRoute.Count > 1 Then
                                pColl_SuppressRoute = GetTopoftheDownCandidates(pColl_SuppressRoute)
                            End If

                            ' An empty result keeps the full candidate set rather than leaving
                            ' nothing to choose from.
                            If pColl_SuppressRoute.Count > 0 Then
                                pCollection_Candidates = pColl_SuppressRoute
                            End If

                        Case Is = "TOPOFDOWN"

                            pColl_SuppressRoute = GetTopoftheDownCandidates(pCollection_Candidates)
                            If pColl_SuppressRoute.Count > 1 Then
                                pColl_SuppressRoute = GetClosestPointInCandidates(pPoint, pColl_SuppressRoute)
                            End If

                            If pColl_SuppressRoute.Count > 0 Then
                                pCollection_Candidates = pColl_SuppressRoute
                            End If

                        Case Is = "BOTTOMOFTOP"
                            pColl_SuppressRoute = GetBottomoftheTopCandidates(pCollection_Candidates)
                            If pColl_SuppressRoute.Count > 1 Then
                                pColl_SuppressRoute = GetClosestPointInCandidates(pPoint, pColl_SuppressRoute)
                            End If

                            If pColl_SuppressRoute.Count > 0 Then
                                pCollection_Candidates = pColl_SuppressRoute
                            End If

                    End Select

                    If ImportQCIsOn Then
                        If pCollection_Candidates.Count > 1 Then
                            ' In import QC mode, an unresolved tie without an open QC dialog
                            ' returns Nothing instead of prompting.
                            If Dialog_ImportToEventsQC Is Nothing Then
                                Return Nothing
                            End If
                        End If
                    End If

                    'do not go on when batch down on and still more than one candidate
                    If BatchDownOn Then
                        If pCollection_Candidates.Count <> 1 Then
                            Return Nothing
                        End If
                    End If

                End If


            End If

            'end of "if more than one" routine.  the rest is the same for all cases

            Dim pCandidate_Selected As clsCandidate
            If pCollection_Candidates.Count > 1 Then
                pCandidate_Selected = ChooseCandidate(pCollection_Candidates, "ROUTE")
            Else
                pCandidate_Selected = pCollection_Candidates.Item(1)
            End If
            ' ChooseCandidate returns Nothing when the user cancels the picker.
            If pCandidate_Selected Is Nothing Then
                MsgBox("No candidate found.", MsgBoxStyle.Information, "HEM Tool Error")
                Return Nothing
            End If
            pFeature = pCandidate_Selected.Feature

            'After AutoRouteLocate
            DeleteNHDLineElement((pMxDoc))

            'determine iHEMRedge
            iHEMRedge = pFeatureClass.FindField("ReachCode")
            ' Exit Function here returns Nothing. A missing ReachCode field or a null reach code
            ' on the chosen feature means no flag.
            If iHEMRedge <= -1 Then Exit Function
            If IsDBNull(pFeature.Value(iHEMRedge)) = True Then Exit Function
            ' Get the reachcode value from selected candidate line
            sReachCode = CStr(pFeature.Value(iHEMRedge))

            'Calling the routelocation to get the GENERATE POINT (event location),
            'percent, and subid 
            pMarkerSymbol = MakeMarkerSym(iType)
            pNewPoint = New Point

            'Get the percent and subid for this event
            'percent and subid are based on the original candidate gene
            'If measure is -1 (entire) or user entered measure, we want to use the original candidate
            'geometry and the original location on that candidate geom.
            'When there is no given user location we use the AutoRouteLocate point

            If dMeasure_In < 0 Then
                'this sub will return the subid and the percent along with the, as of yet unprocessed,
                'snap point.  By comparing the this snap point and the closest point on the HEM route
                'geometry we will find out if the flag location is past the end of the HEM route
                'If it is not, we create a point geometry for the flag.  Otherwise, we won't create a flag.
                QuerySubIDPercent(pFeature, pCandidate_Selected.Point, iRouteID, iRefMeasure, pNewPoint, dMeasure_In)
            Else
                Dim pEnvelope As IEnvelope
                Dim pAutoRoutePt As IPoint
                'This else handles all other selections
                'to get the percent and subid we use the candidate geom, the original point on the candidate geom, 
                'and the user entered measures.
                pSourceRoute = GetHEMRouteGeometry(sReachCode, pFeatureClass)

                'this sub will return the subid which is based on the original, candidate, measure on 
                'the original candidate geom and the percent based on the user entered measure.  By comparing the this snap point
                'and the closest point on the HEM route geometry we will find out if the flag location is past the end of the HEM route
                'If it is not, we create a point geometry for the flag.  Otherwise, we won't create a flag.
                dMeasure_In = Math.Round(dMeasure_In, 5)
                QuerySubIDPercent(pFeature, pCandidate_Selected.Point, iRouteID, iRefMeasure, pNewPoint, dMeasure_In, pSourceRoute)

                ' The stored M is the complement of the rounded measure against 100. For example,
                ' an entered measure of 25.123456 is rounded to 25.12346 and gives M = 74.87654.
                pNewPoint.M = 100 - dMeasure_In
            End If

            ' A Nothing result means no flag is made. The first QuerySubIDPercent pass only
            ' prepares pNewPoint for this step.
            pNGeom_GenPoint = GetRoundedPoint(pNewPoint, pFeature.Class, sReachCode)
            If pNGeom_GenPoint Is Nothing Then
                Return Nothing
            End If

            pSourceRoute = GetHEMRouteGeometry(sReachCode, pFeatureClass)
            ' In the user-measure branch dMeasure_In was already rounded above. Rounding it again
            ' leaves it unchanged, so both passes see the same measure.
            If dMeasure_In < 0 Then
                'this sub will return the subid and the percent along with the, as of yet unprocessed,
                'snap point.  By comparing the this snap point and the closest point on the HEM route
                'geometry we will find out if the flag location is past the end of the HEM route
                'If it is not, we create a point geometry for the flag.  Otherwise, we won't create a flag.
                QuerySubIDPercent(pFeature, pNGeom_GenPoint, iRouteID, iRefMeasure, pNewPoint, dMeasure_In)
            Else

                'This else handles all other selections
                'to get the percent and subid we use the candidate geom, the original point on the candidate geom, 
                'and the user entered measures.

                'this sub will return the subid which is based on the original, candidate, measure on 
                'the original candidate geom and the percent based on the user entered measure.  By comparing the this snap point
                'and the closest point on the HEM route geometry we will find out if the flag location is past the end of the HEM route
                'If it is not, we create a point geometry for the flag.  Otherwise, we won't create a flag.
                dMeasure_In = Math.Round(dMeasure_In, 5)
                QuerySubIDPercent(pFeature, pCandidate_Selected.Point, iRouteID, iRefMeasure, pNewPoint, dMeasure_In, pSourceRoute)

                pNewPoint.M = 100 - dMeasure_In

            End If
            'Once the event measure has been determined based on user input, QuerySubIDPercent is called again 
            'using the original route geometry to snap to will return the subid and the percent along with the 
            'as of yet unprocessed snap point.  By comparing the original snap point (snap point before routelocation process)
            'to the closest point on the HEM route geoemtry we will find out if the flag location is past the end of the 
            'HEM route geom.  

            'Create the Flag, assign it the point and percent based on event measure, 
            'display it and assign the percent to asset 
            pFlagDisplay = New clsEMFlag
            With pFlagDisplay
                .FeatureClassID = pFeatureClass.FeatureClassID
                .FID = pFeature.OID
                .Geometry = pNGeom_GenPoint
                .SubID = iRouteID
                .Symbol = pMarkerSymbol
            End With

            ' These casts require clsEMFlag to implement IEdgeFlagDisplay as well. A failed cast
            ' lands in the general handler and returns Nothing.
            pEMFlag = pFlagDisplay
            pEMFlag.Route = sReachCode
            pEMFlag.ReachSMDate = GetReachSMDate(pWorkspace, sReachCode)

            pEdgeFlagDisplay = pFlagDisplay
            ' The percentage comes from the second QuerySubIDPercent pass.
            pEdgeFlagDisplay.Percentage = iRefMeasure

            MakeFlag = pEdgeFlagDisplay

            Exit Function

        Catch ex As System.Runtime.InteropServices.COMException
            ' In batch mode errors are swallowed silently so a long run is not stopped by message
            ' boxes.
            If Not BatchDownOn Then
                showErrorMessage(False, ex)
            End If
            Return Nothing
        Catch ex As Exception
            If Not BatchDownOn Then
                showErrorMessage(True, ex)
            End If
            Return Nothing
        End Try

    End Function
End Module

#Region "Form Selection Routine"
Partial Module mdlShared
    ''' <summary>
    ''' This function controls the dialog form which is the window that the user interacts with 
    ''' to make a selection from the displayed pCollection_Candidates.  A contoller function is used instead of simply
    ''' declaring a variable of type CandidatesForm and setting its properties directly.  Polymorphism enables 
    ''' the controller function to encapsulate all the logic that determines how to set the form properties.  This
    ''' makes the calling function much cleaner.  Simply use mdlShared.ChooseCandidate(pCollection_Candidates, type)
    ''' in your function to get the selected candidate object.
    ''' </summary>
    ''' <param name="pCollection_Candidates"></param>
    ''' <param name="sType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ChooseCandidates(ByVal pCollection_Candidates As VB.Collection, ByVal sType As String, Optional ByVal sTarget_Current As String = "") As VB.Collection
        Try
            Dim pCandidatesForm As New frmCandidates
            ' The shared selection is replaced on every call so picks from an earlier dialog are
            ' never returned. The form is expected to fill it before m_bOK is set.
            Collection_MultiSelect = New VB.Collection
            If sType = "EVENT_MERGE" Then
                'we should add a message  or some method to warn the user that there are not enough features for merging.
                'or we may just set the "Merge button" unavailable
                With pCandidatesForm
                    .lstCandidates.SelectionMode = SelectionMode.MultiExtended
                    .CandidateType = sType
                    .CurrentTarget = sTarget_Current
                    .Top = 0
                    .Left = 0
                    .Text = "Select Two Events"
                    .cmdOK.Text = "Merge"
                    .lblCandidates.Text = "Select Two Event Features to Merge."
                    .m_Coll = pCollection_Candidates
                    .LoadList()
                    ' With exactly two events both are preselected, so the user can merge with one
                    ' click. A failure to preselect is ignored and the dialog still opens.
                    If pCollection_Candidates.Count = 2 Then
                        Try
                            .lstCandidates.SetSelected(0, True)
                            .lstCandidates.SetSelected(1, True)

                        Catch ex As System.Exception

                        End Try

                    End If

                    ' The dialog is owned by the application's main window so it stays modal in
                    ' front of it.
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidates = Collection_MultiSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If

                End With

            ElseIf sType = "EVENT_DELETE" Then
                ' A single event is deleted at once with no dialog, and the input collection
                ' itself is returned. The dialog path deletes nothing here and only returns the
                ' user's picks.
                If pCollection_Candidates.Count = 1 Then
                    Dim pPointEvents As New PointEvents
                    pPointEvents.DeleteEventMultiple(GetHEMApp, pCollection_Candidates)
                    ChooseCandidates = pCollection_Candidates

                    Exit Function
                End If


                With pCandidatesForm
                    .lstCandidates.SelectionMode = SelectionMode.MultiExtended
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Events"
                    .lblCandidates.Text = "Select Events to Delete."
                    .m_Coll = pCollection_Candidates
                    .cmdOK.Text = "Delete"
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidates = Collection_MultiSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf sType = "EVENT_COPY" Then
                ' A single event is copied at once to the current target with no dialog, and the
                ' input collection is returned.
                If pCollection_Candidates.Count = 1 Then
                    Dim pPointEvents As New PointEvents

                    pPointEvents.CopyEventMultiple(sTarget_Current, pCollection_Candidates, GetHEMApp)
                    ChooseCandidates = pCollection_Candidates

                    Exit Function
                End If

                With pCandidatesForm
                    .lstCandidates.SelectionMode = SelectionMode.MultiExtended
                    .CurrentTarget = sTarget_Current
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Events"
                    .lblCandidates.Text = "Select Events to Copy."
                    .m_Coll = pCollection_Candidates
                    .cmdOK.Text = "Copy"
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidates = Collection_MultiSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf sType = "CREATE_LINE" Then
                ' Line and point creation always show the dialog, even for one candidate.
                With pCandidatesForm
                    .lstCandidates.SelectionMode = SelectionMode.MultiExtended
                    .CurrentTarget = sTarget_Current
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Flowlines"
                    .lblCandidates.Text = "Select Flowlines to Create Events."
                    .m_Coll = pCollection_Candidates
                    .cmdOK.Text = "Create"
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidates = Collection_MultiSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf sType = "CREATE_POINT" Then
                With pCandidatesForm
                    .lstCandidates.SelectionMode = SelectionMode.MultiExtended
                    .CurrentTarget = sTarget_Current
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select NHD Points"
                    .lblCandidates.Text = "Select NHD Points to Create Events."
                    .m_Coll = pCollection_Candidates
                    .cmdOK.Text = "Create"
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidates = Collection_MultiSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            Else
            End If
            ' Reached on cancel or on an unrecognised type, both of which return Nothing.
            ChooseCandidates = Nothing
            Exit Function

        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try

    End Function

    Public Function ChooseCandidate(ByVal pCollection_Candidates As VB.Collection, ByVal sType As String, Optional ByVal sTarget_Current As String = "") As clsCandidate
        Try

            Dim pCandidatesForm As New frmCandidates
            If sType = "ROUTE" Then
                With pCandidatesForm
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Route Location"
                    .m_Coll = pCollection_Candidates
                    .lblCandidates.Text = "More than one feature is within the search tolerance. Please select which geometry you would like the input point to snap to."
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ' The result is read from the shared Candidate value rather than from the
                        ' form. The EVENT types below read Candidate_EventSelect instead.
                        ChooseCandidate = Candidate
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf VB.Left(sType, 10) = "EVENT_AREA" Then
                ' For an entire-area request with one waterbody the area event is created here
                ' with no dialog.
                If sType = "EVENT_AREA_ENTIRE" And pCollection_Candidates.Count = 1 Then
                    Candidate = pCollection_Candidates.Item(1)
                    Dim pPointEvents As New PointEvents

                    pPointEvents.CreateEntireAreaEvent(GetHEMApp, sTarget_Current)
                    ChooseCandidate = Candidate

                    Exit Function
                End If


                ' For a partial-area request with one waterbody the pick is only recorded and
                ' returned. Creating the event is left to the caller.
                If sType = "EVENT_AREA_PARTIAL" And pCollection_Candidates.Count = 1 Then
                    Candidate = pCollection_Candidates.Item(1)
                    ChooseCandidate = Candidate
                    Exit Function
                End If


                With pCandidatesForm
                    If sType = "EVENT_AREA_ENTIRE" Then
                        ' Only entire-area requests allow several waterbodies to be picked.
                        .lstCandidates.SelectionMode = SelectionMode.MultiExtended
                    End If

                    .CandidateType = sType
                    .CurrentTarget = sTarget_Current
                    .Top = 0
                    .Left = 0
                    .Text = "Select Waterbody"
                    .lblCandidates.Text = "Select Waterbody to create Area Event."
                    .m_Coll = pCollection_Candidates
                    .cmdOK.Text = "Create"
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidate = Candidate
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                        ' Cancelling the waterbody dialog also clears ChangeWaterbody.
                        ChangeWaterbody = False
                    End If
                End With


            ElseIf sType = "EVENT" Then
                With pCandidatesForm
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Event"
                    .lblCandidates.Text = "More than one feature is within the search tolerance. Please select event geometry."
                    .m_Coll = pCollection_Candidates
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidate = Candidate_EventSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf sType = "EVENT_UPDATE_AREA" Then
                'event selector interface 
                'check for multiple selections
                'is there an open Import Events QC interface?
                If Not Dialog_ImportToEventsQC Is Nothing Then
                    If Dialog_ImportToEventsQC.dgvReview.SelectedRows.Count > 1 Then
                        MsgBox("Please select a single row for update in Import Event QC interface. Multiple rows currently selected.", MsgBoxStyle.Information, "HEM: Import Events QC")
                        Call ClearElements()
                        Exit Function
                    End If
                End If
                'is there an Open Batch PQ Event Change Sync Results to Feature Class interface
                If Not Dialog_QAQC Is Nothing Then
                    If Dialog_QAQC.dgvSyncEvts.SelectedRows.Count > 1 Then
                        MsgBox("Please select a single row for update in Batch Sync QC interface. Multiple rows currently selected.", MsgBoxStyle.Information, "HEM: Batch Sync QC")
                        Call ClearElements()
                        Exit Function
                    End If
                End If


                If pCollection_Candidates.Count = 1 Then
                    Candidate_EventSelect = pCollection_Candidates.Item(1)

                    ' The blank-reach rule is checked only on the single-candidate path. An event
                    ' picked through the dialog below is returned without this check.
                    If AllowNullBlankReach = False Then
                        If VB.Trim(Candidate_EventSelect.Route) = "" Then
                            MsgBox("Null or Blank values for Reachcode are not permitted." & vbCr & _
                                   "Use Edit 'Tools>Options' to adjust Area Event validation rules.", MsgBoxStyle.Information, "HEM: Area Events")
                            Exit Function
                        End If
                    End If

                    ' Flash receives a copy of the shape, so the feature's own geometry is not
                    ' handed out.
                    Flash(Candidate_EventSelect.Feature.ShapeCopy, 3, 100)
                    ' SelEventComplete is set before UpdateAreaEvent runs.
                    SelEventComplete = True
                    ' Only a single area event is updated immediately. EVENT_UPDATE and
                    ' EVENT_SPLIT just return the pick for the caller to act on.
                    UpdateAreaEvent()
                    ChooseCandidate = Candidate_EventSelect
                    Exit Function
                End If


                With pCandidatesForm
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Event"
                    .cmdOK.Text = "Update"
                    .lblCandidates.Text = "Select Event Feature to Update."
                    .m_Coll = pCollection_Candidates
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidate = Candidate_EventSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf sType = "EVENT_UPDATE" Then

                If pCollection_Candidates.Count = 1 Then
                    Candidate_EventSelect = pCollection_Candidates.Item(1)
                    Flash(Candidate_EventSelect.Feature.ShapeCopy, 3, 100)
                    SelEventComplete = True
                    ChooseCandidate = Candidate_EventSelect

                    Exit Function
                End If


                With pCandidatesForm
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Event"
                    .cmdOK.Text = "Update"
                    .lblCandidates.Text = "Select Event Feature to Update."
                    .m_Coll = pCollection_Candidates
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidate = Candidate_EventSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            ElseIf sType = "EVENT_SPLIT" Then
                If pCollection_Candidates.Count = 1 Then
                    Candidate_EventSelect = pCollection_Candidates.Item(1)
                    Flash(Candidate_EventSelect.Feature.ShapeCopy, 3, 100)
                    SelEventComplete = True
                    ChooseCandidate = Candidate_EventSelect

                    Exit Function
                End If
                With pCandidatesForm
                    .CandidateType = sType
                    .Top = 0
                    .Left = 0
                    .Text = "Select Event"
                    .cmdOK.Text = "Split"
                    .lblCandidates.Text = "Select Event Feature to Split."
                    .m_Coll = pCollection_Candidates
                    .LoadList()
                    .ShowDialog(New Win32Window(m_pApp.hWnd))
                    .Dispose()
                    If .m_bOK Then
                        ChooseCandidate = Candidate_EventSelect
                        Exit Function
                    Else
                        pCandidatesForm = Nothing
                    End If
                End With

            Else
            End If


        Catch ex As System.Runtime.InteropServices.COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
            Return Nothing
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return Nothing
        End Try

        ' Reached on cancel or on an unrecognised type.
        Return Nothing
    End Function

End Module
#End Region
