Namespace RiskController.Interface.BusinessEntities

    ''' <summary>
    ''' Holds priority entries keyed by participant type in a list that starts empty. A code can
    ''' therefore carry a different high-risk flag for each type.
    ''' </summary>
    Public Class cParticipantRiskCode
        Public Property ID As Guid
        Public Property ParticipantRiskCd As String
        Public Property Name As String
        Public Property ActiveIn As Boolean
        Public Property cParticipantRiskCodePriorityList As New ClientList(Of cParticipantRiskCodePriority)
    End Class

    ''' <summary>
    ''' Whether a risk code is high risk for one participant type (Status "A" is active).
    ''' </summary>
    Public Class cParticipantRiskCodePriority
        ''' <summary>
        ''' ParticipantTypeCd selects the type an entry applies to. Status "A" marks the entry
        ''' active, and HighRiskIn is the flag for that type.
        ''' </summary>
        Public Property ParticipantTypeCd As String
        Public Property Status As String
        Public Property HighRiskIn As Boolean
    End Class

End Namespace

Namespace RiskController.Interface.Services

    Public Interface IRiskService
        ''' <summary>
        ''' activeOnly asks for active risk codes only.
        ''' </summary>
        Function GetRisks(ByVal activeOnly As Boolean) As ClientList(Of BusinessEntities.cParticipantRiskCode)
    End Interface

End Namespace
