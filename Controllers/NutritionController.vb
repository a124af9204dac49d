Namespace NutritionController.Interface.BusinessEntities

    ''' <summary>
    ''' Topics form a tree: each topic holds sub-topics, each sub-topic holds counseling points, and
    ''' each topic also holds its own pamphlets. Every list starts empty, never Nothing, so callers
    ''' can loop over it without a check.
    ''' </summary>
    Public Class cNutritionEducationTopicReadOnly
        Public Property Name As String
        Public Property ActiveIn As Boolean
        Public Property cNutritionEducationSubTopicReadOnlyList As New ClientList(Of cNutritionEducationSubTopicReadOnly)
        Public Property cNutritionEducationPamphletReadOnlyList As New ClientList(Of cNutritionEducationPamphletReadOnly)
    End Class

    Public Class cNutritionEducationSubTopicReadOnly
        Public Property Name As String
        Public Property cNutritionEducationCounselingPointReadOnlyList As New ClientList(Of cNutritionEducationCounselingPointReadOnly)
    End Class

    ''' <summary>
    ''' The ID identifies a counseling point across topics, while Name is the text shown.
    ''' </summary>
    Public Class cNutritionEducationCounselingPointReadOnly
        Public Property ID As Guid
        Public Property Name As String
    End Class

    Public Class cNutritionEducationPamphletReadOnly
        Public Property ID As Guid
        Public Property Name As String
    End Class

End Namespace

Namespace NutritionController.Interface.Services

    Public Interface INutritionService
        ''' <summary>
        ''' Both methods return topic trees, and activeOnly asks for active topics only. The first
        ''' is named for carrying counseling points and is used as spelled.
        ''' </summary>
        Function GetNutritionEducationTopicsWithCouselingPoints(ByVal activeOnly As Boolean) As ClientList(Of BusinessEntities.cNutritionEducationTopicReadOnly)
        Function GetNutritionEducationTopics(ByVal activeOnly As Boolean) As ClientList(Of BusinessEntities.cNutritionEducationTopicReadOnly)
    End Interface

End Namespace
