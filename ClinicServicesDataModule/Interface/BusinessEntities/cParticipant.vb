Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom

Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' A family member taking part in the program, with the records kept for them. The
    ''' "Current" members give the latest record of each kind; the category flags follow the
    ''' current participant type.
    ''' </summary>
    Public Class cParticipant

        ''' <summary>
        ''' The family the participant belongs to; set when the family is loaded.
        ''' </summary>
        Friend Family As cBenefitFamily

        Public Property ID As Guid
        Public Property FamilyMemberID As Guid
        Public Property BirthDt As Date
        ''' <summary>
        ''' Weeks of gestation at birth, for infants and children born early.
        ''' </summary>
        Public Property GestationalAgeWeeks As Integer?
        Public Property FarmersMarketIn As Boolean
        Public Property FosterChildIn As Boolean
        Public Property HighRiskIn As Boolean
        Public Property SpecialNeedsIn As Boolean
        Public Property InterpreterNeededIn As Boolean
        Public Property MiscarriageIn As Boolean
        Public Property cParticipantTypeList As New ClientList(Of cParticipantType)
        Public Property cParticipantStatusList As New ClientList(Of cParticipantStatus)
        Public Property cParticipantCarePlanList As New ClientList(Of cParticipantCarePlan)
        Public Property cParticipantCarePlanDeletedList As New ClientList(Of cParticipantCarePlan)
        Public Property cInterviewPregnantList As New ClientList(Of cInterviewPregnant)
        Public Property cInterviewPPBFList As New ClientList(Of cInterviewPPBF)
        Public Property cInterviewInfantList As New ClientList(Of cInterviewInfant)
        Public Property cInterviewChildList As New ClientList(Of cInterviewChild)
        Public Property cBloodWorkList As New ClientList(Of cBloodWork)
        Public Property cAnthroList As New ClientList(Of cAnthro)
        Public Property cPregnancyList As New ClientList(Of cPregnancy)
        Public Property cRiskHeaderList As New ClientList(Of cRiskHeader)
        Public Property cCompletedNtrEdList As New ClientList(Of cCompletedNtrEd)
        Public Property cParticipantReferralList As New ClientList(Of cParticipantReferral)
        Public Property Head2PiRAges As New ClientList(Of Head2PiRAge)
        Public Property WeightHeights As New ClientList(Of WeightHeight)
        Public Property WeightAges As New ClientList(Of WeightAge)
        Public Property HeightAges As New ClientList(Of HeightAge)
        Public Property BMIAges As New ClientList(Of BMIAge)

        Public Function FamilyMember() As cFamilyMember
            Return Family.cFamilyMemberList.Find(Function(m) m.ID = FamilyMemberID)
        End Function

#Region "Current records"

        ''' <summary>
        ''' The item with the greatest key, or Nothing for an empty list.
        ''' </summary>
        Private Shared Function Latest(Of T)(ByVal items As IEnumerable(Of T), ByVal key As Func(Of T, Object)) As T
            Return items.OrderBy(key).LastOrDefault()
        End Function

        Public ReadOnly Property CurrentParticipantType() As cParticipantType
            Get
                Return GetLatestParticipantType(Date.Now)
            End Get
        End Property

        ''' <summary>
        ''' The participant type in effect on asOf, or Nothing before the first one.
        ''' </summary>
        Public Function GetLatestParticipantType(ByVal asOf As Date) As cParticipantType
            Return Latest(cParticipantTypeList.Where(Function(t) t.EffectiveDt <= asOf), Function(t) t.EffectiveDt)
        End Function

        Public ReadOnly Property MostRecentParticipantStatus() As cParticipantStatus
            Get
                Return Latest(cParticipantStatusList, Function(s) s.StatusDt)
            End Get
        End Property

        Public ReadOnly Property FormattedWICStatus() As String
            Get
                Return MostRecentParticipantStatus.WICStatusDc & " (" & MostRecentParticipantStatus.WICStatusCd & ")"
            End Get
        End Property

        Public ReadOnly Property CurrentAnthro() As cAnthro
            Get
                Return Latest(cAnthroList, Function(a) a.CollectedDt)
            End Get
        End Property

        Public ReadOnly Property CurrentBloodWork() As cBloodWork
            Get
                Return Latest(cBloodWorkList, Function(b) b.RecordedDt)
            End Get
        End Property

        Public ReadOnly Property LatestPregnancyRecord() As cPregnancy
            Get
                Return Latest(cPregnancyList, Function(p) p.ExpectedDeliveryDt)
            End Get
        End Property

        ''' <summary>
        ''' The latest pregnancy while it has not ended, else Nothing.
        ''' </summary>
        Public ReadOnly Property CurrentPregnancy() As cPregnancy
            Get
                Dim pregnancy As cPregnancy = LatestPregnancyRecord
                If pregnancy IsNot Nothing AndAlso pregnancy.ActualDeliveryDt.HasValue Then Return Nothing
                Return pregnancy
            End Get
        End Property

        Public ReadOnly Property CurrentRiskHeader() As cRiskHeader
            Get
                Return Latest(cRiskHeaderList, Function(r) r.RecordedDt)
            End Get
        End Property

        Public ReadOnly Property CurrentInterviewPregnant() As cInterviewPregnant
            Get
                Return Latest(cInterviewPregnantList, Function(i) i.RecordedDt)
            End Get
        End Property

        Public ReadOnly Property CurrentInterviewPPBF() As cInterviewPPBF
            Get
                Return Latest(cInterviewPPBFList, Function(i) i.RecordedDt)
            End Get
        End Property

        Public ReadOnly Property CurrentInterviewChild() As cInterviewChild
            Get
                Return Latest(cInterviewChildList, Function(i) i.RecordedDt)
            End Get
        End Property

        ''' <summary>
        ''' The latest child interview at which the child was not breastfed.
        ''' </summary>
        Public ReadOnly Property CurrentNonBFInterviewChild() As cInterviewChild
            Get
                Return Latest(cInterviewChildList.Where(Function(i) Not i.BreastfedIn), Function(i) i.RecordedDt)
            End Get
        End Property

        ''' <summary>
        ''' The latest interview recorded by asOf (with wholeDay, by the end of asOf's day): a
        ''' child interview once the infant is certified as a child (see IsCertifiedAsChild),
        ''' else an infant interview.
        ''' </summary>
        Public Function GetLatestInterviewForInfant(ByVal asOf As Date, Optional ByVal wholeDay As Boolean = False) As InterviewEvaluation
            Dim limit As Date = If(wholeDay, asOf.Date.AddDays(1), asOf.AddTicks(1))
            If IsCertifiedAsChild(asOf) Then
                Return Latest(cInterviewChildList.Where(Function(i) i.RecordedDt.DateTime < limit), Function(i) i.RecordedDt)
            End If
            Return Latest(cInterviewInfantList.Where(Function(i) i.RecordedDt.DateTime < limit), Function(i) i.RecordedDt)
        End Function

