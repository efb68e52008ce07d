Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Holds one quick filter selection as three strings: the field name, the operator and the search
''' condition, each stored as given with no checks.
''' </summary>
Public Class QuickFilterInfo
  ''' <summary>
  ''' The backing fields start as Nothing, so each getter returns Nothing until its setter has run.
  ''' </summary>
  Private m_strQFFldName As String
  Private m_strQFOp As String
  Private m_strQFCondition As String

  Public Property QuickFilterFieldName() As String
    Get
      QuickFilterFieldName = m_strQFFldName
    End Get
    Set(ByVal Value As String)
      m_strQFFldName = Value
    End Set
  End Property

  Public Property QuickFilterOperator() As String
    Get
      QuickFilterOperator = m_strQFOp
    End Get
    Set(ByVal Value As String)
      m_strQFOp = Value
    End Set
  End Property
  Public Property QuickFilterCondition() As String
    Get
      QuickFilterCondition = m_strQFCondition
    End Get
    Set(ByVal Value As String)
      m_strQFCondition = Value
    End Set
  End Property

End Class
End Namespace
