' Builds a clsCandidate for each feature in a set of selected features and lets the user act on
' them according to the task chosen in the edit-task combo box. Each candidate gets a route (from
' ReachCode), an ID and a description whose layout depends on the geometry type and on the
' dataset's browse name. Features of some kinds are kept only when their description could be
' built. The collected candidates go to ChooseCandidates or ChooseCandidate with a task code, and
' that step reads and sets the shared flags SelEventComplete and ChangeWaterbody. Unless a branch
' returns early, the code then makes the event sketch tool the current tool.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CartoUI
Imports System.Windows.Forms
Imports System.Reflection
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.NetworkAnalysis
Imports System.Configuration.Install
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.Location
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.DataSourcesFile

Partial Public Module mdlShared

#Region "-Application"

#End Region

#Region "-Source Selection"

    '*New subroutines and variables for handling source features during event editing processes
    'Variables, such as Merging Sources' GeoIDs

    'Merges already selected events
    Public Sub SelEvents(ByVal pSetEvents As ESRI.ArcGIS.esriSystem.Set)

        ' Each feature gets a new candidate here. Tasks that do not assign this variable from a
        ' chooser leave it holding the last candidate built in the loop, so the final Nothing test
        ' then only shows whether the set held any kept feature.
        Dim pCEvent As clsCandidate = Nothing
        ' A one-based VB Collection. The multi-select tasks replace it with the collection that
        ' ChooseCandidates returns.
        Dim pListOfCandidates As New Collection

        Dim pFeature As IFeature

        Try
            'Set app variable for functions to access
            GetHEMApp() = Application

            Dim strRouteName As String
            Dim strID As String
            Dim strDispFldValue As String = ""
            Dim pDataset As IDataset


            ' Reset rewinds the set's internal cursor; without it, a set already walked by the
            ' caller would return Nothing at once and no candidates would be built.
            pSetEvents.Reset()
            Do
                'Point to next feature in set
                pFeature = CType(pSetEvents.Next, IFeature)
                ' Next returns Nothing past the last element, which ends the loop; an element that
                ' is not a feature makes CType throw, and the outer handler reports it.
                If pFeature Is Nothing Then Exit Do

                strDispFldValue = ""

                ' A new instance per feature keeps each Collection entry independent; reusing one
                ' object would leave every entry pointing at the last feature.
                pCEvent = New clsCandidate

                '- get reference to current feature
                pCEvent.Feature = pFeature

                '- get reference to Route 
                If pFeature.Fields.FindField("ReachCode") > -1 Then
                    ' Concatenating with an empty string turns a null field value (DBNull) into an
                    ' empty string, which the empty-reachcode check in the Update Area Event
                    ' branch relies on.
                    strRouteName = CStr(pFeature.Value(pFeature.Fields.FindField("ReachCode")) & "")
                    pCEvent.Route = strRouteName
                End If

                '- get event ID
                If pFeature.Fields.FindField("ID") > -1 Then
                    strID = CStr(pFeature.Value(pFeature.Fields.FindField("ID")) & "")
                    pCEvent.ID = strID
                End If

                '-prefer Permanent_Identifier if it exists
                If pFeature.Fields.FindField("Permanent_Identifier") > -1 Then
                    strID = CStr(pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier")) & "")
                    pCEvent.ID = strID
                End If

                'Fill variable for later GeoID lookups
                Dim pFClass As IFeatureClass
                ' The feature class supplies AliasName and OIDFieldName for the descriptions and
                ' is passed to IsMultiEvent; the dataset view supplies BrowseName for the name
                ' tests.
                pFClass = CType(pFeature.Class, IFeatureClass)
                pDataset = CType(pFClass, IDataset)

                Dim strSrcFeatID As String
                ' When the field is absent the suffix stays empty, so the descriptions below
                ' simply omit it.
                If pFeature.Fields.FindField("Source_FeatureID") > -1 Then
                    strSrcFeatID = "  |  SourceFeatureID: " & pFeature.Value(pFeature.Fields.FindField("Source_FeatureID"))
                Else
                    strSrcFeatID = ""
                End If

                strDispFldValue = GetDisplayFieldValue(pFeature, pDataset)

                ' Polylines are added to the list even when their description stays empty.
                ' Polygons and points are added only when every required field exists. For
                ' example, a polyline missing TMeasure is still offered with a blank description,
                ' while a polygon missing ReachCode is dropped.
                If pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                    ' Multi-event lines need from/to reachcodes and from/to measures, because they
                    ' can span two reaches.
                    If IsMultiEvent(pFClass) Then

                        If pFeature.Fields.FindField("Permanent_Identifier") = -1 Or _
                            pFeature.Fields.FindField("FReachCode") = -1 Or _
                            pFeature.Fields.FindField("FMeasure") = -1 Or _
                            pFeature.Fields.FindField("TReachCode") = -1 Or _
                            pFeature.Fields.FindField("TMeasure") = -1 Then
                            'leave Desc empty
                        Else
                            pCEvent.Desc = "FC: " & pFClass.AliasName & strDispFldValue & strSrcFeatID & "  |  BEG REACHCODE: " & pFeature.Value(pFeature.Fields.FindField("FReachCode")) & _
                                          "  |  BEG MEAS: " & pFeature.Value(pFeature.Fields.FindField("FMeasure")) & _
                                          "  |  END REACHCODE: " & pFeature.Value(pFeature.Fields.FindField("TReachCode")) & _
                                          "  |  END MEAS: " & pFeature.Value(pFeature.Fields.FindField("TMeasure")) & _
                                           "  |  PermID: " & pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier"))
                        End If

                    Else

                        ' Right returns the last 8 characters, or the whole name if it is shorter.
                        ' "NHDFlowline" ends in "Flowline" and is matched case-insensitively, so
                        ' it gets the hydrography layout keyed on OID.
                        If UCase(Right(pDataset.BrowseName, 8)) = "FLOWLINE" Then
                            If pFeature.Fields.FindField("ReachCode") = -1 Or _
                                    pFeature.Fields.FindField("FType") = -1 Or _
                                    pFeature.Fields.FindField("FCode") = -1 Then
                                'leave Desc empty
                            Else
                                pCEvent.Desc = "FC: " & pFClass.AliasName & " | " & pFClass.OIDFieldName & ": " & pFeature.OID & _
                                               "  |  ReachCode: " & pFeature.Value(pFeature.Fields.FindField("ReachCode")) & _
                                                  "  |  FType: " & pFeature.Value(pFeature.Fields.FindField("FType")) & _
                                                  "  |  FCode: " & pFeature.Value(pFeature.Fields.FindField("FCode"))
                            End If
                        Else
                            ' Any other single-route line event needs one ReachCode, its begin and
                            ' end measures, and a permanent ID.
                            If pFeature.Fields.FindField("Permanent_Identifier") = -1 Or _
                                    pFeature.Fields.FindField("ReachCode") = -1 Or _
                                    pFeature.Fields.FindField("TMeasure") = -1 Or _
                                    pFeature.Fields.FindField("FMeasure") = -1 Then
                                'leave Desc empty
                            Else
                                pCEvent.Desc = "FC: " & pFClass.AliasName & strDispFldValue & _
                                              "  |  REACHCODE: " & pFeature.Value(pFeature.Fields.FindField("ReachCode")) & _
                                          strSrcFeatID & "  |  BEG MEAS: " & pFeature.Value(pFeature.Fields.FindField("FMeasure")) & _
                                               "  |  END MEAS: " & pFeature.Value(pFeature.Fields.FindField("TMeasure")) & _
                                               "  |  PermID: " & pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier"))
                            End If
                        End If
                    End If
                    ' Stays outside the field checks, which is why every polyline reaches the
                    ' chooser.
                    pListOfCandidates.Add(pCEvent)
                    'poly
                ElseIf pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    ' "NHDWaterbody" ends in the 9 characters "Waterbody", so it takes the
                    ' OID/FType/FCode layout. Other polygon classes are treated as area events
                    ' below.
                    If UCase(Right(pDataset.BrowseName, 9)) = "WATERBODY" Then
                        If pFeature.Fields.FindField("ReachCode") = -1 Or _
                                    pFeature.Fields.FindField("FType") = -1 Or _
                                    pFeature.Fields.FindField("FCode") = -1 Then
                            'leave Desc empty
                        Else
                            pCEvent.Desc = "FC: " & pFClass.AliasName & " | " & pFClass.OIDFieldName & ": " & pFeature.OID & _
                                          "  |  ReachCode: " & pFeature.Value(pFeature.Fields.FindField("ReachCode")) & _
                                              "  |  FType: " & pFeature.Value(pFeature.Fields.FindField("FType")) & _
                                              "  |  FCode: " & pFeature.Value(pFeature.Fields.FindField("FCode"))
                            pListOfCandidates.Add(pCEvent)
                        End If
                    ElseIf pFeature.Fields.FindField("Permanent_Identifier") = -1 Or _
                            pFeature.Fields.FindField("ReachCode") = -1 Then
                        'leave Desc empty
                    Else
                        pCEvent.Desc = "FC: " & pFClass.AliasName & strDispFldValue & _
                                      "  |  ReachCode: " & pFeature.Value(pFeature.Fields.FindField("ReachCode")) & _
                                      strSrcFeatID & _
                                     "  |  PermID: " & pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier"))
                        pListOfCandidates.Add(pCEvent)
                    End If
                ElseIf pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPoint And Not (UCase(Right(pDataset.BrowseName, 5)) = "POINT" And InStr(UCase(pDataset.BrowseName), "NHD") > 0) Then
                    If pFeature.Fields.FindField("Permanent_Identifier") = -1 Or _
                        pFeature.Fields.FindField("ReachCode") = -1 Or _
                        pFeature.Fields.FindField("Measure") = -1 Then
                        'leave Desc empty
                    Else
                        pCEvent.Desc = "FC: " & pFClass.AliasName & strDispFldValue & _
                                       "  |  REACHCODE: " & pFeature.Value(pFeature.Fields.FindField("ReachCode")) & _
                                       strSrcFeatID & "  |  MEAS: " & pFeature.Value(pFeature.Fields.FindField("Measure")) & _
                                       "  |  PermID: " & pFeature.Value(pFeature.Fields.FindField("Permanent_Identifier"))
                        pListOfCandidates.Add(pCEvent)
                    End If
                ElseIf UCase(Right(pDataset.BrowseName, 5)) = "POINT" And InStr(UCase(pDataset.BrowseName), "NHD") > 0 Then
                    If pFeature.Fields.FindField("ReachCode") = -1 Or _
                        pFeature.Fields.FindField("FType") = -1 Or _
                        pFeature.Fields.FindField("FCode") = -1 Then
                        'leave Desc empty
                    Else
                        pCEvent.Desc = "FC: " & pFClass.AliasName & " | " & pFClass.OIDFieldName & ": " & pFeature.OID & _
                                       "  |  ReachCode: " & pFeature.Value(pFeature.Fields.FindField("ReachCode")) & _
                                       "  |  FType: " & pFeature.Value(pFeature.Fields.FindField("FType")) & _
                                       "  |  FCode: " & pFeature.Value(pFeature.Fields.FindField("FCode"))
                        pListOfCandidates.Add(pCEvent)
                    End If
                End If

            Loop

            ' Option Compare Text makes these task-name comparisons case-insensitive. The second
            ' argument is a task code for the chooser, and the third passes the edit-target text
            ' where the task needs it.
            If EditTask.cboEditTask.SelectedItem = "Copy Event" Then 'copy an event
                ' Copy Event and Merge Events, unlike the create and delete tasks, fall through to
                ' the final check and so still switch to the sketch tool.
                pListOfCandidates = ChooseCandidates(pListOfCandidates, "EVENT_COPY", CStr(EditTarget.cboEditTarget.SelectedItem))

            ElseIf EditTask.cboEditTask.SelectedItem = "Delete Event" Then
                pListOfCandidates = ChooseCandidates(pListOfCandidates, "EVENT_DELETE", "")
                ' Leaving from inside the Try skips the second Try block, so the active tool is
                ' left unchanged for this task.
                Exit Sub

            ElseIf EditTask.cboEditTask.SelectedItem = "Create Line Event" Then
                pListOfCandidates = ChooseCandidates(pListOfCandidates, "CREATE_LINE", "")
                Exit Sub

            ElseIf EditTask.cboEditTask.SelectedItem = "Create Point Event" Then
                pListOfCandidates = ChooseCandidates(pListOfCandidates, "CREATE_POINT", "")
                Exit Sub

            ElseIf EditTask.cboEditTask.SelectedItem = "Update Point Event" Then
                ' Point and line updates use the same task code and differ only in the menu text.
                pCEvent = ChooseCandidate(pListOfCandidates, "EVENT_UPDATE", "") 'update a point event
            ElseIf EditTask.cboEditTask.SelectedItem = "Update Line Event" Then
                pCEvent = ChooseCandidate(pListOfCandidates, "EVENT_UPDATE", "") 'update a line event
            ElseIf EditTask.cboEditTask.SelectedItem = "Merge Events" Then
                ' Counts only the features kept by the loop. For example, three selected polygons,
                ' one lacking ReachCode, leave two and still pass.
                If pListOfCandidates.Count < 2 Then MsgBox("Must select at least two events to for Merge Task.", MsgBoxStyle.Information, "HEM: Merge Events") : Exit Sub

                pListOfCandidates = ChooseCandidates(pListOfCandidates, "EVENT_MERGE", CStr(EditTarget.cboEditTarget.SelectedItem))

            ElseIf EditTask.cboEditTask.SelectedItem = "Create Area Event - Entire Waterbody" Then
                ' The chosen candidate is not used after this, and the sub returns before the tool
                ' switch.
                pCEvent = ChooseCandidate(pListOfCandidates, "EVENT_AREA_ENTIRE", CStr(EditTarget.cboEditTarget.SelectedItem)) 'create area event covering entire waterbody
                pCEvent = Nothing
                Exit Sub
            ElseIf EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then
                pCEvent = ChooseCandidate(pListOfCandidates, "EVENT_AREA_PARTIAL", CStr(EditTarget.cboEditTarget.SelectedItem)) 'create area event covering partial waterbody - user delimited
                ' This is set before the result is checked; a Nothing result still exits at the
                ' final test.
                SelEventComplete = True
            ElseIf EditTask.cboEditTask.SelectedItem = "Update Area Event" Then
                ' ChangeWaterbody is shared state. When it is False the user picks an area event,
                ' and answering Yes sets it and activates the select tool. When this task runs
                ' again with the flag set, this branch asks for the waterbody instead.
                If ChangeWaterbody = True Then
                    '- if changing waterbody, prompt to get the feature to use
                    Dim pNewCEvent As clsCandidate = Nothing
                    '- if changing areachcode notify user to link with waterbody layer

                    pNewCEvent = ChooseCandidate(pListOfCandidates, "EVENT_AREA_PARTIAL", CStr(EditTarget.cboEditTarget.SelectedItem)) 'create area event covering partial waterbody - user delimited
                    ' pNewCEvent is only tested here. The final check then sees the last candidate
                    ' from the loop.
                    If pNewCEvent Is Nothing Then Exit Sub

                    SelEventComplete = True
                Else
                    'prompt user to pick an existing area event to redefine its waterbody
                    pCEvent = ChooseCandidate(pListOfCandidates, "EVENT_UPDATE_AREA", "") 'update an area event
                    If pCEvent Is Nothing Then Exit Sub


                    'Update GLOBAL variable to make sure the correct layer
                    '   is used

                    UpdateAreaEventClass = CType(pCEvent.Feature.Class, IFeatureClass)
                End If
                ' This block runs only when an existing area event was picked above. In the
                ' ChangeWaterbody branch pCEvent has not been reassigned.
                If ChangeWaterbody = False Then
                    '--Check if NewReachCode has not been set

                    If pCEvent.Route.Trim = "" Then
                        ChangeWaterbody = True
                        SelEventComplete = False

                        MsgBox("No Reachcode is set for this feature. Select waterbody to link with this area event.", MsgBoxStyle.Information, "HEM: Update Area Event")


                        'use waterbody selection tool
                        Dim pCmdItem As ICommandItem
                        ' Find looks up the command by its ID. Making it the current tool lets the
                        ' user pick a waterbody on the map.
                        pCmdItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                        Application.CurrentTool = pCmdItem

                        ' Returning here keeps the select tool active instead of the sketch tool.
                        Exit Sub
                    End If

                    ' The dialog is owned by the application window, and No is the default button,
                    ' so pressing Enter keeps the current waterbody.
                    Select Case MessageBox.Show(New Win32Window((m_pApp.hWnd)), "Change to new Waterbody?", "HEM: Update Area Event", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                        Case DialogResult.Cancel
                            SelEventComplete = False

                            ' Clearing the candidate makes the final check exit, so a cancelled
                            ' update does not switch to the sketch tool.
                            pCEvent = Nothing

                        Case DialogResult.Yes

                            ChangeWaterbody = True
                            SelEventComplete = False

                            'use waterbody selection tool
                            Dim pCmdItem As ICommandItem
                            pCmdItem = Application.Document.CommandBars.Find("HEM_Event_Select", False, False)
                            Application.CurrentTool = pCmdItem

                            Exit Sub

                        ' Keeping the waterbody marks selection complete and continues to the
                        ' sketch tool.
                        Case DialogResult.No

                            SelEventComplete = True

                    End Select
                End If
            ElseIf EditTask.cboEditTask.SelectedItem = "Split Event" Then
                pCEvent = ChooseCandidate(pListOfCandidates, "EVENT_SPLIT", "") 'split an event
            Else
                ' Any task text not matched above, including an empty selection, uses the generic
                ' selection code.
                pCEvent = ChooseCandidate(pListOfCandidates, "EVENT", "") 'select an event
            End If

            ' Only a surviving candidate lets the flow reach the sketch-tool switch. The local
            ' reference is then dropped because nothing later in the sub uses it.
            If pCEvent Is Nothing Then
                Exit Sub
            Else

                pCEvent = Nothing

            End If

        Catch COMExc As COMException
            ' After either handler reports the error, execution continues to the tool switch
            ' below, so a failure during selection still activates the sketch tool.
            Call showErrorMessage(True, COMExc, "COM Error.", Nothing)

        Catch exc As Exception
            Call showErrorMessage(True, exc, "HEM Error", Nothing)

        Finally


        End Try

        ' A separate Try means a failure to find or set the sketch tool is ignored silently rather
        ' than reported.
        Try
            Dim pCmdItem2 As ICommandItem
            pCmdItem2 = Application.Document.CommandBars.Find("HEM_Event_Sketch_Tool_10", False, False)
            Application.CurrentTool = pCmdItem2
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Module