#End Region

#Region "Category"

        Private ReadOnly Property TypeCode() As String
            Get
                If CurrentParticipantType Is Nothing Then Return String.Empty
                Return CurrentParticipantType.ParticipantTypeCD.Trim.ToUpper
            End Get
        End Property

        Public ReadOnly Property IsPregnant() As Boolean
            Get
                Return TypeCode = "P"
            End Get
        End Property

        Public ReadOnly Property IsBreastfeeding() As Boolean
            Get
                Return TypeCode = "B"
            End Get
        End Property

        Public ReadOnly Property IsNotBreastfeeding() As Boolean
            Get
                Return TypeCode = "N"
            End Get
        End Property

        Public ReadOnly Property IsInfant() As Boolean
            Get
                Return TypeCode = "I"
            End Get
        End Property

        Public ReadOnly Property IsChild() As Boolean
            Get
                Return TypeCode = "C"
            End Get
        End Property

        Public Function IsBreastfeedingInfantOrChild(Optional ByVal infantInterview As cInterviewInfant = Nothing, Optional ByVal childInterview As cInterviewChild = Nothing) As Boolean
            Return (infantInterview IsNot Nothing AndAlso infantInterview.BreastfedIn) OrElse (childInterview IsNot Nothing AndAlso childInterview.BreastfedIn)
        End Function

        Public ReadOnly Property IsBreastfeedingChild() As Boolean
            Get
                Return IsBreastfeedingInfantOrChild(, CurrentInterviewChild)
            End Get
        End Property

        ''' <summary>
        ''' An infant who is 11 months or older on asOf is certified as a child; with correctedAge,
        ''' months are counted from the due date of one born before 37 weeks.
        ''' </summary>
        Public Function IsCertifiedAsChild(ByVal asOf As Date, Optional ByVal correctedAge As Boolean = False) As Boolean
            Dim born As Date = BirthDt
            If correctedAge AndAlso GestationalAgeWeeks.GetValueOrDefault(40) < 37 Then born = BirthDt.AddDays(7 * (40 - GestationalAgeWeeks.Value))
            Return IsInfant AndAlso MonthsBetween(born, asOf) >= 11
        End Function

        ''' <summary>
        ''' "Infant" or "Child" for infants and children on asOf (see IsCertifiedAsChild), else
        ''' an empty string.
        ''' </summary>
        Public Function DisplayCertificationCategory(ByVal asOf As Date) As String
            If IsChild OrElse IsCertifiedAsChild(asOf) Then Return "Child"
            If IsInfant Then Return "Infant"
            Return String.Empty
        End Function

