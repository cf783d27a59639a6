' Lets the user pick one of two features by showing each one's attributes side by side. The caller
' sets Feature1 and Feature2 before the form loads, because the Load handler fills lstFeat1 and
' lstFeat2 from them through PopulateAtts. After the form closes, m_bOK tells the caller whether
' OK was pressed, and SelectedFeat holds the feature whose radio button was checked. Errors in
' each handler go to showErrorMessage instead of being thrown back to the caller.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class frmSelAtts

    Private m_pFeat1 As ESRI.ArcGIS.Geodatabase.IFeature
    Private m_pFeat2 As ESRI.ArcGIS.Geodatabase.IFeature
    Private m_pFeat As ESRI.ArcGIS.Geodatabase.IFeature

    ''' <summary>
    ''' Result flag for the caller to read after the form closes: it is reset to False on load and
    ''' on Cancel and set True only by OK, so closing the window any other way leaves it False.
    ''' </summary>
    Public m_bOK As Boolean

    Public Property Feature1() As IFeature
        Get
            Return m_pFeat1
        End Get
        Set(ByVal value As IFeature)
            m_pFeat1 = value
        End Set
    End Property
    Public Property Feature2() As IFeature
        Get
            Return m_pFeat2
        End Get
        Set(ByVal value As IFeature)
            m_pFeat2 = value
        End Set
    End Property
    ''' <summary>
    ''' OK sets this, but Cancel leaves it unchanged, so the caller should check m_bOK before using
    ''' it.
    ''' </summary>
    Public Property SelectedFeat() As IFeature
        Get
            Return m_pFeat
        End Get
        Set(ByVal value As IFeature)
            m_pFeat = value
        End Set
    End Property


    Private Sub frmSelAtts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            'set form to default conditions:
            Call PopulateAtts(Feature1, lstFeat1)
            Call PopulateAtts(Feature2, lstFeat2)
            'default to 1 checked
            Me.radFeat1.Checked = True
            m_bOK = False

        Catch comExc As COMException
            Call showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch Exc As Exception
            Call showErrorMessage(True, Exc, "HEM Error", Nothing)
        Finally

        End Try

    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        m_bOK = False
        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            'set the selected feature to return based upon which feature radio-Button clicked:
            If Me.radFeat1.Checked = True Then
                Me.SelectedFeat = Feature1
            Else
                Me.SelectedFeat = Feature2
            End If
            m_bOK = True
            Me.Close()

        Catch comExc As COMException
            Call showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch Exc As Exception
            Call showErrorMessage(True, Exc, "HEM Error", Nothing)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Fills the list box with one "name - value" line per listed field, starting with an object ID
    ''' line such as OBJECTID - 42 when OIDFieldName is OBJECTID and OID is 42.
    ''' </summary>
    Private Sub PopulateAtts(ByVal pFeat As IFeature, ByVal pListBox As System.Windows.Forms.ListBox)

        Try
            ' Clearing first means a second call replaces the lines instead of appending to them.
            pListBox.Items.Clear()

            'Add OID
            pListBox.Items.Add(pFeat.Class.OIDFieldName & " - " & pFeat.OID)

            Dim intIcount As Integer
            Dim pField As ESRI.ArcGIS.Geodatabase.IField
            'Test each value for date type and Null
            For intIcount = 0 To pFeat.Fields.FieldCount - 1
                pField = pFeat.Fields.Field(intIcount)

                ' The null test comes before the type switch, so a null field of any type still
                ' gets a <null> line. A non-null field whose type has no Case below, such as a
                ' geometry or blob field, adds no line.
                If IsDBNull(pFeat.Value(intIcount)) = False Then
                    Select Case pField.Type
                        Case esriFieldType.esriFieldTypeDate
                            'display item if not nothing
                            pListBox.Items.Add(pField.Name & " - " & FormatDateTime(pFeat.Value(intIcount) & "", DateFormat.ShortDate))
                        Case esriFieldType.esriFieldTypeSmallInteger
                            pListBox.Items.Add(pField.Name & " - " & pFeat.Value(intIcount))
                        Case esriFieldType.esriFieldTypeInteger
                            pListBox.Items.Add(pField.Name & " - " & pFeat.Value(intIcount))
                        Case esriFieldType.esriFieldTypeDouble
                            pListBox.Items.Add(pField.Name & " - " & pFeat.Value(intIcount))
                        Case esriFieldType.esriFieldTypeGUID
                            pListBox.Items.Add(pField.Name & " - " & pFeat.Value(intIcount))
                        Case esriFieldType.esriFieldTypeSingle
                            pListBox.Items.Add(pField.Name & " - " & pFeat.Value(intIcount))
                        Case esriFieldType.esriFieldTypeString
                            pListBox.Items.Add(pField.Name & " - " & pFeat.Value(intIcount) & "")
                    End Select
                Else
                    pListBox.Items.Add(pField.Name & " - <null>")
                End If

            Next intIcount

        Catch comExc As COMException
            Call showErrorMessage(True, comExc, "COM Error.", Nothing)
        Catch Exc As Exception
            Call showErrorMessage(True, Exc, "HEM Error", Nothing)
        Finally

        End Try

    End Sub


End Class
