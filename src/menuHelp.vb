' Defines a menu captioned "Help" that holds two commands, looked up by ProgID. It also adds its
' COM class to the MxCommandBars component category during COM registration and removes it during
' unregistration.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs

<ComClass(menuHelp.ClassId, menuHelp.InterfaceId, menuHelp.EventsId), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.menuHelp")> _
Public NotInheritable Class menuHelp
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseMenu

	''' <summary>
	''' The ComClass attribute takes these GUIDs, and ClassId is the CLSID that the category
	''' registration writes under.
	''' </summary>
	Public Const ClassId As String = "3C5DD83E-DE80-4794-AE13-5DFA505558AD"
	Public Const InterfaceId As String = "AAE8A18D-493A-4373-86AC-FF4AF0D17AF1"
	Public Const EventsId As String = "BC6AB815-618A-4ED9-809E-A275AF25A523"

	Public Sub New()
		MyBase.New()

		' Entries are added by ProgID, so the matching command classes must be registered with COM
		' for them to resolve.
		AddItem("VELVATEC.EVVALIN.DORDEZO.commandHelp")
        AddItem("VELVATEC.EVVALIN.DORDEZO.commandAbout")
    End Sub
	
	'abstract MenuDef property from base class MenuDef
	Public Overrides ReadOnly Property Caption As String
		Get
			Return "Help"
		End Get
	End Property
	Public Overrides ReadOnly Property Name As String
		Get
			Return "menuHelp"
		End Get
	End Property
	
#Region "Component Category Registration"
	
	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		ArcGISCategoryRegistration(registerType)
	End Sub
	<ComUnregisterFunction(), ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' Doubled braces give literal braces, so a GUID yields the key
		' HKEY_CLASSES_ROOT\CLSID\{guid}.
		Dim thisKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(thisKey)
	End Sub
	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		' This builds the same key as registration, so unregistration removes exactly the category
		' entry that was added.
		Dim thisKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(thisKey)
	End Sub
	
#End Region
End Class
