Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.RiskController.Interface.BusinessEntities

''' <summary>
''' The rules the screen's tasks rest on, through the presenter of the program as it starts.
''' Expected texts are worked out by hand from the prepared family.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Selects the participant at index in the header, as the user does.
    ''' </summary>
    Private Shared Sub Show(ByVal screen As Screen, ByVal index As Integer)
        ' Setting Position on the participants binding source is what the header does when the
        ' user picks a participant. DoEvents lets the screen follow the change before the
        ' presenter is asked for text.
        screen.Participants.Position = index
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Elena, 30, due in 140 days, weighed 100 and 10 days ago; a short interview; her last
    ''' plan keeps Goal 1 only.
    ''' </summary>
    Private Shared Sub ShortPregnancy(ByVal f As cBenefitFamily)
        Dim elena As cParticipant = f.cParticipantList(0)
        elena.BirthDt = Date.Today.AddYears(-30)
        ' Being due in 140 days gives the 'Weeks Gestation: 20 weeks' line in the expected
        ' objective text.
        elena.cPregnancyList(0).ExpectedDeliveryDt = Date.Today.AddDays(140)
        elena.cAnthroList(0).CollectedDt = Date.Today.AddDays(-100)
        ' Only the later measurement is reported: the Height and Weight lines both carry the date
        ' of 10 days ago. 157 3/4 lbs against the pre-pregnancy 142 lbs is a gain of 15 3/4, which
        ' matches the 16 lbs in the second Weight Gained line.
        elena.cAnthroList(1).CollectedDt = Date.Today.AddDays(-10)
        Dim old As cInterviewPregnant = elena.cInterviewPregnantList(0)
        ' The interview is replaced rather than edited, so only the fields named here are filled.
        ' RecordedDt and the risk list are kept from the old one. BFInterestIn False gives
        ' 'Interest in BF: No', and ModifyStfpID names the author in the interview header.
        elena.cInterviewPregnantList(0) = New cInterviewPregnant With {.RecordedDt = old.RecordedDt, .ModifyStfpID = Screen.Linda, .BFInterestIn = False,
            .LifeStyleTextbox1 = "Walks daily", .BFPreparationTextbox2 = "Wants to pump", .cPregnantInterviewRiskList = old.cPregnantInterviewRiskList}
        ' An empty Goal2 and a Goal3 of Nothing are both left out, so the previous goals show Goal
        ' 1 alone.
        elena.cParticipantCarePlanList(1).Goal2 = ""
        elena.cParticipantCarePlanList(1).Goal3 = Nothing
    End Sub

    <Fact>
    Public Sub PregnantNotesListPreviousGoalsInterviewMeasurementsAndRisks()
        Using screen As New Screen(prepare:=AddressOf ShortPregnancy)
            Dim p As Object = screen.Presenter
            ' The previous plan's date and author lead the text, with two spaces before 'Previous
            ' Goals:', and the interview section follows. For the pregnant category the interview
            ' lines are LifeStyleTextbox1 and then BFPreparationTextbox2.
            Assert.Equal("11/18/2026, Priya Shah,  Previous Goals: " & vbNewLine & "Keep eating breakfast" & vbNewLine &
                         "Interest in BF: No" & vbNewLine & "08/20/2026, Linda Carter, From Nutrition Interview: " & vbNewLine &
                         "Walks daily" & vbNewLine & "Wants to pump" & vbNewLine, p.CreateSubjective(Date.Now))
            Dim measured As String = Date.Today.AddDays(-10).ToString("MM/dd/yyyy")
            ' Fractional heights and weights print as fractions such as 64 1/4 and 157 3/4.
            Assert.Equal("Participant Category: Pregnant" & vbNewLine & "Age: 30 y" & vbNewLine &
                         "Hct: 34.5 Recorded On: 08/20/2026" & vbNewLine & "Hgb: 11.2 Recorded On: 08/20/2026" & vbNewLine &
                         "Pre-pregnancy Weight: 142 lbs" & vbNewLine & "Pre-pregnancy BMI: 24.4" & vbNewLine &
                         "Height: 64 1/4 inches Measurement Date: " & measured & vbNewLine &
                         "Weight: 157 3/4 lbs Measurement Date: " & measured & vbNewLine &
                         "Weight Gained to Date: 9 lbs" & vbNewLine & "Weight Gained to Date: 16 lbs" & vbNewLine &
                         "Weeks Gestation: 20 weeks" & vbNewLine & "EDD: " & Date.Today.AddDays(140).ToString("MM/dd/yyyy") & vbNewLine,
                         p.CreateObjective(Date.Now))
            ' 341 is high risk for P; 401 has no interview detail.
            Assert.Equal("133 - High Maternal Weight Gain: Gained 9 lbs in the first trimester" & vbCrLf &
                         "341 - Nutrient Deficiency Diseases: Vitamin D deficiency (HR)" & vbCrLf &
                         "401 - Failure to Meet Dietary Guidelines" & vbCrLf, p.CreateAssessment(Date.Now))
        End Using
    End Sub

    ''' <summary>
    ''' Rosa, 32, delivered 75 days ago (2.5 months, rounded to 2); a short interview.
    ''' </summary>
    Private Shared Sub ShortBreastfeeding(ByVal f As cBenefitFamily)
        Dim rosa As cParticipant = f.cParticipantList(1)
        rosa.BirthDt = Date.Today.AddYears(-32)
        ' 75 days is 10.7 weeks, reported as 'Weeks postpartum: 11'.
        rosa.cPregnancyList(0).ActualDeliveryDt = Date.Today.AddDays(-75)
        Dim old As cInterviewPPBF = rosa.cInterviewPPBFList(0)
        ' For a breastfeeding woman the notes show BFSupportTextbox4 and
        ' SocialEnvironmentTextbox1. The text in HealthMedicalTextbox1 does not appear, unlike in
        ' the non-breastfeeding case below.
        rosa.cInterviewPPBFList(0) = New cInterviewPPBF With {.RecordedDt = old.RecordedDt, .ModifyStfpID = Screen.Linda, .HealthMedicalTextbox1 = "C-section",
            .BFSupportTextbox4 = "Has a pump", .SocialEnvironmentTextbox1 = "Mother helps", .cPPBFInterviewRiskList = old.cPPBFInterviewRiskList}
    End Sub

    <Fact>
    Public Sub BreastfeedingNotesShowSupportTextAndWeeksPostpartum()
        Using screen As New Screen(prepare:=AddressOf ShortBreastfeeding)
            Show(screen, 1)
            Dim p As Object = screen.Presenter
            ' Dated before her first plan, so no previous goals.
            Assert.Equal("06/20/2026, Linda Carter, From Nutrition Interview: " & vbNewLine & "Has a pump" & vbNewLine & "Mother helps" & vbNewLine,
                         p.CreateSubjective(#6/20/2026 10:00:00 AM#))
            ' Postpartum time is given in weeks here, while the non-breastfeeding text below gives
            ' it in months.
            Assert.Equal("Participant Category: Breastfeeding Woman" & vbNewLine & "Age: 32 y" & vbNewLine &
                         "Hgb: 12.1 Recorded On: 11/10/2026" & vbNewLine & "Weight: 158 lbs Measurement Date: 11/10/2026" & vbNewLine &
                         "Weight Gained: 8 lbs" & vbNewLine & "Weeks postpartum: 11" & vbNewLine, p.CreateObjective(Date.Now))
            ' 201 is high risk for infants only.
            Assert.Equal("201 - Low Hematocrit/Low Hemoglobin: Hgb 10.9 after delivery" & vbCrLf &
                         "342 - Gastrointestinal Disorders: Gastroesophageal reflux disease" & vbCrLf, p.CreateAssessment(Date.Now))
        End Using
    End Sub

    ''' <summary>
    ''' Carmen, 25, delivered 81 days ago (2.7 months, rounded to 3); breastfeeding from 9/20/2026,
    ''' blood drawn while still pregnant, weighed while breastfeeding; 401 left out of the interview.
    ''' </summary>
    Private Shared Sub ShortPostpartum(ByVal f As cBenefitFamily)
        Dim carmen As cParticipant = f.cParticipantList(2)
        carmen.BirthDt = Date.Today.AddYears(-25)
        carmen.cPregnancyList(0).ActualDeliveryDt = Date.Today.AddDays(-81)
        ' A breastfeeding type is added with an effective date after delivery, so each record is
        ' judged by the type in force when it was taken.
        carmen.cParticipantTypeList.Add(New cParticipantType With {.ParticipantTypeCD = "B", .Category = "Breastfeeding Woman", .EffectiveDt = #9/20/2026#})
        ' The blood work is dated while the participant was still pregnant, so no blood lines
        ' appear in the expected objective. The anthro record, taken while breastfeeding, is kept.
        carmen.cBloodWorkList(0).RecordedDt = #9/10/2026#
        carmen.cAnthroList(0).RecordedDt = #9/25/2026#
        Dim old As cInterviewPPBF = carmen.cInterviewPPBFList(0)
        ' The replacement interview reuses this risk list object, so removing row 1 here removes
        ' it there as well; 401 then prints with no detail text.
        old.cPPBFInterviewRiskList.RemoveAt(1)
        carmen.cInterviewPPBFList(0) = New cInterviewPPBF With {.RecordedDt = old.RecordedDt, .ModifyStfpID = Screen.Priya, .HealthMedicalTextbox1 = "C-section",
            .BFSupportTextbox4 = "Has a pump", .SocialEnvironmentTextbox1 = "Aunt helps", .cPPBFInterviewRiskList = old.cPPBFInterviewRiskList}
    End Sub

    <Fact>
    Public Sub NotBreastfeedingNotesKeepRecordsTakenWhileBreastfeedingButNotWhilePregnant()
        Using screen As New Screen(prepare:=AddressOf ShortPostpartum)
            Show(screen, 2)
            Dim p As Object = screen.Presenter
            ' Of two previous goals, the first ends its line with a comma and the last has none.
            ' The non-breastfeeding notes take HealthMedicalTextbox1 and
            ' SocialEnvironmentTextbox1.
            Assert.Equal("10/01/2026, Priya Shah,  Previous Goals: " & vbNewLine & "Pack a meal for each night shift," & vbNewLine &
                         "Fast food no more than once a week" & vbNewLine & "10/01/2026, Priya Shah, From Nutrition Interview: " & vbNewLine &
                         "C-section" & vbNewLine & "Aunt helps" & vbNewLine, p.CreateSubjective(Date.Now))
            Assert.Equal("Participant Category: Non-Breastfeeding Woman" & vbNewLine & "Age: 25 y" & vbNewLine &
                         "Weight: 152 1/2 lbs Measurement Date: 09/25/2026" & vbNewLine & "Weight Gained: 25 lbs" & vbNewLine &
                         "Months postpartum: 3" & vbNewLine, p.CreateObjective(Date.Now))
            Assert.Equal("133 - High Maternal Weight Gain: Gained 42 lbs during pregnancy" & vbCrLf &
                         "401 - Failure to Meet Dietary Guidelines" & vbCrLf, p.CreateAssessment(Date.Now))
        End Using
    End Sub

    ''' <summary>
    ''' Sofia, 24 months today, a child from her first birthday, blood drawn at 9 months; a short
    ''' interview.
    ''' </summary>
    Private Shared Sub ShortChild(ByVal f As cBenefitFamily)
        Dim sofia As cParticipant = f.cParticipantList(4)
        Dim born As Date = Date.Today.AddMonths(-24)
        sofia.BirthDt = born
        sofia.cParticipantTypeList(0).EffectiveDt = born
        ' Type 1 starts at the first birthday, so the participant is a child on the plan date,
        ' while blood drawn at 9 months falls in the infant period.
        sofia.cParticipantTypeList(1).EffectiveDt = born.AddYears(1)
        sofia.cBloodWorkList(0).RecordedDt = born.AddMonths(9)
        Dim old As cInterviewChild = sofia.cInterviewChildList(0)
        ' Child notes list OralHealthTextbox1 before HealthMedicalTextbox1, whatever order they
        ' are set in here.
        sofia.cInterviewChildList(0) = New cInterviewChild With {.RecordedDt = old.RecordedDt, .ModifyStfpID = Screen.Linda, .HealthMedicalTextbox1 = "Stomach aches",
            .OralHealthTextbox1 = "No dentist yet", .cChildInterviewRiskList = old.cChildInterviewRiskList}
    End Sub

    <Fact>
    Public Sub ChildNotesSwitchToBMIAndStatureFrom24Months()
        Using screen As New Screen(prepare:=AddressOf ShortChild)
            Show(screen, 4)
            Dim p As Object = screen.Presenter
            ' Three previous goals give two lines ending in a comma and a last line without one.
            Assert.Equal("11/20/2026, Linda Carter,  Previous Goals: " & vbNewLine & "Half the plate fruits and vegetables," & vbNewLine &
                         "See the dentist," & vbNewLine & "Keep the lactose-free milk" & vbNewLine &
                         "11/20/2026, Linda Carter, From Nutrition Interview: " & vbNewLine & "No dentist yet" & vbNewLine & "Stomach aches" & vbNewLine,
                         p.CreateSubjective(Date.Now))
            ' Blood work drawn while an infant still counts for a child.
            Dim drawn As String = Date.Today.AddMonths(-24).AddMonths(9).ToString("MM/dd/yyyy")
            Dim measured As String = "Corrected Age: NA" & vbNewLine & "Hct: 36.0 Recorded On: " & drawn & vbNewLine & "Hgb: 12.0 Recorded On: " & drawn & vbNewLine &
                "Height: 37 3/4 inches Measurement Date: 11/20/2026" & vbNewLine & "Weight: 31 1/2 Lbs Measurement Date: 11/20/2026" & vbNewLine
            ' At 24 months the layout uses BMI for age and stature for age, and child weights
            ' print with 'Lbs'.
            Assert.Equal("Age: 2 years 0 months" & vbNewLine & measured & "BMI for Age Percentile: 30.0 Percentile" & vbNewLine &
                         "Weight for Age Percentile: 35.8 Percentile" & vbNewLine & "Stature for Age Percentile: 52.1 Percentile" & vbNewLine,
                         p.CreateObjective(Date.Now))
            ' Moving BirthDt to 23 months ago is read on the next call without any refresh. The
            ' same percentile values then appear as weight for length and length for age.
            screen.Participants.Current.BirthDt = Date.Today.AddMonths(-23)
            Assert.Equal("Age: 1 years 11 months" & vbNewLine & measured & "Weight for Length Percentile: 38.6 Percentile" & vbNewLine &
                         "Weight for Age Percentile: 35.8 Percentile" & vbNewLine & "Length for Age Percentile: 52.1 Percentile" & vbNewLine,
                         p.CreateObjective(Date.Now))
            ' 342's high-risk row for C is inactive.
            Assert.Equal("342 - Gastrointestinal Disorders: Lactose intolerance" & vbCrLf &
                         "401 - Failure to Meet Dietary Guidelines: Refuses vegetables" & vbCrLf, p.CreateAssessment(Date.Now))
        End Using
    End Sub

    ''' <summary>
    ''' Mateo, born 20 days ago, without blood work or weight-for-length and length-for-age rows;
    ''' a short latest infant interview with risk 411 only; a child interview today with risk 428
    ''' and a later one.
    ''' </summary>
    Private Shared Sub ShortInfant(ByVal f As cBenefitFamily)
        Dim mateo As cParticipant = f.cParticipantList(3)
        mateo.BirthDt = Date.Today.AddDays(-20)
        ' With no blood work and no weight-for-length or length-for-age rows, those lines drop out
        ' of the infant text.
        mateo.cBloodWorkList.Clear()
        mateo.WeightHeights.Clear()
        mateo.HeightAges.Clear()
        ' Index 1 is the latest infant interview. Its replacement starts with an empty risk list,
        ' and only row 1 of the old list, risk 411, is added back.
        Dim old As cInterviewInfant = mateo.cInterviewInfantList(1)
        mateo.cInterviewInfantList(1) = New cInterviewInfant With {.RecordedDt = old.RecordedDt, .ModifyStfpID = Screen.Priya, .BFActionCd = "MOBF", .BreastfedIn = True,
            .NutritionPracticesTextbox3 = "Juice in a bottle", .LifeStyleTextBox2 = "Grandma feeds him"}
        mateo.cInterviewInfantList(1).cInfantInterviewRiskList.Add(old.cInfantInterviewRiskList(1))
        Dim child As New cInterviewChild With {.RecordedDt = Date.Today, .ModifyStfpID = Screen.Linda, .BFActionCd = "SOBF", .BreastfedIn = True,
            .HealthMedicalTextbox1 = "Teething", .OralHealthTextbox1 = "Two teeth"}
        ' The child interview reuses the PRC_ID of the old infant risk row 2, which shows below as
        ' 428 with its own detail text.
        child.cChildInterviewRiskList.Add(New cChildInterviewRisk With {.PRC_ID = old.cInfantInterviewRiskList(2).PRC_ID, .RiskList = "Cereal in the bottle"})
        mateo.cInterviewChildList.Add(child)
        ' A later interview must not give the breastfeeding status of the one at the plan date.
        mateo.cInterviewChildList.Add(New cInterviewChild With {.RecordedDt = Date.Today.AddYears(1), .BFActionCd = "EXBF", .BreastfedIn = True})
    End Sub

    <Fact>
    Public Sub InfantNotesTakeTheChildLayoutFrom11MonthsOnThePlanDate()
        Using screen As New Screen(prepare:=AddressOf ShortInfant)
            Show(screen, 3)
            Dim p As Object = screen.Presenter
            Dim previous As String = "06/22/2026, Linda Carter,  Previous Goals: " & vbNewLine & "Breastfeed on demand" & vbNewLine
            ' This date is one day before the participant reaches 11 months, so the infant layout
            ' and the latest infant interview apply. The child date is the next day, the first on
            ' which the child layout applies.
            Dim infant As Date = Date.Today.AddDays(-20).AddMonths(11).AddDays(-1)
            Assert.Equal(previous & "12/01/2026, Priya Shah, From Nutrition Interview: " & vbNewLine & "Juice in a bottle" & vbNewLine & "Grandma feeds him" & vbNewLine,
                         p.CreateSubjective(infant))
            ' Age is counted to today, not to the plan date, so it reads 0 months 20 days although
            ' the plan date is nearly 11 months later. The infant text uses a Length line and
            ' 'lbs/Oz' weights.
            Assert.Equal("Age: 0 months 20 days" & vbNewLine & "Corrected Age: NA" & vbNewLine & "Breastfeeding Status: Mostly breastfed" & vbNewLine &
                         "Length: 26 1/2 inches Measurement Date: 12/01/2026" & vbNewLine & "Weight: 17/4 lbs/Oz Measurement Date: 12/01/2026" & vbNewLine &
                         "Head Circumference: 61.4 Percentile" & vbNewLine & "Weight for Age Percentile: 62.2 Percentile" & vbNewLine, p.CreateObjective(infant))
            ' 352 is high risk for infants and has no interview detail, so its name carries the mark.
            Assert.Equal("352 - Infectious Diseases (HR)" & vbCrLf & "411 - Inappropriate Nutrition Practices for Infants: Juice in a bottle" & vbCrLf &
                         "428 - Dietary Risk Associated with Complementary Feeding Practices" & vbCrLf, p.CreateAssessment(infant))
            Dim child As Date = infant.AddDays(1)
            Assert.Equal(previous & Date.Today.ToString("MM/dd/yyyy") & ", Linda Carter, From Nutrition Interview: " & vbNewLine & "Teething" & vbNewLine & "Two teeth" & vbNewLine,
                         p.CreateSubjective(child))
            ' At the child date the breastfeeding status comes from today's child interview, not
            ' the later one. The length line becomes Height and the weight is printed in 'Lbs'.
            Assert.Equal("Age: 0 years 0 months" & vbNewLine & "Corrected Age: NA" & vbNewLine & "Breastfeeding Status: Some breastfeeding" & vbNewLine &
                         "Height: 26 1/2 inches Measurement Date: 12/01/2026" & vbNewLine & "Weight: 17 1/4 Lbs Measurement Date: 12/01/2026" & vbNewLine &
                         "Head Circumference: 61.4 Percentile" & vbNewLine & "Weight for Age Percentile: 62.2 Percentile" & vbNewLine, p.CreateObjective(child))
            ' Detail text comes only from the interview in force: 411 has its text at the infant
            ' date and loses it here, while 428 does the reverse.
            Assert.Equal("352 - Infectious Diseases (HR)" & vbCrLf & "411 - Inappropriate Nutrition Practices for Infants" & vbCrLf &
                         "428 - Dietary Risk Associated with Complementary Feeding Practices: Cereal in the bottle" & vbCrLf, p.CreateAssessment(child))
        End Using
    End Sub

    ''' <summary>
    ''' Elena's plans: Priya's of today, Linda's of 3 days ago, Linda's of 4 days ago.
    ''' </summary>
    Private Shared Sub ThreeAuthorsAndAges(ByVal f As cBenefitFamily)
        Dim plans As ClientList(Of cParticipantCarePlan) = f.cParticipantList(0).cParticipantCarePlanList
        plans(0).InsertStfpID = Screen.Priya
        plans(0).InsertDt = Date.Now
        plans(1).InsertStfpID = Screen.Linda
        plans(1).InsertDt = Date.Today.AddDays(-3)
        ' The third plan is added directly to the list with the same participant id.
        plans.Add(New cParticipantCarePlan(False, plans(0).ParticipantID) With {.InsertStfpID = Screen.Linda, .InsertDt = Date.Today.AddDays(-4), .Goal1 = "Walk"})
    End Sub

    <Fact>
    Public Sub EditAndDeleteOnlyForTheAuthorWithinTheCarePlanDays()
        Using screen As New Screen(prepare:=AddressOf ThreeAuthorsAndAges)
            Dim navigator As Object = screen.Part("baseNavigatorUserControl")
            ' The default user is Screen.Linda. Plan 0 is refused because Screen.Priya wrote it,
            ' plan 1 is allowed at 3 days old, and plan 2 is refused at 4 days old, so the window
            ' admits 3 days but not 4.
            For Each allowed As Boolean In {False, True, False}
                Assert.Equal(allowed, screen.Enabled("btnEdit", navigator))
                Assert.Equal(allowed, screen.Enabled("btnDelete", navigator))
                screen.Navigate("btnNext")
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Goal1OfSpacesFailsWhileAClosedStatusOnlyWarns()
        ' A Goal1 of three spaces counts as missing.
        Using screen As New Screen(prepare:=Sub(f) f.cParticipantList(0).cParticipantCarePlanList(0).Goal1 = "   ")
            Dim p As Object = screen.Presenter
            ' Validate returns False for the blank Goal1 and writes the required message to
            ' txtMessages.
            Assert.False(CBool(p.Validate(screen.Plan, False)))
            Assert.Equal("Goal 1 is required.", screen.Shell.txtMessages.Text)
            Show(screen, 2)
            Dim status As cParticipantStatus = screen.Participants.Current.MostRecentParticipantStatus
            ' Each of these status codes passes validation but leaves a warning, worded as
            ' Terminated for every code with the code in brackets. Each Validate call rewrites the
            ' message box.
            For Each code As String In {"T", "W", "D", "I", "P"}
                status.WICStatusCd = code
                Assert.True(CBool(p.Validate(screen.Plan, False)))
                Assert.Equal("Participant's WIC status is Terminated (" & code & ").", screen.Shell.txtMessages.Text)
            Next
            ' An 'A' status gives no warning and clears the message left by the previous call.
            status.WICStatusCd = "A"
            Assert.True(CBool(p.Validate(screen.Plan, False)))
            Assert.Equal("", screen.Shell.txtMessages.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Elena's education entry 0 (Healthy Eating points 211 and 221, pamphlet 3) moves to today
    ''' and gets an unknown point, pamphlet 2 and pamphlet 3 again; a second entry today has point
    ''' 121. Referral 0 (DENT, with organization) moves to today, with HLTH (no organization) and
    ''' FOOD (empty organization) added. Entry 1 and referral 1 stay in November.
    ''' </summary>
    Private Shared Sub TodaysEducation(ByVal f As cBenefitFamily)
        Dim elena As cParticipant = f.cParticipantList(0)
        Dim today As cCompletedNtrEd = elena.cCompletedNtrEdList(0)
        today.RecordedDt = DateTimeOffset.Now
        ' A counseling point with a new random NECP_ID matches no known point and gives no topic
        ' line.
        today.cParticipantCounselingPointList.Add(New cParticipantCounselingPoint With {.NECP_ID = Guid.NewGuid()})
        today.cParticipantPamphletList.Add(New cParticipantPamphlet With {.NEP_ID = New Guid("aaaaaaaa-0000-0000-0000-000000000002")})
        ' Adding the same pamphlet object again gives a repeated line; it is not merged.
        today.cParticipantPamphletList.Add(today.cParticipantPamphletList(0))
        Dim later As New cCompletedNtrEd With {.RecordedDt = DateTimeOffset.Now}
        later.cParticipantCounselingPointList.Add(New cParticipantCounselingPoint With {.NECP_ID = New Guid("99999999-0000-0000-0000-000000000121")})
        elena.cCompletedNtrEdList.Add(later)
        elena.cParticipantReferralList(0).RecordedDt = DateTimeOffset.Now
        ' HLTH has no Org_ID and FOOD has Guid.Empty, and both print the referral type name alone.
        elena.cParticipantReferralList.Add(New cParticipantReferral With {.RecordedDt = DateTimeOffset.Now, .TypeCd = "HLTH"})
        elena.cParticipantReferralList.Add(New cParticipantReferral With {.RecordedDt = DateTimeOffset.Now, .TypeCd = "FOOD", .Org_ID = Guid.Empty})
    End Sub

    <Fact>
    Public Sub TopicsPamphletsAndReferralsComeFromTodaysEntries()
        Using screen As New Screen(prepare:=AddressOf TodaysEducation)
            Dim p As Object = screen.Presenter
            ' Lines are sorted within each entry.
            Assert.Equal("Healthy Eating: Drinks-Water instead of soda or juice" & Environment.NewLine & "Healthy Eating: Fruits and Vegetables-Half the plate" & vbNewLine &
                         "Breastfeeding: Milk Supply-Feeding on demand" & vbNewLine, p.CreateTopics())
            ' Three pamphlet rows give three lines, with the repeated pamphlet listed twice.
            Assert.Equal("Breastfeeding - Pumping and Storing Milk" & Environment.NewLine & "Healthy Eating - Healthy Plate for Families" & Environment.NewLine &
                         "Healthy Eating - Healthy Plate for Families" & Environment.NewLine, p.CreatePamphlets())
            ' Referrals come out sorted, not in the order added (DENT, HLTH, FOOD). The one with
            ' an organization appends its name after a dash, and referral 1 is left out.
            Assert.Equal("Dental Clinic-Bright Smiles Dental Clinic" & vbNewLine & "Food Pantry" & vbNewLine & "Health Department" & vbNewLine, p.CreateReferrals())
        End Using
    End Sub

    <Fact>
    Public Sub PreviousPlanIsTheLatestRecordedStrictlyBefore()
        ' Reversing the list checks that the previous plan is chosen by recorded time, not by
        ' position, and the screen still shows the later plan.
        Using screen As New Screen(prepare:=Sub(f) f.cParticipantList(0).cParticipantCarePlanList.Reverse())
            Dim p As Object = screen.Presenter
            Dim august As New Guid("cccccccc-0000-0000-0000-000000000011")
            Dim november As New Guid("cccccccc-0000-0000-0000-000000000012")
            ' The first two times are one minute apart and straddle the later plan's recording
            ' time. The third call finds no plan strictly before its time and gets Nothing.
            Assert.Equal(august, p.GetPreviousParticipantCarePlan(#11/18/2026 10:20:00 AM#).ID)
            Assert.Equal(november, p.GetPreviousParticipantCarePlan(#11/18/2026 10:21:00 AM#).ID)
            Assert.Null(p.GetPreviousParticipantCarePlan(#8/20/2026 11:05:00 AM#))
            Assert.Equal(november, screen.Plan.ID)
        End Using
    End Sub

    <Fact>
    Public Sub FamilyEndorserIsTheLastParentOrGuardian()
        ' Member 2 is flagged as a parent or guardian, and the last flagged member in list order
        ' is returned. With no member flagged the result is an empty string.
        Using screen As New Screen(prepare:=Sub(f) f.cFamilyMemberList(2).ParentGuardianIn = True)
            Dim p As Object = screen.Presenter
            Assert.Equal("Carmen Diaz", p.GetFamilyEndorser())
            For Each member As cFamilyMember In p.Data.cFamilyMemberList
                member.ParentGuardianIn = False
            Next
            Assert.Equal("", p.GetFamilyEndorser())
        End Using
    End Sub

    <Fact>
    Public Sub RiskPriorityIsTheActiveRowOfTheTypeAndValuesComeFromTheRisksTable()
        Using screen As New Screen()
            Dim p As Object = screen.Presenter
            ' Risk 342 has an active, not high-risk row for type C and no row for type N, so the
            ' lookup for N returns Nothing.
            Dim risks As ClientList(Of cParticipantRiskCode) = p.GetRisk()
            Dim gastro As cParticipantRiskCode = risks.Find(Function(r) r.ParticipantRiskCd = "342")
            Dim priority As cParticipantRiskCodePriority = p.GetParticipantRiskCodePriority(gastro, "C")
            Assert.Equal("A", priority.Status)
            Assert.False(priority.HighRiskIn)
            Assert.Null(p.GetParticipantRiskCodePriority(gastro, "N"))
            ' GetRiskValue matches despite the leading space in the code and the trailing space in
            ' the key. It returns an empty string when the risk has no such value.
            Assert.Equal("Lactose intolerance", p.GetRiskValue(" 342", "LACT "))
            Assert.Equal("", p.GetRiskValue("341", "LACT"))
            Assert.Equal("", p.GetRiskValue("401", "LACT"))
        End Using
    End Sub

End Class
