''' <summary>
''' Pairs a PermID and a MetaProcessID, both set only in the constructor. Feature2MetaKey joins them
''' with an underscore, so "A" and "7" give "A_7", and a Nothing value formats as empty, so Nothing
''' and "7" give "_7".
''' </summary>
Public Class Feature2MetadataItem
    Private _sPermID As String
    Private _sMetaProcessID As String

    Public Sub New(ByVal sPermID As String, ByVal sMetaProcessID As String)
        _sPermID = sPermID
        _sMetaProcessID = sMetaProcessID
    End Sub

    Public ReadOnly Property PermID() As String
        Get
            Return _sPermID
        End Get
    End Property

    Public ReadOnly Property MetaProcessID() As String
        Get
            Return _sMetaProcessID
        End Get
    End Property

    Public ReadOnly Property Feature2MetaKey() As String
        Get
            Return String.Format("{0}_{1}", _sPermID, _sMetaProcessID)
        End Get
    End Property
End Class
