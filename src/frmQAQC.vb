Imports VELVATEC.EVVALIN.DORDEZO.DataObjects

''' <summary>
''' Review of events changed by the batch synchronization (QA/QC).
''' </summary>
''' <remarks>Lists the events Batch Synchronize Events placed (SYNCSUCC set) with their sync scores; the shared review
''' (frmEventQC) outlines ("SYNCDB") and zooms to a selected event, re-edits it and approves it (SYNCAPPROVED). While
''' it is open it is Dialog_QAQC, and SyncQCIsOn holds.</remarks>
Public Class frmQAQC

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_sTitle = "HEM: Batch Sync QC"
        m_eFieldListed = ehem_FieldName.SYNCSUCC
        m_eFieldApproved = ehem_FieldName.SYNCAPPROVED
        m_eQCFields = New ehem_FieldName() {ehem_FieldName.SYNCSTATUS, ehem_FieldName.SYNCSUCC, ehem_FieldName.SYNCAPPROVED, _
                                            ehem_FieldName.SYNCSCORE1, ehem_FieldName.SYNCSCORE2, ehem_FieldName.SYNCDISTANCE, _
                                            ehem_FieldName.SYNCPERCCHANGE, ehem_FieldName.SYNCCAC, ehem_FieldName.SYNCCLASS, ehem_FieldName.SYNCORIGID}
        m_sOutline = "SYNCDB"
    End Sub

    ''' <summary>The grid of the review; the editing code reads its selection.</summary>
    Friend ReadOnly Property dgvSyncEvts() As DataGridView
        Get
            Return dgvEvents
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dialog_QAQC = Me
        SyncQCIsOn = True
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Dialog_QAQC = Nothing
        SyncQCIsOn = False
    End Sub
End Class
