' Stand-in for ArcObjects (ESRI.ArcGIS.SystemUI): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.SystemUI

    Public Enum esriCmdBarType
        esriCmdBarTypeToolbar = 0
        esriCmdBarTypeMenu = 1
        esriCmdBarTypeShortcutMenu = 2
    End Enum

    Public Interface ICommand
        ReadOnly Property Bitmap As Integer
        ReadOnly Property Caption As String
        ReadOnly Property Category As String
        ReadOnly Property Checked As Boolean
        ReadOnly Property Enabled As Boolean
        ReadOnly Property HelpContextID As Integer
        ReadOnly Property HelpFile As String
        ReadOnly Property Message As String
        ReadOnly Property Name As String
        ReadOnly Property Tooltip As String
        Sub OnClick()
        Sub OnCreate(ByVal hook As Object)
    End Interface

    Public Interface ICommandSubType
        Function GetCount() As Integer
        Sub SetSubType(ByVal SubType As Integer)
    End Interface

    ''' <summary>Told by a tool control when its choice is committed.</summary>
    Public Interface ICompletionNotify
        Sub SetComplete()
    End Interface

    Public Interface IItemDef
        Property ID As String
        Property Group As Boolean
        Property SubType As Integer
    End Interface

    Public Interface IMenuDef
        ReadOnly Property Caption As String
        ReadOnly Property ItemCount As Integer
        ReadOnly Property Name As String
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
    End Interface

    Public Interface ITool
        ReadOnly Property Cursor As Integer
        Function Deactivate() As Boolean
        Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean
        Sub OnDblClick()
        Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
        Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        Sub Refresh(ByVal hdc As Integer)
    End Interface

    Public Interface IToolBarDef
        ReadOnly Property Caption As String
        ReadOnly Property ItemCount As Integer
        ReadOnly Property Name As String
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
    End Interface

    Public Interface IToolControl
        ReadOnly Property hWnd As Integer
        Function OnDrop(ByVal barType As esriCmdBarType) As Boolean
        Sub OnFocus(ByVal complete As ICompletionNotify)
    End Interface

End Namespace
