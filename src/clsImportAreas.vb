' Adds an ArcMap command that copies polygons from the layer selected in the table of contents
' into the event feature class chosen as the edit target, all inside one edit operation. OnCreate
' caches the application and the editor extension, and Enabled reads the editor's state so the
' command is available only while editing. OnClick checks the source layer, the edit task and the
' target, then asks for link fields. It walks either the selected features or the whole source
' class, sending each polygon down one of three paths: reach code read from the source, waterbody
' found under the shape, or a plain copy. Pass and fail counts and per-feature failure lines build
' a text report that is shown at the end.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

<ComClass(clsImportAreas.ClassId, clsImportAreas.InterfaceId, clsImportAreas.EventsId), _
ProgId("VELVATEC.EVVALIN.DORDEZO.clsImportAreas")> _
Public NotInheritable Class clsImportAreas
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
	''' <summary>
	''' These GUIDs give the command its COM identity; changing them registers it as a different
	''' component, and toolbars that hold the old one lose it.
	''' </summary>
	Public Const ClassId As String = "291EBE51-13C1-45E7-8399-5BC085C785A5"
	Public Const InterfaceId As String = "17F87525-4846-4EA5-B9D0-B5B5E4747F61"
	Public Const EventsId As String = "E54F01B0-631C-4F03-9835-818702BCCB3D"
#End Region

