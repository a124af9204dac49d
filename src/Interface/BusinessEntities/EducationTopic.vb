' Holds one education entry as three plain strings, topic, subtopic and point, with no checks; the
' presenter fills it from matched counseling points or pamphlets, leaving SubTopic unset for
' pamphlets, and then formats and sorts the text.
Namespace [Interface].BusinessEntities

	Public Class EducationTopic

		Private _topic As String

		Public Property Topic() As String
			Get
				Return _topic
			End Get
			Set(ByVal Value As String)
				_topic = Value
			End Set
		End Property

		Public Property point() As String
			Get
				Return _point
			End Get
			Set(ByVal Value As String)
				_point = Value
			End Set
		End Property

        Public Property SubTopic() As String
            Get
                Return _subTopic
            End Get
            Set(ByVal Value As String)
                _subTopic = Value
            End Set
        End Property

        Private _subTopic As String
        Private _point As String

	End Class
End Namespace
