' Stand-in for ArcObjects (ESRI.ArcGIS.ADF.BaseClasses): base classes of commands, tools, toolbars and menus; not ESRI's library.

Imports System.Drawing
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ADF.BaseClasses

    Public MustInherit Class BaseCommand
        Implements ICommand

        Protected m_bitmap As Bitmap
        Protected m_caption As String
        Protected m_category As String
        Protected m_message As String
        Protected m_name As String
        Protected m_toolTip As String
        Protected m_helpFile As String
        Protected m_helpID As Integer
        Protected m_enabled As Boolean = True
        Protected m_checked As Boolean

        ''' <summary>The command's image, for the host's toolbar.</summary>
        Public ReadOnly Property Image As Bitmap
            Get
                Return m_bitmap
            End Get
        End Property

        Public Overridable ReadOnly Property Bitmap As Integer Implements ICommand.Bitmap
            Get
                ' Gives 1 for any set bitmap, not a bitmap handle as ESRI's BaseCommand returns,
                ' so a host can only test the value against 0.
                Return If(m_bitmap Is Nothing, 0, 1)
            End Get
        End Property

        Public Overridable ReadOnly Property Caption As String Implements ICommand.Caption
            Get
                Return m_caption
            End Get
        End Property

        Public Overridable ReadOnly Property Category As String Implements ICommand.Category
            Get
                Return m_category
            End Get
        End Property

        Public Overridable ReadOnly Property Checked As Boolean Implements ICommand.Checked
            Get
                Return m_checked
            End Get
        End Property

        Public Overridable ReadOnly Property Enabled As Boolean Implements ICommand.Enabled
            Get
                Return m_enabled
            End Get
        End Property

        Public Overridable ReadOnly Property HelpContextID As Integer Implements ICommand.HelpContextID
            Get
                Return m_helpID
            End Get
        End Property

        Public Overridable ReadOnly Property HelpFile As String Implements ICommand.HelpFile
            Get
                Return m_helpFile
            End Get
        End Property

        Public Overridable ReadOnly Property Message As String Implements ICommand.Message
            Get
                Return m_message
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String Implements ICommand.Name
            Get
                Return m_name
            End Get
        End Property

        Public Overridable ReadOnly Property Tooltip As String Implements ICommand.Tooltip
            Get
                Return m_toolTip
            End Get
        End Property

        ''' <summary>
        ''' Empty and overridable here, while ESRI's BaseCommand declares OnClick and OnCreate
        ''' abstract, so a command there must override both.
        ''' </summary>
        Public Overridable Sub OnClick() Implements ICommand.OnClick
        End Sub

        Public Overridable Sub OnCreate(ByVal hook As Object) Implements ICommand.OnCreate
        End Sub

        Protected Sub UpdateBitmap(ByVal bitmap As Bitmap)
            m_bitmap = bitmap
        End Sub
    End Class

    Public MustInherit Class BaseTool
        Inherits BaseCommand
        Implements ITool

        Protected m_cursor As System.Windows.Forms.Cursor
        Protected m_deactivate As Boolean = True

        ''' <summary>The tool's cursor, for the host's map window.</summary>
        Public ReadOnly Property CursorObject As System.Windows.Forms.Cursor
            Get
                Return m_cursor
            End Get
        End Property

        Public Overridable ReadOnly Property Cursor As Integer Implements ITool.Cursor
            Get
                Return If(m_cursor Is Nothing, 0, m_cursor.Handle.ToInt32())
            End Get
        End Property

        Public Overridable Function Deactivate() As Boolean Implements ITool.Deactivate
            Return m_deactivate
        End Function

        Public Overridable Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean Implements ITool.OnContextMenu
            Return False
        End Function

        Public Overridable Sub OnDblClick() Implements ITool.OnDblClick
        End Sub

        Public Overridable Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer) Implements ITool.OnKeyDown
        End Sub

        Public Overridable Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer) Implements ITool.OnKeyUp
        End Sub

        Public Overridable Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ITool.OnMouseDown
        End Sub

        Public Overridable Sub OnMouseMove(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ITool.OnMouseMove
        End Sub

        Public Overridable Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ITool.OnMouseUp
        End Sub

        Public Overridable Sub Refresh(ByVal hdc As Integer) Implements ITool.Refresh
        End Sub
    End Class

    ''' <summary>One item of a toolbar or menu: a ProgID, its subtype, and whether a group starts there.</summary>
    Public Class ItemInfo
        Public Property ID As String
        Public Property SubType As Integer
        Public Property BeginGroup As Boolean
    End Class

    Public MustInherit Class BaseToolbar
        Implements IToolBarDef

        Protected m_items As New List(Of ItemInfo)
        Private m_nextGroup As Boolean

        Protected Sub AddItem(ByVal id As String, Optional ByVal subType As Integer = 0)
            m_items.Add(New ItemInfo With {.ID = id, .SubType = subType, .BeginGroup = m_nextGroup})
            m_nextGroup = False
        End Sub

        Protected Sub BeginGroup()
            m_nextGroup = True
        End Sub

        Public Overridable ReadOnly Property Caption As String Implements IToolBarDef.Caption
            Get
                ' Without an override the caption and name are empty here, while ESRI's
                ' BaseToolbar declares Caption and Name abstract.
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String Implements IToolBarDef.Name
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property ItemCount As Integer Implements IToolBarDef.ItemCount
            Get
                Return m_items.Count
            End Get
        End Property

        Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef) Implements IToolBarDef.GetItemInfo
            itemDef.ID = m_items(pos).ID
            itemDef.SubType = m_items(pos).SubType
            itemDef.Group = m_items(pos).BeginGroup
        End Sub
    End Class

    Public MustInherit Class BaseMenu
        Implements IMenuDef

        Protected m_items As New List(Of ItemInfo)
        Private m_nextGroup As Boolean

        Protected Sub AddItem(ByVal id As String, Optional ByVal subType As Integer = 0)
            m_items.Add(New ItemInfo With {.ID = id, .SubType = subType, .BeginGroup = m_nextGroup})
            m_nextGroup = False
        End Sub

        Protected Sub BeginGroup()
            m_nextGroup = True
        End Sub

        Public Overridable ReadOnly Property Caption As String Implements IMenuDef.Caption
            Get
                ' Without an override the caption and name are empty here, while ESRI's BaseMenu
                ' declares Caption and Name abstract.
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String Implements IMenuDef.Name
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property ItemCount As Integer Implements IMenuDef.ItemCount
            Get
                Return m_items.Count
            End Get
        End Property

        Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef) Implements IMenuDef.GetItemInfo
            itemDef.ID = m_items(pos).ID
            itemDef.SubType = m_items(pos).SubType
            itemDef.Group = m_items(pos).BeginGroup
        End Sub
    End Class

End Namespace
