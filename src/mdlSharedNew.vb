Option Compare Text

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF
Imports System.Xml
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Windows.Forms

Public Module mdlSharedNew

	''' <summary>
	''' The table whose SchemaVersion parameter row decides whether IsValidNHDCheckout accepts a
	''' workspace.
	''' </summary>
	Public Const c_sNHDProcessingParameters As String = "NHDProcessingParameters"

	''' <summary>
	''' These are the NHD table names opened by name. Each pairs with the HEM table below that holds
	''' the same kind of record.
	''' </summary>
	Public Const c_sNHDFeat2Meta As String = "NHDFeatureToMetadata"
	Public Const c_sNHDMetadata As String = "NHDMetadata"
	Public Const c_sNHDSrcCite As String = "NHDSourceCitation"

	''' <summary>
	''' HEM-side source tables. Their Meta_ProcessID and Permanent_Identifier values drive what is
	''' copied into, or removed from, the NHD tables.
	''' </summary>
	Public Const c_sFeat2Meta As String = "HEMFeatureToMetadata"
	Public Const c_sMetadata As String = "HEMMetadata"
	Public Const c_sSrcCite As String = "HEMSourceCitation"
	Public Const c_sMetaIDs As String = "HEMMetadataIDs"

	Public Const c_sNHDHydrography As String = "Hydrography"

	Public Const c_sNHDPointEventFC As String = "NHDPointEventFC"
	Public Const c_sNHDLineEventFC As String = "NHDLineEventFC"
	Public Const c_sNHDAreaEventFC As String = "NHDAreaEventFC"

	Public Const c_sHEMPointEventFC As String = "HEMPointEventFC"
	Public Const c_sHEMLineEventFC As String = "HEMLineEventFC"
	Public Const c_sHEMAreaEventFC As String = "HEMAreaEventFC"

	Private Const _sCONFIGXML As String = "ConfigurationSchema.xml"
	Private Const _sROOTASSEMBLYNAME As String = "VELVATEC.EVVALIN.DORDEZO"

	Public ReadOnly Property CONFIGXML As String
		Get
			Return _sCONFIGXML
		End Get
	End Property

	Public ReadOnly Property ROOTASSEMBLYNAME As String
		Get
			Return _sROOTASSEMBLYNAME
		End Get
	End Property

	''' <summary>
	''' Shared module-wide cache of supported schema versions. GetSupportVersions fills it, and it
	''' stays set for the rest of the session.
	''' </summary>
	Public Property List_SupportVersion As List(Of String)

	''' <summary>
	''' Check the NHDProcessingParameters table in the workspace to verify valid schema version.
	''' </summary>
	''' <param name="pWS">Input workspace to check</param>
	''' <returns>True = valid checkout, False = invalid checkout</returns>
	''' <remarks>Assume object of this type is an edit workspace (no check for connection type).  Relies on globals in NHDCheckout.vb</remarks>
	Public Function IsValidNHDCheckout(ByVal pWS As IWorkspace) As Boolean
		Try
			' The versions are loaded once and cached in List_SupportVersion. Every later call
			' reuses them, even when the list came back empty.
			If List_SupportVersion Is Nothing Then GetSupportVersions()
			If List_SupportVersion Is Nothing OrElse List_SupportVersion.Count = 0 Then Throw New ApplicationException("Unable to obtain Supported Schema versions.")
			' This builds the body of a SQL IN list with single quotes doubled. For versions "1.0"
			' and "2.0" the result is 1.0','2.0, which the surrounding ('{0}') turns into
			' ('1.0','2.0'). A value a'b becomes a''b.
			Dim sSupportVersions As String = String.Join("','", List_SupportVersion.Select(Function(s) Replace(s, "'", "''")).ToArray)

			Dim pWS2 As IWorkspace2 = CType(pWS, IWorkspace2)
			Dim pFWS As IFeatureWorkspace = CType(pWS, IFeatureWorkspace)

			'look for the NHDProcessingParameters table
			'is this a class extension? if so, then it probably has the table in it
			If pWS2.NameExists(esriDatasetType.esriDTTable, c_sNHDProcessingParameters) Then
				'get the nhd processing parameters table
				Dim pTable As ITable = Nothing

				pTable = pFWS.OpenTable(c_sNHDProcessingParameters)

				If pTable Is Nothing Then Return False

				'find out it theres a record with correct SchemaVersion that's not null
				Dim pQFilt As IQueryFilter = New QueryFilterClass() ' setup the query
				' A single row whose ParameterValue exactly matches any supported version is
				' enough for the checkout to count as valid.
				pQFilt.WhereClause = String.Format("ParameterName = 'SchemaVersion' AND ParameterValue in ('{0}')", sSupportVersions)
				Dim iCnt As Integer = pTable.RowCount(pQFilt)

				If iCnt > 0 Then
					Return True
				Else
					Return False
				End If

			Else
				Return False
			End If
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally

		End Try
	End Function

	''' <summary>
	''' Make a copy of the incoming feature class
	''' </summary>
	''' <param name="sNewName">String containing the name used to create the newly copied feature class</param>
	''' <param name="pFCToCopy">Input feature class to copy the data from</param>
	''' <param name="pFWS">Feature workspace to create the new feature class in</param>
	''' <param name="pFDS">If supplied (optional) must be the target workspace's parent feature dataset</param>
	''' <returns>True = success copying, False = failure copying</returns>
	''' <remarks></remarks>
	Public Function CopyFeatureClass(ByVal sNewName As String, ByVal pFCToCopy As IFeatureClass _
	 , ByVal pFWS As IFeatureWorkspace, Optional ByVal pFDS As IFeatureDataset = Nothing) As Boolean

		Try
			'Create the schema
			Dim pFeatureClass As IFeatureClass
			Dim pFieldChecker As IFieldChecker
			Dim pFields As IFields

			pFieldChecker = New FieldCheckerClass
			pFieldChecker.ValidateWorkspace = pFWS

			Dim pEnumFieldError As IEnumFieldError
			Dim pOrigFields As ESRI.ArcGIS.Geodatabase.IFields
			pOrigFields = New Fields
			Dim pFieldsEdit As IFieldsEdit
			pFieldsEdit = CType(pOrigFields, IFieldsEdit)
			' Presizing the collection lets each field be placed at the same index it has in the
			' source, so the field order is preserved.
			pFieldsEdit.FieldCount_2 = pFCToCopy.Fields.FieldCount

			'Set the individual fields
			Dim pField As IField
			Dim pClone As IClone
			Dim pFieldEdit As IFieldEdit
			For intCount = 0 To pFCToCopy.Fields.FieldCount - 1
				' The source OID field is replaced with a new one always named "ObjectID",
				' whatever the source called it.
				If pFCToCopy.Fields.Field(intCount).Type = esriFieldType.esriFieldTypeOID Then
					pField = New Field
					pFieldEdit = CType(pField, IFieldEdit)
					pFieldEdit.Name_2 = "ObjectID"
					pFieldEdit.Type_2 = esriFieldType.esriFieldTypeOID
					pFieldsEdit.Field_2(intCount) = pField
				Else
					pClone = CType(pFCToCopy.Fields.Field(intCount), IClone)
					Dim pFieldtemp As ESRI.ArcGIS.Geodatabase.IField
					pFieldtemp = CType(pClone.Clone, IField)
					pFieldsEdit.Field_2(intCount) = pFieldtemp
				End If
			Next
			' Validate the field names, and check whether the names are acceptable to the workspace.
			pFieldChecker.Validate(pOrigFields, pEnumFieldError, pFields)

			'this is a class extension, so we have the prop dictionary on pFCToCopy
			Dim guid As ESRI.ArcGIS.esriSystem.UID = pFCToCopy.CLSID

			'Since it is an extension, it cannot be created with the 
			'CreateFeatureClass method of the IFeatureWorkspace
			'Instead, the CreateFeatureClass method of IFeatureDatasets 
			'is used - therefore, make sure you create a feature dataset first
			'or a straight feature class can be created.
			Dim sTempName As String = "Shape"

			' pFields is the validated set, so a name the workspace rejects may come back altered.
			' CopyFeature looks target fields up by fixed names such as "Shape" and "ReachCode",
			' so those names must pass validation unchanged.
			If pFDS Is Nothing = False Then  'Create Existing Feature Class
				' Passing the source CLSID gives the new class the same class extension. The shape
				' field name is fixed as "Shape", which is also the name CopyFeature reads and
				' writes.
				pFeatureClass = pFDS.CreateFeatureClass(sNewName, pFields, guid, Nothing, esriFeatureType.esriFTSimple, sTempName, "")
			Else  'Create out of Feature Dataset
				pFeatureClass = pFWS.CreateFeatureClass(sNewName, pFields, guid, Nothing, esriFeatureType.esriFTSimple, sTempName, "")
			End If

			'Source FC will already contain Relationships if present.  These are copied with metadata workspace RC.

			'if class extension dictionary for new featureclass had any properties in it, these would be copied at a later date

			If CopyFeatureClassFeatures(pFCToCopy, pFeatureClass, Nothing) = False Then
				' Returning False here leaves the already created class in the workspace. The
				' caller is told only through the return value.
				Return False
			End If

			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally

		End Try
	End Function

	''' <summary>
	''' Copies the old feature class domains to the new feature class
	''' </summary>
	''' <param name="FClassSource">Source feature class</param>
	''' <param name="FClassTarget">Target feature class</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CopyFeatureClassDomains(ByVal FClassSource As IFeatureClass _
	 , ByVal FClassTarget As IFeatureClass) As Boolean

		Try
			Dim pFields As IFields2 = CType(CType(FClassSource, IObjectClass).Fields, IFields2)
			With pFields
				For lCnt As Integer = 0 To .FieldCount - 1 Step 1
					Dim pField As IField2 = CType(.Field(lCnt), IField2)
					' Only fields present in the target by name are considered. The domain is
					' passed by name and looked up in the target's workspace, so it must already
					' exist there.
					If FClassTarget.Fields.FindField(pField.Name) > -1 Then
						Dim pDom As IDomain = pField.Domain
						If Not pDom Is Nothing Then
							AssignDomainToField(FClassTarget, pDom.Name, pField.Name)
						End If
					End If
				Next
			End With
			' Returns True even if individual assignments failed, because AssignDomainToField logs
			' those failures and does not rethrow.
			Return True
		Catch ex As Exception
			logError(ex, Nothing)
			Return False
		End Try
	End Function

	Public Sub AssignDomainToField(ByVal featureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal domainName As String, ByVal fieldName As String)

		'Get the feature Workspace
		Dim pDS As IDataset = CType(featureClass, IDataset)
		' The domain and field are resolved without checks outside the Try. A missing domain or
		' field throws to the caller, and in CopyFeatureClassDomains that stops the remaining
		' fields.
		Dim pWork As IWorkspace = pDS.Workspace

		'cast to the IWorkspaceDomains interface
		Dim pWorkspaceDomains As IWorkspaceDomains = CType(pWork, IWorkspaceDomains)

		'get the domain from the workspace
		Dim pDomain As IDomain = pWorkspaceDomains.DomainByName(domainName)

		'Get the fields collection for the feature class which is a defined interface
		Dim pFields As IFields = featureClass.Fields

		'Get the index of the required field
		Dim fieldIndex As Integer = featureClass.FindField(fieldName)

		'get the actual field object
		Dim pField As IField = pFields.Field(fieldIndex)

		'test if the field type is compatible with the domain. If they are different then
		'we shouldn't assign the Domain as it will cause an error
		If pField.Type = pDomain.FieldType Then
			'get a lock on the feature class
			Dim pSchemaLock As ISchemaLock = CType(featureClass, ISchemaLock)

			'cast to IClassSchemaEdit so that we can alter the field
			Dim pClassSchemaEdit As IClassSchemaEdit = CType(featureClass, IClassSchemaEdit)

			' AlterDomain needs an exclusive schema lock. If another connection holds the class,
			' ChangeSchemaLock throws, the error is logged, and the Finally still returns the lock
			' to shared.
			Try
				'change the schema lock to exclusive
				pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock)

				'Assign the domain to the field
				pClassSchemaEdit.AlterDomain(fieldName, pDomain)
			Catch ex As Exception
				logError(ex, Nothing)
			Finally
				'change the schema lock back to a shared lock
				pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock)
			End Try
		Else
			' A type mismatch is written only to the console. No exception is raised and nothing
			' is logged, so callers see success.
			Console.WriteLine("The field and the domain have different field types: Field = {0}, Domain = {1}", pField.Type, pDomain.FieldType)
		End If
	End Sub

	''' <summary>
	''' Copy the feature class features from the source feature class to the target feature classes
	''' </summary>
	''' <param name="pOriginalFC">Source feature class to copy the features from</param>
	''' <param name="pTargetFC">Target feature class to write the copied features to</param>
	''' <param name="sWhereClause">WHERE clause used to filter out specific features from being copied (optional)</param>
	''' <returns>True = success copying, False = failure copying</returns>
	''' <remarks></remarks>
	Public Function CopyFeatureClassFeatures(ByVal pOriginalFC As IFeatureClass _
	 , ByVal pTargetFC As IFeatureClass, Optional ByVal sWhereClause As String = Nothing) As Boolean

		Dim pQueryFilter As New QueryFilterClass

		Try
			If String.IsNullOrEmpty(sWhereClause) = False Then
				pQueryFilter.WhereClause = sWhereClause
			End If

			'QueryFilter to sort the features by OBJECTID
			Dim objTableSort As TableSort = New TableSortClass
			' Reading in ascending source ObjectID order means features are inserted into the
			' target in that same order.
			objTableSort.Fields = "ObjectID"
			objTableSort.Ascending("ObjectID") = True 'ascending sort
			objTableSort.Table = pOriginalFC
			objTableSort.QueryFilter = pQueryFilter
			objTableSort.Sort(Nothing)

			Using ComReleaser As New ComReleaser
				'Get pointers to features in feature class
				Dim pOriginalFCUpdateCursor As IFeatureCursor = objTableSort.Rows
				' This is a buffered insert cursor. Rows are committed by the Flush below, and an
				' early Return from the loop leaves the Using block without calling Flush.
				Dim pNewFCInsertCursor As IFeatureCursor = pTargetFC.Insert(True)
				ComReleaser.ManageLifetime(pOriginalFCUpdateCursor)
				ComReleaser.ManageLifetime(pNewFCInsertCursor)

				Dim pOriginalFeature As IFeature
				pOriginalFeature = pOriginalFCUpdateCursor.NextFeature

				Dim pNewFeatureBuffer As IFeatureBuffer

				While Not pOriginalFeature Is Nothing

					'Create feature buffer in new feature class
					pNewFeatureBuffer = pTargetFC.CreateFeatureBuffer

					'Copy the attribute information from the original to the new feature class
					If CopyFeature(pOriginalFeature, pNewFeatureBuffer, False) = False Then
						Return False
					End If

					'Write the new feature buffer to the new feature class
					pNewFCInsertCursor.InsertFeature(pNewFeatureBuffer)

					'Dispose the Com objects
					ComReleaser.ReleaseCOMObject(pOriginalFeature)
					ComReleaser.ReleaseCOMObject(pNewFeatureBuffer)
					pOriginalFeature = pOriginalFCUpdateCursor.NextFeature
				End While

				' Errors from buffered inserts can surface here rather than at InsertFeature.
				pNewFCInsertCursor.Flush()
			End Using

			Return True
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		End Try
	End Function

	''' <summary>
	''' Copy the Feature from the source feature class to the target feature class
	''' </summary>
	''' <param name="pFeatureToCopy">Source feature used to copy to the target feature</param>
	''' <param name="pNewFeatureBuffer">Target feature class to copy to</param>
	''' <param name="bMultiRouteLine">RESERVED for future development - defaults to False</param>
	''' <returns>True = success copying, False = failure copying</returns>
	''' <remarks></remarks>
	Public Function CopyFeature(ByVal pFeatureToCopy As IFeature _
	 , ByRef pNewFeatureBuffer As IFeatureBuffer, ByVal bMultiRouteLine As Boolean) As Boolean

		Try
			Dim pFeatureGeomNew As IGeometry
			' Only ComID, FeatureComID and (on the target) EventOffset are optional. Every other
			' field named here must exist in both classes. A FindField of -1 makes Value throw,
			' and the copy returns False.
			pFeatureGeomNew = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Shape"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Shape")) = pFeatureGeomNew

			'copy ComID
			If pNewFeatureBuffer.Fields.FindField("ComID") > -1 And _
			 pFeatureToCopy.Fields.FindField("ComID") > -1 Then
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("ComID")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("ComID"))
			End If

			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Permanent_Identifier")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Permanent_Identifier"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("EventDate")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("EventDate"))

			' CopyFeatureClassFeatures always passes False, so features copied by that path always
			' take the ReachCode/ReachSMDate branch.
			If bMultiRouteLine = True Then
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("FReachCode")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("FReachCode"))
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("TReachCode")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("TReachCode"))
			Else
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("ReachCode")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("ReachCode"))
				'needed to check for a date like 1899 or any date before 1752 - but C# was more graceful than VBA casting 1899 to a date type
				Dim dtt As Object = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("ReachSMDate"))
				' DBNull and Date.MinValue both count as "no date". A nullable target gets DBNull;
				' a not-nullable target gets Date.MinValue so the insert still meets the
				' constraint. A source value that is not a date makes Convert.ToDateTime throw,
				' which ends the copy with False.
				If dtt IsNot Nothing AndAlso dtt IsNot System.DBNull.Value AndAlso Not DateTime.Equals(Convert.ToDateTime(dtt), Date.MinValue) Then
					pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("ReachSMDate")) = dtt
				Else
					If pNewFeatureBuffer.Fields.Field(pNewFeatureBuffer.Fields.FindField("ReachSMDate")).IsNullable Then
						pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("ReachSMDate")) = DBNull.Value
					Else
						pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("ReachSMDate")) = Date.MinValue
					End If
				End If
			End If

			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("ReachResolution")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("ReachResolution"))

			'copy FeatureComID
			If pNewFeatureBuffer.Fields.FindField("FeatureComID") > -1 And _
			 pFeatureToCopy.Fields.FindField("FeatureComID") > -1 Then
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("FeatureComID")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("FeatureComID"))
			End If

			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Feature_Permanent_Identifier")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Feature_Permanent_Identifier"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("FeatureClassRef")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("FeatureClassRef"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Source_Originator")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Source_Originator"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Source_DataDesc")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Source_DataDesc"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Source_FeatureID")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Source_FeatureID"))
			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("FeatureDetailURL")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("FeatureDetailURL"))
			' The source shape's geometry type picks which measures are copied: Point copies
			' Measure, and Polyline copies FMeasure and TMeasure. Other types copy neither. The
			' shape is read without a null check.
			If pFeatureGeomNew.GeometryType = esriGeometryType.esriGeometryPoint Then
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("Measure")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("Measure"))
			End If
			If pFeatureGeomNew.GeometryType = esriGeometryType.esriGeometryPolyline Then
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("FMeasure")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("FMeasure"))
				pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("TMeasure")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("TMeasure"))
			End If
			If pFeatureGeomNew.GeometryType = esriGeometryType.esriGeometryPolygon Then
				'area events do not contain offsets
			Else

				' EventOffset is copied only when the target has the field, and the source must
				' then have it as well. A null source offset gives an empty ToString and is
				' skipped, so the buffer keeps its default.
				If pNewFeatureBuffer.Fields.FindField("EventOffset") > -1 Then
					Dim val = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("EventOffset"))
					If String.IsNullOrEmpty(val.ToString) Then
						'skip
					Else
						pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("EventOffset")) = val
					End If
				End If

			End If

			pNewFeatureBuffer.Value(pNewFeatureBuffer.Fields.FindField("EventType")) = pFeatureToCopy.Value(pFeatureToCopy.Fields.FindField("EventType"))

			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally

		End Try
	End Function

	''' <summary>
	''' Generates the Hydro Event Manager Layers that compose the HEM
	''' </summary>
	''' <param name="pApplication">IApplication object</param>
	''' <param name="pWorkspace">Editable workspace to write new event tables to - should be FileGDB workspace</param>
	''' <param name="sEventName">Event Table name for point, line, area events</param>
	''' <param name="sType">Event Layer type - "POINT","POINTSONPOINTS","LINE" or "AREA"</param>
	''' <param name="bMulti">Boolean multi-route (normally passed in as False)</param>
	''' <param name="bContinuous">Boolean flag to define feature class to be continuous or event</param>
	''' <param name="pSpatialReference">Non-geographic input ISpatialReference are set via Tools & Options</param>
	''' <param name="pFeatureDataset_Input">Input feature dataset. When passed in, generates the event table in this feature dataset.</param>
	''' <returns>IFeatureClass</returns>
	''' <remarks></remarks>
	Public Function GenerateHemLayers(ByVal pApplication As ESRI.ArcGIS.Framework.IApplication _
	 , ByVal pWorkspace As IWorkspace, ByVal sEventName As String, ByVal sType As String _
	 , ByVal bMulti As Boolean, ByVal bContinuous As Boolean _
	 , Optional ByVal pSpatialReference As ISpatialReference = Nothing _
	 , Optional ByVal pFeatureDataset_Input As IFeatureDataset = Nothing) As IFeatureClass

		Dim pNewFeatureClass As IFeatureClass
		Dim pTransactions As ITransactions = Nothing
		' Returns Nothing without any message when the application or workspace is missing. These
		' exits come before the Try, so the Finally cleanup does not run for them.
		If pApplication Is Nothing Then Exit Function
		If pWorkspace Is Nothing Then Exit Function

		Try
			'impossible to check this setting, if a user has set the high precision environment to low precision
			'and enabled the mixed LOW precision setting, then they can save a high precision spatial ref as a low precision
			'spatialref in to the FGDB because it converts it on saving
			'Need to check and see if they can even set a low precision coordinate system like an NHD but have never seen this

			'https://arcgis.wikia.com/wiki/Coordinate_precision
			Dim pWksp As IFeatureWorkspace = CType(pWorkspace, IFeatureWorkspace)

			If pSpatialReference Is Nothing Then 'no sref passed in
				'so ask the user?
				pSpatialReference = GetUserDefSpatRef()
			End If
			' A cancelled spatial-reference dialog ends here with Nothing and no message.
			If pSpatialReference Is Nothing Then Exit Function

			Dim pPrecision As IControlPrecision2 = CType(pSpatialReference, IControlPrecision2)
			Dim pGeodatabaseRelease As IGeodatabaseRelease2 = CType(pWorkspace, IGeodatabaseRelease2)
			' The upgrade runs only for a geodatabase at the current release that was given a
			' low-precision reference. It changes the passed spatial reference object itself, so
			' the caller's object ends up high precision too.
			If pGeodatabaseRelease.CurrentRelease = True AndAlso pPrecision.IsHighPrecision = False Then
				'https://geonet.esri.com/thread/48404 - Coordinate Precision in Arc Catalog
				Try
					' If the upgrade throws, the user is told and the function returns Nothing
					' before any schema is created.
					pPrecision.IsHighPrecision = True
				Catch ex As Exception
					MsgBox("Failure occurred trying to upgrade input spatial reference from low to high precision." & vbCrLf & _
					 "Please select a high precision spatial reference for this workspace.", MsgBoxStyle.Information, "Create New Event Featureclass")
					Exit Function
				End Try
			End If

			Dim fields As IFields = New Fields
			Dim fieldsEdit As IFieldsEdit = CType(fields, IFieldsEdit)

			' Create a field for the geometry.
			Dim geometryField As IField = New Field()
			Dim geometryFieldEdit As IFieldEdit = CType(geometryField, IFieldEdit)
			geometryFieldEdit.Name_2 = DataObjects.ehem_FieldName.SHAPE.ToString
			geometryFieldEdit.Type_2 = esriFieldType.esriFieldTypeGeometry

			' Define the shape type for the geometry.
			Dim geometryDef As IGeometryDef = New GeometryDef()
			Dim geometryDefEdit As IGeometryDefEdit = CType(geometryDef, IGeometryDefEdit)
			' An sType outside the four handled values leaves GeometryType_2 unset and
			' FeatureClassRef without a default. UCase together with Option Compare Text makes the
			' comparison case-insensitive.
			If UCase(sType) = "LINE" Then
				geometryDefEdit.GeometryType_2 = esriGeometryType.esriGeometryPolyline
			ElseIf UCase(sType) = "POINT" Or UCase(sType) = "POINTSONPOINTS" Then
				geometryDefEdit.GeometryType_2 = esriGeometryType.esriGeometryPoint
			ElseIf UCase(sType) = "AREA" Then
				geometryDefEdit.GeometryType_2 = esriGeometryType.esriGeometryPolygon
			End If

			' Assign the pSpatialReference from the pipeline's feature dataset.
			geometryDefEdit.SpatialReference_2 = pSpatialReference

			' Add the geometry definition to the geometry field.
			geometryFieldEdit.GeometryDef_2 = geometryDef
			fieldsEdit.AddField(geometryField)

			'define table fields
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.OBJECTID.ToString, esriFieldType.esriFieldTypeOID, False, 0))
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.PERMANENT_IDENTIFIER.ToString, esriFieldType.esriFieldTypeString, False, 40))
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.EVENTDATE.ToString, esriFieldType.esriFieldTypeDate, True, 0))

			If bMulti Then
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.FREACHCODE.ToString, esriFieldType.esriFieldTypeString, False, 14))
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.TREACHCODE.ToString, esriFieldType.esriFieldTypeString, False, 14))
			Else
				' In single-route mode, ReachCode and ReachSMDate live on the event class. In
				' multi-route mode, the class carries FReachCode and TReachCode, and ReachCode,
				' ReachSMDate and the measures go into the "_M" table.
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.REACHCODE.ToString, esriFieldType.esriFieldTypeString, False, 14))
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.REACHSMDATE.ToString, esriFieldType.esriFieldTypeDate, True, 0))
			End If

			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.REACHRESOLUTION.ToString, esriFieldType.esriFieldTypeInteger, False, 0))
			Dim pSmallInteger As IFieldEdit
			' The field is fetched back from the collection after AddField, so its domain and
			' default are set before the class is created. The domain must exist in the workspace
			' first, which is why it is created on demand.
			pSmallInteger = CType(fieldsEdit.Field(fieldsEdit.FindField(DataObjects.ehem_FieldName.REACHRESOLUTION.ToString)), IFieldEdit)
			Dim pHEMDom As IDomain
			Dim pWSDom As IWorkspaceDomains
			pWSDom = CType(pWorkspace, IWorkspaceDomains)
			pHEMDom = pWSDom.DomainByName("ReachResolution")
			If pHEMDom Is Nothing Then pHEMDom = CreateHEMDomain("ReachResolution", pWSDom)
			pSmallInteger.Domain_2 = pHEMDom
			' When the domain is created here, 2 is the "High" code of ReachResolution. A domain
			' already in the workspace keeps whatever codes it has.
			pSmallInteger.DefaultValue_2 = 2

			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.FEATURE_PERMANENT_IDENTIFIER.ToString, esriFieldType.esriFieldTypeString, True, 40))
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.FEATURECLASSREF.ToString, esriFieldType.esriFieldTypeInteger, True, 0))
			Dim pSmallInt As IFieldEdit
			pSmallInt = CType(fieldsEdit.Field(fieldsEdit.FindField(DataObjects.ehem_FieldName.FEATURECLASSREF.ToString)), IFieldEdit)

			pHEMDom = pWSDom.DomainByName("Event Feature Class Reference")
			If pHEMDom Is Nothing Then pHEMDom = CreateHEMDomain("Event Feature Class Reference", pWSDom)
			pSmallInt.Domain_2 = pHEMDom

			'These should be defaults connected to the domains
			Select Case UCase(sType)
				Case "POINT"
					' These defaults are codes in the "Event Feature Class Reference" domain when
					' CreateHEMDomain creates it. POINT and LINE use 2 (NHDFlowline),
					' POINTSONPOINTS uses 4 (NHDPoint) and AREA uses 5 (NHDWaterbody).
					pSmallInt.DefaultValue_2 = 2
				Case "POINTSONPOINTS"
					pSmallInt.DefaultValue_2 = 4
				Case "LINE"
					pSmallInt.DefaultValue_2 = 2
				Case "AREA"
					pSmallInt.DefaultValue_2 = 5
			End Select

			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.SOURCE_ORIGINATOR.ToString, esriFieldType.esriFieldTypeString, True, 130))
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.SOURCE_DATADESC.ToString, esriFieldType.esriFieldTypeString, True, 100))
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.SOURCE_FEATUREID.ToString, esriFieldType.esriFieldTypeString, True, 100))
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.FEATUREDETAILURL.ToString, esriFieldType.esriFieldTypeString, True, 255))

			If UCase(sType) = "POINT" Or UCase(sType) = "POINTSONPOINTS" Then
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.MEASURE.ToString, esriFieldType.esriFieldTypeDouble, False, 0))
			ElseIf UCase(sType) = "LINE" Then
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.FMEASURE.ToString, esriFieldType.esriFieldTypeDouble, False, 0))
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.TMEASURE.ToString, esriFieldType.esriFieldTypeDouble, False, 0))
			End If
			If Not UCase(sType) = "AREA" Then
				' Offsets exist only on point and line events. This matches CopyFeature, which
				' never copies EventOffset for polygons.
				fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.EVENTOFFSET.ToString, esriFieldType.esriFieldTypeDouble, True, 0))
			End If
			'there are two way to identify points on points, one is select features on the points layer, and add new points, the other is to add a line event and part of the event points to a point layer with the same name
			fieldsEdit.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.EVENTTYPE.ToString, esriFieldType.esriFieldTypeInteger, False, 0))
			'2,3=pointsonline,4 pointsonpoints

			If pFeatureDataset_Input IsNot Nothing Then
				' A Nothing CLSID creates a plain feature class with no class extension. An
				' existing name makes the create call throw, and the handler then returns Nothing.
				pNewFeatureClass = pFeatureDataset_Input.CreateFeatureClass(sEventName, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, DataObjects.ehem_FieldName.SHAPE.ToString, "")
			Else
				pNewFeatureClass = pWksp.CreateFeatureClass(sEventName, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, DataObjects.ehem_FieldName.SHAPE.ToString, "")
			End If

			If bMulti Then
				Dim Subfields As IFields = New Fields
				Dim Subfieldse As IFieldsEdit = CType(Subfields, IFieldsEdit) 'cast because IField is read only

				Subfieldse.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.OBJECTID.ToString, esriFieldType.esriFieldTypeOID, False, 0))
				Subfieldse.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.REACHCODE.ToString, esriFieldType.esriFieldTypeString, False, 14))
				Subfieldse.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.REACHSMDATE.ToString, esriFieldType.esriFieldTypeDate, True, 0))
				Subfieldse.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.FMEASURE.ToString, esriFieldType.esriFieldTypeDouble, False, 0))
				Subfieldse.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.TMEASURE.ToString, esriFieldType.esriFieldTypeDouble, False, 0))

				Subfieldse.AddField(mdlShared.MakeField(DataObjects.ehem_FieldName.PERMANENT_IDENTIFIER.ToString, esriFieldType.esriFieldTypeString, False, 40))

				' The "_M" table is always created in the workspace root, even when a feature
				' dataset was supplied. It is created before the transaction starts, so it is not
				' rolled back with the tracking row.
				pWksp.CreateTable(sEventName & "_M", Subfields, Nothing, Nothing, "")
			End If

			'Start a transaction
			pTransactions = CType(pWorkspace, ITransactions)
			' The transaction covers only the tracking-table row. The feature class and "_M" table
			' created above already exist, whatever happens from here on.
			pTransactions.StartTransaction()

			'insert record into EventGeneration table
			Dim pTable As ITable = Nothing
			pTable = mdlShared.GetHEMTrackTable(pWksp, Nothing, True)
			Using ComReleaser As New ComReleaser
				Dim pInsertCursor As ICursor = pTable.Insert(True)
				ComReleaser.ManageLifetime(pInsertCursor)

				Dim pBfrEventGenerate As IRowBuffer = pTable.CreateRowBuffer
				ComReleaser.ManageLifetime(pBfrEventGenerate)

				pBfrEventGenerate.Value(pInsertCursor.FindField(DataObjects.ehem_FieldName.EVENT_NAME.ToString)) = sEventName
				' sType is stored exactly as passed, so "line" and "LINE" produce different
				' tracking values even though both build the same schema.
				pBfrEventGenerate.Value(pInsertCursor.FindField(DataObjects.ehem_FieldName.EVENT_TYPE.ToString)) = sType
				If bMulti Then
					pBfrEventGenerate.Value(pInsertCursor.FindField(DataObjects.ehem_FieldName.MULTIROUTE_YN.ToString)) = "Y"
				Else
					pBfrEventGenerate.Value(pInsertCursor.FindField(DataObjects.ehem_FieldName.MULTIROUTE_YN.ToString)) = "N"
				End If
				If bContinuous Then
					pBfrEventGenerate.Value(pInsertCursor.FindField(DataObjects.ehem_FieldName.CONTINUOUS_YN.ToString)) = "Y"
				Else
					pBfrEventGenerate.Value(pInsertCursor.FindField(DataObjects.ehem_FieldName.CONTINUOUS_YN.ToString)) = "N"
				End If
				pInsertCursor.InsertRow(pBfrEventGenerate)

				pInsertCursor.Flush()
			End Using
			'Commit the changes
			pTransactions.CommitTransaction()

			Return pNewFeatureClass
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return Nothing
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return Nothing
		Finally
			' This runs on every exit from inside the Try, including the early Exit Function paths
			' after a cancel or a failed precision upgrade.
			If pTransactions IsNot Nothing AndAlso pTransactions.InTransaction Then pTransactions.AbortTransaction()
			GC.Collect()
			Cursor.Current = Cursors.Default
		End Try
	End Function

	''' <summary>
	''' This method creates the HEM Domains
	''' </summary>
	''' <param name="pDomainName">Name of Domain to create</param>
	''' <param name="pDomWS">Workspace Domains to assign domain to</param>
	''' <returns>IDomain</returns>
	''' <remarks></remarks>
	Private Function CreateHEMDomain(ByVal pDomainName As String, ByVal pDomWS As IWorkspaceDomains) As IDomain
		Dim pDom As IDomain
		Try
			Dim pHEMDomain As IDomain
			If pDomainName = "ReachResolution" Then
				Dim pHEMDom As ICodedValueDomain
				pHEMDom = New CodedValueDomain
				pHEMDomain = pHEMDom

				With pHEMDomain
					.FieldType = esriFieldType.esriFieldTypeInteger
					.Name = pDomainName
					.Description = pDomainName
					' With this split policy, a split feature gets the field default (2) on both
					' parts. With the merge policy, a merged feature also takes the default.
					.SplitPolicy = esriSplitPolicyType.esriSPTDefaultValue    'POLICY
					.MergePolicy = esriMergePolicyType.esriMPTDefaultValue
				End With

				With pHEMDom
					.AddCode(1, "Local")
					.AddCode(2, "High")
					.AddCode(3, "Medium")
				End With
			ElseIf pDomainName = "Event Feature Class Reference" Then
				Dim pHEMDom As ICodedValueDomain
				pHEMDom = New CodedValueDomain
				pHEMDomain = pHEMDom

				With pHEMDomain
					.FieldType = esriFieldType.esriFieldTypeInteger
					.Name = pDomainName
					.Description = pDomainName
					' Duplicate split policy means both parts of a split feature keep the original
					' class reference code. Merging still resets the value to the default.
					.SplitPolicy = esriSplitPolicyType.esriSPTDuplicate    'POLICY
					.MergePolicy = esriMergePolicyType.esriMPTDefaultValue
				End With

				With pHEMDom
					.AddCode(1, "NHDArea")
					.AddCode(2, "NHDFlowline")
					.AddCode(3, "NHDLine")
					.AddCode(4, "NHDPoint")
					.AddCode(5, "NHDWaterbody")
				End With
			End If

			' The workspace is checked again before AddDomain, so a domain already present is
			' never added a second time.
			pDom = pDomWS.DomainByName(pDomainName)
			If pDom Is Nothing Then
				pDomWS.AddDomain(pHEMDomain)
				Return pHEMDomain
			End If

		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return Nothing
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return Nothing
		Finally

		End Try
	End Function

	''' <summary>
	''' Get User defined spatial reference
	''' </summary>
	''' <returns>ISpatialReference</returns>
	''' <remarks>For example, when creating a new event layer a user is presented with the option to choose an ISpatialReference via the UI. If the workspace chosen is a NHD or Local geodatabase, NHD should be suggested as the default ISpatialReference.</remarks>
	Public Function GetUserDefSpatRef() As ISpatialReference
		Try
			Dim pSpatRef As ISpatialReference2
			Dim pSpatRefFact As ISpatialReferenceFactory2
			pSpatRefFact = New SpatialReferenceEnvironment

			Dim pSpatRefDlg As ISpatialReferenceDialog
			pSpatRefDlg = New SpatialReferenceDialog
			pSpatRef = pSpatRefDlg.DoModalCreate(True, False, True, 0)
			' A cancelled dialog returns Nothing, and the caller treats that as a request to stop.
			If pSpatRef Is Nothing Then Exit Function 'user pressed cancel
			Return pSpatRef
		Catch ex As Exception
			logError(ex, Nothing)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Copy Metadata from HEMMetadata to NHDMetadata, HEMSourceCitation to NHDSourceCitation, HEMFeature2Metadata to NHDFeature2Metadata.
	''' </summary>
	''' <param name="sPermID">The permanent identifier</param>
	''' <param name="pWksp">IWorkspace</param>
	''' <param name="bUpdateNHDStatusTable">Boolean to determine if a record gets added to the CheckoutStatus table</param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Public Function CopyHEMMetadataToNHD(ByVal sPermID As String, ByVal pWksp As IWorkspace, ByVal bUpdateNHDStatusTable As Boolean) As Boolean
		Dim pCursor_HEM_Feature2Metadata As ICursor = Nothing
		Dim pCursor_HEM_Metadata As ICursor = Nothing
		Dim pCursor_HEM_SourceCitation As ICursor = Nothing

		Dim pUpdateCursor_NHD_Feature2Metadata As ICursor = Nothing
		Dim pUpdateCursor_NHD_Metadata As ICursor = Nothing
		Dim pUpdateCursor_NHD_SourceCitation As ICursor = Nothing

		Try

			Dim pRow_HEM_Feature2Metadata As IRow
			Dim pRow_HEM_Metadata As IRow
			Dim pRow_HEM_SourceCitation As IRow

			Dim pRow_NHD_Metadata As IRowBuffer
			Dim pRow_NHD_SourceCitation As IRowBuffer

			Dim pQueryFilter_HEM_Metadata As IQueryFilter
			Dim pQueryFilter_HEM_SourceCitation As IQueryFilter
			Dim pQueryFilter_HEM_FC As IQueryFilter

			Dim pQueryFilter_NHD_Metadata As IQueryFilter
			Dim pQueryFilter_NHD_SourceCitation As IQueryFilter

			Dim pFeatureWorkspace As IFeatureWorkspace
			Dim pTable_HEM_Metadata As ITable
			Dim pTable_HEM_SourceCitation As ITable
			Dim pTable_HEM_Feature2Metadata As ITable

			Dim pTable_NHD_Metadata As ITable
			Dim pTable_NHD_SourceCitation As ITable
			Dim pTable_NHD_Feature2Metadata As ITable

			Dim cm As Integer = 0
			Dim lMetaID As Long = 0
			Dim sMetaPrcID As String
			Dim sSrceDataSetID As String

			pFeatureWorkspace = CType(pWksp, IFeatureWorkspace)
			pTable_HEM_Metadata = pFeatureWorkspace.OpenTable(c_sMetadata)
			pTable_HEM_SourceCitation = pFeatureWorkspace.OpenTable(c_sSrcCite)
			pTable_HEM_Feature2Metadata = pFeatureWorkspace.OpenTable(c_sFeat2Meta)
			pTable_NHD_Metadata = pFeatureWorkspace.OpenTable(c_sNHDMetadata)
			pTable_NHD_SourceCitation = pFeatureWorkspace.OpenTable(c_sNHDSrcCite)
			pTable_NHD_Feature2Metadata = pFeatureWorkspace.OpenTable(c_sNHDFeat2Meta)
			' All three insert cursors are buffered. The RowCount duplicate checks below count
			' only rows already stored, and these buffers are flushed only once the loop ends.
			pUpdateCursor_NHD_Metadata = pTable_NHD_Metadata.Insert(True)
			pUpdateCursor_NHD_SourceCitation = pTable_NHD_SourceCitation.Insert(True)
			pUpdateCursor_NHD_Feature2Metadata = pTable_NHD_Feature2Metadata.Insert(True)

			'if HEMFeatureToMetadata row doesn't exists add it to NHDFeatureToMetadata, HEMMetadata to NHDMetadata and HEMSourceCitation to NHDSourceCitation
			pTable_HEM_Feature2Metadata = pFeatureWorkspace.OpenTable(c_sFeat2Meta)
			pQueryFilter_HEM_FC = New QueryFilter
			' Doubling single quotes keeps an ID such as a'b from ending the SQL literal early.
			pQueryFilter_HEM_FC.WhereClause = "Permanent_Identifier = '" & Replace(sPermID, "'", "''") & "'"
			pCursor_HEM_Feature2Metadata = pTable_HEM_Feature2Metadata.Search(pQueryFilter_HEM_FC, True)
			pRow_HEM_Feature2Metadata = pCursor_HEM_Feature2Metadata.NextRow
			While pRow_HEM_Feature2Metadata IsNot Nothing
				lMetaID = 0
				' Assigning the field value to a String throws InvalidCastException when
				' Meta_ProcessID is DBNull. The handler shows the error and returns False.
				sMetaPrcID = pRow_HEM_Feature2Metadata.Value(pRow_HEM_Feature2Metadata.Fields.FindField("Meta_ProcessID"))

				'get related Metadata record that match the NHD
				pQueryFilter_HEM_Metadata = New QueryFilter
				pQueryFilter_HEM_Metadata.WhereClause = "Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
				pCursor_HEM_Metadata = pTable_HEM_Metadata.Search(pQueryFilter_HEM_Metadata, True)
				pRow_HEM_Metadata = pCursor_HEM_Metadata.NextRow
				' Only the first HEMMetadata row for a Meta_ProcessID is read. When none exists,
				' neither the link row nor the citations for that ID are copied.
				If pRow_HEM_Metadata IsNot Nothing Then
					pQueryFilter_NHD_Metadata = New QueryFilter
					pQueryFilter_NHD_Metadata.WhereClause = "Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
					cm = pTable_NHD_Metadata.RowCount(pQueryFilter_NHD_Metadata)
					' NHDMetadata gets a row only when none with this Meta_ProcessID is already
					' stored.
					If cm = 0 Then
						pRow_NHD_Metadata = pTable_NHD_Metadata.CreateRowBuffer
						If CopyHEMMetadataRow(pRow_HEM_Metadata, pRow_NHD_Metadata) = False Then Return False
						pUpdateCursor_NHD_Metadata.InsertRow(pRow_NHD_Metadata)
					End If

					Dim pRow_NHD_FeatureToMetadata As IRowBuffer
					Dim rowComplete_NHD_Feature2Metadata As IQueryFilter = New QueryFilterClass
					' A link row is skipped only when both Permanent_Identifier and Meta_ProcessID
					' already match an NHD row.
					rowComplete_NHD_Feature2Metadata.WhereClause = "Permanent_Identifier = '" & Replace(sPermID, "'", "''") & "' AND Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
					cm = pTable_NHD_Feature2Metadata.RowCount(rowComplete_NHD_Feature2Metadata)
					If cm = 0 Then
						pRow_NHD_FeatureToMetadata = pTable_NHD_Feature2Metadata.CreateRowBuffer
						pRow_NHD_FeatureToMetadata.Value(pRow_NHD_FeatureToMetadata.Fields.FindField("Permanent_Identifier")) =
						 pRow_HEM_Feature2Metadata.Value(pRow_HEM_Feature2Metadata.Fields.FindField("Permanent_Identifier"))
						pRow_NHD_FeatureToMetadata.Value(pRow_NHD_FeatureToMetadata.Fields.FindField("Meta_ProcessID")) =
						 pRow_HEM_Feature2Metadata.Value(pRow_HEM_Feature2Metadata.Fields.FindField("Meta_ProcessID"))
						lMetaID = pUpdateCursor_NHD_Feature2Metadata.InsertRow(pRow_NHD_FeatureToMetadata)
					End If

					pQueryFilter_HEM_SourceCitation = New QueryFilter
					pQueryFilter_HEM_SourceCitation.WhereClause = "Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
					pCursor_HEM_SourceCitation = pTable_HEM_SourceCitation.Search(pQueryFilter_HEM_SourceCitation, True)
					pRow_HEM_SourceCitation = pCursor_HEM_SourceCitation.NextRow
					Do While pRow_HEM_SourceCitation IsNot Nothing
						sSrceDataSetID = pRow_HEM_SourceCitation.Value(pRow_HEM_SourceCitation.Fields.FindField("Source_DatasetID"))
						pQueryFilter_NHD_SourceCitation = New QueryFilter
						' A citation is treated as present when both its Source_DatasetID and its
						' Meta_ProcessID match an NHD row.
						pQueryFilter_NHD_SourceCitation.WhereClause = "Source_DatasetID = '" & Replace(sSrceDataSetID, "'", "''") & "' AND Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
						cm = pTable_NHD_SourceCitation.RowCount(pQueryFilter_NHD_SourceCitation)
						If cm = 0 Then
							pRow_NHD_SourceCitation = pTable_NHD_SourceCitation.CreateRowBuffer
							If CopyHEMMetadataSourceCitationRow(pRow_HEM_SourceCitation, pRow_NHD_SourceCitation) = False Then Return False
							pUpdateCursor_NHD_SourceCitation.InsertRow(pRow_NHD_SourceCitation)
						End If

						pRow_HEM_SourceCitation = pCursor_HEM_SourceCitation.NextRow
					Loop

				End If

				If pCursor_HEM_SourceCitation IsNot Nothing Then ComReleaser.ReleaseCOMObject(pCursor_HEM_SourceCitation) : pCursor_HEM_SourceCitation = Nothing
				If pCursor_HEM_Metadata IsNot Nothing Then ComReleaser.ReleaseCOMObject(pCursor_HEM_Metadata) : pCursor_HEM_Metadata = Nothing
				pRow_HEM_Feature2Metadata = pCursor_HEM_Feature2Metadata.NextRow
			End While

			' Buffered inserts reach the tables only here. An exception earlier in the loop skips
			' these flushes.
			pUpdateCursor_NHD_Metadata.Flush()
			pUpdateCursor_NHD_SourceCitation.Flush()
			pUpdateCursor_NHD_Feature2Metadata.Flush()

			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally
			If pCursor_HEM_SourceCitation IsNot Nothing Then ComReleaser.ReleaseCOMObject(pCursor_HEM_SourceCitation)
			If pCursor_HEM_Metadata IsNot Nothing Then ComReleaser.ReleaseCOMObject(pCursor_HEM_Metadata)
			If pCursor_HEM_Feature2Metadata IsNot Nothing Then ComReleaser.ReleaseCOMObject(pCursor_HEM_Feature2Metadata)
			If pUpdateCursor_NHD_Metadata IsNot Nothing Then ComReleaser.ReleaseCOMObject(pUpdateCursor_NHD_Metadata)
			If pUpdateCursor_NHD_SourceCitation IsNot Nothing Then ComReleaser.ReleaseCOMObject(pUpdateCursor_NHD_SourceCitation)
			If pUpdateCursor_NHD_Feature2Metadata IsNot Nothing Then ComReleaser.ReleaseCOMObject(pUpdateCursor_NHD_Feature2Metadata)
		End Try
	End Function

	''CopyHEMToNHDRelatedMetadata - usually called from the edit listener on pTable = new HEMToNHDChanges with a list of edited HEMPermIDs/FC.
	''	Compares HEMFeature2Metadata with NHDFeature2Metadata adding new MetaProcessIDs, 
	''		copies HEMMetadata to NHDMetadata where the MetaProcessID is not present in NHDMetadata, 
	''		copies the HEMSourceCitation to NHDSourceCitation
	Public Sub CopyHEMToNHDRelatedMetadata(ByVal pList_ChangedHEMPermID As List(Of String), ByVal pFeatureWorkspace As IFeatureWorkspace)
		Try
			' An empty or missing list returns early. Without this, the helpers below would build
			' an IN ('') clause.
			If pList_ChangedHEMPermID Is Nothing OrElse pList_ChangedHEMPermID.Count < 1 Then Exit Sub

			Dim pTable_HEM_Ft2Meta As ITable = pFeatureWorkspace.OpenTable(c_sFeat2Meta)
			Dim pTable_NHD_Ft2Meta As ITable = pFeatureWorkspace.OpenTable(c_sNHDFeat2Meta)
			Dim pTable_HEM_Metadata As ITable = pFeatureWorkspace.OpenTable(c_sMetadata)
			Dim pTable_NHD_Metadata As ITable = pFeatureWorkspace.OpenTable(c_sNHDMetadata)
			Dim pTable_HEM_SourceCitation As ITable = pFeatureWorkspace.OpenTable(c_sSrcCite)
			Dim pTable_NHD_SourceCitation As ITable = pFeatureWorkspace.OpenTable(c_sNHDSrcCite)

			'1. Compare Feature2Metadata entries for HEM and NHD
			Dim pList_NewHEMFt2Meta As List(Of Feature2MetadataItem) = GetNewHEMFeatureToMetadataNotInNHD(pTable_HEM_Ft2Meta, pTable_NHD_Ft2Meta, pList_ChangedHEMPermID)

			' The order matters. Link rows are copied first. Then metadata is copied only for
			' Meta_ProcessIDs absent from NHDMetadata. Source citations are copied only for those
			' same new IDs, so an ID that already had NHD metadata gets no citations from this
			' path.
			If pList_NewHEMFt2Meta.Count > 0 Then
				'2. copy new HEM-NHD Ft2Meta rows from HEM-NHD
				Call CopyHEMToNHDFeatureToMetadata(pTable_NHD_Ft2Meta, pList_NewHEMFt2Meta)

				'3. copy HEM Metadata - pList_NewHEMFt2Meta MetadataProcessID
				'Get all the new distinct meta process ids for the new HEM Metadata records
				Dim pList_MetaProcessID_HEM_New As List(Of String) = GetNewHEMMetaProcessIDsNotInNHD(pTable_NHD_Metadata, pList_NewHEMFt2Meta)
				If pList_MetaProcessID_HEM_New.Count > 0 Then
					Call CopyHEMToNHDMetadata(pTable_HEM_Metadata, pTable_NHD_Metadata, pList_MetaProcessID_HEM_New)

					'4.	use list of NewHEMMetaProcessIDs, find HEMSourceCitation rows copy to NHDSourceCitation
					Call CopyHEMToNHDSourceCitation(pTable_HEM_SourceCitation, pTable_NHD_SourceCitation, pList_MetaProcessID_HEM_New)
				End If
			End If
		Catch ex As Exception
			' Unlike most functions in this module, this one shows no message. It wraps the error
			' and rethrows, so the caller must handle it.
			Throw New ApplicationException("Unable to copy related Metadata from HEM to NHD.", ex)
		End Try
	End Sub

	''' <summary>
	''' MapFieldIndices() is used to find matching fields between source and target tables and pass back a dictionary of their indexes.
	''' </summary>
	''' <param name="pTable1">Source ITable</param>
	''' <param name="pTable2">Target ITable</param>
	''' <returns>Dictionary where the Key is the source Field Index and the match target Field Index goes into the Value</returns>
	''' <remarks>The Target table is assumed to be a subset or in some cases equal to the source table.</remarks>
	Public Function MapFieldIndices(ByVal pTable1 As ITable, ByVal pTable2 As ITable) As Dictionary(Of Integer, Integer)
		Dim dct_indices As New Dictionary(Of Integer, Integer)
		Dim ifld_idx As Integer = 0
		Dim sNameTable1 As String, sNameTable2 As String

		Try
			sNameTable1 = CType(pTable1, IDataset).Name
			sNameTable2 = CType(pTable2, IDataset).Name

			For i As Integer = 0 To pTable1.Fields.FieldCount - 1
				Dim fldName As String = pTable1.Fields.Field(i).Name
				' String.Equals is ordinal and case-sensitive and is not affected by Option
				' Compare Text. Only a field named exactly "OBJECTID" is skipped; "ObjectID" would
				' be mapped. Example: source fields 0 OBJECTID, 1 A, 2 B and target fields 0
				' OBJECTID, 1 B give {2 → 1}.
				If fldName.Equals("OBJECTID") Then Continue For
				ifld_idx = pTable2.FindField(fldName)
				If ifld_idx > -1 Then
					dct_indices.Add(i, ifld_idx)
				End If
			Next
		Catch ex As Exception
			Throw New ApplicationException(String.Format("Unable to map field indices between {0} and {1}", sNameTable1, sNameTable2), ex)
		End Try

		Return dct_indices
	End Function

	''' <summary>
	''' Copy values from pMetadataRowToCopy to pNewMetadataRowBuffer
	''' </summary>
	''' <param name="pMetadataRowToCopy">IRow Metadata row</param>
	''' <param name="pNewMetadataRowBuffer">IRowBuffer Metadata row buffer</param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Public Function CopyHEMMetadataRow(ByVal pMetadataRowToCopy As IRow, ByRef pNewMetadataRowBuffer As IRowBuffer) As Boolean
		Try
			' Every field named below must exist in both tables. A FindField of -1 throws, the
			' error is shown, and False is returned.
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("Meta_ProcessID")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("Meta_ProcessID"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("ProcessDescription")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("ProcessDescription"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("ProcessDate")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("ProcessDate"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("AttributeAccuracyReport")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("AttributeAccuracyReport"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("LogicalConsistencyReport")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("LogicalConsistencyReport"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("CompletenessReport")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("CompletenessReport"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("HorizPositionalAccuracyReport")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("HorizPositionalAccuracyReport"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("VertPositionalAccuracyReport")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("VertPositionalAccuracyReport"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("MetadataStandardName")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("MetadataStandardName"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("MetadataStandardVersion")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("MetadataStandardVersion"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("MetadataDate")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("MetadataDate"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("DataSetCredit")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("DataSetCredit"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("ContactOrganization")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("ContactOrganization"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("AddressType")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("AddressType"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("Address")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("Address"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("City")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("City"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("StateOrProvince")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("StateOrProvince"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("PostalCode")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("PostalCode"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("ContactVoiceTelephone")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("ContactVoiceTelephone"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("ContactInstructions")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("ContactInstructions"))
			pNewMetadataRowBuffer.Value(pNewMetadataRowBuffer.Fields.FindField("ContactEmailAddress")) =
			 pMetadataRowToCopy.Value(pMetadataRowToCopy.Fields.FindField("ContactEmailAddress"))

			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally

		End Try
	End Function

	''' <summary>
	''' Copy values from pSourceCitationRowToCopy to pNewSourceCitationRowBuffer
	''' </summary>
	''' <param name="pSourceCitationRowToCopy">IRow sourceCitation row</param>
	''' <param name="pNewSourceCitationRowBuffer">IRowBuffer sourceCitation row buffer</param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Public Function CopyHEMMetadataSourceCitationRow(ByVal pSourceCitationRowToCopy As IRow, ByRef pNewSourceCitationRowBuffer As IRowBuffer) As Boolean
		Try
			' As with metadata rows, each field listed must exist in both tables, or the copy
			' returns False after showing the error.
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("Source_DatasetID")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("Source_DatasetID"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("Title")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("Title"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("SourceCitationAbbreviation")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("SourceCitationAbbreviation"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("Originator")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("Originator"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("PublicationDate")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("PublicationDate"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("BeginningDate")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("BeginningDate"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("EndingDate")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("EndingDate"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("SourceContribution")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("SourceContribution"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("SourceScaleDenominator")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("SourceScaleDenominator"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("TypeofSourceMedia")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("TypeofSourceMedia"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("CalendarDate")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("CalendarDate"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("SourceCurrentnessReference")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("SourceCurrentnessReference"))
			pNewSourceCitationRowBuffer.Value(pNewSourceCitationRowBuffer.Fields.FindField("Meta_ProcessID")) =
			 pSourceCitationRowToCopy.Value(pSourceCitationRowToCopy.Fields.FindField("Meta_ProcessID"))

			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally

		End Try
	End Function

	''' <summary>
	''' Copy values from NHDMultiRouteLine row to HEMMultiRouteLine row
	''' </summary>
	''' <param name="pMRLRowToCopy">IRow to be copied from</param>
	''' <param name="pNewMRLRowBuffer">IRowBuffer to be copied new values to</param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Public Function CopyMultiRouteLineRow(ByVal pMRLRowToCopy As IRow, ByRef pNewMRLRowBuffer As IRowBuffer) As Boolean
		Try
			pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("ReachCode")) = pMRLRowToCopy.Value(pMRLRowToCopy.Fields.FindField("ReachCode"))
			'needed to check for a date like 1899 or any date before 1752 - but C# was more graceful than VBA casting 1899 to a date type
			Dim dt As Object = pMRLRowToCopy.Value(pMRLRowToCopy.Fields.FindField("ReachSMDate"))
			' Same rule as in CopyFeature: a missing date or Date.MinValue becomes DBNull when the
			' target allows null, and Date.MinValue otherwise.
			If dt IsNot Nothing AndAlso dt IsNot System.DBNull.Value AndAlso Not DateTime.Equals(Convert.ToDateTime(dt), Date.MinValue) Then
				pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("ReachSMDate")) = dt
			Else
				'This fix allows a HEM Edit session to save 
				If pNewMRLRowBuffer.Fields.Field(pNewMRLRowBuffer.Fields.FindField("ReachSMDate")).IsNullable Then
					pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("ReachSMDate")) = DBNull.Value
				Else
					pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("ReachSMDate")) = Date.MinValue
				End If
			End If
			pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("FMeasure")) = pMRLRowToCopy.Value(pMRLRowToCopy.Fields.FindField("FMeasure"))
			pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("TMeasure")) = pMRLRowToCopy.Value(pMRLRowToCopy.Fields.FindField("TMeasure"))
			pNewMRLRowBuffer.Value(pNewMRLRowBuffer.Fields.FindField("Permanent_Identifier")) = pMRLRowToCopy.Value(pMRLRowToCopy.Fields.FindField("Permanent_Identifier"))
			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally

		End Try
	End Function

	Public Sub GetSupportVersions()
		Try
			' The list is replaced with an empty one before anything is read. If reading fails,
			' List_SupportVersion is left empty rather than Nothing, so IsValidNHDCheckout will
			' not call this again and will report that no versions could be obtained.
			List_SupportVersion = New List(Of String)
			' The manifest resource name is ROOTASSEMBLYNAME & "." & CONFIGXML, giving
			' "VELVATEC.EVVALIN.DORDEZO.ConfigurationSchema.xml". The XML must be embedded under
			' exactly that name. If it is missing, GetManifestResourceStream returns Nothing, the
			' StreamReader constructor throws ArgumentNullException, and the handler below turns
			' that into an ApplicationException.
			Dim Configlines As String
			Using srConfig As New System.IO.StreamReader(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(ROOTASSEMBLYNAME & "." & CONFIGXML))
				Configlines = srConfig.ReadToEnd
			End Using
			Dim xmldoc As New XmlDocument
			xmldoc.LoadXml(Configlines)
			Dim nList As XmlNodeList = xmldoc.GetElementsByTagName("SupportSchemaVersions")
			' Only the first SupportSchemaVersions element is read. Its child nodes supply the
			' versions, and any further elements with that tag are ignored.
			If nList Is Nothing OrElse nList.Count.Equals(0) Then Exit Sub

			'loop through nodes
			Dim collXmlNode As IEnumerable(Of XmlNode) = nList(0).ChildNodes.Cast(Of Object).Select(Function(pValue) CType(pValue, XmlNode))
			' The blank test trims the attribute, but the value is stored untrimmed. A
			' versionnumber of " 2.0 " is kept with its spaces and will only match a
			' ParameterValue that has the same spaces.
			For Each nl In From pValue In collXmlNode Where pValue.Attributes("versionnumber") IsNot Nothing AndAlso Not String.IsNullOrEmpty(pValue.Attributes("versionnumber").Value.Trim)
				Dim sVersion As String = nl.Attributes("versionnumber").Value

				' List.Contains compares strings exactly, so "2.0" and "2.00" are both kept as
				' separate versions.
				If List_SupportVersion.Contains(sVersion) = False Then List_SupportVersion.Add(sVersion)
			Next nl

		Catch ex As Exception
			Throw New ApplicationException("Unable to obtain the HEM Support Schema versions.")
		End Try
	End Sub

	''' <summary>
	''' GetNewHEMFeatureToMetadataNotInNHD() compares the input List(Of Feature2MetadataItem) against NHDFeature2Metadata records by PermanentID and MetaProcessID.
	''' </summary>
	''' <param name="pTable_HEMFt2Metadata"></param>
	''' <param name="pTable_NHDFt2Metadata"></param>
	''' <param name="pList_ChangedHEMPermID"></param>
	''' <returns>List of new HEMFeatureToMetadata rows relative to the PermIDs, returns empty list if it can't find anything or error</returns>
	''' <remarks>pList_ChangedHEMFeatures may have many duplicate PermIDs and all PermIDs are in this list.</remarks>
	Private Function GetNewHEMFeatureToMetadataNotInNHD(ByVal pTable_HEMFt2Metadata As ITable, ByVal pTable_NHDFt2Metadata As ITable,
														ByVal pList_ChangedHEMPermID As List(Of String)) As List(Of Feature2MetadataItem)
		Dim lst_NewHEMFt2Meta As New List(Of Feature2MetadataItem)
		Dim lst_HEMFt2Meta As List(Of Feature2MetadataItem)
		Dim lst_NHDFt2Meta As List(Of Feature2MetadataItem)

		Try
			'find the HEMFeature2Metadata records in the input list
			'note, the input list may contain multiple Meta_ProcessIDs
			lst_HEMFt2Meta = GetFeature2MetadataRecords(pTable_HEMFt2Metadata, pList_ChangedHEMPermID)
			' Except returns the HEM items that the comparer does not find in the NHD list. It
			' also removes duplicates within the HEM list, so each distinct pair is inserted into
			' NHD only once.
			If lst_HEMFt2Meta.Count > 0 Then
				'find the NHDFeature2Metadata records from the same Permanent Identifiers
				lst_NHDFt2Meta = GetFeature2MetadataRecords(pTable_NHDFt2Metadata, pList_ChangedHEMPermID)

				'find the difference between the HEM records and the corresponding NHD records
				lst_NewHEMFt2Meta = lst_HEMFt2Meta.Except(lst_NHDFt2Meta, New Feature2MetadataItemComparer).ToList
			End If
		Catch ex As Exception
			Throw New ApplicationException("Unable to obtain new HEMFeatureToMetadata rows.", ex)
		End Try
		Return lst_NewHEMFt2Meta
	End Function

	''' <summary>
	''' CopyHEMToNHDFeatureToMetadata()
	''' </summary>
	''' <param name="pTable_NHDFt2Metadata"></param>
	''' <param name="pList_HEMFt2Metadata"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CopyHEMToNHDFeatureToMetadata(ByVal pTable_NHDFt2Metadata As ITable,
												   ByVal pList_HEMFt2Metadata As List(Of Feature2MetadataItem)) As Boolean
		Dim bCopied As Boolean = False
		Dim ifldFt2MetaPermID As Integer, ifldFt2MetaMetaProcessID As Integer

		Try
			' The field indices are resolved once for every row. A missing field gives -1, so the
			' first Value assignment throws.
			ifldFt2MetaPermID = pTable_NHDFt2Metadata.FindField("PERMANENT_IDENTIFIER")
			ifldFt2MetaMetaProcessID = pTable_NHDFt2Metadata.FindField("META_PROCESSID")

			Using comReleaser As New ComReleaser
				Dim pInsertCursorFt2Meta As ICursor = pTable_NHDFt2Metadata.Insert(True)
				comReleaser.ManageLifetime(pInsertCursorFt2Meta)
				Dim icntr As Integer = 0

				For Each h2m As Feature2MetadataItem In pList_HEMFt2Metadata
					Dim pRowBufferH2M As IRowBuffer = pTable_NHDFt2Metadata.CreateRowBuffer()

					' The Nothing test maps a missing ID to DBNull. Items produced by
					' GetFeature2MetadataRecords hold "" for null instead, so those are written as
					' empty strings.
					pRowBufferH2M.Value(ifldFt2MetaPermID) = If(h2m.PermID IsNot Nothing, h2m.PermID, DBNull.Value)
					pRowBufferH2M.Value(ifldFt2MetaMetaProcessID) = If(h2m.MetaProcessID IsNot Nothing, h2m.MetaProcessID, DBNull.Value)

					pInsertCursorFt2Meta.InsertRow(pRowBufferH2M)
					icntr += 1
					' Flushes every 1000 inserts to keep the buffer bounded. Example: 2500 rows
					' flush at 1000 and 2000, and the last 500 go at the final Flush.
					If icntr > 0 AndAlso icntr Mod 1000 = 0 Then
						Call pInsertCursorFt2Meta.Flush()
					End If
					comReleaser.ReleaseCOMObject(pRowBufferH2M)
				Next

				Call pInsertCursorFt2Meta.Flush()
			End Using

			bCopied = True
		Catch ex As Exception
			Throw New ApplicationException("Unable to copy FeatureToMetadata records from HEM to NHD.", ex)
		End Try
		Return bCopied
	End Function

	''' <summary>
	''' For the list of distinct new MetaProcessIDs find the HEMMetadata rows and copy any not already present in the NHD by MetaProcessID check.
	''' </summary>
	''' <param name="pTable_HEMMetadata">ITable</param>
	''' <param name="pTable_NHDMetadata">ITable</param>
	''' <param name="pList_MetaProcessID_New">List(Of String)</param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Private Function CopyHEMToNHDMetadata(ByVal pTable_HEMMetadata As ITable, ByVal pTable_NHDMetadata As ITable,
										  ByVal pList_MetaProcessID_New As List(Of String)) As Boolean
		Dim bCopied As Boolean = False
		Dim qfMetadata As New QueryFilterClass
		Dim icntr As Integer = 0, dct_idx As Dictionary(Of Integer, Integer), sMetaProcIDIN As String
		Dim curMetadata_HEM As ICursor, curMetadata_NHD As ICursor, rmd_HEM As IRow, rmd_NHD As IRowBuffer

		Try
			' An empty or missing list exits with False (bCopied's initial value) without
			' querying.
			If pList_MetaProcessID_New Is Nothing OrElse pList_MetaProcessID_New.Count < 1 Then Exit Function

			'Map the field indices between the tables
			dct_idx = MapFieldIndices(pTable_HEMMetadata, pTable_NHDMetadata)

			'Convert List(Of String) to string s
			sMetaProcIDIN = String.Join("','", pList_MetaProcessID_New.Select(Function(s) Replace(s, "'", "''")).ToArray())
			qfMetadata.WhereClause = String.Format("META_PROCESSID IN ('{0}')", sMetaProcIDIN)

			Using comReleaser As New ComReleaser
				' A non-recycling cursor gives each row its own object. Each row is released
				' explicitly once it has been copied.
				curMetadata_HEM = pTable_HEMMetadata.Search(qfMetadata, False)
				curMetadata_NHD = pTable_NHDMetadata.Insert(True)
				comReleaser.ManageLifetime(curMetadata_HEM)
				comReleaser.ManageLifetime(curMetadata_NHD)

				rmd_HEM = curMetadata_HEM.NextRow()
				icntr = 0
				While rmd_HEM IsNot Nothing
					rmd_NHD = pTable_NHDMetadata.CreateRowBuffer()

					' Only fields whose names exist in both tables are copied. Every HEM row with
					' a listed ID is inserted, so HEM rows sharing an ID are each inserted.
					For Each kvp As KeyValuePair(Of Integer, Integer) In dct_idx
						rmd_NHD.Value(kvp.Value) = rmd_HEM.Value(kvp.Key)
					Next

					curMetadata_NHD.InsertRow(rmd_NHD)
					icntr += 1
					If icntr > 0 AndAlso icntr Mod 1000 = 0 Then
						Call curMetadata_NHD.Flush()
					End If
					comReleaser.ReleaseCOMObject(rmd_NHD)
					comReleaser.ReleaseCOMObject(rmd_HEM)
					rmd_HEM = curMetadata_HEM.NextRow()
				End While

				Call curMetadata_NHD.Flush()
			End Using

			bCopied = True
		Catch ex As Exception
			Throw New ApplicationException("Unable to copy Metadata records from HEM To NHD.", ex)
		End Try
		Return bCopied
	End Function

	''' <summary>
	''' For the list of new HEM Meta_ProcessIDs find the HEMSourceCitation rows and copy.
	''' </summary>
	''' <param name="pTable_HEMSourceCitation">ITable</param>
	''' <param name="pTable_NHDSourceCitation">ITable</param>
	''' <param name="pList_MetaProcessID_HEM_New">List(Of String)</param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Private Function CopyHEMToNHDSourceCitation(ByVal pTable_HEMSourceCitation As ITable, ByVal pTable_NHDSourceCitation As ITable,
											    ByVal pList_MetaProcessID_HEM_New As List(Of String)) As Boolean
		Dim bCopied As Boolean = False
		Dim qfSourceCitation As New QueryFilterClass
		Dim icntr As Integer = 0, dct_idx As Dictionary(Of Integer, Integer), sMetaPrcID As String
		Dim curSourceCit_HEM As ICursor, curSourceCit_NHD As ICursor, rsc_HEM As IRow, rsc_NHD As IRowBuffer

		Try
			'Map the field indices between the tables
			dct_idx = MapFieldIndices(pTable_HEMSourceCitation, pTable_NHDSourceCitation)

			'Convert List(Of String) to string s
			sMetaPrcID = String.Join("','", pList_MetaProcessID_HEM_New.Select(Function(s) Replace(s, "'", "''")).ToArray())
			qfSourceCitation.WhereClause = String.Format("META_PROCESSID IN ('{0}')", sMetaPrcID)

			Using comReleaser As New ComReleaser
				curSourceCit_HEM = pTable_HEMSourceCitation.Search(qfSourceCitation, False)
				curSourceCit_NHD = pTable_NHDSourceCitation.Insert(True)
				comReleaser.ManageLifetime(curSourceCit_HEM)
				comReleaser.ManageLifetime(curSourceCit_NHD)

				rsc_HEM = curSourceCit_HEM.NextRow()
				icntr = 0
				While rsc_HEM IsNot Nothing
					rsc_NHD = pTable_NHDSourceCitation.CreateRowBuffer()

					For Each kvp As KeyValuePair(Of Integer, Integer) In dct_idx
						rsc_NHD.Value(kvp.Value) = rsc_HEM.Value(kvp.Key)
					Next

					curSourceCit_NHD.InsertRow(rsc_NHD)
					icntr += 1
					If icntr > 0 AndAlso icntr Mod 1000 = 0 Then
						Call curSourceCit_NHD.Flush()
					End If
					comReleaser.ReleaseCOMObject(rsc_NHD)
					comReleaser.ReleaseCOMObject(rsc_HEM)
					rsc_HEM = curSourceCit_HEM.NextRow()
				End While
				Call curSourceCit_NHD.Flush()
			End Using

			bCopied = True
		Catch ex As Exception
			Throw New ApplicationException("Unable to copy SourceCitation records from HEM to NHD.", ex)
		End Try
		Return bCopied
	End Function

	''' <summary>
	''' Return a List(Of Feature2MetadataItem) where the FeatureClass table PermanentIdentifier = List(Of String) PermID
	''' </summary>
	''' <param name="pTable">ITable FeatureToMetadata table</param>
	''' <param name="pList_PermID">List(Of String) Permanent_Identifiers</param>
	''' <returns>List(Of Feature2MetadataItem)</returns>
	''' <remarks></remarks>
	Private Function GetFeature2MetadataRecords(ByVal pTable As ITable, ByVal pList_PermID As List(Of String)) As List(Of Feature2MetadataItem)
		Dim lst_Ft2Meta As New List(Of Feature2MetadataItem)
		Dim s_PermIDs As String, s_where As String, qf As New QueryFilterClass
		Dim i_PermID As Integer, i_MetaProcessID As Integer, s_table As String

		Try
			s_table = CType(pTable, IDataset).Name
			i_PermID = pTable.FindField("PERMANENT_IDENTIFIER") : i_MetaProcessID = pTable.FindField("META_PROCESSID")
			' Duplicate PermIDs in the input, which the remarks allow, only repeat values inside
			' the IN list and do not duplicate the result rows.
			s_PermIDs = String.Join("','", pList_PermID.Select(Function(s) Replace(s, "'", "''")).ToArray()) : s_where = String.Format("PERMANENT_IDENTIFIER in ('{0}')", s_PermIDs)
			qf.WhereClause = s_where

			Using comReleaser As New ComReleaser
				Dim curTable As ICursor = pTable.Search(qf, False), rTable As IRow, s_PermID As String, s_MetaProcID As String
				comReleaser.ManageLifetime(curTable)
				rTable = curTable.NextRow()
				While rTable IsNot Nothing
					' ToString turns a DBNull value into "". Items built here therefore never hold
					' Nothing, and null IDs arrive as empty strings.
					s_PermID = rTable.Value(i_PermID).ToString : s_MetaProcID = rTable.Value(i_MetaProcessID).ToString
					Dim ft2meta As New Feature2MetadataItem(s_PermID, s_MetaProcID)
					lst_Ft2Meta.Add(ft2meta)
					comReleaser.ReleaseCOMObject(rTable)
					rTable = curTable.NextRow()
				End While
			End Using
		Catch ex As Exception
			Throw New ApplicationException(String.Format("Unable to get rows from table {0}.", s_table), ex)
		End Try

		Return lst_Ft2Meta
	End Function

	''' <summary>
	''' Find the new MetaProcessIDs in the List(Of Feature2MetadataItem) List(Of Feature2MetadataItem) that aren't in NHD
	''' </summary>
	''' <param name="pTable_NHDMetadata">ITable</param>
	''' <param name="pList_HEMFt2Metadata_New">List(Of Feature2MetadataItem)</param>
	''' <returns>List(Of String)</returns>
	''' <remarks></remarks>
	Private Function GetNewHEMMetaProcessIDsNotInNHD(ByVal pTable_NHDMetadata As ITable, ByVal pList_HEMFt2Metadata_New As List(Of Feature2MetadataItem)) As List(Of String)
		Dim lst_DistinctNewMetaProcessIDs As New List(Of String)
		Dim lst_NHDMetadata As List(Of String)
		Dim lst_NewHEMMetaProcessIDs As List(Of String)

		Try
			'get the distinct metaprocess IDs and find which ones arent already in HEM
			lst_NewHEMMetaProcessIDs = pList_HEMFt2Metadata_New.Select(Function(x) x.MetaProcessID).Distinct.ToList

			'get the matching NHDMeta rows
			lst_NHDMetadata = GetMetadataRecords(pTable_NHDMetadata, lst_NewHEMMetaProcessIDs)
			' Except uses ordinal string equality and removes duplicates, so IDs that differ only
			' in letter case are both treated as new.
			lst_DistinctNewMetaProcessIDs = lst_NewHEMMetaProcessIDs.Except(lst_NHDMetadata).ToList
		Catch ex As Exception
			Throw New ApplicationException("Unable to obtain new HEM Meta_ProcessIDs.", ex)
		End Try

		GetNewHEMMetaProcessIDsNotInNHD = lst_DistinctNewMetaProcessIDs
	End Function

	''' <summary>
	''' Return a list of Metadata table MetaProcessIDs
	''' </summary>
	''' <param name="pTable">ITable</param>
	''' <param name="pList_MetaProcessID">List(Of String)</param>
	''' <returns>List(Of String) of MetaProcessIDs that are present in pList_MetaProcessID</returns>
	''' <remarks></remarks>
	Private Function GetMetadataRecords(ByVal pTable As ITable, ByVal pList_MetaProcessID As List(Of String)) As List(Of String)
		Dim lst_NHDMetadata As New List(Of String)
		Dim s_MetaProcID As String, s_where As String, qf As New QueryFilterClass, i_MetaProcessID As Integer, s_table As String

		Try
			s_table = CType(pTable, IDataset).Name : i_MetaProcessID = pTable.FindField("META_PROCESSID")
			s_MetaProcID = String.Join("','", pList_MetaProcessID.Select(Function(s) Replace(s, "'", "''")).ToArray()) : s_where = String.Format("META_PROCESSID in ('{0}')", s_MetaProcID)
			qf.WhereClause = s_where

			Using comReleaser As New ComReleaser
				Dim curTable As ICursor = pTable.Search(qf, False), rTable As IRow
				comReleaser.ManageLifetime(curTable)
				rTable = curTable.NextRow()
				While rTable IsNot Nothing
					Dim s_MetaProcessIDNHD As String = rTable.Value(i_MetaProcessID).ToString
					' Several NHD rows may share a Meta_ProcessID, and each ID is returned once.
					If lst_NHDMetadata.Contains(s_MetaProcessIDNHD) = False Then lst_NHDMetadata.Add(s_MetaProcessIDNHD)
					comReleaser.ReleaseCOMObject(rTable)
					rTable = curTable.NextRow()
				End While
			End Using
		Catch ex As Exception
			Throw New ApplicationException(String.Format("Unable to get rows from table {0}.", s_table), ex)
		End Try

		Return lst_NHDMetadata
	End Function

	''' <summary>
	''' Removes all records in Metadata, FeatureToMetadata and SourceCitation tables whose Meta_ProcessID correspond to tracking table.
	''' </summary>
	''' <param name="pWorkspace">IWorkspace to target</param>
	''' <returns>Boolean identifying success/failure</returns>
	''' <remarks>Called from pipeline #6 as part of cleanup process on disconnected user checkout.</remarks>
	Public Function RemoveHEMMetadataToNHD(ByVal pWorkspace As IWorkspace) As Boolean
		Dim pFeatureWorkspace As IFeatureWorkspace
		Dim pTable_HEM_Metadata As ITable
		Dim pTable_HEM_Feature2Metadata As ITable
		Dim pTable_NHD_Metadata As ITable
		Dim pTable_NHD_SourceCitation As ITable
		Dim pTable_NHD_Feature2Metadata As ITable
		Dim pQueryFilter As IQueryFilter
		Dim pCursor As ICursor
		Dim pRow As IRow
		Dim sMetaPrcID As String
		Dim sWhereClause As String
		Dim pRow_NHD_FeatureToMetadata As IRow
		Dim pCursor_NHD_FeatureToMetadata As ICursor
		Dim pQueryFilt_NHD_Metadata As IQueryFilter
		Dim pQueryFilt_NHD_SrcCitations As IQueryFilter
		Dim pQueryFilt_NHD_FeatureToMetadata As IQueryFilter

		Try
			pFeatureWorkspace = CType(pWorkspace, IFeatureWorkspace)

			pTable_HEM_Metadata = pFeatureWorkspace.OpenTable(c_sMetadata)
			pTable_HEM_Feature2Metadata = pFeatureWorkspace.OpenTable(c_sFeat2Meta)

			pTable_NHD_Metadata = pFeatureWorkspace.OpenTable(c_sNHDMetadata)
			pTable_NHD_SourceCitation = pFeatureWorkspace.OpenTable(c_sNHDSrcCite)
			pTable_NHD_Feature2Metadata = pFeatureWorkspace.OpenTable(c_sNHDFeat2Meta)

			pQueryFilter = New QueryFilter
			' Every HEMMetadata Meta_ProcessID drives deletions from the NHD tables. Citations go
			' first, then metadata, then link rows. The HEM tables themselves are left untouched.
			pQueryFilter.WhereClause = "Meta_ProcessID is not null"
			' This is a recycling cursor over HEMMetadata. Deletions happen only in the NHD
			' tables, so the rows being read are not affected.
			pCursor = pTable_HEM_Metadata.Search(pQueryFilter, True)
			pRow = pCursor.NextRow

			While pRow IsNot Nothing
				sMetaPrcID = pRow.Value(pRow.Fields.FindField("Meta_ProcessID"))

				pQueryFilt_NHD_SrcCitations = New QueryFilterClass
				pQueryFilt_NHD_SrcCitations.WhereClause = "Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
				' Citations and metadata are counted before deletion, while link rows are deleted
				' without a count.
				If pTable_NHD_SourceCitation.RowCount(pQueryFilt_NHD_SrcCitations) > 0 Then
					pTable_NHD_SourceCitation.DeleteSearchedRows(pQueryFilt_NHD_SrcCitations)
				End If
				pQueryFilt_NHD_SrcCitations = Nothing

				pQueryFilt_NHD_Metadata = New QueryFilterClass
				pQueryFilt_NHD_Metadata.WhereClause = "Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
				If pTable_NHD_Metadata.RowCount(pQueryFilt_NHD_Metadata) > 0 Then
					pTable_NHD_Metadata.DeleteSearchedRows(pQueryFilt_NHD_Metadata)
				End If
				pQueryFilt_NHD_Metadata = Nothing

				pQueryFilt_NHD_FeatureToMetadata = New QueryFilterClass
				pQueryFilt_NHD_FeatureToMetadata.WhereClause = "Meta_ProcessID = '" & Replace(sMetaPrcID, "'", "''") & "'"
				pCursor_NHD_FeatureToMetadata = Nothing
				GC.Collect()
				pTable_NHD_Feature2Metadata.DeleteSearchedRows(pQueryFilt_NHD_FeatureToMetadata)

				pRow = pCursor.NextRow
			End While
			pCursor = Nothing
			GC.Collect()
			Return True
		Catch comEx As System.Runtime.InteropServices.COMException
			mdlShared.showErrorMessage(True, comEx, "COM Error.", Nothing)
			Return False
		Catch ex As Exception
			mdlShared.showErrorMessage(True, ex, "HEM Error", Nothing)
			Return False
		Finally
			pFeatureWorkspace = Nothing
			pTable_HEM_Metadata = Nothing
			pQueryFilter = Nothing
			pCursor = Nothing
			pRow = Nothing
			sMetaPrcID = Nothing
			sWhereClause = Nothing
			pTable_HEM_Feature2Metadata = Nothing
			pRow_NHD_FeatureToMetadata = Nothing
			pQueryFilt_NHD_FeatureToMetadata = Nothing
			pCursor_NHD_FeatureToMetadata = Nothing
			pTable_NHD_Metadata = Nothing
			pQueryFilt_NHD_Metadata = Nothing
			pTable_NHD_SourceCitation = Nothing
			pQueryFilt_NHD_SrcCitations = Nothing
			pTable_NHD_Feature2Metadata = Nothing
			GC.Collect()
		End Try
	End Function

End Module
