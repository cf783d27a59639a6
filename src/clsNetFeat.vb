''' <summary>
''' Plain data holder with an EID, a Type string, FromJunction and ToJunction values and a Valence.
''' Each is a read-write property over a private field, with no checks.
''' </summary>
Public Class clsNetFeat
  Private m_EID As Long
  Private m_Type As String
  Private m_FromJunction As Long
  Private m_ToJunction As Long
  Private m_Valence As Long

    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
        End Set
    End Property
  Public Property Valence() As Long
    Get
      Return m_Valence
    End Get
    Set(ByVal Value As Long)
      m_Valence = Value
    End Set
  End Property
  Public Property ToJunction() As Long
    Get
      Return m_ToJunction
    End Get
    Set(ByVal Value As Long)
      m_ToJunction = Value
    End Set
  End Property
  Public Property FromJunction() As Long
    Get
      Return m_FromJunction
    End Get
    Set(ByVal Value As Long)
      m_FromJunction = Value
    End Set
  End Property

  Public Property EID() As Long
    Get
      Return m_EID
    End Get
    Set(ByVal Value As Long)
      m_EID = Value
    End Set
  End Property
End Class
