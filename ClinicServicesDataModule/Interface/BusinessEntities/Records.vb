Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom

Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' The participant's category from EffectiveDt on: P pregnant, B breastfeeding,
    ''' N not breastfeeding, I infant, C child.
    ''' </summary>
    Public Class cParticipantType
        Public Property ParticipantTypeCD As String
        Public Property Category As String
        Public Property EffectiveDt As Date
    End Class

    Public Class cParticipantStatus
        Public Property WICStatusCd As String
        Public Property WICStatusDc As String
        Public Property StatusDt As Date
    End Class

    Public Class cRiskHeader
        Public Property RecordedDt As DateTimeOffset
        Public Property cRiskDetList As New ClientList(Of cRiskDet)
    End Class

    Public Class cRiskDet
        Public Property ParticipantRiskCd As String
        Public Property Name As String
        Public Property Risksort As Integer
    End Class

    Public Class cBloodWork
        Public Property Hematocrit As Decimal?
        Public Property Hemoglobin As Decimal?
        Public Property RecordedDt As DateTimeOffset
    End Class

    Public Class cPregnancy
        Public Property PrepregnancyWtLB As Decimal?
        Public Property PrePregnancyBMI As Decimal?
        Public Property ExpectedDeliveryDt As Date?
        Public Property ActualDeliveryDt As Date?
    End Class

    ''' <summary>
    ''' One measurement of height and weight.
    ''' </summary>
    Public Class cAnthro
        Public Property ID As Guid
        Public Property HeightInches As Decimal?
        Public Property WeightLBS As Decimal?
        Public Property CollectedDt As Date?
        Public Property RecordedDt As DateTimeOffset

        Public ReadOnly Property RecordedDtString() As String
            Get
                Return RecordedDt.ToString("MM/dd/yyyy")
            End Get
        End Property

        ''' <summary>
        ''' Writes a measurement with its fraction in eighths, reduced: 25.5 gives "25 1/2".
        ''' An infant's weight is written as pounds/ounces instead: 7.5 gives "7/8".
        ''' </summary>
        Public Function ConvertDecimaltoFraction(ByVal isWeight As Boolean, ByVal value As Decimal, ByVal isInfant As Boolean) As String
            If isWeight AndAlso isInfant Then
                Dim ounces As Integer = CInt(Math.Round(value * 16))
                Return (ounces \ 16).ToString & "/" & (ounces Mod 16).ToString
            End If
            Dim eighths As Integer = CInt(Math.Round(value * 8))
            Dim whole As String = (eighths \ 8).ToString
            Dim numerator As Integer = eighths Mod 8
            If numerator = 0 Then Return whole
            Dim denominator As Integer = 8
            Do While numerator Mod 2 = 0
                numerator \= 2
                denominator \= 2
            Loop
            Return whole & " " & numerator.ToString & "/" & denominator.ToString
        End Function
    End Class

    ''' <summary>
    ''' Nutrition education given on RecordedDt: the counseling points and pamphlets.
    ''' </summary>
    Public Class cCompletedNtrEd
        Public Property RecordedDt As DateTimeOffset
        Public Property cParticipantCounselingPointList As New ClientList(Of cParticipantCounselingPoint)
        Public Property cParticipantPamphletList As New ClientList(Of cParticipantPamphlet)
    End Class

    Public Class cParticipantCounselingPoint
        Public Property NECP_ID As Guid
    End Class

    Public Class cParticipantPamphlet
        Public Property NEP_ID As Guid
    End Class

    ''' <summary>
    ''' A referral to a type of organization (TypeCd, an Organization_Cd code), and to one
    ''' organization when Org_ID is set.
    ''' </summary>
    Public Class cParticipantReferral
        Public Property RecordedDt As DateTimeOffset
        Public Property TypeCd As String
        Public Property Org_ID As Guid?
    End Class

    Public Class cInterviewPregnant
        Inherits InterviewEvaluation
        Public Property BFInterestIn As Boolean?
        Public Property HealthMedicalTextbox1 As String
        Public Property HealthMedicalTextbox2 As String
        Public Property NutritionPracticesTextbox1 As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property LifeStyleTextbox1 As String
        Public Property BFPreparationTextbox1 As String
        Public Property BFPreparationTextbox2 As String
        Public Property SocialEnvironmentTextbox1 As String
        Public Property cPregnantInterviewRiskList As New ClientList(Of cPregnantInterviewRisk)
    End Class

    ''' <summary>
    ''' Postpartum interview, for breastfeeding and not breastfeeding women.
    ''' </summary>
    Public Class cInterviewPPBF
        Inherits InterviewEvaluation
        Public Property BFSupportTextbox1 As String
        Public Property BFSupportTextbox2 As String
        Public Property BFSupportTextbox3 As String
        Public Property BFSupportTextbox4 As String
        Public Property HealthMedicalTextbox1 As String
        Public Property HealthMedicalTextbox2 As String
        Public Property HealthMedicalTextbox3 As String
        Public Property NutritionPracticesTextbox1 As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property NutritionPracticesTextbox3 As String
        Public Property NutritionPracticesTextbox4 As String
        Public Property LifeStyleTextbox1 As String
        Public Property SocialEnvironmentTextbox1 As String
        Public Property cPPBFInterviewRiskList As New ClientList(Of cPPBFInterviewRisk)
    End Class

    ''' <summary>
    ''' BreastfedIn: the infant was breastfed when interviewed; BFActionCd, a BF_Action_Cd code,
    ''' is how.
    ''' </summary>
    Public Class cInterviewInfant
        Inherits InterviewEvaluation
        Public Property BFActionCd As String
        Public Property BreastfedIn As Boolean
        Public Property NutritionPracticesTextbox1 As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property NutritionPracticesTextbox3 As String
        Public Property NutritionPracticesTextbox4 As String
        Public Property HealthMedicalTextbox1 As String
        Public Property OralHealthTextbox1 As String
        Public Property LifeStyleTextbox1 As String
        Public Property LifeStyleTextBox2 As String
        Public Property cInfantInterviewRiskList As New ClientList(Of cInfantInterviewRisk)
    End Class

    Public Class cInterviewChild
        Inherits InterviewEvaluation
        Public Property BFActionCd As String
        Public Property BreastfedIn As Boolean
        Public Property HealthMedicalTextbox1 As String
        Public Property OralHealthTextbox1 As String
        Public Property LifeStyleTextbox1 As String
        Public Property NutritionPracticesTextbox1 As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property SocialEnvironmentTextbox1 As String
        Public Property cChildInterviewRiskList As New ClientList(Of cChildInterviewRisk)
    End Class

    ''' <summary>
    ''' A risk the interview recorded: PRC_ID is the risk code's ID; the detail is the free
    ''' text RiskList or the coded answer RiskCd.
    ''' </summary>
    Public Class cInterviewRisk
        Public Property PRC_ID As Guid
        Public Property RiskCd As String
        Public Property RiskList As String
    End Class

    Public Class cPregnantInterviewRisk
        Inherits cInterviewRisk
    End Class

    Public Class cPPBFInterviewRisk
        Inherits cInterviewRisk
    End Class

    Public Class cInfantInterviewRisk
        Inherits cInterviewRisk
    End Class

    Public Class cChildInterviewRisk
        Inherits cInterviewRisk
    End Class

End Namespace

Namespace [Interface].BusinessEntities.Custom

    ''' <summary>
    ''' An interview of any kind, recorded on RecordedDt by staff ModifyStfpID.
    ''' </summary>
    Public Class InterviewEvaluation
        Public Property RecordedDt As DateTimeOffset
        Public Property ModifyStfpID As Guid
    End Class

    ''' <summary>
    ''' A growth-chart percentile recorded with the measurement AnthroID.
    ''' </summary>
    Public Class GrowthPercentile
        Public Property AnthroID As Guid
        Public Property CollectedDt As Date
        Public Property Percentile As Decimal?
    End Class

    Public Class Head2PiRAge
        Inherits GrowthPercentile
    End Class

    Public Class WeightHeight
        Inherits GrowthPercentile
    End Class

    Public Class WeightAge
        Inherits GrowthPercentile
    End Class

    Public Class HeightAge
        Inherits GrowthPercentile
    End Class

    Public Class BMIAge
        Inherits GrowthPercentile
    End Class

    ''' <summary>
    ''' What the care plan print shows: the participant and the plan date.
    ''' </summary>
    Public Class CarePlanParticipantPrint
        Public Property ParticipantID As Guid
        Public Property RightHeader As String
        Public Property LeftHeader As String
        Public Property CurrentDate As Date
    End Class

End Namespace
