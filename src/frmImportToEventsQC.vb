Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' Review of imported events (QC).
''' </summary>
''' <remarks>Lists the events Import to Events placed (HEMIMPSUCC set) with their import QC values; the shared review
''' (frmEventQC) outlines and zooms to a selected event, re-edits it and approves it (HEMIMPAPPROVED). While it is
''' open it is Dialog_ImportToEventsQC, and ImportQCIsOn holds.</remarks>
Public Class frmImportToEventsQC

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_sTitle = "HEM: Import Events QC"
        m_eFieldListed = ehem_FieldName.HEMIMPSUCC
        m_eFieldApproved = ehem_FieldName.HEMIMPAPPROVED
        m_eQCFields = New ehem_FieldName() {ehem_FieldName.HEMIMPSUCC, ehem_FieldName.HEMIMPAPPROVED, ehem_FieldName.HEMCAC, _
                                            ehem_FieldName.HEMDIST1, ehem_FieldName.HEMDIST2, ehem_FieldName.HEMMAXDIST, _
                                            ehem_FieldName.HEMLENGTHPERCCHANGE, ehem_FieldName.HEMAREAPERCCHANGE, ehem_FieldName.HEMLINKFIELD}
        m_sOutline = "SYNC"
    End Sub

    ''' <summary>The grid of the review; the editing code reads its selection.</summary>
    Friend ReadOnly Property dgvReview() As DataGridView
        Get
            Return dgvEvents
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dialog_ImportToEventsQC = Me
        ImportQCIsOn = True
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Dialog_ImportToEventsQC = Nothing
        ImportQCIsOn = False
    End Sub
End Class
