' Provides an ArcMap command that, while an edit session is active, opens the interactive event
' synchronization dialog. OnCreate stores the host application in m_pApp, and Enabled checks the
' editor's edit state. OnClick replaces any dialog held in the shared Dialog_SyncEvents reference
' with a new frmSyncEvents. That form is shown only when its DetectHydroChange check returns True.
' Option Compare Text makes string comparisons case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports System.IO
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.Connection.Local
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem

<Guid("61375806-523d-4391-8f1c-715fd8b63010")> <ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolSyncEvents")> _
Public Class clsToolSyncEvents
    Inherits BaseCommand

    ''' <summary>
    ''' Host application from OnCreate; OnClick passes it to the dialog and uses its window handle
    ''' as the dialog's owner.
    ''' </summary>
    Private m_pApp As IApplication

#Region "COM GUIDs"
    Public Const ClassId As String = "61375806-523D-4391-8F1C-715FD8B63010"
    Public Const InterfaceId As String = "6D0C1F0E-8D2D-40F4-B505-88198271276C"
    Public Const EventsId As String = "F29DEC1E-C5FF-4114-9699-38B8A9BB9AEE"
#End Region

#Region "Class Constructor"
    Public Sub New()
        m_category = "HEM" 'localizable text 
        m_caption = "Interactive Synchronize Events" 'localizable text
        m_message = "Interactive Synchronize Events" 'localizable text
        m_toolTip = "Interactive Synchronize Events" 'localizable text
        m_name = "HEM_Interactive_Sync_Events" 'unique id. Using this event to hold a reference to the HEM Tools

        Try
            'Get the image stream for loading the bitmap
            Dim streamCur As String = "imgHEMSyncEvents.bmp"
            ' Same embedded-resource load as the snap environment command, but a failure from the
            ' stream constructor is also shown to the user in a message box before the image is
            ' dropped.
            m_bitmap = New System.Drawing.Bitmap(MyBase.GetType(), streamCur)
        Catch exError As ArgumentException
            If exError.TargetSite.ToString = "Void .ctor(System.IO.Stream)" Then
                MsgBox(exError.Message)
                m_bitmap = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "Public Methods and ArcGIS Methods"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' The catch blocks return nothing, so any exception lets the getter fall through and
            ' return the Boolean default, False, which disables the command.
            Try
                Dim m_pID As UID = New UIDClass()
                m_pID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
                Dim pEditor = CType(Application.FindExtensionByCLSID(m_pID), IEditor)

                If pEditor.EditState = esriEditState.esriStateNotEditing Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As COMException
            Catch ex As Exception
            Finally
            End Try
        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' Only an ArcMap host is kept; otherwise m_pApp stays Nothing.
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_pApp = hook
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        Try
            ' Only one sync dialog is kept open: a previous instance in the shared reference is
            ' closed before a new one is made.
            If Not Dialog_SyncEvents Is Nothing Then Dialog_SyncEvents.Close()

            Dim pDialog As New frmSyncEvents
            ' The reference is stored before initialisation, so a dialog whose DetectHydroChange
            ' returns False is still the one closed on the next click.
            Dialog_SyncEvents = pDialog
            pDialog.Application = m_pApp
            Dim vInit As Boolean = pDialog.DetectHydroChange
            ' When DetectHydroChange returns False the form is never shown.
            If vInit = False Then
                Exit Sub
            End If
            ' Passing the ArcMap window handle makes the application window the owner, so the
            ' modeless dialog stays in front of it.
            pDialog.Show(New Win32Window(m_pApp.hWnd))
        Catch ex As COMException
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

#End Region

End Class
