' An ArcMap command that collects the features already selected in the map and passes them to
' SelEvents as event candidates. OnClick walks the focus map's layers, keeping valid feature
' layers whose feature class has a Permanent_Identifier field. It then filters each layer by the
' task chosen in the shared EditTask combo: the update tasks need a matching point or polyline
' class, Copy Event needs the same shape type as the layer named in EditTarget, and every other
' task accepts the layer. Selected features from accepted, selectable layers are read through a
' cursor into one Set. Enabled needs an active edit session and a task outside the create and
' distance tasks. Option Compare Text makes this file's string comparisons of task names
' case-insensitive.
Option Compare Text
Imports System.Diagnostics
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

<ComClass(clsCmdSelectbySelection.ClassId, clsCmdSelectbySelection.InterfaceId, clsCmdSelectbySelection.EventsId)>
Public Class clsCmdSelectbySelection
    Inherits BaseCommand

    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Refreshed on every Enabled query; it is not used by OnClick.
    ''' </summary>
    Private m_pEditor As IEditor

#Region "COM GUIDs"
    Public Const ClassId As String = "574844C0-D4EF-4385-B97A-F58BB3752DD1"
    Public Const InterfaceId As String = "6BE3D542-FEAE-4650-931F-5AAB1E5D4DC4"
    Public Const EventsId As String = "0FD8AA92-5738-441F-BE4C-B4ABEEC072CD"
#End Region

    Public Sub New()
        MyBase.New()
        m_category = "HEM" 'localizable text 
        m_caption = "Select by Selected"
        m_message = "Opens the Select Event Candidate form the existing map selection set."

        m_toolTip = "Opens the Select Event Candidate form the existing map selection set."
        m_name = "HEM Event Select by Selection"
        ' Only an ArgumentException is caught, and the bitmap is cleared only when it came from
        ' the stream constructor. Any other exception type escapes the constructor.
        Try
            Dim bitmapResourceName As String = "imgHEMEventSelectbySelect.bmp"

            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As ArgumentException
            If ex.TargetSite.ToString = "Void .ctor(System.IO.Stream)" Then
                m_bitmap = Nothing
            End If
        End Try
    End Sub

    Public Overrides Sub OnCreate(hook As Object)
        If hook IsNot Nothing Then
            If TypeOf hook Is IMxApplication Then
                ' Application is assigned only for an ArcMap hook; OnClick and Enabled both read
                ' it.
                Application = CType(hook, IApplication)
            End If
        End If

    End Sub
    Public Overrides Sub OnClick()
        Try
            ' One Set gathers features from all layers, so SelEvents receives them as a single
            ' batch.
            Dim eSet As [Set]
            eSet = New [Set]

            'Set up a doc
            Dim mxDoc As IMxDocument
            mxDoc = Application.Document

            Dim layerTypeId As UID
            layerTypeId = New UID()
            layerTypeId.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            'grab the map & layers
            Dim focusMap As IMap
            focusMap = mxDoc.FocusMap

            Dim enumLayer As IEnumLayer
            ' True makes the enumeration recursive, so feature layers nested inside group layers
            ' are visited too.
            enumLayer = focusMap.Layers(layerTypeId, True)

            enumLayer.Reset()
            Dim layer As ILayer
            layer = enumLayer.Next()

            Do While Not layer Is Nothing
                ' Invalid layers are skipped before their FeatureClass is touched.
                If layer.Valid = True Then
                    If TypeOf layer Is IFeatureLayer Then
                        'cast to featurelayer
                        Dim flayer As IFeatureLayer
                        flayer = layer
                        'see if the permanent_identifier is in the current fc.
                        If flayer.FeatureClass.Fields.FindField("Permanent_Identifier") = -1 Then
                            'do nothing. There can be feature classes lacking the event fields.
                            'do not process these features.
                        Else

                            Dim fc As IFeatureClass
                            fc = flayer.FeatureClass

                            'Add in for additional tasks.
                            Dim valid As Boolean
                            ' valid starts False, and each task rule can only set it to True. For
                            ' example, "Update Point Event" on a polyline class leaves it False,
                            ' so that layer's selection is ignored.
                            valid = False

                            If EditTask.cboEditTask.SelectedItem = "Update Point Event" And fc.ShapeType = esriGeometryType.esriGeometryPoint Then
                                valid = True
                            End If

                            If EditTask.cboEditTask.SelectedItem = "Update Line Event" And fc.ShapeType = esriGeometryType.esriGeometryPolyline Then
                                valid = True
                            End If

                            'See if the shape types of the selected source and target layer match.
                            If EditTask.cboEditTask.SelectedItem = "Copy Event" Then
                                Dim ltarget As ILayer
                                ' The target layer is found by the name shown in the EditTarget
                                ' combo. If that lookup or cast fails, the exception goes to the
                                ' outer Catch and ends the whole click. A point source with a
                                ' polyline target leaves valid False.
                                ltarget = getLayerByName2(EditTarget.cboEditTarget.SelectedItem)
                                Dim flayer_target As IFeatureLayer
                                flayer_target = ltarget
                                'Then compare the geometry types.
                                Dim fc_target As IFeatureClass
                                fc_target = flayer_target.FeatureClass
                                If fc.ShapeType = fc_target.ShapeType Then
                                    valid = True
                                End If
                            End If

                            'All other tasks.
                            If EditTask.cboEditTask.SelectedItem <> "Update Line Event" And EditTask.cboEditTask.SelectedItem <> "Update Point Event" And EditTask.cboEditTask.SelectedItem <> "Copy Event" Then
                                valid = True
                            End If

                            If valid Then
                                ' Layers marked non-selectable are skipped even if they hold a
                                ' selection.
                                If flayer.Selectable Then
                                    Dim featselect As IFeatureSelection
                                    featselect = flayer
                                    Dim selectionset As ISelectionSet
                                    selectionset = featselect.SelectionSet
                                    If selectionset.Count > 0 Then
                                        Dim featCursor As IFeatureCursor
                                        ' A Nothing filter returns every selected feature.
                                        ' Recycling False gives each row its own object, which
                                        ' matters because the features stay in eSet after the
                                        ' cursor is released.
                                        selectionset.Search(Nothing, False, featCursor)
                                        Try
                                            Dim feature As IFeature
                                            feature = featCursor.NextFeature
                                            Do Until feature Is Nothing
                                                eSet.Add(feature)
                                                feature = featCursor.NextFeature
                                            Loop
                                        Finally
                                            ' The Finally releases the cursor even when reading or
                                            ' adding a feature throws.
                                            If featCursor IsNot Nothing Then ComReleaser.ReleaseCOMObject(featCursor)
                                        End Try
                                        featCursor = Nothing
                                        ' The cursor is released before the next layer is searched,
                                        ' so its COM object does not wait for finalization.
                                        GC.Collect()
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
                layer = enumLayer.Next()
            Loop

            'If the set has items go find the event candidates
            If eSet.Count > 0 Then
                ' SelEvents runs only when at least one feature was gathered; an empty selection
                ' ends the click silently.
                SelEvents(eSet)
            End If

        Catch ex As Exception
            ' Any failure ends the click with a message, and no candidates are selected.
            showErrorMessage(True, ex, "HEM Error", Nothing)
            Return
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try
                Dim editorId As New UID()
                editorId.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"

                'Disable if it is not an ArcMap ie:ArcCatalog
                m_pEditor = Application.FindExtensionByCLSID(editorId)
                ' Outside an edit session the command is disabled.
                If m_pEditor.EditState = esriEditState.esriStateNotEditing Then Return False

                ' if Point Event selected then disable this button.
                If UCase(EditTask.cboEditTask.SelectedItem) = "CREATE POINT EVENT" Or
                    UCase(EditTask.cboEditTask.SelectedItem) = "CREATE LINE EVENT" Or
                    UCase(EditTask.cboEditTask.SelectedItem) = "CREATE MULTIPLE EVENTS UPSTREAM" Or
                    UCase(EditTask.cboEditTask.SelectedItem) = "CREATE MULTIPLE EVENTS DOWNSTREAM" Or
                    UCase(EditTask.cboEditTask.SelectedItem) = "GO X DISTANCE" Or
                    UCase(EditTask.cboEditTask.SelectedItem) = "MEASURE LINEAR DISTANCE" Then
                    Return False
                End If

                Return True

            Catch COMExc As COMException
                ' Any failure, including a missing editor or Application, reports the command as
                ' disabled.
                Return False
            Catch exc As Exception
                Return False
            Finally
            End Try
        End Get
    End Property
End Class
