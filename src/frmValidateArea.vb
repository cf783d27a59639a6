Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Modal decision on an area event that is not within its waterbody.
''' </summary>
''' <remarks>ValidateAreaEvent sets NewFeat, WBFeat and InputAuto, shows the form and reads
''' SuccessfulValidation once ShowDialog returns. Keep leaves the shape as drawn, Clip cuts it back
''' to the waterbody and stores it (both True); Delete and closing the window give False, on which
''' ProcessNewAreaEvent deletes the new event and the area import counts a failure.</remarks>
Public Class frmValidateArea

    ''' <summary>
    ''' The new area event, already stored.
    ''' </summary>
    Public Property NewFeat As IFeature
    ''' <summary>
    ''' The waterbody the event belongs to.
    ''' </summary>
    Public Property WBFeat As IFeature
    ''' <summary>
    ''' True when the event comes from an area import rather than from a sketch.
    ''' </summary>
    Public Property InputAuto As Boolean = False
    ''' <summary>
    ''' True after Keep or a successful Clip; False after Delete or closing the window.
    ''' </summary>
    Public Property SuccessfulValidation As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmValidateArea_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SuccessfulValidation = False
            Dim dArea As Double = CType(NewFeat.ShapeCopy, IArea).Area
            Dim dInside As Double = CType(ClipToWaterbody(), IArea).Area
            ' With nothing of the event inside its own waterbody a clip would leave an empty shape.
            cmdClip.Enabled = dInside > 0
            Dim sRch As String = CStr(WBFeat.Value(WBFeat.Fields.FindField("ReachCode")) & "")
            lblMessage.Text = String.Format("The {0} area event ({1}: {2}) is not within the waterbody with ReachCode {3}.{4}" &
                                            "{5:0.#}% of its area lies outside the waterbody.{4}{4}" &
                                            "Keep the event as it is, clip it to the waterbody, or delete it?",
                                            If(InputAuto, "imported", "new"), NewFeat.Class.OIDFieldName, NewFeat.OID, sRch, vbCrLf,
                                            If(dArea > 0, 100 * (dArea - dInside) / dArea, 100))
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The part of the event's shape that lies within the waterbody.
    ''' </summary>
    Private Function ClipToWaterbody() As IGeometry
        Dim pTopoOp As ITopologicalOperator = NewFeat.ShapeCopy
        Return pTopoOp.Intersect(WBFeat.ShapeCopy, esriGeometryDimension.esriGeometry2Dimension)
    End Function

    Private Sub cmdKeep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKeep.Click
        SuccessfulValidation = True
        ' The result ends ShowDialog and keeps the form, so the caller can still read the result.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClip.Click
        Try
            Dim pClipped As IGeometry = ClipToWaterbody()
            Simplify(pClipped)
            NewFeat.Shape = pClipped
            NewFeat.Store()
            SuccessfulValidation = True
        Catch comExc As COMException
            showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch ex As Exception
            showErrorMessage(True, ex, "HEM Error", Nothing)
        End Try
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        SuccessfulValidation = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
