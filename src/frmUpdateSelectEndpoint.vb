' Shows a modal choice between a feature's start and end point, flashing the chosen point on the
' map. The caller passes both points to the constructor and sets DefaultStartEndPoint before
' showing the form. Load checks the matching radio button. Each radio change redraws that point.
' OK or Cancel then sets _sUpdatePoint and closes the dialog.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI

Public Class frmUpdateSelectEndpoint
	Private _pPoint_End As IPoint
	Private _pPoint_Start As IPoint
	Private _bBol As Boolean
	''' <summary>
	''' Holds "start", "end" or empty; the caller reads it after the dialog closes.
	''' </summary>
	Friend _sUpdatePoint As String = ""

#Region "Propeties"
    ''' <summary>
    ''' True makes Load select rdoStart; False selects rdoEnd.
    ''' </summary>
    Public Property DefaultStartEndPoint() As Boolean
        Get
            Return _bBol
        End Get
        Set(ByVal value As Boolean)
            _bBol = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal PointStart As IPoint, ByVal PointEnd As IPoint)
        InitializeComponent()
        _pPoint_Start = PointStart
        _pPoint_End = PointEnd
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

	''' <summary>
	''' Switching radios raises CheckedChanged on both buttons, so the checked point flashes twice
	''' per switch.
	''' </summary>
	Private Sub rdoCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoStart.CheckedChanged, rdoEnd.CheckedChanged
		Try
			Dim pSym As ISymbol = mdlShared.MakeMarkerSym(6)
			pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen

			Dim pMap As IMap
			Dim pAV As IActiveView
			pAV = mdlShared.GetAV
			pMap = pAV

			Dim pGeom As IGeometry
			If rdoStart.Checked Then
				pGeom = _pPoint_Start
			Else
				pGeom = _pPoint_End
			End If

			Dim pDrawGeom As IGeometry
			pDrawGeom = mdlShared.Clone(pGeom)

			' Project geometry to the map's spatial reference.
			pDrawGeom.Project(pMap.SpatialReference)

			Dim I As Long
			' With NotXOrPen each draw inverts the pixels under the marker, so three draws 100 ms
			' apart blink it and leave it inverted until the refresh below repaints the view.
			For I = 1 To 3
				Thread.Sleep(100)
				With mdlShared.GetAV.ScreenDisplay
					.StartDrawing(.hDC, CShort(esriScreenCache.esriNoScreenCache))
					.SetSymbol(pSym)
					.DrawPoint(pDrawGeom)
					.FinishDrawing()
				End With

			Next

			pAV.Refresh()
		Catch comExc As COMException
			showErrorMessage(True, comExc, "COM Error.", Nothing)
		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)
		Finally

		End Try
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Try
if rdoStart.Checked then
    _sUpdatePoint = "start"
ElseIf rdoEnd.Checked Then
    _sUpdatePoint = "end"
else
    ' Reached only if neither radio is checked, which means no choice.
    _sUpdatePoint = ""
end if
' The result ends ShowDialog and keeps the form alive so the caller can still read _sUpdatePoint.
Me.DialogResult = DialogResult.OK

		Catch comExc As COMException
			showErrorMessage(True, comExc, "COM Error.", Nothing)
		Catch ex As Exception
			showErrorMessage(True, ex, "HEM Error", Nothing)
		Finally

		End Try
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		' An empty value tells the caller nothing was chosen.
		_sUpdatePoint = ""
		Me.DialogResult = DialogResult.Cancel
	End Sub

	Private Sub frmUpdateSelectEndpoint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		If DefaultStartEndPoint = True Then
			' Setting Checked raises CheckedChanged, so the default point flashes as the form
			' opens.
			rdoStart.Checked = True
		Else
			rdoEnd.Checked = True
		End If
		cmdOK.Focus()
	End Sub
End Class
