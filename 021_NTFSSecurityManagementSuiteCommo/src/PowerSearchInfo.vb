''' <summary>
''' Holds a search's name, description and type as three strings with no validation or defaults, so
''' each reads Nothing until set.
''' </summary>
Public Class PowerSearchInfo
	Private m_SearchName As String

	Private m_SearchDescription As String

	Private m_SearchType As String

	Public Property SearchName() As String
		Get
			Return m_SearchName
		End Get
		Set
			m_SearchName = Value
		End Set
	End Property

	Public Property SearchDescription() As String
		Get
			Return m_SearchDescription
		End Get
		Set
			m_SearchDescription = Value
		End Set
	End Property

	Public Property SearchType() As String
		Get
			Return m_SearchType
		End Get
		Set
			m_SearchType = Value
		End Set
	End Property
End Class
