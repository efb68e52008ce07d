''' <summary>
''' Pairs a domain name with a share path as two unvalidated strings that stay Nothing until
''' assigned.
''' </summary>
Public Class ShareDomainWrapper
	Private m_DomainName As String
	Private m_SharePath As String


	Public Property DomainName() As String
		Get
			Return m_DomainName
		End Get
		Set
			m_DomainName = Value
		End Set
	End Property


	Public Property SharePath() As String
		Get
			Return m_SharePath
		End Get
		Set
			m_SharePath = Value
		End Set
	End Property

End Class
