' Finds datasets, layers and tables by name in an ArcGIS workspace or the focus map, and fills the
' edit-target combo box with layers the user may edit. LoadEditTargets walks the editor's map,
' drops NHD layers through IsNHDLayer, and keeps only layers that have a Permanent_Identifier
' field and the requested geometry. The lookup functions match names in one of two ways: by
' stripping owner and database qualifiers, or by building a qualified name with GetQualifiedName.
' GetTableByName2 keeps opened tables in the shared HemObjectsDict, keyed by the name the caller
' passes. Most failures are logged and come back as Nothing instead of being thrown.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Location

Partial Module mdlShared

    ''' <summary>
    ''' Clears the combo and repopulates it with the BrowseName of every valid, editable, non-NHD
    ''' feature layer in the editor's map that matches TargetType. It then restores the
    ''' PreviousTarget selection where it can. Exceptions are logged, which can leave the combo
    ''' partly filled.
    ''' </summary>
    Public Sub LoadEditTargets(ByVal TargetType As String)

        Dim TargetValue As Integer

        Try
            'clean up possible exisitng target

            'load names of editable layers into the editcombo box
            EditTarget.cboEditTarget.Items.Clear()
            EditTarget.cboEditTarget.Refresh()


            ' Maps the target keyword to a geometry type to compare against each layer's
            ' ShapeType. "LINE/AREA" leaves TargetValue at 0 and is handled separately in the
            ' loop. Any other keyword gets 99, which the loop reads as "any shape".
            If UCase(TargetType) = "LINE" Then
                TargetValue = esriGeometryType.esriGeometryPolyline
            ElseIf UCase(TargetType) = "POINT" Then
                TargetValue = esriGeometryType.esriGeometryPoint
            ElseIf (UCase(TargetType) = "AREA") Then
                TargetValue = esriGeometryType.esriGeometryPolygon
            ElseIf (UCase(TargetType) = "LINE/AREA") Then
                'Special Case: Target Layer could be either Line or Area
            Else
                TargetValue = 99
            End If

            'set reference to the HEM editor
            Dim uidEditor As New UID
            uidEditor.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            ' The editor extension is looked up by its class ID; its IEditLayers view decides
            ' which layers may be edited.
            Dim hemEditor As IEditor = CType(Application.FindExtensionByCLSID(uidEditor), IEditor)

            'set reference to the editor workspace
            Dim pEditLayers = CType(hemEditor, IEditLayers)
            Dim hemEditSpace As IWorkspace = hemEditor.EditWorkspace


            'Loop through all line layers adding to combo
            'verifing each layer is editable
            uidEditor.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" 'IGeoFeatureLayer
            Dim pMap As IMap = hemEditor.Map
            Dim pLayer As ILayer
            ' The IGeoFeatureLayer UID limits the enumeration to feature layers, and the True
            ' argument also descends into group layers.
            Dim pEnumLayer As IEnumLayer = pMap.Layers(uidEditor, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            While Not (pLayer Is Nothing)
                If pLayer.Valid Then
                    If pEditLayers.IsEditable(pLayer) = True Then
                        Dim pFeatureLayer As IFeatureLayer = CType(pLayer, IFeatureLayer)
                        Dim pDS As IDataset = CType(pFeatureLayer.FeatureClass, IDataset)

                        ' IsNHDLayer returns True when it hits an error, so a layer whose name
                        ' cannot be checked is also kept out of the list.
                        If Not IsNHDLayer(pDS.BrowseName) = True Then   'Do not allow ANY NHD layers to be targets.
                            Dim pLayerFields As ILayerFields = CType(pFeatureLayer, ILayerFields)

                            If UCase(TargetType) = "LINE/AREA" Then
                                ' The field index must be greater than zero, and the shape must be
                                ' polygon or polyline. VB's And evaluates both sides, so ShapeType
                                ' is read even when the field is missing.
                                If pLayerFields.FindField("Permanent_Identifier") > 0 And _
                                    (pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Or _
                                     pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline) Then
                                    EditTarget.cboEditTarget.Items.Add(pDS.BrowseName)
                                End If
                            Else 'Shape Type is Point, Area, or Line
                                ' An exact shape match is needed unless TargetValue is 99. For
                                ' example, "POINT" sets TargetValue to the point enum, so a
                                ' polygon layer with Permanent_Identifier fails the first test and
                                ' also the second, because TargetValue is not 99.
                                If pLayerFields.FindField("Permanent_Identifier") > 0 And CInt(pFeatureLayer.FeatureClass.ShapeType) = TargetValue Then
                                    EditTarget.cboEditTarget.Items.Add(pDS.BrowseName)
                                ElseIf pLayerFields.FindField("Permanent_Identifier") > 0 And TargetValue = 99 Then
                                    EditTarget.cboEditTarget.Items.Add(pDS.BrowseName)
                                End If
                            End If
                        End If


                    End If
                End If

                pLayer = pEnumLayer.Next

            End While

            ' When no layer qualifies, a single empty entry is added so the combo still has an
            ' item to show.
            If EditTarget.cboEditTarget.Items.Count = 0 Then
                EditTarget.cboEditTarget.Items.Add("")
            Else
                ' The previous target is reselected only if it is still in the new list; otherwise
                ' the first layer is selected.
                If Trim(PreviousTarget) = "" Then
                    EditTarget.cboEditTarget.SelectedIndex = 0
                Else
                    If EditTarget.cboEditTarget.Items.Contains(PreviousTarget) Then
                        EditTarget.cboEditTarget.SelectedItem = PreviousTarget
                    Else
                        EditTarget.cboEditTarget.SelectedIndex = 0
                    End If
                End If
            End If

        Catch COMExc As COMException
            logError(COMExc, Nothing)
        Catch exc As Exception
            logError(exc, Nothing)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Tests whether a layer name ends in one of the fixed NHD suffixes, ignoring case. The test is
    ''' on the ending only, so qualified names such as "Hydro.NHDFlowline" match.
    ''' </summary>
    Public Function IsNHDLayer(LayerName As String) As Boolean

        Try
            'Check for NHD layers
            If Right(UCase(LayerName), 14) = "NHDLINEEVENTFC" Then   'NHDLineEvnetFC
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 14) = "NHDAREAEVENTFC" Then  'NHDAreaEventFC
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 15) = "NHDPOINTEVENTFC" Then ''NHDPointEventFC
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 21) = "NHDLINEEVENTFC_BACKUP" Then   'NHDLineEvnetFC
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 21) = "NHDAREAEVENTFC_BACKUP" Then  'NHDAreaEventFC
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 22) = "NHDPOINTEVENTFC_BACKUP" Then ''NHDPointEventFC
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 7) = "NHDAREA" Then
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 11) = "NHDFLOWLINE" Then
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 8) = "FLOWLINE" Then
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 7) = "NHDLINE" Then
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 8) = "NHDPOINT" Then
                IsNHDLayer = True
                Exit Function
            ElseIf Right(UCase(LayerName), 12) = "NHDWATERBODY" Then
                IsNHDLayer = True
                Exit Function
            Else
                IsNHDLayer = False
            End If

        Catch COMExc As COMException
            ' On any exception the layer is treated as NHD, so callers exclude it.
            IsNHDLayer = True
        Catch exc As Exception
            IsNHDLayer = True

        End Try

    End Function

    ''' <summary>
    ''' Finds a feature class whose unqualified name equals Name, ignoring case. Feature classes at
    ''' the workspace root are searched first, then those inside each feature dataset. Returns
    ''' Nothing if none is found or an error occurs.
    ''' </summary>
    Public Function GetFCByName(ByVal Name As String, ByVal pWorkspace As IWorkspace) As IFeatureClass

        Dim strName As String
        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim pFeatureClass As IFeatureClass
        Dim pName As IName
        Dim pDatasetName As IDatasetName
        Dim pFeatureClassName As IDatasetName

        Try
            pFeatureWorkspace = pWorkspace
            Using releaser As New ComReleaser
                Dim pEnumDatasetName As IEnumDatasetName = pWorkspace.DatasetNames(esriDatasetType.esriDTFeatureClass)
                releaser.ManageLifetime(pEnumDatasetName)
                pEnumDatasetName.Reset()
                pDatasetName = pEnumDatasetName.Next
                Dim i As Integer
                While pDatasetName IsNot Nothing
                    ' Strips up to two leading dot-separated qualifiers. For example,
                    ' "db.owner.Roads" has its first dot at 3, giving "owner.Roads"; the next dot
                    ' is at 6, giving "Roads".
                    i = InStr(pDatasetName.Name, ".")
                    If i > 0 Then
                        strName = Right(pDatasetName.Name, pDatasetName.Name.Length - i)
                        i = InStr(strName, ".")
                        If i > 0 Then strName = Right(strName, strName.Length - i)
                    Else
                        strName = pDatasetName.Name
                    End If
                    If UCase(strName) = UCase(Name) Then
                        pName = pDatasetName
                        pFeatureClass = pName.Open
                        ' If a matching name fails to open, the root search stops and the search
                        ' moves on to the feature datasets.
                        If pFeatureClass Is Nothing Then Exit While
                        GetFCByName = pFeatureClass
                        Exit Function
                    End If
                    ComReleaser.ReleaseCOMObject(pDatasetName)
                    pDatasetName = pEnumDatasetName.Next
                End While

                ' Second pass: feature classes stored inside feature datasets, reached through
                ' each dataset's SubsetNames.
                pEnumDatasetName = pWorkspace.DatasetNames(esriDatasetType.esriDTFeatureDataset)
                pEnumDatasetName.Reset()
                pDatasetName = pEnumDatasetName.Next
                Dim e As IEnumDatasetName
                While pDatasetName IsNot Nothing
                    e = pDatasetName.SubsetNames
                    e.Reset()
                    pFeatureClassName = e.Next
                    While pFeatureClassName IsNot Nothing
                        i = InStr(pFeatureClassName.Name, ".")
                        If i > 0 Then
                            strName = Right(pFeatureClassName.Name, pFeatureClassName.Name.Length - i)
                            i = InStr(strName, ".")
                            If i > 0 Then strName = Right(strName, strName.Length - i)
                        Else
                            strName = pFeatureClassName.Name
                        End If
                        If UCase(strName) = UCase(Name) Then
                            pName = pFeatureClassName
                            pFeatureClass = pName.Open
                            ' This Exit While leaves only the inner loop, so the search goes on
                            ' with the next feature dataset.
                            If pFeatureClass Is Nothing Then Exit While
                            GetFCByName = pFeatureClass
                            Exit Function
                        End If
                        pFeatureClassName = e.Next
                    End While
                    ComReleaser.ReleaseCOMObject(pDatasetName)
                    pDatasetName = pEnumDatasetName.Next
                End While
            End Using

            ' Reached only when neither pass found and opened a match.
            GetFCByName = Nothing

        Catch COMExc As COMException
            logError(COMExc, Nothing)
            GetFCByName = Nothing
        Catch exc As Exception
            logError(exc, Nothing)
            GetFCByName = Nothing
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Opens a feature class by its owner-qualified name after checking that the name exists. The
    ''' table returned by OpenTable is converted to IFeatureClass through the late binding that
    ''' Option Strict Off allows.
    ''' </summary>
    Public Function GetFCByName2(ByVal Name As String, ByVal pWorkspace As IWorkspace, ByVal strOwner As String) As IFeatureClass

        Dim pFeatureClass As IFeatureClass
        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim iWS2 As IWorkspace2
        Dim strQualifiedName As String

        Try
            pFeatureWorkspace = pWorkspace
            iWS2 = pWorkspace

            ' The qualified form comes from GetQualifiedName, so whether the owner prefix is
            ' applied depends on that helper and the workspace.
            strQualifiedName = GetQualifiedName(pWorkspace, Name, strOwner)
            If iWS2.NameExists(esriDatasetType.esriDTFeatureClass, strQualifiedName) Then
                pFeatureClass = pFeatureWorkspace.OpenTable(strQualifiedName)
            End If

            If pFeatureClass Is Nothing Then
                GetFCByName2 = Nothing
            Else
                GetFCByName2 = pFeatureClass
            End If

            Exit Function
        Catch COMExc As COMException
            logError(COMExc, Nothing)
            GetFCByName2 = Nothing
            Exit Function
        Catch exc As Exception
            logError(exc, Nothing)
            GetFCByName2 = Nothing
            Exit Function
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Finds a standalone table by comparing qualified, upper-cased names. The request and each
    ''' enumerated table name both go through GetQualifiedName with the same owner, so the two sides
    ''' are comparable.
    ''' </summary>
    Public Function GetTableByName(ByVal Name As String, ByVal pWorkspace As IWorkspace, ByVal strOwner As String) As ITable

        Dim pTable As ITable
        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim pDatasetName As IDatasetName
        Dim strTableName As String
        Dim strQualifiedName As String
        Dim blnMatch As Boolean

        Try
            pFeatureWorkspace = pWorkspace
            Using releaser As New ComReleaser
                Dim pEnumDatasetName As IEnumDatasetName = pWorkspace.DatasetNames(esriDatasetType.esriDTTable)
                releaser.ManageLifetime(pEnumDatasetName)
                pEnumDatasetName.Reset()
                pDatasetName = pEnumDatasetName.Next
                ' The requested name is qualified once before the loop; each candidate is
                ' qualified inside the loop and compared by exact equality.
                strTableName = UCase(GetQualifiedName(pWorkspace, UCase(Name), strOwner))
                While pDatasetName IsNot Nothing
                    strQualifiedName = UCase(GetQualifiedName(pWorkspace, pDatasetName.Name, strOwner))
                    blnMatch = (strQualifiedName).Equals(strTableName)
                    If blnMatch Then
                        ' The table is opened by the workspace's own dataset name, not by the
                        ' computed qualified form.
                        pTable = pFeatureWorkspace.OpenTable(pDatasetName.Name)
                        Exit While
                    End If
                    ComReleaser.ReleaseCOMObject(pDatasetName)
                    pDatasetName = pEnumDatasetName.Next
                End While
            End Using

            If pTable Is Nothing Then
                GetTableByName = Nothing
            Else
                GetTableByName = pTable
            End If

        Catch COMExc As COMException
            logError(COMExc, Nothing)
            GetTableByName = Nothing
        Catch exc As Exception
            logError(exc, Nothing)
            GetTableByName = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a table, from the HemObjectsDict cache when possible, otherwise by opening it
    ''' through its qualified name. A newly opened table is added to the cache under the caller's
    ''' unqualified sTableName.
    ''' </summary>
    Public Function GetTableByName2(ByVal sTableName As String, ByVal pWorkspace As IWorkspace, ByVal sOwner As String, ByVal blnUseCache As Boolean) As ITable

        Dim pTable As ITable
        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim pWorkspace2 As IWorkspace2
        Dim strQualifiedName As String
        Dim objHemObjects As clsHEMObjects

        Dim i As Integer


        Try
            If (HemObjectsDict Is Nothing) Then
                HemObjectsDict = New clsHEMObjectsDict
            End If

            ' Passing blnUseCache = False drops any cached entry first, so the table is always
            ' reopened from the workspace.
            If Not blnUseCache Then
                If HemObjectsDict.Contains(sTableName) Then HemObjectsDict.Remove(sTableName)
            End If

            If HemObjectsDict.Contains(sTableName) Then
                objHemObjects = HemObjectsDict.Item(sTableName)
                ' A cached table is reused only if it came from the same workspace object (a
                ' reference comparison) and is not Nothing.
                If (objHemObjects.Workspace Is pWorkspace) AndAlso (Not objHemObjects.Table Is Nothing) Then
                    pTable = objHemObjects.Table
                End If
            End If

            If pTable Is Nothing Then
                pFeatureWorkspace = pWorkspace
                pWorkspace2 = pWorkspace
                strQualifiedName = GetQualifiedName(pWorkspace, sTableName, sOwner)

                ' A name that does not exist leaves pTable as Nothing, and nothing is cached.
                If pWorkspace2.NameExists(esriDatasetType.esriDTTable, strQualifiedName) Then
                    pTable = pFeatureWorkspace.OpenTable(strQualifiedName)

                    objHemObjects = New clsHEMObjects
                    objHemObjects.Name = sTableName
                    objHemObjects.ObjectType = "TABLE"
                    objHemObjects.EventOrNHD = "?"
                    objHemObjects.QualifiedName = strQualifiedName
                    objHemObjects.Workspace = pWorkspace
                    objHemObjects.Table = pTable

                    ' "?" in EventOrNHD marks that this entry was created by a plain table lookup
                    ' and not classified.
                    HemObjectsDict.Add(sTableName, objHemObjects)
                End If
            End If

            If pTable Is Nothing Then
                GetTableByName2 = Nothing
            Else
                GetTableByName2 = pTable
            End If

        Catch COMExc As COMException
            logError(COMExc, Nothing)
            GetTableByName2 = Nothing
        Catch exc As Exception
            logError(exc, Nothing)
            GetTableByName2 = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the first standalone table in the map whose name matches pTabName exactly, ignoring
    ''' case, or Nothing if there is none.
    ''' </summary>
    Public Function GetSATByName(ByVal pTabName As String, ByVal pMap As IMap) As IStandaloneTable

        Dim intCount As Integer
        Dim pSAT As IStandaloneTable
        Dim pSATclct As IStandaloneTableCollection

        Try
            pSATclct = pMap
            ' The map is cast to IStandaloneTableCollection and scanned by index from 0 to
            ' StandaloneTableCount - 1; an empty collection skips the loop.
            For intCount = 0 To CInt(pSATclct.StandaloneTableCount) - 1
                pSAT = pSATclct.StandaloneTable(intCount)
                If UCase(pSAT.Name) = UCase(pTabName) Then
                    GetSATByName = pSAT
                    Exit Function
                End If
            Next

            GetSATByName = Nothing
            Exit Function

        Catch COMExc As COMException
            ' COM errors are shown to the user through showErrorMessage; other errors are only
            ' logged.
            showErrorMessage(True, COMExc, "HEM Get Layer", Nothing)
            GetSATByName = Nothing
        Catch exc As Exception
            logError(exc, Nothing)
            GetSATByName = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the first valid feature layer in the focus map whose dataset BrowseName ends with
    ''' strLayer, ignoring case. For example, "NHDFlowline" matches "Hydro.NHDFlowline".
    ''' </summary>
    Public Function getLayerByName2(ByVal strLayer As String) As ILayer

        'Purpose, traverse working map to find layer with specified name
        'Arguments, layer name, result set name to be saved
        'Results, the layer, if found, otherwise nothing

        Dim pDoc As IMxDocument
        Dim pMap As IMap
        Dim pLayer As ILayer
        Dim pFound As ILayer
        Dim pFLayer As IFeatureLayer
        Dim pEnumLayer As IEnumLayer
        Dim pDS As IDataset

        Try
            'Get handle to document and tempest map
            pDoc = GetHEMApp.Document
            pMap = pDoc.FocusMap

            'Loop through all feature layers
            pEnumLayer = pMap.Layers(Nothing, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next
            While Not pLayer Is Nothing
                If pLayer.Valid Then
                    ' A Nothing UID enumerates every layer type, including those in group layers,
                    ' so non-feature layers are filtered out here.
                    If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                        pFLayer = CType(pLayer, IFeatureLayer)
                        pDS = CType(pFLayer.FeatureClass, IDataset)
                        ' This length check keeps Right from comparing a name shorter than the
                        ' search text. An empty strLayer matches the first valid feature layer.
                        If pDS.BrowseName.Length >= (strLayer.Length) Then
                            'Check for match
                            If UCase(Right(pDS.BrowseName, strLayer.Length)) = UCase(strLayer) Then
                                pFound = pLayer
                                Exit While
                            End If
                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            End While
            'if found
            If Not pFound Is Nothing Then
                getLayerByName2 = pFound
            Else
                getLayerByName2 = Nothing
            End If

        Catch COMExc As COMException
            showErrorMessage(True, COMExc, "HEM Get Layer", Nothing)
            getLayerByName2 = Nothing
        Catch exc As Exception
            logError(exc, Nothing)
            getLayerByName2 = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the full name of the first relationship class whose name ends with strInputName,
    ''' ignoring case. If none matches, the function ends without assigning a value and so returns
    ''' Nothing.
    ''' </summary>
    Public Function Get_RelationshipClassName(ByVal strInputName As String, ByVal pWorkspace As IWorkspace) As String

        Dim pEnumDatasetName As IEnumDatasetName
        Dim pDatasetName As IDatasetName

        Try
            pEnumDatasetName = pWorkspace.DatasetNames(esriDatasetType.esriDTRelationshipClass)
            pDatasetName = pEnumDatasetName.Next
            While Not pDatasetName Is Nothing
                ' Suffix matching lets an unqualified name find a qualified one. For example,
                ' "RoadsToSigns" matches "owner.RoadsToSigns".
                If UCase(CStr(Right(pDatasetName.Name, strInputName.Length))) = UCase(strInputName) Then
                    Get_RelationshipClassName = pDatasetName.Name
                    Exit Function
                End If
                pDatasetName = pEnumDatasetName.Next
            End While
        Catch exc As Exception
            logError(exc, Nothing)
            ' COM exceptions also land in this general handler, since COMException derives from
            ' Exception.
            Get_RelationshipClassName = Nothing
        End Try

    End Function


End Module
