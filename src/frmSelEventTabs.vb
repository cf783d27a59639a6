''' <summary>
''' Shows a checklist of event feature class names passed to the constructor, along with a prompt,
''' and lets the user pick some of them. Done gathers the checked names into a new Collection and
''' stores it in Collection_EditFeatureClasses, while Cancel stores Nothing there, so a cancel can
''' be told apart from a choice. The parameterless constructor only builds the designer controls, so
''' the two-argument one must be used, because Load enumerates the stored collection. Done stays
''' disabled until at least one item is checked, which the ItemCheck handler and the select and
''' clear buttons keep track of.
''' </summary>
Public Class frmSelEventTabs


    Private _pCollection_EventFeatureClassNames As Collection
    Private m_strPrompt As String

    Public Sub New(ByVal collEventFCNames As Collection, ByVal strPrompt As String)
        Me.New()
        _pCollection_EventFeatureClassNames = collEventFCNames
        m_strPrompt = strPrompt
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmSelEventTabs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        clstEvtFC.Items.Clear()

        For Each sEvtFC As String In _pCollection_EventFeatureClassNames
            clstEvtFC.Items.Add(sEvtFC)
        Next

        lblPrompt.Text = m_strPrompt

        ' Nothing is checked after the list is rebuilt, so Done starts disabled.
        cmdDone.Enabled = False

    End Sub

    Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearAll.Click

        Try

            For Each iIndex As Integer In clstEvtFC.CheckedIndices
                clstEvtFC.SetItemCheckState(iIndex, CheckState.Unchecked)
            Next

            'update button
            cmdDone.Enabled = False

        Catch ex As Exception

            logError(ex, Nothing)

        End Try

    End Sub

    Private Sub cmdSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click

        Try

            Dim iCount As Integer

            For iCount = 0 To clstEvtFC.Items.Count - 1
                clstEvtFC.SetItemChecked(iCount, True)
            Next

            'update button
            cmdDone.Enabled = True

        Catch ex As Exception

            logError(ex, Nothing)

        End Try

    End Sub

    Private Sub cmdDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDone.Click

        Try

            Dim sSelFlds As Collection
            Dim sFld As String

            sSelFlds = New Collection
            For Each sFld In clstEvtFC.CheckedItems
                sSelFlds.Add(sFld)
            Next

            Collection_EditFeatureClasses = sSelFlds

            Me.Close()

        Catch ex As Exception

            logError(ex, Nothing)

        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Collection_EditFeatureClasses = Nothing

        Me.Close()

    End Sub

    Private Sub clstLayers_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clstEvtFC.ItemCheck

        'enable cmdDone if at last 1 checked
        If e.NewValue = CheckState.Unchecked Then
            ' ItemCheck fires before the new state is applied, so CheckedItems still counts the
            ' item being unchecked. With two items checked and one being cleared, the count is 2
            ' and one stays checked, so Done stays enabled. With one checked, the count is 1 and
            ' Done is disabled.
            If clstEvtFC.CheckedItems.Count > 1 Then
                cmdDone.Enabled = True
            Else
                cmdDone.Enabled = False
            End If
        Else
            cmdDone.Enabled = True
        End If

    End Sub


End Class
