' Defines the "Edit Tools" menu for ArcGIS as a COM-visible class. The host reads Caption, Name
' and ItemCount, then calls GetItemInfo for each position to learn which registered ProgID fills
' that slot. Each of the 14 positions maps to a fixed command or tool ProgID, and the Group flag
' marks where a new group begins. The ComClass attribute fixes the class, interface and event
' GUIDs and the ProgId under which COM registers the menu.
Imports System.Runtime.InteropServices

''' <summary>
''' The three GUIDs are the class, interface and event IDs in that order, and changing them or the
''' ProgId breaks existing COM registrations and anything that refers to the menu by them.
''' </summary>
<ComClass("266DB526-4386-40D2-9FD9-D2B2CD179946", "AD355B71-209D-4D42-9821-BA79847E2617", "FB3E4305-96A5-46AF-AF50-12E1008D4910"), _
 ProgId("VELVATEC.EVVALIN.DORDEZO.clsCmdEditTools")> _
Public Class clsCmdEditTools
    Implements ESRI.ArcGIS.SystemUI.IMenuDef

    ''' <summary>
    ''' COM creation of a ComClass requires this public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Caption
        Get
            Caption = "Edit Tools"
        End Get
    End Property

    ''' <summary>
    ''' This count must equal the number of Case branches in GetItemInfo (positions 0 to 13),
    ''' because a larger count would ask for slots that get no ID and a smaller one would hide the
    ''' last items.
    ''' </summary>
    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IMenuDef.ItemCount
        Get
            ItemCount = 14
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Name
        Get
            Name = "HEM Edit Tools"
        End Get
    End Property

    ''' <summary>
    ''' pos is zero-based, and a value outside 0 to 13 matches no Case and leaves itemDef untouched.
    ''' Group True starts a new group, so group breaks fall before positions 3, 6, 8, 10, 11, 12 and
    ''' 13.
    ''' </summary>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IMenuDef.GetItemInfo
        Select Case pos
            Case 0
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsClearElements"
                itemDef.Group = False
            Case 1
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsToolSnapEnvironment"
                itemDef.Group = False
            Case 2
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsCmdSelectbySelection"
                itemDef.Group = False
            Case 3
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsToolSyncEvents"   ' Tool to start synchronizing events
                itemDef.Group = True
            Case 4
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsCmdSyncDatabase"
                itemDef.Group = False
            Case 5
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsCmdSyncQAQC"
                itemDef.Group = False
            Case 6
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsEventQCContinuous"
                itemDef.Group = True
            Case 7
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsCmdRepairCont"
                itemDef.Group = False
            Case 8
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsImportToEvents"
                itemDef.Group = True
            Case 9
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsImportToEventsQC"
                itemDef.Group = False
            Case 10
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsCmdImportSelFlowlines"
                itemDef.Group = True
            Case 11
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsCmdSetSrcFeatID"
                itemDef.Group = True
            Case 12
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsMetadataMenu"
                itemDef.Group = True
            Case 13
                itemDef.ID = "VELVATEC.EVVALIN.DORDEZO.clsOptionsTab"
                itemDef.Group = True
        End Select

    End Sub
End Class
