' Places the edit task combo box as a control on an ArcMap toolbar. Each Enabled query fetches the
' editor through FindExtensionByCLSID and turns the combo box on only while an edit session is
' active. hWnd supplies the combo's window handle to the toolbar, and OnFocus passes the
' completion notifier to EditTask.
Imports ESRI.ArcGIS
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.SystemUI
Imports System.Windows.Forms

<Guid("8204F3FD-09A8-4BB9-80BB-FF312D8711A0")> _
Public Class clsCmdEditTask
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    Implements ESRI.ArcGIS.SystemUI.IToolControl

#Region "COM Registration Function(s)"
    Public Const ClassId As String = "8204F3FD-09A8-4BB9-80BB-FF312D8711A0"
    Public Const InterfaceId As String = "F0E08BA3-C1C9-4562-8AB3-9354DC032129"
    Public Const EventsId As String = "0AB8A668-6B9D-4188-A69B-8B123EEA6AAB"

#End Region

    ''' <summary>
    ''' Refreshed on every Enabled query and not stored at creation.
    ''' </summary>
    Dim m_pEditor As ESRI.ArcGIS.Editor.IEditor

    Public Sub New()
        MyBase.New()
        MyBase.m_category = "HEM" 'localizable text
        MyBase.m_caption = "Edit Task" 'localizable text
        MyBase.m_message = "Edit Task" 'localizable text 
        MyBase.m_toolTip = "Edit Task" 'localizable text 
        MyBase.m_name = "Edit_Task"  'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

    End Sub

#Region "Overridden Class Methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Exit Sub
        ' The hook is kept only when it is an ArcMap application.
        If TypeOf hook Is IMxApplication Then
            Application = hook
        End If
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim EditorUID As New UID
            EditorUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            m_pEditor = Application.FindExtensionByCLSID(EditorUID)

            ' Setting the combo box's Enabled flag here ties it to the edit state each time the
            ' framework asks whether the command is enabled.
            If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                EditTask.cboEditTask.Enabled = False
                Return False
            Else
                EditTask.cboEditTask.Enabled = True
                Return True
            End If
        End Get
    End Property

#End Region

    Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
        Get
            ' This handle is the window the framework places on the toolbar.
            Return GetEditTaskHandle()
        End Get
    End Property

    Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
        ' True allows the control on any toolbar type.
        Return True
    End Function

    Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus
        ' EditTask receives the completion notifier each time the control gains focus.
        EditTask.CompletionNotify = complete
    End Sub


End Class
