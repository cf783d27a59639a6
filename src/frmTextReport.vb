Option Strict Off
Option Explicit On
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.InteropServices


Public Class frmTextReport
    Private _pApplication As IApplication  '' Loosely type ArcGIS 9

    Public Sub New()
        InitializeComponent()
        ' cmdSaveText_Click_1 is bound only here, not by a Handles clause; dropping this line
        ' leaves the save button doing nothing.
        AddHandler cmdSaveText.Click, AddressOf cmdSaveText_Click_1
    End Sub


#Region "Windows Form Code"
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        'Close Form
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdSaveText_Click_1(ByVal sender As Object, ByVal e As EventArgs)
        'Save the report to a text file the user picks
        Using pSaveDialog As New SaveFileDialog With {.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*", .DefaultExt = "txt"}
            If pSaveDialog.ShowDialog(Me) = DialogResult.OK Then
                txtTextReport.SaveFile(pSaveDialog.FileName, RichTextBoxStreamType.PlainText)
            End If
        End Using
    End Sub


    Public Sub SetRTBTextProp(ByVal pRTB As RichTextBox, ByVal pTxt As String, ByVal pColor As System.Drawing.Color, _
                                   ByVal bBold As Boolean, ByVal bItalics As Boolean, ByVal bUnderline As Boolean)
        Try

            Dim pfBld As New Font(pRTB.Font, System.Drawing.FontStyle.Bold)
            Dim pfItal As New Font(pRTB.Font, System.Drawing.FontStyle.Italic)
            Dim pfUnd As New Font(pRTB.Font, System.Drawing.FontStyle.Underline)

            ' pTxt is a regular expression, not literal text; an invalid pattern is reported
            ' through the general Catch below.
            Dim pRE As New Regex(pTxt, RegexOptions.None)
            Dim pMatches As MatchCollection = pRE.Matches(pRTB.Text)

            For Each pMatch As Match In pMatches
                ' A match at position 0 is selected one character past its end.
                If pMatch.Index = 0 Then
                    'This searches for a match at the BEGINNING of the text.
                    pRTB.Select(pMatch.Index, pMatch.Length + 1)

                Else
                    '********************************************
                    'Check if there is an error listing before the current path
                    'Paths will typically follow "ORIGINAL SOURCE" in the parsed mxd report

                    Dim sOrig = "ERROR"

                    ' If "ERROR" appears anywhere in the report, or in the pattern, each match is
                    ' selected at its own index with the same length; e.g. index 10,
                    ' length 5 selects 10 to 14.
                    If pRTB.Text.Contains(sOrig) Then
                        'This searches for a match anywhere BUT the beginning of the text.                    

                        pRTB.Select(pMatch.Index, pMatch.Length)
                        '********************************************

                        '********************************************
                        'Check if current path is an error.
                        'If it is an error, color the entire line (the errors type and the path).
                    ElseIf pTxt.Contains(sOrig) Then
                        'This searches for a match anywhere BUT the beginning of the text.                    

                        pRTB.Select(pMatch.Index, pMatch.Length)
                        '********************************************
                    Else
                        pRTB.Select(pMatch.Index, pMatch.Length)
                    End If
                End If

                ' Each flag replaces the font set before it, so only one style applies: underline
                ' beats italic, italic beats bold.
                If bBold Then
                    pRTB.SelectionFont = pfBld
                End If

                If bItalics Then
                    pRTB.SelectionFont = pfItal
                End If

                If bUnderline Then
                    pRTB.SelectionFont = pfUnd
                End If

                ' Colour is applied to every match even when no style flag is set.
                pRTB.SelectionColor = pColor
                pRTB.DeselectAll()
            Next
        Catch eCom As COMException
            mdlShared.showErrorMessage(True, eCom, "COM Error.", Nothing)
        Catch ex As Exception
            mdlShared.showErrorMessage(True, ex, "MXDRelPathFix Error", Nothing)
        End Try
    End Sub
#End Region

#Region "Windows Form Property Procedures"
    Public Property Application() As IApplication
        Get
            With Me
                Application = ._pApplication
            End With

        End Get
        Set(ByVal value As IApplication)
            '' ii) Set the variable to the new ArcGIS value
            _pApplication = value
        End Set 'Application
    End Property

#End Region


End Class