#End Region

#Region "Ages and measurements"

        ''' <summary>
        ''' Whole months from one date to another: 01/31 to 02/28 is 0, to 03/01 is 1.
        ''' </summary>
        Private Shared Function MonthsBetween(ByVal fromDate As Date, ByVal toDate As Date) As Integer
            Dim months As Integer = (toDate.Year - fromDate.Year) * 12 + toDate.Month - fromDate.Month
            If fromDate.AddMonths(months) > toDate Then months -= 1
            Return months
        End Function

        ''' <summary>
        ''' "5 months 3 days" from born to today.
        ''' </summary>
        Private Shared Function MonthsAndDays(ByVal born As Date) As String
            Dim months As Integer = MonthsBetween(born, Date.Today)
            Return months.ToString & " months " & (Date.Today - born.AddMonths(months)).Days.ToString & " days"
        End Function

        Public ReadOnly Property AgeInMonths() As Integer
            Get
                Return MonthsBetween(BirthDt, Date.Today)
            End Get
        End Property

        Public ReadOnly Property AgeInYears() As Integer
            Get
                Return AgeInMonths \ 12
            End Get
        End Property

        Public ReadOnly Property AgeForInfant() As String
            Get
                Return MonthsAndDays(BirthDt)
            End Get
        End Property

        Public ReadOnly Property AgeForChild() As String
            Get
                Return AgeInYears.ToString & " years " & (AgeInMonths Mod 12).ToString & " months"
            End Get
        End Property

        ''' <summary>
        ''' Age counted from the due date, for those born before 37 weeks and under 24 months
        ''' old; otherwise an empty string.
        ''' </summary>
        Public ReadOnly Property GAAge() As String
            Get
                If Not GestationalAgeWeeks.HasValue OrElse GestationalAgeWeeks.Value >= 37 OrElse AgeInMonths >= 24 Then Return String.Empty
                Dim dueDate As Date = BirthDt.AddDays(7 * (40 - GestationalAgeWeeks.Value))
                If dueDate > Date.Today Then Return "0 months 0 days"
                Return MonthsAndDays(dueDate)
            End Get
        End Property

        Public ReadOnly Property WeeksGestationString() As String
            Get
                If CurrentPregnancy Is Nothing OrElse Not CurrentPregnancy.ExpectedDeliveryDt.HasValue Then Return String.Empty
                Return ((280 - (CurrentPregnancy.ExpectedDeliveryDt.Value.Date - Date.Today).Days) \ 7).ToString & " weeks"
            End Get
        End Property

        Public ReadOnly Property ExpectedDeliveryDateString() As String
            Get
                If CurrentPregnancy Is Nothing OrElse Not CurrentPregnancy.ExpectedDeliveryDt.HasValue Then Return String.Empty
                Return CurrentPregnancy.ExpectedDeliveryDt.Value.ToString("MM/dd/yyyy")
            End Get
        End Property

        ''' <summary>
        ''' Gain in this pregnancy: the current weight less the first weight measured since it
        ''' began (280 days before the due date); Nothing without two such weights.
        ''' </summary>
        Public ReadOnly Property WeightGainInLBs() As Decimal?
            Get
                If CurrentPregnancy Is Nothing OrElse Not CurrentPregnancy.ExpectedDeliveryDt.HasValue Then Return Nothing
                Dim start As Date = CurrentPregnancy.ExpectedDeliveryDt.Value.AddDays(-280)
                Dim weights As List(Of cAnthro) = cAnthroList.Where(Function(a) a.WeightLBS.HasValue AndAlso a.CollectedDt >= start).OrderBy(Function(a) a.CollectedDt).ToList()
                If weights.Count < 2 Then Return Nothing
                Return weights.Last.WeightLBS - weights.First.WeightLBS
            End Get
        End Property

        ''' <summary>
        ''' After delivery: the current weight less the weight before the last pregnancy.
        ''' </summary>
        Public ReadOnly Property WeightGainInLBsPP() As Decimal?
            Get
                If CurrentAnthro Is Nothing OrElse LatestPregnancyRecord Is Nothing Then Return Nothing
                Return CurrentAnthro.WeightLBS - LatestPregnancyRecord.PrepregnancyWtLB
            End Get
        End Property

#End Region

#Region "Growth charts"

        ''' <summary>
        ''' Rows of a growth chart collected before (infant) or from (child) the first birthday.
        ''' </summary>
        Private Function ChartRows(Of T As GrowthPercentile)(ByVal rows As ClientList(Of T), ByVal infant As Boolean) As ClientList(Of T)
            Dim result As New ClientList(Of T)
            result.AddRange(rows.Where(Function(r) (r.CollectedDt < BirthDt.AddYears(1)) = infant))
            Return result
        End Function

        Public ReadOnly Property InfantWeightAges() As ClientList(Of WeightAge)
            Get
                Return ChartRows(WeightAges, True)
            End Get
        End Property

        Public ReadOnly Property InfHead2PiRAges() As ClientList(Of Head2PiRAge)
            Get
                Return ChartRows(Head2PiRAges, True)
            End Get
        End Property

        Public ReadOnly Property InfHeightAges() As ClientList(Of HeightAge)
            Get
                Return ChartRows(HeightAges, True)
            End Get
        End Property

        Public ReadOnly Property InfWeightHeights() As ClientList(Of WeightHeight)
            Get
                Return ChartRows(WeightHeights, True)
            End Get
        End Property

        Public ReadOnly Property ChildBMIAges() As ClientList(Of BMIAge)
            Get
                Return ChartRows(BMIAges, False)
            End Get
        End Property

        Public ReadOnly Property ChildHeightAges() As ClientList(Of HeightAge)
            Get
                Return ChartRows(HeightAges, False)
            End Get
        End Property

        Public ReadOnly Property ChildWeightAges() As ClientList(Of WeightAge)
            Get
                Return ChartRows(WeightAges, False)
            End Get
        End Property

        Public ReadOnly Property Childweighttforstature() As ClientList(Of WeightHeight)
            Get
                Return ChartRows(WeightHeights, False)
            End Get
        End Property

#End Region

    End Class

End Namespace
