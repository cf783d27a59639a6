' Places the edit target combo box as a control on an ArcMap toolbar. Enabled fetches the editor
' through FindExtensionByCLSID on each query and switches the combo box on or off to match whether
' an edit session is active. hWnd and OnFocus hand the toolbar framework the combo's window handle
' and pass its completion notifier to EditTarget.
Imports ESRI.ArcGIS
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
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

<Guid("674EFC4E-4E11-4E9F-AC1A-4E5D337D2F23")> _
Public Class clsCmdEditTarget
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    Implements ESRI.ArcGIS.SystemUI.IToolControl

#Region "COM Registration Function(s)"
    Public Const ClassId As String = "674EFC4E-4E11-4E9F-AC1A-4E5D337D2F23"
    Public Const InterfaceId As String = "16018AA1-A86B-4491-AD3A-207B49CF0899"
    Public Const EventsId As String = "E031AA8C-FD2B-4B94-87E5-37E2CB8F397B"

#End Region

    ''' <summary>
    ''' Fetched again on every Enabled query instead of being kept from OnCreate.
    ''' </summary>
    Dim m_pEditor As ESRI.ArcGIS.Editor.IEditor

    Public Sub New()
        MyBase.New()
        MyBase.m_category = "HEM" 'localizable text
        MyBase.m_caption = "Edit Target" 'localizable text
        MyBase.m_message = "Edit Target" 'localizable text 
        MyBase.m_toolTip = "Edit Target" 'localizable text 
        MyBase.m_name = "Edit_Target"  'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

    End Sub

#Region "Overridden Class Methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Exit Sub
        ' Only an ArcMap hook is stored; any other hook leaves Application unassigned.
        If TypeOf hook Is IMxApplication Then
            Application = hook
        End If
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim EditorUID As New UID
            EditorUID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
            m_pEditor = Application.FindExtensionByCLSID(EditorUID)

            ' The combo box is switched here as a side effect, which keeps it in step with the
            ' edit state each time the framework refreshes the command's enabled state.
            If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                EditTarget.cboEditTarget.Enabled = False
                Return False
            Else
                EditTarget.cboEditTarget.Enabled = True
                Return True
            End If
        End Get
    End Property

#End Region

    Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
        Get
            ' The framework hosts the window with this handle on the toolbar.
            Return GetEditTargetHandle()
        End Get
    End Property

    Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
        ' Returning True accepts every toolbar type the control is dropped on.
        Return True
    End Function

    Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus
        ' The framework's completion notifier is passed to EditTarget when the control gets focus.
        EditTarget.CompletionNotify = complete
    End Sub
End Class