#Region "COMRegister"
	''' <summary>
	''' Required method for ArcGIS Component Category registration -
	''' Do not modify the contents of this method with the code editor.
	''' </summary>
	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		'Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	''' <summary>
	''' Required method for ArcGIS Component Category unregistration -
	''' Do not modify the contents of this method with the code editor.
	''' </summary>
	<ComUnregisterFunction(), ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		'Required for ArcGIS Component Category Registrar support
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' The doubled braces in the format string are escapes that produce literal braces, so the
		' key reads CLSID\{guid}, the form the MxCommands category registrar expects.
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
	End Sub
	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
	End Sub

#End Region
#Region "Arc Fields"
	''' <summary>
	''' Both fields are set only in OnCreate and stay Nothing when the hook is not ArcMap. OnClick
	''' then fails on its first use of _pApplication and reports the error.
	''' </summary>
	Private _pApplication As IApplication
	Private _pEditor As ESRI.ArcGIS.Editor.IEditor
#End Region
#Region "Constructor"
	Public Sub New()
		MyBase.m_category = "" 'localizable text 
		MyBase.m_caption = "Import Areas"   'localizable text 
		MyBase.m_message = "Import areas into target event featureclass."  'localizable text
		MyBase.m_toolTip = "Import Areas"   'localizable text 
		MyBase.m_name = "HEM_Import_Areas"   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand") 

		Try
			'Get the Bitmap from the Icon:  WARNING: Image dimensions MUST be 16X16 pixels - No more, No less.

			'Change the bmp name here, then in the Bitmaps folder. 
			Dim bmpName As String = "imgHEMImportAreas.bmp"
			' Loads the bitmap as an embedded resource found beside this class's type. A missing
			' or wrong resource is only traced, and the command still works without an icon.
			MyBase.m_bitmap = New System.Drawing.Bitmap(Me.GetType, bmpName)         'Supports transparency.
		Catch ex As Exception
			Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try
	End Sub
#End Region
	Public Overrides ReadOnly Property Enabled() As Boolean
		Get
			Try
				' If _pEditor is Nothing, the exception is swallowed and the property returns its
				' default False, so the command stays disabled.
				If _pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
					Enabled = False
				Else
					Enabled = True
				End If
			Catch ex1 As COMException
			Catch ex As Exception
			Finally
			End Try
		End Get
	End Property
#Region "Overridden Class Methods  "
	Public Overrides Sub OnCreate(ByVal hook As Object)
		' Non-ArcMap hosts are ignored, which leaves both cached fields empty.
		If hook Is Nothing Then Exit Sub
		If TypeOf hook Is IMxApplication Then
			Application = CType(hook, IApplication)
			'Get the application 
			_pApplication = CType(hook, IApplication)
			'Create UID for editor extension
			Dim pUid As UID = New UIDClass
			' This CLSID is passed to FindExtensionByCLSID, and the extension it returns is cast
			' to IEditor. Edit operations in OnClick depend on that cast working.
			pUid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
			'Get the editor extension 
			_pEditor = DirectCast(_pApplication.FindExtensionByCLSID(pUid), ESRI.ArcGIS.Editor.IEditor)
		End If
	End Sub
	''' <summary>
	''' Each exit before the edit operation starts leaves data untouched. An early Exit Sub still
	''' runs the outer Finally, which resets the hourglass.
	''' </summary>
	Public Overrides Sub OnClick()
		'Main Sub
		Try

			Dim pFLSrc As IFeatureLayer
			Dim pFCTgt As IFeatureClass
			Dim pFeatureSelection As IFeatureSelection
			Dim pAtTabSrc As ApplicationTable
			Dim pAtTabTgt As ApplicationTable
			Dim pFld As ApplicationField
			Dim bValidateEvent As Boolean
			Dim bLinkFlds As Boolean
			Dim strFromLinkField As String
			Dim strToLinkField As String
			Dim frmLink As frmLinkFields
			Dim pFrmSrcID As frmSrcFeatID
			Dim frmTxt As frmTextReport
			Dim pEnv As IEnvelope
			Dim pFeatSrc As IFeature
			Dim pFeatTgt As IFeature
			Dim pFeatWB As IFeature
			Dim pDoc As IMxDocument
			Dim pTabWB As ITable
			Dim pATTabWB As ApplicationTable
			Dim pPoly As IPolygon
			Dim sResultsReport As String
			Dim sFailReport As String
			Dim sReachCode As String
			Dim bImportFeat As Boolean
			Dim pFeatCur As IFeatureCursor = Nothing
			Dim sTargetFC As String
			Dim iSrcCount As Integer
			Dim lFailCount As Long
			Dim iPassCount As Integer
			Dim frmObj As frmGetSrcFeatIDTab

			Dim sNewGuid As String


			bValidateEvent = True

			sFailReport = String.Empty

			pDoc = _pApplication.Document

			'set extent
			pEnv = pDoc.ActiveView.Extent

			If pDoc.SelectedLayer Is Nothing Then
				MsgBox("Must select polygon layer in the TOC. Areas will be imported from the selected layer.", MsgBoxStyle.Information, "HEM: Import Areas")
				Exit Sub

			End If

			If Not TypeOf pDoc.SelectedLayer Is IGeoFeatureLayer Then
				MsgBox("Selected layer must be a single featurelayer. Not a workspace, table, group or raster layer.", MsgBoxStyle.Information, "HEM: Import Areas")
				Exit Sub
			End If

			' The IGeoFeatureLayer test above guards this implicit cast, which Option Strict Off
			' allows. The same object is then used as an IFeatureSelection.
			pFLSrc = pDoc.SelectedLayer

			pFeatureSelection = pFLSrc

			If pFLSrc.FeatureClass.ShapeType.Equals(esriGeometryType.esriGeometryPolygon) = False Then
				MsgBox("Input featureclass must be a Polygon featureclass.", MsgBoxStyle.Information, "HEM: Import Areas")
				Exit Sub
			End If

			' With Option Compare Text, this comparison ignores case.
			If Not EditTask.cboEditTask.SelectedItem = "Create Area Event - Partial Waterbody" Then
				MsgBox("Edit Task must be set to Create Area Events  - Partial Waterbody.", MsgBoxStyle.Information, "HEM: Import Areas")
				Exit Sub
			End If

			' An empty selection means the whole layer will be read, so the user must confirm
			' first.
			If pFeatureSelection.SelectionSet.Count = 0 Then
				If MsgBox(String.Format("No selected features for layer: {0}. Do you want to import all polygons from this layer?", pFLSrc.Name), MsgBoxStyle.YesNo, "HEM: Import Areas") = MsgBoxResult.No Then
					Exit Sub

				End If

			End If

			sTargetFC = CStr(EditTarget.cboEditTarget.SelectedItem)

			' The target is looked up by the name picked in the edit target combo box. A name
			' absent from the map yields Nothing.
			pFCTgt = GetFCFromTOC("EVENT", sTargetFC, Nothing, False)

			If pFCTgt Is Nothing Then
				MsgBox("No target event featureclass found in map document.", MsgBoxStyle.Information, "HEM Error")
				Exit Sub

			End If

			If pFCTgt.ShapeType.Equals(esriGeometryType.esriGeometryPolygon) = False Then
				MsgBox("Target event featureclass must be a Polygon featureclass.", MsgBoxStyle.Information, "HEM: Import Areas")
				Exit Sub
			End If

			pAtTabSrc = New ApplicationTable(pFLSrc.FeatureClass)

			pAtTabTgt = New ApplicationTable(pFCTgt)

			frmLink = New frmLinkFields
			frmLink.FromLinkFC = pFLSrc.FeatureClass
			frmLink.ToLinkFC = pFCTgt
			frmLink.ShowDialog(New Win32Window(_pApplication.hWnd))
			frmLink.Dispose()
			System.Threading.Thread.Sleep(1000)

			' Cancelling the link dialog only turns off link-field copying. StopImport is the flag
			' that ends the command.
			If frmLink.LinkFieldCancelled = False Then
				strFromLinkField = frmLink.FromLinkField
				strToLinkField = frmLink.ToLinkField
				bLinkFlds = True
			Else
				strFromLinkField = String.Empty
				strToLinkField = String.Empty
				bLinkFlds = False
			End If

			If frmLink.StopImport = True Then
				Exit Sub
			End If

			' Asks for the source feature ID table once, before the loop, and only when the target
			' has that field and no table has been set yet.
			If CalcSrcFeatID Then
				If pAtTabTgt.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then
					If Not SrcFeatIdIsSet Then

						frmObj = New frmGetSrcFeatIDTab
						frmObj.ShowDialog(New Win32Window(_pApplication.hWnd))
						frmObj.Dispose()

					End If
				End If

			End If

			' bValidateEvent really records whether the source has a reach code field. True sends
			' features down the reach code lookup path; False sends them down the shape lookup or
			' plain copy paths.
			If pAtTabSrc.FieldIndex(ehem_FieldName.REACHCODE) = -1 Then
				bValidateEvent = False
			End If

			' Every feature created below falls in one editor operation, so the whole import
			' undoes as a single step. Any exception aborts the operation and is rethrown to the
			' outer handlers, and then no report is shown.
			Try
				_pEditor.StartOperation()

				Using FeatComReleaser As New ESRI.ArcGIS.ADF.ComReleaser

					If pFeatureSelection.SelectionSet.Count = 0 Then
						' A non-recycling cursor returns a separate feature object on each call,
						' which is why each feature is released by hand at GetNextFeature.
						pFeatCur = pFLSrc.FeatureClass.Search(Nothing, False)
						iSrcCount = pFLSrc.FeatureClass.FeatureCount(Nothing)
					Else
						' SelectionSet.Search hands back the cursor through its out parameter
						' rather than a return value.
						pFeatureSelection.SelectionSet.Search(Nothing, False, pFeatCur)
						iSrcCount = pFeatureSelection.SelectionSet.Count
					End If

					' The cursor is released when the Using block ends, even if an exception
					' leaves the loop.
					FeatComReleaser.ManageLifetime(pFeatCur)

					iPassCount = 0

					lFailCount = 0

					' Lines are separated by vbCr. The header records whether validation was on,
					' and the next lines record which import path applies.
					sResultsReport = String.Format("Import Areas Results{0}{0}From Featurelayer: {1}{0}To Featureclass: {2}{0}Feature Count: {3}{0}Validate Features: {4}{0}", vbCr, pFLSrc.Name, sTargetFC, iSrcCount, ValidateAreaEvents)

					If bValidateEvent Then
						sResultsReport = sResultsReport & String.Format("Import Method: Source has Reachcodes{0}{0}", vbCr)
					Else
						sResultsReport = sResultsReport & String.Format("Import Method: Source has no Reachcodes{0}{0}", vbCr)
					End If

					SetHourglass(True)

					pFeatSrc = pFeatCur.NextFeature

					While Not pFeatSrc Is Nothing
						' Empty shapes are skipped and counted neither as passed nor as failed.
						' For example, 10 source features with 1 empty shape give at most 9 across
						' both totals.
						If pFeatSrc.Shape.IsEmpty = True Then
							GoTo GetNextFeature
						End If

						ZoomToGeom(pFeatSrc.ShapeCopy)

						SetHourglass(True)

						Flash(pFeatSrc.Shape, 2, 100)

						' pPoly is the copy that MakeAware has adjusted. The reach code and shape
						' lookup paths store it, while the plain copy path stores a fresh
						' ShapeCopy instead.
						pPoly = pFeatSrc.ShapeCopy

						MakeAware(pPoly, False, False)

						If CalcSrcFeatID Then
							If pAtTabTgt.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then

								' The source feature ID dialog opens once per feature, which lets
								' the user choose the ID for each imported polygon.
								pFrmSrcID = New frmSrcFeatID
								pFrmSrcID.ShowDialog(New Win32Window(_pApplication.hWnd))
								pFrmSrcID.Dispose()

							End If

						End If

						If Not bValidateEvent Then

							If ValidateAreaEvents Then

								' Without source reach codes, the reach code comes from the
								' waterbody feature found under the polygon.
								pFeatWB = GetWBFeatByShape(pFeatSrc.ShapeCopy)

								If pFeatWB Is Nothing Then
									lFailCount = lFailCount + 1
									sFailReport = sFailReport & String.Format("  From OID: {0}  No underlying Waterbody found{1}", pFeatSrc.OID, vbCr)
									GoTo GetNextFeature
								End If

								' The waterbody table is taken from the first waterbody found and
								' reused for every later feature.
								If pTabWB Is Nothing Then
									pTabWB = pFeatWB.Class
									pATTabWB = New ApplicationTable(pTabWB)
								End If

								sReachCode = String.Empty

								If Not pATTabWB Is Nothing AndAlso pATTabWB.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then
									sReachCode = Convert.ToString(pFeatWB.Value(pATTabWB.FieldIndex(ehem_FieldName.REACHCODE)))
								End If

								' A reach code of spaces trims to empty. If blanks are allowed, a
								' single space is stored instead; otherwise the feature is
								' reported as failed and not created.
								If String.IsNullOrEmpty(Trim(sReachCode)) Then
									If Not AllowNullBlankReach Then
										lFailCount = lFailCount + 1
										sFailReport = sFailReport & String.Format("  From OID: {0}  Null reachcode{1}", pFeatSrc.OID, vbCr)
										bImportFeat = False
									Else
										sReachCode = " "
										bImportFeat = True
									End If
								Else
									bImportFeat = True
								End If

								If bImportFeat Then

									pFeatTgt = pFCTgt.CreateFeature

									pFeatTgt.Shape = pPoly

									If pAtTabTgt.FieldIndex(ehem_FieldName.REACHCODE) > -1 Then

										pFeatTgt.Value(pAtTabTgt.FieldIndex(ehem_FieldName.REACHCODE)) = sReachCode

									End If

									CalcAttributes(pFeatTgt, sReachCode, "", Nothing)

									' The feature is stored before ValidateAreaEvent runs, so
									' validation sees its saved shape and attributes.
									pFeatTgt.Store()

									If Not ValidateAreaEvent(pFeatTgt, pFeatWB, True) Then

										lFailCount = lFailCount + 1

										sFailReport = sFailReport & String.Format("  From OID: {0}  Not valid{1}", pFeatSrc.OID, vbCr)

									Else

										iPassCount = iPassCount + 1

										If bLinkFlds Then
											' CalcLinkField runs only after a successful
											' validation and needs a second Store to keep the link
											' value.
											CalcLinkField(pFeatSrc, pFeatTgt, pAtTabSrc.Field(strFromLinkField), pAtTabTgt.Field(strToLinkField)) : pFeatTgt.Store()
										End If

									End If

								End If

							Else

								' With validation off, the feature gets no reach code and no
								' waterbody lookup, and it always counts as passed.
								pFeatTgt = pFCTgt.CreateFeature

								pFeatTgt.Shape = pFeatSrc.ShapeCopy

								CalcAttributes(pFeatTgt, "", "", Nothing)

								pFeatTgt.Store()

								iPassCount = iPassCount + 1

								If bLinkFlds Then
									CalcLinkField(pFeatSrc, pFeatTgt, pAtTabSrc.Field(strFromLinkField), pAtTabTgt.Field(strToLinkField)) : pFeatTgt.Store()
								End If

							End If

						Else
							SetHourglass(True)

							' Convert.ToString turns a DBNull reach code into an empty string, and
							' the lookup with that string then fails with a "No Waterbody" line.
							sReachCode = Convert.ToString(pFeatSrc.Value(pAtTabSrc.FieldIndex(ehem_FieldName.REACHCODE)))

							pFeatWB = GetWBFeatByReach(sReachCode)

							If pFeatWB Is Nothing Then
								lFailCount = lFailCount + 1
								sFailReport = sFailReport & String.Format("  From OID: {0}  No Waterbody feature found for ReachCode: {1}{2}", pFeatSrc.OID, sReachCode, vbCr)
								GoTo GetNextFeature
							End If

							If pPoly Is Nothing Then
								lFailCount = lFailCount + 1
								sFailReport = sFailReport & String.Format("  From OID: {0}  Bad input geometry{1}", pFeatSrc.OID, vbCr)
								GoTo GetNextFeature
							Else

								pFeatTgt = pFCTgt.CreateFeature


								pFeatTgt.Shape = pPoly

								'copy link fields from src to tgt
								For Each pFld In pAtTabTgt.ByFeatureClassEditableFields.Where(Function(pValue) pAtTabSrc.FieldIndex(pValue.FieldName) > -1)

									' Copies every editable target field whose name also exists in
									' the source. When the link field has the same name in both,
									' it is copied here as well.
									pFeatTgt.Value(pFld.Index) = pFeatSrc.Value(pAtTabSrc.FieldIndex(pFld.FieldName))

								Next pFld

								' The ID picked in the Select Feature ID dialog, as CalcAttributes stores it in the other branch.
								If CalcSrcFeatID AndAlso pAtTabTgt.FieldIndex(ehem_FieldName.SOURCE_FEATUREID) > -1 Then pFeatTgt.Value(pAtTabTgt.FieldIndex(ehem_FieldName.SOURCE_FEATUREID)) = If(String.IsNullOrEmpty(SrcFeatID), CObj(DBNull.Value), SrcFeatID)

								' Each imported feature gets a new upper-case GUID as its
								' permanent identifier, so repeated imports never share one.
								sNewGuid = UCase(GetNewGuid)

								If pAtTabTgt.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER) > -1 Then

									pFeatTgt.Value(pAtTabTgt.FieldIndex(ehem_FieldName.PERMANENT_IDENTIFIER)) = sNewGuid

								End If

								If pAtTabTgt.FieldIndex(ehem_FieldName.EVENTDATE) > -1 Then

									' Stamps the event with the local date and time of the import.
									pFeatTgt.Value(pAtTabTgt.FieldIndex(ehem_FieldName.EVENTDATE)) = Now

								End If

								pFeatTgt.Store()

								' Validation in this path is optional, unlike the shape lookup
								' path, which always validates.
								If ValidateAreaEvents Then

									If Not ValidateAreaEvent(pFeatTgt, pFeatWB, True) Then

										lFailCount = lFailCount + 1

										sFailReport = sFailReport & String.Format("  From OID: {0}  Not Validated{1}", pFeatSrc.OID, vbCr)

									Else

										iPassCount = iPassCount + 1

										If bLinkFlds Then
											CalcLinkField(pFeatSrc, pFeatTgt, pAtTabSrc.Field(strFromLinkField), pAtTabTgt.Field(strToLinkField)) : pFeatTgt.Store()
										End If

									End If

								Else
									iPassCount = iPassCount + 1


									If bLinkFlds Then

										CalcLinkField(pFeatSrc, pFeatTgt, pAtTabSrc.Field(strFromLinkField), pAtTabTgt.Field(strToLinkField)) : pFeatTgt.Store()

									End If

								End If

							End If

						End If

GetNextFeature:

						' Every iteration reaches this label, including skipped and failed
						' features, so each source feature is released before the next is fetched.
						ESRI.ArcGIS.ADF.ComReleaser.ReleaseCOMObject(pFeatSrc)

						pFeatSrc = pFeatCur.NextFeature

					End While  'line events

				End Using

				_pEditor.StopOperation("HEM: Import Area")

			Catch exOperation As Exception
				_pEditor.AbortOperation()
				Throw
			End Try

			' Restores the extent saved before the loop and clears the graphics left from the
			' flashing.
			ZoomToGeom(pEnv)
			ClearElements()
			SetHourglass(False)

			' The report ends with the pass count, the fail count and then the failure lines, one
			' per failed source OID.
			sResultsReport = sResultsReport & String.Format("Successfully imported: {0}{1}{1}Failed to import: {2}{1}{3}", iPassCount, vbCr, lFailCount, sFailReport)

			frmTxt = New frmTextReport
			frmTxt.Application = _pApplication
			frmTxt.txtTextReport.Text = sResultsReport
			frmTxt.Text = "HEM: Import Areas"
			frmTxt.ShowDialog(New Win32Window(_pApplication.hWnd))
			frmTxt.Dispose()

		Catch ex1 As COMException
			' COM errors get their own caption; any other exception, including one rethrown after
			' AbortOperation, falls to the general handler.
			showErrorMessage(True, ex1, "COM Error.", Nothing)

		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)

		Finally
			' Runs on every exit, including the early Exit Sub returns, so the cursor never stays
			' as an hourglass.
			SetHourglass(False)

		End Try
	End Sub

#End Region
End Class
