' Provides an ArcMap command that, during an edit session, sets up the editor's snapping for
' hydrography event work and opens the snapping window. OnCreate keeps the host application.
' Enabled looks up the editor extension on every query and caches it in m_pEditor. OnClick runs
' SetSnapping, which uses that cached editor, so the command depends on Enabled having been
' queried before a click. Option Compare Text makes the string comparisons here case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices

<Guid("10edeb61-44aa-4cca-8e43-b9eb178410da")> <ProgId("VELVATEC.EVVALIN.DORDEZO.clsToolSnapEnvironment")> _
Public Class clsToolSnapEnvironment
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "10EDEB61-44AA-4CCA-8E43-B9EB178410DA"
    Public Const InterfaceId As String = "EB6C00CE-3647-40D8-9E10-D385FA0501ED"
    Public Const EventsId As String = "9083ED16-787B-4298-AFA6-C85F8668D196"
#End Region

#Region "Class Constructor"
    Public Sub New()
        m_category = "HEM" 'localizable text 
        m_caption = "Snap Environment"  'localizable text
        m_message = "Sets the default snap environment for the event management tools" 'localizable text
        m_toolTip = "Snap Environment" 'localizable text
        m_name = "HEM_Snap_Environment"   'unique id. Using this event to hold a reference to the HEM Tools

        Try
            'Get the image stream for loading the bitmap
            Dim streamCur As String = "imgHEMSnapping.bmp"

            ' The bitmap is read from a resource embedded beside this type. Any ArgumentException
            ' is caught and the command then has no image; the field is cleared explicitly only
            ' when the stream constructor raised the exception.
            m_bitmap = New System.Drawing.Bitmap(MyBase.GetType(), streamCur)
        Catch exError As ArgumentException
            If exError.TargetSite.ToString = "Void .ctor(System.IO.Stream)" Then
                m_bitmap = Nothing
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Editor extension cached by Enabled and read by SetSnapping; it is Nothing until Enabled has
    ''' been queried once.
    ''' </summary>
    Private m_pEditor As IEditor

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' A failure here disables the command instead of raising. Examples are having no
            ' Application from OnCreate, or finding no extension so the cast yields Nothing and
            ' EditState throws.
            Try
                Dim m_pID As UID = New UIDClass()
                m_pID.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
                m_pEditor = CType(Application.FindExtensionByCLSID(m_pID), IEditor)

                ' The command is enabled in every edit state except not editing.
                If m_pEditor.EditState = esriEditState.esriStateNotEditing Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As COMException
                Return False
            Catch
                Return False
            Finally
            End Try
        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' Only an ArcMap host is kept; for any other hook Application stays unset and Enabled
            ' then returns False.
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                Application = hook
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        SetSnapping()
    End Sub

    Public Sub SetSnapping()
        'Set the snap agents to Endpoint
        Dim pUID As New UID
        Try
            ' Both interfaces are taken from the same editor object, so the snap environment and
            ' the edit properties act on one editor.
            Dim pSnapEnv As ISnapEnvironment = m_pEditor
            Dim pEditProps As IEditProperties4 = m_pEditor
            pEditProps.ClassicSnapping = True
            For iSA As Integer = 0 To pSnapEnv.SnapAgentCount - 1
                ' Names are upper-cased and matched on their ending. An agent named NHDFlowLine
                ' becomes NHDFLOWLINE, whose last eight characters are FLOWLINE, so it matches,
                ' and so does any other agent whose name ends in flowline.
                Dim vSnapAgentName As String = UCase(pSnapEnv.SnapAgent(iSA).Name)
                If Right(vSnapAgentName, 8) = "FLOWLINE" Then 'NHDFlowLine Snap Agent"
                    Dim pSnapAgent As IFeatureSnapAgent = pSnapEnv.SnapAgent(iSA)
                    ' The hit types are bit flags, so Or makes this agent snap to both vertices
                    ' and endpoints, while the junction agent below snaps to vertices only.
                    pSnapAgent.HitType = esriGeometryHitPartType.esriGeometryPartVertex Or esriGeometryHitPartType.esriGeometryPartEndpoint
                    ' Tolerance and its units belong to the whole snap environment rather than to
                    ' the agent. Each matching agent sets the same 25 pixels, so the result does
                    ' not depend on which agent is found first. If neither agent is found, the
                    ' tolerance is left unchanged.
                    pSnapEnv.SnapToleranceUnits = esriSnapToleranceUnits.esriSnapTolerancePixels
                    pSnapEnv.SnapTolerance = 25
                ElseIf vSnapAgentName = "HYDRO_NET_JUNCTIONS" Then
                    Dim pSnapAgent As IFeatureSnapAgent = pSnapEnv.SnapAgent(iSA)
                    pSnapAgent.HitType = esriGeometryHitPartType.esriGeometryPartVertex
                    pSnapEnv.SnapToleranceUnits = esriSnapToleranceUnits.esriSnapTolerancePixels
                    pSnapEnv.SnapTolerance = 25
                End If
            Next

            ' The snapping window is refreshed after the loop so it shows the agent settings just
            ' made, then it is displayed.
            pUID.Value = "esriEditor.SnappingWindow"
            Dim pSnapPanel As ISnappingWindow = m_pEditor.FindExtension(pUID)
            pSnapPanel.RefreshContents()
            pSnapPanel.Show()
        Catch ex As COMException
            ' Errors are reported through showErrorMessage rather than raised to the host. A
            ' Nothing m_pEditor makes the first property set throw a non-COM exception, which
            ' lands in the general handler below.
            showErrorMessage(True, ex, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        Finally
        End Try
    End Sub

End Class
