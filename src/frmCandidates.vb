
''' <summary>
''' Modal picker of candidates (routes, events, waterbodies) for ChooseCandidate(s).
''' </summary>
Public Class frmCandidates
    Inherits Form

    Friend WithEvents lstCandidates As New ListBox
    Friend WithEvents cmdOK As New Button
    Friend WithEvents lblCandidates As New Label
    Public m_Coll As Collection
    Public m_bOK As Boolean = False
    Public Property CandidateType As String = ""
    Public Property CurrentTarget As String = ""

    Public Sub New()
        Throw New NotImplementedException()
    End Sub

    Public Sub LoadList()
        Throw New NotImplementedException()
    End Sub
End Class
