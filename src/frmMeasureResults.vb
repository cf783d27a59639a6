' Text comparison makes the unit and constant checks in CalculateMeasureValues case-insensitive,
' so "meter" matches the METER case.
Option Compare Text

Public Class frmMeasureResults

    Private m_dblLength As Double
    Private m_strUOM As String
    ''' <summary>
    ''' Holds "SURVEYFOOT" or "INTERNATIONAL" and chooses the inner conversion branch in
    ''' CalculateMeasureValues.
    ''' </summary>
    Private m_CurrentConvConst As String
    Private Property ConversionConstant() As String
        Get
            Return m_CurrentConvConst
        End Get
        Set(ByVal Value As String)
            m_CurrentConvConst = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Me.New runs InitializeComponent before the fields are set; survey foot is the default
    ''' constant until a menu item changes it.
    ''' </summary>
    Public Sub New(ByVal strUOM As String, ByVal dblLength As Double)
        Me.New()

        m_dblLength = dblLength
        m_strUOM = strUOM
        ConversionConstant = "SURVEYFOOT"
    End Sub

    Private Sub mnuItemSurveyFoot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemSurveyFoot.Click
        ConversionConstant = "SURVEYFOOT"
        txtConv.Text = "U.S. Survey Foot"
        CalculateMeasureValues()
    End Sub

    Private Sub mnuItemInternational_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemInternational.Click
        ConversionConstant = "INTERNATIONAL"
        txtConv.Text = "International"
        CalculateMeasureValues()
    End Sub

    ''' <summary>
    ''' Recomputes all four boxes from the stored length; an unknown unit or constant leaves every
    ''' Double at zero, so each box shows 0.
    ''' </summary>
    Private Sub CalculateMeasureValues()
        Dim length As Double
        Dim dblFeet As Double, dblKM As Double, dblMeters As Double, dblMiles As Double
        length = m_dblLength

        txtFeetVal.Text = ""
        txtKMVal.Text = ""
        txtMetersVal.Text = ""
        txtMilesVal.Text = ""

        'convert U units
        Select Case m_strUOM
            ' Survey example: 1000 feet gives 1000 * 0.304800609601 = 304.800609601 meters and
            ' 0.3048006 km; miles use the same factor under both constants.
            Case "FOOT", "FOOT_US"
                Select Case ConversionConstant
                    Case "SURVEYFOOT"
                        dblFeet = length
                        dblMeters = length * 0.304800609601
                        dblMiles = length * 0.00018939394
                        dblKM = dblMeters * 0.001

                    Case "INTERNATIONAL"
                        dblFeet = length
                        dblMeters = length * 0.3048
                        dblMiles = length * 0.00018939394
                        dblKM = dblMeters * 0.001

                End Select

            ' International example: 1000 meters gives 3280.839895 feet, rounded for display to
            ' 3280.8399, and 0.6213712 miles.
            Case "METER"
                Select Case ConversionConstant
                    Case "SURVEYFOOT"
                        dblFeet = length * 3.280833
                        dblMeters = length
                        dblMiles = length * 0.0006213699
                        dblKM = dblMeters * 0.001

                    Case "INTERNATIONAL"
                        dblFeet = length * 3.280839895 ' there is an international constant in statics but the accuracy of a .28 change per kilometer is not good enough
                        dblMeters = length
                        dblMiles = length * 0.0006213711922 ' there is an international constant in statics but the accuracy of a .28 change per kilometer is not good enough
                        dblKM = dblMeters * 0.001

                End Select


        End Select
        ' Values are rounded to five decimals and formatted with the current culture.
        txtFeetVal.Text = Math.Round(dblFeet, 5).ToString
        txtMetersVal.Text = Math.Round(dblMeters, 5).ToString
        txtMilesVal.Text = Math.Round(dblMiles, 5).ToString
        txtKMVal.Text = Math.Round(dblKM, 5).ToString
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_dblLength = Nothing
        m_strUOM = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' The result is computed before the label text is set; with the parameterless constructor the
    ''' constant stays Nothing, so no inner case matches and all values read 0.
    ''' </summary>
    Private Sub frmMeasureResults_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CalculateMeasureValues()
        txtConv.Text = "U.S. Survey Foot"
    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub

    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click

    End Sub

    Private Sub Label6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.Click

    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click

    End Sub
End Class
