' Stand-in for ArcObjects (ESRI.ArcGIS.Framework): declarations written from the calls in src/; not ESRI's library.

Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property hWnd As Integer
        ReadOnly Property StatusBar As IStatusBar
        Property CurrentTool As ICommandItem
        Function FindExtensionByCLSID(ByVal extensionCLSID As ESRI.ArcGIS.esriSystem.UID) As ESRI.ArcGIS.esriSystem.IExtension
        Function FindExtensionByName(ByVal extensionName As String) As ESRI.ArcGIS.esriSystem.IExtension
    End Interface

    Public Interface ICommandBar
        Function Add(ByVal uid As ESRI.ArcGIS.esriSystem.UID, Optional ByVal index As Object = Nothing) As ICommandItem
        Function Popup(Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0) As ICommandItem
    End Interface

    Public Interface ICommandBars
        Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem
        Function Create(ByVal Name As String, ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As ICommandBar
    End Interface

    Public Interface ICommandItem
        ReadOnly Property Command As ESRI.ArcGIS.SystemUI.ICommand
        Sub Execute()
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface INumberDialog
        ReadOnly Property Value As Double
        Function DoModal(ByVal Title As String, ByVal initialValue As Double, ByVal numDecimals As Integer, ByVal hWnd As Integer) As Boolean
    End Interface

    Public Interface IProgressDialog2
        Property CancelEnabled As Boolean
        Property Description As String
        Property Title As String
        Sub ShowDialog()
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal hWnd As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor
    End Interface

    Public Interface IStatusBar
        Property Message(ByVal pane As Integer) As String
    End Interface

    Public Class NumberDialog
        Implements INumberDialog

        Public Property Value As Double Implements INumberDialog.Value

        Public Function DoModal(ByVal Title As String, ByVal initialValue As Double, ByVal numDecimals As Integer, ByVal hWnd As Integer) As Boolean Implements INumberDialog.DoModal
            Return False
        End Function
    End Class

    Public Class NumberDialogClass
        Inherits NumberDialog
    End Class

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        Public Function Create(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal hWnd As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor Implements IProgressDialogFactory.Create
            Return Nothing
        End Function
    End Class

    Public Class ProgressDialogFactoryClass
        Inherits ProgressDialogFactory
    End Class

End Namespace
