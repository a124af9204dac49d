' Builds and manages participant care plans for the care plan view. New plans get subjective,
' objective and assessment text assembled from the bound participant's interviews, blood work,
' anthropometrics and assigned risks, plus topic, pamphlet and referral text from records dated
' today. Every builder reads the participant through the view's CurrentBoundParticipant, and a
' Select Case True over the participant's category flags decides which interview and which fields
' feed each section, with the first true flag winning. Services arrive through constructor and
' property injection and are queried on each use, except the organization list, which is loaded
' once and kept. Validation, save, print and copy-goals flows run through the view, the shared
' data module and globally published events, and Validate reports through the same error-text
' buffer that ClearErrorMessages and a successful Save empty.
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker

Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services

Imports TALMEBEX.BFPCController.Interface.Services
Imports TALMEBEX.BFPCController.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services

Imports TALMEBEX.CarePlanParticipant.Interface
Imports TALMEBEX.CarePlanParticipant.Interface.BusinessEntities

Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.CodeController.Interface.BusinessEntities

Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Interface.BusinessEntities

Imports TALMEBEX.SystemAdminCSProxyService
Imports TALMEBEX.SystemAdminCSProxyService.BusinessEntities

Imports TALMEBEX.ErrorMessageController.Interface
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities

Imports TALMEBEX.SystemParameterController.Interface.Services

Imports TALMEBEX.NutritionController.Interface.Services
Imports TALMEBEX.NutritionController.Interface.BusinessEntities

Imports TALMEBEX.RiskController.Interface.Services
Imports TALMEBEX.RiskController.Interface.BusinessEntities

Imports TALMEBEX.OrganizationController.Interface.Services
Imports TALMEBEX.OrganizationController.Interface.BusinessEntities

Imports TALMEBEX.CSViewModule

Imports System.Text

''' <summary>
''' Inherits the view, work item, save and close plumbing from ClinicServicePresenter; the overrides
''' further down hook into that lifecycle, mostly by moving focus or rebinding the view before or
''' after handing back to the base class.
''' </summary>
Public Class CarePlanParticipantPresenter
    Inherits ClinicServicePresenter(Of ICarePlanParticipant)

#Region "fields and properties"
    Private _SACS As IBFPCService
    ''' <summary>
    ''' Holds the text of blocking validation errors from the last Validate run. Validate returns
    ''' True only when this is empty, and ClearErrorMessages, which a successful Save calls, empties
    ''' it again. Only the Goal 1 check writes here, so messages added to the error list alone never
    ''' make validation fail.
    ''' </summary>
    Private _strErrorMsg As New System.Text.StringBuilder
    Private _dataModule As IClinicServicesDataModuleService
    Private _systemParmService As ISystemParameterService
    Private _nutritionService As INutritionService
    ''' <summary>
    ''' Topic tree with subtopics and counseling points. It is replaced by a fresh service call at
    ''' the start of every CompileNutritionEducationData call and read only there, so its contents
    ''' reflect the last compiled record.
    ''' </summary>
    Private _nutritionEdTopics As New ClientList(Of cNutritionEducationTopicReadOnly)
    Private _nutritionEduPamphletsService As ISystemAdminClinicService
    Private _translator As IEntityTranslatorService
    Private _codeService As ICodeService
    Private _systemParamService As ISystemParameterService
    Private _loginService As ILoginService
    ''' <summary>
    ''' Print range backing StartdtPrint and EnddtPrint; nothing in this presenter reads them, they
    ''' only carry values between callers.
    ''' </summary>
    Private _printStartDt, _printEndDt As DateTime
    Private _coderiskService As IRiskService
    Private _orgService As IOrganizationService
    ''' <summary>
    ''' Organization lookup cache behind OrgList. OrganizationName fills it on first use and keeps
    ''' it for the presenter's lifetime, so organizations added afterwards are not found until a new
    ''' presenter is built.
    ''' </summary>
    Private _orgList As ClientList(Of cOrganizationReadOnly)

#End Region

#Region "Published Events"

    <EventPublication("ShowMessages", PublicationScope.Global)>
    Public Event SendErrorMessages As EventHandler(Of EventArgs(Of ClientList(Of cErrorMessage)))

    'Shell Menu Actions:

    <EventPublication("CarePlanPrintPopup", PublicationScope.Global)>
    Public Event CarePlanPrintPopup As EventHandler(Of System.EventArgs)

    ''' <summary>
    ''' Raised by LoadCopyGoalsPopup with the plan currently bound in the view as the event
    ''' argument, after the data module's current family member has been set.
    ''' </summary>
    <EventPublication("CopyNutritionGoals", PublicationScope.Global)>
    Public Event CopyGoalsPopup As EventHandler(Of EventArgs(Of cParticipantCarePlan))

    <EventPublication("nodeClinicServicesAssessmentBFPCDocumentation", PublicationScope.Global)>
    Public Event OpenBFPCDocument As EventHandler(Of System.EventArgs)
#End Region

#Region "Event Subscriptions"
    ''' <summary>
    ''' Rebinds only the participant header when the ShowOverAgeAndDeceased topic fires;
    ''' ThreadOption.UserInterface makes the event broker deliver it on the UI thread, so the view
    ''' can be touched directly here.
    ''' </summary>
    <EventSubscription("ShowOverAgeAndDeceased", Thread:=ThreadOption.UserInterface)>
    Public Sub OnShowingOverAgeAndDeceased(ByVal sender As Object, ByVal e As System.EventArgs)
        View.BindParticipantHeaderData()
    End Sub
#End Region

    ''' <summary>
    ''' Only the data module and translator come through the constructor. All other services are
    ''' injected through the write-only properties below, which the builder sets after this
    ''' constructor returns, so New must not touch them.
    ''' </summary>
    Public Sub New(<ServiceDependency()> ByVal dataModule As IClinicServicesDataModuleService, _
                   <ServiceDependency()> ByVal translator As IEntityTranslatorService)

        _dataModule = dataModule
        _translator = translator
    End Sub

    ''' <summary>
    ''' Each injected setter below only stores the reference in a private field; the builders read
    ''' those fields directly, never through these write-only properties.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property NutritionService() As INutritionService
        Set(ByVal value As INutritionService)
            _nutritionService = value
        End Set
    End Property


    ''' <summary>
    ''' Despite the property name, the setter fills _systemParamService, which is the field
    ''' SysParamCarePlanDays reads.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property SystemParmService() As ISystemParameterService
        Set(ByVal value As ISystemParameterService)
            _systemParamService = value
        End Set
    End Property


    <ServiceDependency()> _
    Public WriteOnly Property CodeService() As ICodeService
        Set(ByVal value As ICodeService)
            _codeService = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as _coderiskService, which GetRisk uses to load the risk code catalog for
    ''' CreateAssessment.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property RiskService() As IRiskService
        Set(ByVal value As IRiskService)
            _coderiskService = value
        End Set
    End Property

    ''' <summary>
    ''' _loginService supplies the current staff ID, the staff-name lookups used in every header
    ''' line the builders write, and the LAID setting behind GetBFPC.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property LoginService() As ILoginService
        Set(ByVal value As ILoginService)
            _loginService = value
        End Set
    End Property


    <ServiceDependency()> _
    Public WriteOnly Property SACS() As IBFPCService
        Set(ByVal value As IBFPCService)
            _SACS = value
        End Set
    End Property

    ''' <summary>
    ''' Read only by OrganizationName, and only once, to fill the organization cache.
    ''' </summary>
    <ServiceDependency()> _
    Public WriteOnly Property OrgService() As IOrganizationService
        Set(ByVal value As IOrganizationService)
            _orgService = value
        End Set
    End Property

#Region "Properties"
    ''' <summary>
    ''' The benefit family held by the shared data module, read on each access rather than cached,
    ''' so GetFamilyEndorser sees the module's current family.
    ''' </summary>
    Public ReadOnly Property Data() As cBenefitFamily
        Get
            Return _dataModule.BenefitFamily
        End Get
    End Property

    ''' <summary>
    ''' Every builder goes through this property, so a participant must already be bound in the view
    ''' before CreateCarePlan or any Create* method runs; each access goes back to the view.
    ''' </summary>
    Public ReadOnly Property Participant() As cParticipant
        Get
            Return Me.View.CurrentBoundParticipant
        End Get
    End Property

    ''' <summary>
    ''' Calls GetAgencyBFPCs on every read, passing the LAID of the logged-in user's application
    ''' setting; callers that need the list more than once should keep the result.
    ''' </summary>
    Public ReadOnly Property GetBFPC() As ClientList(Of cBFPCReadOnly)

        Get
            Return _SACS.GetAgencyBFPCs(_loginService.GetUserApplicationSetting().LAID, True)
        End Get
    End Property

    ''' <summary>
    ''' Single lookup by ID, also a fresh service call on each read.
    ''' </summary>
    Public ReadOnly Property GetBFPC(ByVal BFPC_ID As Guid) As cBFPCReadOnly
        Get
            Return _SACS.GetBFPC(BFPC_ID)
        End Get
    End Property

#End Region


#Region "Methods"


    ''' <summary>
    ''' Builds an unsaved plan for the bound participant. It stamps the current staff ID as both
    ''' inserter and modifier, then fills each text section from the builders below. The section
    ''' builders run after the constructor because they take the plan's RecordedDt as their
    ''' reference time.
    ''' </summary>
    Public Function CreateCarePlan() As cParticipantCarePlan
        Dim newCarePlan As New cParticipantCarePlan(True, Participant.ID)
        newCarePlan.InsertStfpID = _loginService.GetStfpID()
        newCarePlan.ModifyStfpID = _loginService.GetStfpID()
        ' Passing the new plan's RecordedDt means CreateSubjective quotes goals from the latest
        ' plan recorded strictly before it, and the infant branches choose the interview that was
        ' current at that moment.
        newCarePlan.SSystemSup = Me.CreateSubjective(newCarePlan.RecordedDt.DateTime)
        newCarePlan.OSystemSup = Me.CreateObjective(newCarePlan.RecordedDt.DateTime)
        newCarePlan.ASystemSup = Me.CreateAssessment(newCarePlan.RecordedDt.DateTime)

        ' Topics, pamphlets and referrals ignore RecordedDt and filter on today's date from
        ' DateTime.Now instead.
        newCarePlan.topicval = Me.CreateTopics()
        ' CounselingPoint starts out holding the same text as topicval.
        newCarePlan.CounselingPoint = newCarePlan.topicval
        newCarePlan.Pamval = Me.CreatePamphlets()
        newCarePlan.Refval = Me.CreateReferrals
        Return newCarePlan
    End Function

    Public Property StartdtPrint() As DateTime
        Get
            Return _printStartDt
        End Get
        Set(ByVal value As DateTime)
            _printStartDt = value
        End Set
    End Property

    Public Property EnddtPrint() As DateTime
        Get
            Return _printEndDt
        End Get
        Set(ByVal value As DateTime)
            _printEndDt = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the ClinicServices.CarePlanDays system parameter as an integer on every access;
    ''' nothing here caches it.
    ''' </summary>
    ReadOnly Property SysParamCarePlanDays() As Integer
        Get
            Return _systemParamService.GetSystemParameter("ClinicServices.CarePlanDays").IntegerValue
        End Get
    End Property

#Region "Get Reference list"
    ''' <summary>
    ''' Fresh service call per read; CompileNutritionEducationData calls it once for each completed
    ''' education record it compiles.
    ''' </summary>
    ReadOnly Property NutritionEducationTopics() As List(Of TALMEBEX.NutritionController.Interface.BusinessEntities.cNutritionEducationTopicReadOnly)
        Get
            Return _nutritionService.GetNutritionEducationTopicsWithCouselingPoints(False)
        End Get
    End Property

    ''' <summary>
    ''' Code list of organization types; CreateReferrals reads it once per referral made today and
    ''' matches entries by AssignedCd.
    ''' </summary>
    ReadOnly Property OrganizationType() As ClientList(Of cCode)
        Get
            Return _codeService.GetCodeList(CodeTables.Organization_Cd, True).cCodeList
        End Get
    End Property

    ReadOnly Property FollowupCode() As ClientList(Of cCode)
        Get
            Return _codeService.GetCodeList(CodeTables.FollowupCode, True).cCodeList
        End Get
    End Property

    ''' <summary>
    ''' Topics with their pamphlet lists; CreatePamphlets reads this inside its loop, once per
    ''' pamphlet on a record made today.
    ''' </summary>
    ReadOnly Property NutritionPamphlets() As List(Of TALMEBEX.NutritionController.Interface.BusinessEntities.cNutritionEducationTopicReadOnly)
        Get
            Return _nutritionService.GetNutritionEducationTopics(True)
        End Get
    End Property

    Private Property OrgList() As ClientList(Of cOrganizationReadOnly)
        Get
            Return _orgList
        End Get
        Set(ByVal value As ClientList(Of cOrganizationReadOnly))
            _orgList = value
        End Set
    End Property

#End Region

#End Region

#Region "Overrides"

    Public Overrides Sub OnViewReady()
        MyBase.OnViewReady()

    End Sub
    ''' <summary>
    ''' A family refresh rebinds the whole view, not just the current plan.
    ''' </summary>
    Protected Overrides Sub OnRefreshFamily()
        Me.View.BindData()
    End Sub

    Protected Overrides Sub UpdateViewData()
        Me.View.SetFocus()
    End Sub

    ''' <summary>
    ''' Base cleanup runs first, then the view's own PrepareToClose.
    ''' </summary>
    Protected Overrides Sub PrepareToClose()
        MyBase.PrepareToClose()
        Me.View.PrepareToClose()
    End Sub

    ''' <summary>
    ''' Resolves the logged-in staff member's name: GetStfpID gives the ID and GetUserName turns it
    ''' into a display name.
    ''' </summary>
    Public Function GetUserName() As String

        Return _loginService.GetUserName(_loginService.GetStfpID())

    End Function


    ''' <summary>
    ''' Same name lookup for any staff ID, such as the ModifyStfpID values on interviews and plans.
    ''' </summary>
    Public Function GetUserNamebyguid(ByVal id As Guid) As String

        Return _loginService.GetUserName(id)

    End Function

    Public Function GetUserId() As Guid
        Return _loginService.GetStfpID()
    End Function


#End Region

#Region "Create Nutrition Careplan program code"

#Region "Create Subjective"
    ''' <summary>
    ''' Turns one completed education record into sorted lines of the form "Topic: SubTopic-Point",
    ''' one for each recorded counseling point whose NECP_ID matches a counseling point in the
    ''' reference tree. The lines are joined by newlines, with none after the last. Points without a
    ''' match are dropped silently, so an empty record, or one with no matches, returns an empty
    ''' string.
    ''' </summary>
    Private Function CompileNutritionEducationData(ByVal completedNtrEd As cCompletedNtrEd) As String
        ' Reloads the reference tree on every call, so each compiled record sees the service's
        ' current topics.
        _nutritionEdTopics = NutritionEducationTopics

        Dim sortedTopics As New ClientList(Of EducationTopic)
        Dim CounselingPoint As New StringBuilder

        Dim topicAdded As Boolean

        ' For each recorded counseling point, walks topic, then subtopic, then counseling point
        ' until the IDs match.
        For Each cp As cParticipantCounselingPoint In completedNtrEd.cParticipantCounselingPointList
            topicAdded = False
            For Each t As cNutritionEducationTopicReadOnly In _nutritionEdTopics
                For Each st As cNutritionEducationSubTopicReadOnly In t.cNutritionEducationSubTopicReadOnlyList
                    For Each c As cNutritionEducationCounselingPointReadOnly In st.cNutritionEducationCounselingPointReadOnlyList
                        If cp.NECP_ID = c.ID Then
                            Dim temp As New EducationTopic
                            temp.point = c.Name
                            temp.SubTopic = st.Name
                            temp.Topic = t.Name
                            topicAdded = True
                            sortedTopics.Add(temp)
                        End If
                        ' topicAdded stops all three loops after the first match, so an ID that
                        ' appears under several subtopics is reported only once, under the first
                        ' one in tree order.
                        If topicAdded Then Exit For
                    Next
                    If topicAdded Then Exit For
                Next
                If topicAdded = True Then Exit For
            Next
        Next

        Dim strTopic As String = String.Empty
        Dim strCounselPoint As List(Of String) = New List(Of String)
        Dim strSubTopic As String = String.Empty
        Dim strTopicInfo As String = String.Empty
        Dim inc As Integer
        ' strTopic and strSubTopic simply take each entry's own values in the loop below, so every
        ' line carries the topic and subtopic of its own point.
        If sortedTopics.Count > 0 Then
            strTopic = sortedTopics(0).Topic
            strSubTopic = sortedTopics(0).SubTopic
        End If
        If sortedTopics.Count > 0 Then
            For inc = 0 To sortedTopics.Count - 1
                If Not strTopic = sortedTopics(inc).Topic Then strTopic = sortedTopics(inc).Topic

                If Not strSubTopic = sortedTopics(inc).SubTopic Then strSubTopic = sortedTopics(inc).SubTopic

                ' For example, topic "Diet", subtopic "Snacks" and point "Fruit" give "Diet:
                ' Snacks-Fruit".
                strTopicInfo = strTopic & ": " & strSubTopic & "-" & sortedTopics(inc).point
                strCounselPoint.Add(strTopicInfo)

            Next

        End If
        ' Sorting the finished strings orders lines by topic, then subtopic, then point text,
        ' regardless of the order in which the points were recorded.
        strCounselPoint.Sort()
        For inc = 0 To strCounselPoint.Count - 1
            ' The last line gets no newline; CreateTopics adds one after each record's block.
            If inc = strCounselPoint.Count - 1 Then
                CounselingPoint.Append(strCounselPoint.Item(inc))
            Else
                CounselingPoint.Append(strCounselPoint.Item(inc) & Environment.NewLine)
            End If

        Next


        Return CounselingPoint.ToString
    End Function

#End Region

#Region "Get Family Endorser"
    ''' <summary>
    ''' Returns the full name, first name first, of the last family member flagged ParentGuardianIn
    ''' in family list order, or an empty string when no member is flagged.
    ''' </summary>
    Public Function GetFamilyEndorser() As String
        Dim familyEndorser As String = String.Empty
        For Each fam As cFamilyMember In Data.cFamilyMemberList
            If fam.ParentGuardianIn Then
                familyEndorser = fam.FullNameFirstNameFirst
            End If
        Next
        Return familyEndorser
    End Function
#End Region


    ''' <summary>
    ''' Returns the participant's most recent plan recorded strictly before startDate, or Nothing
    ''' when there is none. Because of the descending sort, the first plan that passes the date test
    ''' is already the latest.
    ''' </summary>
    Public Function GetPreviousParticipantCarePlan(ByVal startDate As Date) As cParticipantCarePlan

        Dim previousParticipantCarePlan As cParticipantCarePlan = Nothing
        Dim ctparticipantcareplanList As New ClientList(Of cParticipantCarePlan)
        ' The plans are gathered into a new list, so the sort below reorders that list rather than
        ' Participant.cParticipantCarePlanList.
        ctparticipantcareplanList.AddRange(Participant.cParticipantCarePlanList)
        ctparticipantcareplanList.SortList("RecordedDt", ComponentModel.ListSortDirection.Descending)

        For Each ParticipantCarePlan As cParticipantCarePlan In ctparticipantcareplanList
            ' The comparison uses full date and time, so a plan recorded at exactly startDate does
            ' not count as previous.
            If ParticipantCarePlan.RecordedDt.DateTime < startDate Then
                If previousParticipantCarePlan Is Nothing Then
                    previousParticipantCarePlan = ParticipantCarePlan
                Else
                    ' Compares dates only. With the list sorted descending, a later entry never
                    ' has a greater date, so the first match is kept.
                    If ParticipantCarePlan.RecordedDt.Date > previousParticipantCarePlan.RecordedDt.Date Then previousParticipantCarePlan = ParticipantCarePlan
                End If
            End If
        Next


        Return previousParticipantCarePlan

    End Function

    ''' <summary>
    ''' Builds the subjective section: first the goals of the previous plan, if any, then
    ''' category-specific interview answers. Each interview block begins with a line holding its
    ''' recorded date as MM/dd/yyyy, the name of the staff member who last modified it, and ", From
    ''' Nutrition Interview: ". After that comes each non-empty text box on its own line, in a fixed
    ''' field order.
    ''' </summary>
    Public Function CreateSubjective(ByVal recordeddt As DateTime) As String
        Dim strSubjective As String = String.Empty
        Dim cPrevCarePlan As cParticipantCarePlan


        ' The previous-plan lookup is skipped outright when the participant has no plans.
        If Participant.cParticipantCarePlanList.Count > 0 Then
            cPrevCarePlan = GetPreviousParticipantCarePlan(recordeddt)

            If cPrevCarePlan IsNot Nothing Then
                ' The header line holds the plan date, the staff name and "  Previous Goals: ".
                ' Each non-empty goal follows on its own line ending in a comma, and TrimEnd then
                ' removes the last comma, so goals "A" and "C" give lines "A," and "C". The block
                ' always ends with a newline, even when no goal has text.
                strSubjective = cPrevCarePlan.RecordedDt.Date.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(cPrevCarePlan.ModifyStfpID) & ",  Previous Goals: "
                ' In Visual Basic, comparing a String with Nothing treats Nothing as an empty
                ' string, so both tests together simply require non-empty goal text.
                If cPrevCarePlan.Goal1 <> Nothing AndAlso cPrevCarePlan.Goal1 <> String.Empty Then
                    strSubjective = strSubjective & vbNewLine & cPrevCarePlan.Goal1 & ","
                End If
                If cPrevCarePlan.Goal2 <> Nothing AndAlso cPrevCarePlan.Goal2 <> String.Empty Then
                    strSubjective = strSubjective & vbNewLine & cPrevCarePlan.Goal2 & ","
                End If
                If cPrevCarePlan.Goal3 <> Nothing AndAlso cPrevCarePlan.Goal3 <> String.Empty Then
                    strSubjective = strSubjective & vbNewLine & cPrevCarePlan.Goal3 & ","
                End If
                strSubjective = strSubjective.TrimEnd(","c)
                strSubjective = strSubjective & vbNewLine

            End If

        End If


        ' Select Case True runs the first Case whose expression is True, so the category flags are
        ' checked in this order: pregnant, breastfeeding, not breastfeeding, infant, child. A
        ' participant with no flag set gets only the previous-goals text.
        Select Case True
            Case Is = Participant.IsPregnant
                If Not Participant.CurrentInterviewPregnant Is Nothing Then
                    ' BFInterestIn is nullable. An "Interest in BF: Yes" or "No" line appears only
                    ' when a value was recorded, and it comes before the interview header line.
                    If Participant.CurrentInterviewPregnant.BFInterestIn.HasValue Then
                        strSubjective = strSubjective & "Interest in BF: "
                        If Participant.CurrentInterviewPregnant.BFInterestIn Then
                            strSubjective = strSubjective & "Yes"
                        Else
                            strSubjective = strSubjective & "No"
                        End If
                        strSubjective = strSubjective & vbNewLine
                    End If
                    'values from nutrition interview
                    strSubjective = strSubjective & Participant.CurrentInterviewPregnant.RecordedDt.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(Participant.CurrentInterviewPregnant.ModifyStfpID) & ", From Nutrition Interview: " & vbNewLine
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.HealthMedicalTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.HealthMedicalTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.HealthMedicalTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.HealthMedicalTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.NutritionPracticesTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.NutritionPracticesTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.NutritionPracticesTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.NutritionPracticesTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.LifeStyleTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.LifeStyleTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.BFPreparationTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.BFPreparationTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.BFPreparationTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.BFPreparationTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPregnant.SocialEnvironmentTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPregnant.SocialEnvironmentTextbox1 & vbNewLine
                    End If

                End If


            ' Breastfeeding participants use the postpartum interview's BFSupport boxes and
            ' HealthMedical boxes 2 and 3, but not HealthMedical box 1.
            Case Is = Participant.IsBreastfeeding
                If Not Participant.CurrentInterviewPPBF Is Nothing Then
                    strSubjective = strSubjective & Participant.CurrentInterviewPPBF.RecordedDt.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(Participant.CurrentInterviewPPBF.ModifyStfpID) & ", From Nutrition Interview: " & vbNewLine
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.BFSupportTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.BFSupportTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.BFSupportTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.BFSupportTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.BFSupportTextbox3) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.BFSupportTextbox3 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.BFSupportTextbox4) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.BFSupportTextbox4 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.HealthMedicalTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.HealthMedicalTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.HealthMedicalTextbox3) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.HealthMedicalTextbox3 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox3) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox3 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox4) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox4 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.LifeStyleTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.LifeStyleTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.SocialEnvironmentTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.SocialEnvironmentTextbox1 & vbNewLine
                    End If

                End If

            ' Non-breastfeeding participants use the same postpartum interview, but with
            ' HealthMedical boxes 1 to 3 and no BFSupport boxes.
            Case Is = Participant.IsNotBreastfeeding
                If Not Participant.CurrentInterviewPPBF Is Nothing Then
                    strSubjective = strSubjective & Participant.CurrentInterviewPPBF.RecordedDt.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(Participant.CurrentInterviewPPBF.ModifyStfpID) & ", From Nutrition Interview: " & vbNewLine
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.HealthMedicalTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.HealthMedicalTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.HealthMedicalTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.HealthMedicalTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.HealthMedicalTextbox3) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.HealthMedicalTextbox3 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox2) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox3) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox3 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.NutritionPracticesTextbox4) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.NutritionPracticesTextbox4 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.LifeStyleTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.LifeStyleTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(Participant.CurrentInterviewPPBF.SocialEnvironmentTextbox1) Then
                        strSubjective = strSubjective & Participant.CurrentInterviewPPBF.SocialEnvironmentTextbox1 & vbNewLine
                    End If

                End If

            ' For infants, the interview comes from GetLatestInterviewForInfant at the plan's
            ' time. DetermineCertificationFor11MonthOld then decides whether it is read with the
            ' infant field set or, when certified as a child, with the child field set.
            Case Is = Participant.IsInfant
                Dim certifiedAsChild As Boolean
                Dim infantinterview As InterviewEvaluation = Participant.GetLatestInterviewForInfant(recordeddt, True)
                ' The same certification check, with the same arguments, appears in
                ' CreateObjective and CreateAssessment, so all three sections agree on which
                ' interview type they read for a given plan time.
                certifiedAsChild = DetermineCertificationFor11MonthOld(recordeddt, False, Participant)
                If infantinterview IsNot Nothing Then

                    If certifiedAsChild = False Then
                        ' The TypeOf test keeps an interview of another type from being read as an
                        ' infant interview; in that case this section writes nothing.
                        If TypeOf infantinterview Is cInterviewInfant Then
                            Dim ctinterviewinfant As cInterviewInfant = CType(infantinterview, cInterviewInfant)
                            If ctinterviewinfant IsNot Nothing Then
                                strSubjective = strSubjective & ctinterviewinfant.RecordedDt.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(ctinterviewinfant.ModifyStfpID) & ", From Nutrition Interview: " & vbNewLine
                                If Not String.IsNullOrEmpty(ctinterviewinfant.NutritionPracticesTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewinfant.NutritionPracticesTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewinfant.NutritionPracticesTextbox2) Then
                                    strSubjective = strSubjective & ctinterviewinfant.NutritionPracticesTextbox2 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewinfant.NutritionPracticesTextbox3) Then
                                    strSubjective = strSubjective & ctinterviewinfant.NutritionPracticesTextbox3 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewinfant.NutritionPracticesTextbox4) Then
                                    strSubjective = strSubjective & ctinterviewinfant.NutritionPracticesTextbox4 & vbNewLine
                                End If

                                If Not String.IsNullOrEmpty(ctinterviewinfant.HealthMedicalTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewinfant.HealthMedicalTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewinfant.OralHealthTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewinfant.OralHealthTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewinfant.LifeStyleTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewinfant.LifeStyleTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewinfant.LifeStyleTextBox2) Then
                                    strSubjective = strSubjective & ctinterviewinfant.LifeStyleTextBox2 & vbNewLine
                                End If
                            End If
                        End If
                    Else
                        ' In the certified-as-child path, the latest interview is read as a
                        ' cInterviewChild, and only when the participant has any child interviews
                        ' at all.
                        If Participant.cInterviewChildList.Count > 0 Then
                            Dim ctinterviewchild As cInterviewChild = CType(infantinterview, cInterviewChild)
                            If ctinterviewchild IsNot Nothing Then

                                strSubjective = strSubjective & ctinterviewchild.RecordedDt.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(ctinterviewchild.ModifyStfpID) & ", From Nutrition Interview: " & vbNewLine

                                If Not String.IsNullOrEmpty(ctinterviewchild.HealthMedicalTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewchild.HealthMedicalTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewchild.OralHealthTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewchild.OralHealthTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewchild.LifeStyleTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewchild.LifeStyleTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewchild.NutritionPracticesTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewchild.NutritionPracticesTextbox1 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewchild.NutritionPracticesTextbox2) Then
                                    strSubjective = strSubjective & ctinterviewchild.NutritionPracticesTextbox2 & vbNewLine
                                End If
                                If Not String.IsNullOrEmpty(ctinterviewchild.SocialEnvironmentTextbox1) Then
                                    strSubjective = strSubjective & ctinterviewchild.SocialEnvironmentTextbox1 & vbNewLine
                                End If
                            End If
                        End If
                    End If
                End If

            ' Children use CurrentNonBFInterviewChild here, while CreateObjective and
            ' CreateAssessment use CurrentInterviewChild.
            Case Is = Participant.IsChild
                Dim ctinterviewchild As cInterviewChild = Participant.CurrentNonBFInterviewChild
                If ctinterviewchild IsNot Nothing Then

                    strSubjective = strSubjective & ctinterviewchild.RecordedDt.ToString("MM/dd/yyyy") & ", " & _loginService.GetUserName(ctinterviewchild.ModifyStfpID) & ", From Nutrition Interview: " & vbNewLine

                    If Not String.IsNullOrEmpty(ctinterviewchild.OralHealthTextbox1) Then
                        strSubjective = strSubjective & ctinterviewchild.OralHealthTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(ctinterviewchild.HealthMedicalTextbox1) Then
                        strSubjective = strSubjective & ctinterviewchild.HealthMedicalTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(ctinterviewchild.LifeStyleTextbox1) Then
                        strSubjective = strSubjective & ctinterviewchild.LifeStyleTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(ctinterviewchild.NutritionPracticesTextbox1) Then
                        strSubjective = strSubjective & ctinterviewchild.NutritionPracticesTextbox1 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(ctinterviewchild.NutritionPracticesTextbox2) Then
                        strSubjective = strSubjective & ctinterviewchild.NutritionPracticesTextbox2 & vbNewLine
                    End If
                    If Not String.IsNullOrEmpty(ctinterviewchild.SocialEnvironmentTextbox1) Then
                        strSubjective = strSubjective & ctinterviewchild.SocialEnvironmentTextbox1 & vbNewLine
                    End If
                End If

        End Select
        Return strSubjective


    End Function


#End Region

#Region "Create Objective"
    ''' <summary>
    ''' Builds the objective section from category, age, blood work, anthropometrics and
    ''' category-specific measures. Each value line appears only when its value exists, so a
    ''' participant with no data gets just the fixed lines such as category and age. For pregnant
    ''' and postpartum participants, blood work and height or weight are included only when
    ''' BloodworkIsStillValid or AnthroIsStillValid accepts them for the current participant type.
    ''' </summary>
    Public Function CreateObjective(ByVal recordeddt As DateTime) As String
        Dim strObjective As String = String.Empty

        ' As in CreateSubjective, the first true flag wins; breastfeeding and not-breastfeeding
        ' participants share one branch here.
        Select Case True
            Case Is = Participant.IsPregnant
                strObjective = strObjective & "Participant Category: Pregnant" & vbNewLine
                strObjective = strObjective & "Age: " & Participant.AgeInYears.ToString & " y" & vbNewLine
                If Not Participant.CurrentBloodWork Is Nothing AndAlso BloodworkIsStillValid(Participant.CurrentBloodWork) Then
                    If Participant.CurrentBloodWork.Hematocrit.HasValue Then
                        ' Hematocrit and hemoglobin are rounded to two decimals, so 36.456 prints
                        ' as 36.46, and each is dated by the blood work's recorded date.
                        strObjective = strObjective & "Hct: " & System.Math.Round(Participant.CurrentBloodWork.Hematocrit.Value, 2).ToString & " Recorded On: " & _
                                           Participant.CurrentBloodWork.RecordedDt.Date.ToString("MM/dd/yyyy") & vbNewLine
                    End If

                    If Participant.CurrentBloodWork.Hemoglobin.HasValue Then
                        strObjective = strObjective & "Hgb: " & System.Math.Round(Participant.CurrentBloodWork.Hemoglobin.Value, 2).ToString & " Recorded On: " & _
                                           Participant.CurrentBloodWork.RecordedDt.Date.ToString("MM/dd/yyyy") & vbNewLine
                    End If

                End If
                If Not Participant.CurrentPregnancy Is Nothing Then
                    If Participant.CurrentPregnancy.PrepregnancyWtLB.HasValue Then
                        ' The "##0" format rounds to whole pounds, so 132.6 prints as 133.
                        strObjective = strObjective & "Pre-pregnancy Weight: " & Participant.CurrentPregnancy.PrepregnancyWtLB.Value.ToString("##0") & " lbs" & vbNewLine
                    End If
                    If Participant.CurrentPregnancy.PrePregnancyBMI.HasValue Then
                        strObjective = strObjective & "Pre-pregnancy BMI: " & Participant.CurrentPregnancy.PrePregnancyBMI.Value.ToString & vbNewLine
                    End If
                End If

                If Not Participant.CurrentAnthro Is Nothing AndAlso AnthroIsStillValid(Participant.CurrentAnthro) Then
                    If Participant.CurrentAnthro.HeightInches.HasValue Then
                        strObjective = strObjective & "Height: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(False, Participant.CurrentAnthro.HeightInches.Value, False) & " inches Measurement Date: " & _
                                    Participant.CurrentAnthro.CollectedDt.Value.Date.ToString("MM/dd/yyyy") & vbNewLine

                    End If

                    If Participant.CurrentAnthro.WeightLBS.HasValue Then
                        strObjective = strObjective & "Weight: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(True, Participant.CurrentAnthro.WeightLBS.Value, False) & " lbs Measurement Date: " & _
                                        Participant.CurrentAnthro.CollectedDt.Value.Date.ToString("MM/dd/yyyy") & vbNewLine
                    End If
                End If
                If Participant.WeightGainInLBs.HasValue Then
                    strObjective = strObjective & "Weight Gained to Date: " & Participant.WeightGainInLBs.Value.ToString("##0") & " lbs" & vbNewLine

                End If

                ' This weight-gain line is computed from the current anthro weight minus the
                ' pre-pregnancy weight, with the current weight taken as 0 when none was measured.
                ' For example, 150 and 132 give "Weight Gained to Date: 18 lbs".
                If Not Participant.CurrentPregnancy Is Nothing AndAlso Not Participant.CurrentAnthro Is Nothing Then
                    Dim currentweight As Decimal = 0
                    If Participant.CurrentAnthro.WeightLBS.HasValue Then
                        currentweight = Participant.CurrentAnthro.WeightLBS.Value
                    End If
                    If Participant.CurrentPregnancy.PrepregnancyWtLB.HasValue Then
                        strObjective = strObjective & "Weight Gained to Date: " & Decimal.Subtract(currentweight, Participant.CurrentPregnancy.PrepregnancyWtLB.Value).ToString("##0") & " lbs" & vbNewLine
                    End If
                End If


                ' The weeks-gestation and EDD lines are written for every pregnant participant,
                ' using the participant's own formatted strings.
                strObjective = strObjective & "Weeks Gestation: " & Participant.WeeksGestationString & vbNewLine
                strObjective = strObjective & "EDD: " & Participant.ExpectedDeliveryDateString & vbNewLine

            ' Because the Select tests True, this Case expression is evaluated as a whole and
            ' matches when either postpartum flag is set.
            Case Participant.IsNotBreastfeeding OrElse Participant.IsBreastfeeding
                If Not Participant.CurrentParticipantType Is Nothing Then
                    strObjective = strObjective & "Participant Category: " & Participant.CurrentParticipantType.Category & vbNewLine
                End If
                strObjective = strObjective & "Age: " & Participant.AgeInYears.ToString & " y" & vbNewLine
                If Not Participant.CurrentBloodWork Is Nothing AndAlso BloodworkIsStillValid(Participant.CurrentBloodWork) Then

                    If Participant.CurrentBloodWork.Hematocrit.HasValue Then
                        strObjective = strObjective & "Hct: " & System.Math.Round(Participant.CurrentBloodWork.Hematocrit.Value, 2).ToString & " Recorded On: " & _
                                    Participant.CurrentBloodWork.RecordedDt.ToString("MM/dd/yyyy") & vbNewLine
                    End If

                    If Participant.CurrentBloodWork.Hemoglobin.HasValue Then
                        strObjective = strObjective & "Hgb: " & System.Math.Round(Participant.CurrentBloodWork.Hemoglobin.Value, 2).ToString & " Recorded On: " & _
                                    Participant.CurrentBloodWork.RecordedDt.ToString("MM/dd/yyyy") & vbNewLine
                    End If

                End If

                If Not Participant.CurrentAnthro Is Nothing AndAlso AnthroIsStillValid(Participant.CurrentAnthro) Then
                    If Participant.CurrentAnthro.WeightLBS.HasValue Then
                        strObjective = strObjective & "Weight: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(True, Participant.CurrentAnthro.WeightLBS.Value, False) & " lbs Measurement Date: " & _
                                        Participant.CurrentAnthro.RecordedDtString & vbNewLine
                    End If

                End If
                If Participant.WeightGainInLBsPP.HasValue Then
                    strObjective = strObjective & "Weight Gained: " & Participant.WeightGainInLBsPP.Value.ToString("##0") & " lbs" & vbNewLine
                End If

                ' Postpartum time comes from the latest pregnancy record; with no record, the
                ' postpartum line is left out entirely.
                Dim cpreg As cPregnancy = Participant.LatestPregnancyRecord
                Dim WeeksPostpartum, MonthsPostpartum As Integer
                If cpreg IsNot Nothing Then
                    If cpreg.ActualDeliveryDt.HasValue Then

                        ' Days since delivery are divided by 7 and by 30, and the Double result is
                        ' rounded to the nearest whole number, ties to even, when stored in an
                        ' Integer. For example, 45 days give 6 weeks (6.43) and 2 months (1.5
                        ' rounds to 2). Without a delivery date, both stay 0.
                        WeeksPostpartum = DateDiff(DateInterval.Day, cpreg.ActualDeliveryDt.Value.Date, System.DateTime.Now.Date) / 7

                        MonthsPostpartum = DateDiff(DateInterval.Day, cpreg.ActualDeliveryDt.Value.Date, System.DateTime.Now.Date) / 30

                    End If


                    ' Under 3 computed months the line shows weeks, otherwise months. So 45 days
                    ' print "Weeks postpartum: 6", while 105 days (3.5, rounded to 4) print
                    ' "Months postpartum: 4". With no delivery date, this prints "Weeks
                    ' postpartum: 0".
                    If MonthsPostpartum < 3 Then
                        strObjective = strObjective & "Weeks postpartum: " & WeeksPostpartum.ToString & vbNewLine
                    Else
                        strObjective = strObjective & "Months postpartum: " & MonthsPostpartum.ToString & vbNewLine
                    End If

                End If

            ' Infants not certified as children get infant measures and percentiles. Infants
            ' certified as children are reported through CreateObjectiveChildData, the same way as
            ' children.
            Case Is = Participant.IsInfant

                ' Unlike CreateSubjective, this call passes only the date, without the extra True
                ' argument.
                Dim infantinterview As InterviewEvaluation = Participant.GetLatestInterviewForInfant(recordeddt)

                'compare the certifiaction date with the benefit's calculation date
                Dim certifiedAsChild As Boolean
                certifiedAsChild = DetermineCertificationFor11MonthOld(recordeddt, False, Participant)

                If certifiedAsChild = False Then
                    strObjective = strObjective & "Age: " & Participant.AgeForInfant & vbNewLine
                    ' Corrected age shows "NA" when GAAge is empty.
                    If Participant.GAAge = String.Empty Then
                        strObjective = strObjective & "Corrected Age: " & "NA" & vbNewLine
                    Else
                        strObjective = strObjective & "Corrected Age: " & Participant.GAAge & vbNewLine
                    End If
                    ' With a breastfeeding action code, the status line shows that code's
                    ' description, but only if IsBreastfeedingInfantOrChild accepts the interview.
                    ' With no code, it shows "NA" when IsBreastfeedingInfantOrChild still accepts
                    ' the interview.
                    If infantinterview IsNot Nothing Then
                        Dim infant As cInterviewInfant = CType(infantinterview, cInterviewInfant)
                        If infant IsNot Nothing AndAlso infant.BFActionCd IsNot Nothing Then
                            If Participant.IsBreastfeedingInfantOrChild(infant) Then
                                strObjective = strObjective & "Breastfeeding Status: " & _codeService.GetCodeDescription(CodeTables.BF_Action_Cd, infant.BFActionCd) & vbNewLine
                            End If
                        ElseIf Participant.IsBreastfeedingInfantOrChild(infant) Then
                            strObjective = strObjective & "Breastfeeding Status: " & "NA" & vbNewLine
                        End If
                    End If

                    ' For infants, blood work and anthro values are printed without the
                    ' BloodworkIsStillValid or AnthroIsStillValid checks used for other
                    ' categories. Length and weight pass True as the third argument to
                    ' ConvertDecimaltoFraction, and weight is labelled lbs/Oz.
                    If Participant.CurrentBloodWork IsNot Nothing Then
                        If Participant.CurrentBloodWork.Hematocrit.HasValue Then
                            strObjective = strObjective & "Hct: " & System.Math.Round(Participant.CurrentBloodWork.Hematocrit.Value, 2).ToString & " Recorded On: " & _
                                           Participant.CurrentBloodWork.RecordedDt.ToString("MM/dd/yyyy") & vbNewLine
                        End If

                        If Participant.CurrentBloodWork.Hemoglobin.HasValue Then
                            strObjective = strObjective & "Hgb: " & System.Math.Round(Participant.CurrentBloodWork.Hemoglobin.Value, 2).ToString & " Recorded On: " & _
                                            Participant.CurrentBloodWork.RecordedDt.ToString("MM/dd/yyyy") & vbNewLine
                        End If

                    End If

                    If Participant.CurrentAnthro IsNot Nothing Then
                        If Participant.CurrentAnthro.HeightInches.HasValue Then
                            strObjective = strObjective & "Length: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(False, Participant.CurrentAnthro.HeightInches.Value, True) & " inches Measurement Date: " & _
                                        Participant.CurrentAnthro.CollectedDt.Value.Date.ToString("MM/dd/yyyy") & vbNewLine
                        End If

                        If Participant.CurrentAnthro.WeightLBS.HasValue Then
                            strObjective = strObjective & "Weight: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(True, Participant.CurrentAnthro.WeightLBS.Value, True) & " lbs/Oz Measurement Date: " & _
                                            Participant.CurrentAnthro.CollectedDt.Value.Date.ToString("MM/dd/yyyy") & vbNewLine
                        End If
                    End If

                    ' Sorts the infant growth lists newest first. The blocks below use only these
                    ' lists' counts as a gate, and read the percentile from the matching general
                    ' list (Head2PiRAges, WeightHeights, WeightAges, HeightAges) by the current
                    ' anthro's ID.
                    Participant.InfantWeightAges.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)
                    Participant.InfHead2PiRAges.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)
                    Participant.InfHeightAges.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)
                    Participant.InfWeightHeights.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)

                    ' Each percentile block builds a one-key criteria table, AnthroID equal to the
                    ' current anthro's ID, and takes the first matching entry; a missing entry or
                    ' a Nothing percentile leaves the line out.
                    If Participant.InfHead2PiRAges.Count > 0 Then
                        Dim curAnthro As cAnthro = Participant.CurrentAnthro
                        Dim hashAnthroID As New Hashtable
                        hashAnthroID.Add("AnthroID", curAnthro.ID)
                        If Participant.Head2PiRAges.Count > 0 Then
                            Dim gethead2pir As Head2PiRAge = Participant.Head2PiRAges.FindFirstInTheList(hashAnthroID)
                            If gethead2pir IsNot Nothing Then
                                If gethead2pir.Percentile IsNot Nothing Then
                                    ' Percentiles are rounded to one decimal, so 45.67 prints as
                                    ' "Head Circumference: 45.7 Percentile".
                                    strObjective = strObjective & "Head Circumference: " & System.Math.Round(CDec(gethead2pir.Percentile), 1).ToString & " Percentile" & vbNewLine
                                End If

                            End If

                        End If

                    End If


                    If Participant.InfWeightHeights.Count > 0 Then
                        Dim curAnthro As cAnthro = Participant.CurrentAnthro
                        Dim hashAnthroID As New Hashtable
                        hashAnthroID.Add("AnthroID", curAnthro.ID)
                        If Participant.WeightHeights.Count > 0 Then
                            Dim getweightheight As WeightHeight = Participant.WeightHeights.FindFirstInTheList(hashAnthroID)
                            If getweightheight IsNot Nothing Then
                                If getweightheight.Percentile IsNot Nothing Then
                                    strObjective = strObjective & "Weight for Length Percentile: " & System.Math.Round(CDec(getweightheight.Percentile), 1).ToString & " Percentile" & vbNewLine
                                End If

                            End If

                        End If

                    End If

                    If Participant.InfantWeightAges.Count > 0 Then
                        Dim curAnthro As cAnthro = Participant.CurrentAnthro
                        Dim hashAnthroID As New Hashtable
                        hashAnthroID.Add("AnthroID", curAnthro.ID)
                        If Participant.WeightAges.Count > 0 Then
                            Dim getweightage As WeightAge = Participant.WeightAges.FindFirstInTheList(hashAnthroID)
                            If getweightage IsNot Nothing Then
                                If getweightage.Percentile IsNot Nothing Then
                                    strObjective = strObjective & "Weight for Age Percentile: " & System.Math.Round(CDec(getweightage.Percentile), 1).ToString & " Percentile" & vbNewLine
                                End If

                            End If

                        End If

                    End If

                    If Participant.InfHeightAges.Count > 0 Then
                        Dim curAnthro As cAnthro = Participant.CurrentAnthro
                        Dim hashAnthroID As New Hashtable
                        hashAnthroID.Add("AnthroID", curAnthro.ID)
                        If Participant.HeightAges.Count > 0 Then
                            Dim getheightage As HeightAge = Participant.HeightAges.FindFirstInTheList(hashAnthroID)
                            If getheightage IsNot Nothing Then
                                If getheightage.Percentile IsNot Nothing Then
                                    strObjective = strObjective & "Length for Age Percentile: " & System.Math.Round(CDec(getheightage.Percentile), 1).ToString & " Percentile" & vbNewLine
                                End If

                            End If

                        End If

                    End If

                Else
                    ' In the certified-as-child path, the latest interview is passed on as a child
                    ' interview only when the participant has child interviews. Otherwise Nothing
                    ' is passed, and the status line then depends on IsBreastfeedingChild.
                    Dim childinterview As cInterviewChild = Nothing
                    If Not infantinterview Is Nothing Then
                        If Participant.cInterviewChildList.Count > 0 Then
                            childinterview = CType(infantinterview, cInterviewChild)
                        End If

                    End If
                    strObjective = strObjective & CreateObjectiveChildData(childinterview)
                End If

            ' For children, CurrentInterviewChild is the interview that drives the breastfeeding
            ' status line.
            Case Is = Participant.IsChild
                strObjective = strObjective & CreateObjectiveChildData(Participant.CurrentInterviewChild)
        End Select

        Return strObjective

    End Function

#Region "Create Objective sub routine"

    ''' <summary>
    ''' Shared objective text for children and for infants certified as children: age, corrected
    ''' age, breastfeeding status and valid blood work. Then, only when the current anthro passes
    ''' AnthroIsStillValid, it adds height, weight and growth percentiles looked up by the current
    ''' anthro's ID.
    ''' </summary>
    Public Function CreateObjectiveChildData(ByVal interviewchild As cInterviewChild) As String
        Dim strobjective As String = String.Empty

        strobjective = strobjective & "Age: " & Participant.AgeForChild & vbNewLine

        If Participant.GAAge = String.Empty Then
            strobjective = strobjective & "Corrected Age: " & "NA" & vbNewLine
        Else
            strobjective = strobjective & "Corrected Age: " & Participant.GAAge & vbNewLine
        End If


        ' A child interview with a breastfeeding action code yields that code's description when
        ' IsBreastfeedingInfantOrChild accepts it. Without an interview or code, "NA" is shown
        ' only for a breastfeeding child; otherwise no status line is written.
        If interviewchild IsNot Nothing AndAlso interviewchild.BFActionCd IsNot Nothing Then
            If Participant.IsBreastfeedingInfantOrChild(, interviewchild) Then
                strobjective = strobjective & "Breastfeeding Status: " & _codeService.GetCodeDescription(CodeTables.BF_Action_Cd, interviewchild.BFActionCd) & vbNewLine
            End If
        ElseIf Participant.IsBreastfeedingChild Then
            strobjective = strobjective & "Breastfeeding Status: " & "NA" & vbNewLine
        End If


        If Not Participant.CurrentBloodWork Is Nothing AndAlso BloodworkIsStillValid(Participant.CurrentBloodWork) Then
            If Participant.CurrentBloodWork.Hematocrit.HasValue Then
                strobjective = strobjective & "Hct: " & System.Math.Round(Participant.CurrentBloodWork.Hematocrit.Value, 2).ToString & " Recorded On: " & _
                               Participant.CurrentBloodWork.RecordedDt.ToString("MM/dd/yyyy") & vbNewLine
            End If

            If Participant.CurrentBloodWork.Hemoglobin.HasValue Then
                strobjective = strobjective & "Hgb: " & System.Math.Round(Participant.CurrentBloodWork.Hemoglobin.Value, 2).ToString & " Recorded On: " & _
                               Participant.CurrentBloodWork.RecordedDt.ToString("MM/dd/yyyy") & vbNewLine
            End If

        End If

        ' Sorts the child growth lists newest first. The percentile lookups below read other lists
        ' (Head2PiRAges, BMIAges, WeightHeights, WeightAges, HeightAges) by anthro ID.
        If Not Participant.CurrentAnthro Is Nothing AndAlso AnthroIsStillValid(Participant.CurrentAnthro) Then
            Participant.ChildBMIAges.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)
            Participant.ChildHeightAges.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)
            Participant.ChildWeightAges.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)
            Participant.Childweighttforstature.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Descending)

            If Participant.CurrentAnthro.HeightInches.HasValue Then
                strobjective = strobjective & "Height: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(False, Participant.CurrentAnthro.HeightInches.Value, False) & " inches Measurement Date: " & _
                                Participant.CurrentAnthro.CollectedDt.Value.Date.ToString("MM/dd/yyyy") & vbNewLine
            End If

            If Participant.CurrentAnthro.WeightLBS.HasValue Then
                strobjective = strobjective & "Weight: " & Participant.CurrentAnthro.ConvertDecimaltoFraction(True, Participant.CurrentAnthro.WeightLBS.Value, False) & " Lbs Measurement Date: " & _
                                Participant.CurrentAnthro.CollectedDt.Value.Date.ToString("MM/dd/yyyy") & vbNewLine
            End If

            ' Age in whole months picks the growth measures: under 24 months, weight-for-length
            ' and a "Length for Age" label; from 24 months, BMI-for-age and a "Stature for Age"
            ' label. So 23 months give Weight for Length and Length for Age, while 24 months give
            ' BMI for Age and Stature for Age.
            Dim ageInMonth As Integer = Participant.AgeInMonths

            Dim curAnthro As cAnthro = Participant.CurrentAnthro

            ' Head circumference and weight-for-age percentiles are written at any age, whenever
            ' an entry exists for the current anthro.
            If Participant.Head2PiRAges.Count > 0 Then
                Dim hashAnthroID As New Hashtable
                hashAnthroID.Add("AnthroID", curAnthro.ID)

                Dim gethead2pir As Head2PiRAge = Participant.Head2PiRAges.FindFirstInTheList(hashAnthroID)
                If gethead2pir IsNot Nothing Then
                    If gethead2pir.Percentile IsNot Nothing Then
                        strobjective = strobjective & "Head Circumference: " & System.Math.Round(CDec(gethead2pir.Percentile), 1).ToString & " Percentile" & vbNewLine
                    End If

                End If

            End If

            If ageInMonth >= 24 Then

                If Participant.BMIAges.Count > 0 Then
                    Dim hashAnthroID As New Hashtable
                    hashAnthroID.Add("AnthroID", curAnthro.ID)

                    Dim getbmiage As BMIAge = Participant.BMIAges.FindFirstInTheList(hashAnthroID)
                    If getbmiage IsNot Nothing Then
                        If getbmiage.Percentile IsNot Nothing Then
                            strobjective = strobjective & "BMI for Age Percentile: " & System.Math.Round(CDec(getbmiage.Percentile), 1).ToString & " Percentile" & vbNewLine
                        End If

                    End If

                End If
            Else
                If Participant.WeightHeights.Count > 0 Then
                    Dim hashAnthroID As New Hashtable
                    hashAnthroID.Add("AnthroID", curAnthro.ID)

                    Dim getweightheight As WeightHeight = Participant.WeightHeights.FindFirstInTheList(hashAnthroID)
                    If getweightheight IsNot Nothing Then
                        If getweightheight.Percentile IsNot Nothing Then
                            strobjective = strobjective & "Weight for Length Percentile: " & System.Math.Round(CDec(getweightheight.Percentile), 1).ToString & " Percentile" & vbNewLine
                        End If

                    End If

                End If

            End If
            If Participant.WeightAges.Count > 0 Then
                Dim hashAnthroID As New Hashtable
                hashAnthroID.Add("AnthroID", curAnthro.ID)

                Dim getweightage As WeightAge = Participant.WeightAges.FindFirstInTheList(hashAnthroID)
                If getweightage IsNot Nothing Then
                    If getweightage.Percentile IsNot Nothing Then
                        strobjective = strobjective & "Weight for Age Percentile: " & System.Math.Round(CDec(getweightage.Percentile), 1).ToString & " Percentile" & vbNewLine
                    End If

                End If

            End If

            If Participant.HeightAges.Count > 0 Then
                Dim hashAnthroID As New Hashtable
                hashAnthroID.Add("AnthroID", curAnthro.ID)

                Dim getheightage As HeightAge = Participant.HeightAges.FindFirstInTheList(hashAnthroID)
                If getheightage IsNot Nothing Then
                    If getheightage.Percentile IsNot Nothing Then
                        If ageInMonth < 24 Then
                            strobjective = strobjective & "Length for Age Percentile: " & System.Math.Round(CDec(getheightage.Percentile), 1).ToString & " Percentile" & vbNewLine
                        Else
                            strobjective = strobjective & "Stature for Age Percentile: " & System.Math.Round(CDec(getheightage.Percentile), 1).ToString & " Percentile" & vbNewLine
                        End If

                    End If

                End If

            End If

        End If

        Return strobjective

    End Function

#End Region

#End Region

#Region "Create Assessment"
    ''' <summary>
    ''' Builds the assessment section from the participant's current risk header. Assigned risks
    ''' appear either as "Code - Name: detail" lines from the category's interview or as the risk's
    ''' own Name. A high-risk priority for the current participant type adds " (HR)". The lines are
    ''' sorted as strings and concatenated, each ending with a carriage return and line feed.
    ''' </summary>
    Public Function CreateAssessment(ByVal recordeddt As DateTime) As String
        Dim strAssessment As String = String.Empty
        ' The whole risk code catalog, used to map interview risk IDs and risk codes to names and
        ' priorities.
        Dim RiskData As ClientList(Of cParticipantRiskCode) = GetRisk()

        Dim dataVal As New List(Of String)

        Dim strval As String = String.Empty
        Dim strRiskCd As String = String.Empty

        ' Trimmed, upper-case participant type code, used to pick the matching priority row for
        ' each risk.
        Dim curParticipantType As String = Participant.CurrentParticipantType.ParticipantTypeCD.Trim.ToUpper

        'go to risk objects and get the assigned Risk
        If Not Participant.CurrentRiskHeader Is Nothing Then
            ' First pass: builds strRiskCd, the space-separated list of assigned risk codes in
            ' Risksort order, skipping codes already listed.
            Participant.CurrentRiskHeader.cRiskDetList.SortList("Risksort", System.ComponentModel.ListSortDirection.Ascending)
            For Each risk As cRiskDet In Participant.CurrentRiskHeader.cRiskDetList
                If Not strRiskCd.Contains(risk.ParticipantRiskCd) Then
                    strRiskCd &= risk.ParticipantRiskCd & " "
                    ' A risk detail without a name gets one from the catalog: "Code - Name", plus
                    ' " (HR)" when it is high risk. This writes into the participant's cRiskDet
                    ' object, and the second pass below reuses that name.
                    If String.IsNullOrEmpty(risk.Name) Then
                        Dim riskcode As cParticipantRiskCode = FindParticipantRiskCode(risk.ParticipantRiskCd, RiskData)
                        risk.Name = SetRiskDetailName(riskcode, curParticipantType)
                    End If
                End If
            Next
        End If

        ' Each branch walks the relevant interview's risks and keeps only those whose catalog code
        ' is among the assigned codes. For each one kept, it records the code in strval and adds
        ' one detail line to dataVal.
        Select Case True
            Case Is = Participant.IsPregnant
                If Not Participant.CurrentInterviewPregnant Is Nothing Then
                    For Each pregIntRisk As cPregnantInterviewRisk In Participant.CurrentInterviewPregnant.cPregnantInterviewRiskList
                        Dim htRiskCodeID As New Hashtable()
                        htRiskCodeID.Add("ID", pregIntRisk.PRC_ID)
                        Dim partRiskCode As cParticipantRiskCode = RiskData.FindFirstInTheList(htRiskCodeID)
                        If partRiskCode IsNot Nothing AndAlso strRiskCd.Contains(partRiskCode.ParticipantRiskCd) Then
                            ' Detail text preference: free-text RiskList first, else the
                            ' description GetRiskValue finds for RiskCd, else, in this pregnant
                            ' branch only, just "Code - Name".
                            If Not String.IsNullOrEmpty(pregIntRisk.RiskList) Then
                                strval &= partRiskCode.ParticipantRiskCd & " "
                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & pregIntRisk.RiskList & vbCrLf)
                            ElseIf Not String.IsNullOrEmpty(pregIntRisk.RiskCd) Then
                                strval &= partRiskCode.ParticipantRiskCd & " "
                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & Me.GetRiskValue(partRiskCode.ParticipantRiskCd, pregIntRisk.RiskCd) & vbCrLf)
                            Else
                                strval &= partRiskCode.ParticipantRiskCd & " "
                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & vbCrLf)
                            End If
                        End If
                    Next
                End If
            Case Participant.IsNotBreastfeeding OrElse Participant.IsBreastfeeding

                If Not Participant.CurrentInterviewPPBF Is Nothing Then
                    For Each ppbfInterRisk As cPPBFInterviewRisk In Participant.CurrentInterviewPPBF.cPPBFInterviewRiskList
                        ' Outside the pregnant branch, interview risks with neither RiskCd nor
                        ' RiskList are skipped. Unless another line records their code, they fall
                        ' through to the second pass and appear under the risk detail's own name.
                        If Not String.IsNullOrEmpty(ppbfInterRisk.RiskCd) Or Not String.IsNullOrEmpty(ppbfInterRisk.RiskList) Then
                            Dim htRiskCodeID As New Hashtable()
                            htRiskCodeID.Add("ID", ppbfInterRisk.PRC_ID)
                            Dim partRiskCode As cParticipantRiskCode = RiskData.FindFirstInTheList(htRiskCodeID)
                            If partRiskCode IsNot Nothing AndAlso strRiskCd.Contains(partRiskCode.ParticipantRiskCd) Then
                                If Not String.IsNullOrEmpty(ppbfInterRisk.RiskList) Then
                                    strval &= partRiskCode.ParticipantRiskCd & " "
                                    dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & ppbfInterRisk.RiskList & vbCrLf)
                                Else
                                    strval &= partRiskCode.ParticipantRiskCd & " "
                                    dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & Me.GetRiskValue(partRiskCode.ParticipantRiskCd, ppbfInterRisk.RiskCd) & vbCrLf)
                                End If
                            End If

                        End If


                    Next
                End If

            ' Infants follow the same certification split as the other sections, reading infant
            ' interview risks or, when certified as a child, child interview risks.
            Case Is = Participant.IsInfant
                Dim infantinterview As InterviewEvaluation = Participant.GetLatestInterviewForInfant(recordeddt)
                Dim certifiedAsChild As Boolean
                certifiedAsChild = DetermineCertificationFor11MonthOld(recordeddt, False, Participant)

                If infantinterview IsNot Nothing Then
                    If certifiedAsChild = False Then
                        If TypeOf infantinterview Is cInterviewInfant Then
                            Dim ctinterviewinfant As cInterviewInfant = CType(infantinterview, cInterviewInfant)

                            If ctinterviewinfant IsNot Nothing Then
                                For Each infantInterRisk As cInfantInterviewRisk In ctinterviewinfant.cInfantInterviewRiskList
                                    If Not String.IsNullOrEmpty(infantInterRisk.RiskCd) Or Not String.IsNullOrEmpty(infantInterRisk.RiskList) Then
                                        Dim htRiskCodeID As New Hashtable()
                                        htRiskCodeID.Add("ID", infantInterRisk.PRC_ID)
                                        Dim partRiskCode As cParticipantRiskCode = RiskData.FindFirstInTheList(htRiskCodeID)
                                        If partRiskCode IsNot Nothing AndAlso strRiskCd.Contains(partRiskCode.ParticipantRiskCd) Then
                                            If Not String.IsNullOrEmpty(infantInterRisk.RiskList) Then
                                                strval &= partRiskCode.ParticipantRiskCd & " "
                                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & infantInterRisk.RiskList & vbCrLf)
                                            Else
                                                strval &= partRiskCode.ParticipantRiskCd & " "
                                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & Me.GetRiskValue(partRiskCode.ParticipantRiskCd, infantInterRisk.RiskCd) & vbCrLf)
                                            End If
                                        End If

                                    End If

                                Next
                            End If
                        End If

                    Else
                        'the assigned Risk get populated with value from interview,findfirstinthe list value
                        If Participant.cInterviewChildList.Count > 0 Then
                            Dim ctchildinterview As cInterviewChild = CType(infantinterview, cInterviewChild)
                            If ctchildinterview IsNot Nothing Then


                                For Each childInterRisk As cChildInterviewRisk In ctchildinterview.cChildInterviewRiskList

                                    If Not String.IsNullOrEmpty(childInterRisk.RiskCd) Or Not String.IsNullOrEmpty(childInterRisk.RiskList) Then
                                        Dim htRiskCodeID As New Hashtable()
                                        htRiskCodeID.Add("ID", childInterRisk.PRC_ID)
                                        Dim partRiskCode As cParticipantRiskCode = RiskData.FindFirstInTheList(htRiskCodeID)
                                        If partRiskCode IsNot Nothing AndAlso strRiskCd.Contains(partRiskCode.ParticipantRiskCd) Then
                                            If Not String.IsNullOrEmpty(childInterRisk.RiskList) Then
                                                strval &= partRiskCode.ParticipantRiskCd & " "
                                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & childInterRisk.RiskList & vbCrLf)
                                            Else
                                                strval &= partRiskCode.ParticipantRiskCd & " "
                                                dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & Me.GetRiskValue(partRiskCode.ParticipantRiskCd, childInterRisk.RiskCd) & vbCrLf)
                                            End If
                                        End If

                                    End If

                                Next
                            End If
                        End If
                    End If
                End If
            Case Is = Participant.IsChild

                If Not Participant.CurrentInterviewChild Is Nothing Then
                    For Each childInterRisk As cChildInterviewRisk In Participant.CurrentInterviewChild.cChildInterviewRiskList
                        If Not String.IsNullOrEmpty(childInterRisk.RiskCd) Or Not String.IsNullOrEmpty(childInterRisk.RiskList) Then
                            Dim htRiskCodeID As New Hashtable()
                            htRiskCodeID.Add("ID", childInterRisk.PRC_ID)
                            Dim partRiskCode As cParticipantRiskCode = RiskData.FindFirstInTheList(htRiskCodeID)
                            If partRiskCode IsNot Nothing AndAlso strRiskCd.Contains(partRiskCode.ParticipantRiskCd) Then
                                If Not String.IsNullOrEmpty(childInterRisk.RiskList) Then
                                    strval &= partRiskCode.ParticipantRiskCd & " "
                                    dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & childInterRisk.RiskList & vbCrLf)
                                Else
                                    strval &= partRiskCode.ParticipantRiskCd & " "
                                    dataVal.Add(partRiskCode.ParticipantRiskCd & " - " & partRiskCode.Name & ": " & GetRiskValue(partRiskCode.ParticipantRiskCd, childInterRisk.RiskCd) & vbCrLf)
                                End If
                            End If

                        End If

                    Next
                End If
        End Select

        'get the risk in the Risk data to find who the assigned values and set it to dataval after they correspondent 
        If Not Participant.CurrentRiskHeader Is Nothing Then
            Participant.CurrentRiskHeader.cRiskDetList.SortList("Risksort", System.ComponentModel.ListSortDirection.Ascending)


            ' Second pass, again in Risksort order. A risk that already has an interview line may
            ' gain the high-risk mark; any other assigned risk is added by its Name and recorded
            ' in strval.
            For Each risk As cRiskDet In Participant.CurrentRiskHeader.cRiskDetList
                If strval.Contains(risk.ParticipantRiskCd) Then
                    Dim currisk As cRiskDet = risk
                    ' Looks up the catalog entry for this code through a fresh GetRisk call, then
                    ' finds its active priority row for the current participant type.
                    Dim riskPriority As cParticipantRiskCodePriority = Me.GetParticipantRiskCodePriority(GetRisk.Find(Function(p) p.ParticipantRiskCd.Equals(currisk.ParticipantRiskCd)), curParticipantType)
                    If riskPriority IsNot Nothing Then
                        If riskPriority.HighRiskIn = True Then
                            ' The interview line for the code is found by its leading text and
                            ' replaced: "Code - Name: detail" becomes "Code - Name: detail (HR)",
                            ' still ending in CrLf. The new line goes to the end of the list until
                            ' the final sort.
                            Dim matchedRisk As String = dataVal.Find(Function(p) p.StartsWith(currisk.ParticipantRiskCd))
                            Dim highRiskLine As String = matchedRisk.Replace(vbCrLf, "") & " (HR)" & vbCrLf
                            dataVal.Remove(matchedRisk)
                            dataVal.Add(highRiskLine)
                        End If
                    End If
                Else
                    ' Risks that never got an interview line are listed under their stored Name;
                    ' when the first pass filled that Name, it already carries any " (HR)" mark.
                    strval &= risk.ParticipantRiskCd & " "
                    dataVal.Add(risk.Name & vbCrLf)
                End If

            Next
        End If
        ' Every line starts with its code, so this sort orders the section by code as text rather
        ' than by Risksort; for example, a line starting "10" sorts before one starting "9".
        dataVal.Sort()
        For Each assessmentLine As String In dataVal
            strAssessment = strAssessment & assessmentLine
        Next

        Return strAssessment

    End Function

#Region "Supporting method for create assessment"

    ''' <summary>
    ''' Finds the catalog entry whose ParticipantRiskCd equals the upper-cased code, returning
    ''' whatever FindFirstInTheList yields when nothing matches.
    ''' </summary>
    Private Function FindParticipantRiskCode(ByVal riskCodeCd As String, ByVal allRisks As ClientList(Of cParticipantRiskCode)) As cParticipantRiskCode
        Dim htParticipantCode As New Hashtable
        If (riskCodeCd IsNot Nothing) Then
            htParticipantCode.Add("ParticipantRiskCd", riskCodeCd.ToUpper())
        End If
        Return allRisks.FindFirstInTheList(htParticipantCode)
    End Function

    ''' <summary>
    ''' Builds "Code - Name", adding " (HR)" when the active priority row for the participant type
    ''' has HighRiskIn set; a Nothing risk code yields an empty string.
    ''' </summary>
    Private Function SetRiskDetailName(ByVal riskCode As cParticipantRiskCode, ByVal curPartType As String) As String
        Dim dname As String = String.Empty
        If (riskCode IsNot Nothing) Then
            dname = riskCode.ParticipantRiskCd & " - " & riskCode.Name
            Dim priority As cParticipantRiskCodePriority = GetParticipantRiskCodePriority(riskCode, curPartType)
            If priority IsNot Nothing AndAlso priority.HighRiskIn Then
                dname = dname & " (HR)"
            End If
        End If
        Return dname
    End Function

    ''' <summary>
    ''' Picks the first priority row of the risk code whose ParticipantTypeCd equals curPartType and
    ''' whose Status is "A". riskCode must not be Nothing, because its priority list is read
    ''' directly.
    ''' </summary>
    Public Function GetParticipantRiskCodePriority(ByVal riskCode As cParticipantRiskCode, ByVal curPartType As String) As cParticipantRiskCodePriority
        Dim htRiskCode As New Hashtable
        htRiskCode.Add("ParticipantTypeCd", curPartType)
        htRiskCode.Add("Status", "A")
        Return riskCode.cParticipantRiskCodePriorityList.FindFirstInTheList(htRiskCode)
    End Function

    ''' <summary>
    ''' Decides whether blood work still applies to the participant's current type by comparing it
    ''' with the type the participant had when the blood work was recorded. It matches when the two
    ''' codes are equal, when the current type is "N" and the recorded one "B", or when the current
    ''' type is "C" and the recorded one "I". So current "C" with recorded "I" is valid, but current
    ''' "I" with recorded "C" is not.
    ''' </summary>
    Private Function BloodworkIsStillValid(ByVal curBloodwork As cBloodWork) As Boolean
        Dim isValid As Boolean = False
        Dim curParticipantType As String = Participant.CurrentParticipantType.ParticipantTypeCD.Trim.ToUpper

        Dim bloodWorkType As String = String.Empty

        If (Participant.GetLatestParticipantType(curBloodwork.RecordedDt.DateTime) IsNot Nothing) Then bloodWorkType = Participant.GetLatestParticipantType(curBloodwork.RecordedDt.DateTime).ParticipantTypeCD.Trim.ToUpper

        Select Case True
            Case curParticipantType = bloodWorkType
                isValid = True

            Case curParticipantType = "N" And bloodWorkType = "B"
                isValid = True

            Case curParticipantType = "C" And bloodWorkType = "I"
                isValid = True

        End Select

        Return isValid
    End Function

    ''' <summary>
    ''' Same matching rule as BloodworkIsStillValid, applied to the type in force at the anthro
    ''' record's recorded date; both methods must change together if the accepted type pairs change.
    ''' </summary>
    Private Function AnthroIsStillValid(ByVal curAnthro As cAnthro) As Boolean
        Dim isValid As Boolean = False

        Dim curParticipantType As String = Participant.CurrentParticipantType.ParticipantTypeCD.Trim.ToUpper

        Dim anthroType As String = String.Empty

        If (Participant.GetLatestParticipantType(curAnthro.RecordedDt.DateTime) IsNot Nothing) Then anthroType = Participant.GetLatestParticipantType(curAnthro.RecordedDt.DateTime).ParticipantTypeCD.Trim.ToUpper

        Select Case True
            Case curParticipantType = anthroType
                isValid = True

            Case curParticipantType = "N" And anthroType = "B"
                isValid = True

            Case curParticipantType = "C" And anthroType = "I"
                isValid = True

        End Select

        Return isValid
    End Function

    ''' <summary>
    ''' Loads the risk code catalog from the risk service on every call; CreateAssessment calls it
    ''' once up front and once more for each risk that already has an interview line in its second
    ''' pass.
    ''' </summary>
    Public Function GetRisk() As ClientList(Of cParticipantRiskCode)
        Return _coderiskService.GetRisks(True)
    End Function

    ''' <summary>
    ''' Maps a risk code to the code table that holds its detail codes and returns the description
    ''' of the trimmed detail code. Any risk code not listed here returns an empty string, so the
    ''' caller's line ends with ": " and nothing after it. risk is always trimmed, and code is
    ''' trimmed for listed risks, so those must not be Nothing.
    ''' </summary>
    Public Function GetRiskValue(ByVal risk As String, ByVal code As String) As String

        Dim value As String = String.Empty
        Select Case risk.Trim

            Case "341"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_341, code.Trim)
            Case "352"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_352, code.Trim)
            Case "348"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_348, code.Trim)
            Case "360"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_360, code.Trim)
            Case "351"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_351, code.Trim)
            Case "358"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_358, code.Trim)
            Case "346"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_346, code.Trim)
            Case "349"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_349, code.Trim)
            Case "342"
                value = _codeService.GetCodeDescription(CodeTables.ParticipantRisk_342, code.Trim)

        End Select

        Return value

    End Function

#End Region

#End Region

#Region "Create Topics"

    ''' <summary>
    ''' Joins the compiled counseling-point text of every completed education record dated today by
    ''' the local clock, with each block followed by a newline. When nothing matched, the result is
    ''' an empty string rather than stray newlines.
    ''' </summary>
    Public Function CreateTopics() As String
        Dim strtopics As String = String.Empty

        For Each completedNtrEd As cCompletedNtrEd In Participant.cCompletedNtrEdList
            If completedNtrEd.RecordedDt.DateTime.Date = DateTime.Now.Date Then
                strtopics = strtopics & CompileNutritionEducationData(completedNtrEd) & vbNewLine
            End If
        Next

        ' For example, one record today with no matched points yields just a newline, which this
        ' collapses to an empty string.
        If strtopics.Trim = String.Empty Then
            strtopics = String.Empty
        End If

        Return strtopics

    End Function

#End Region

#Region "Create pamphlets"
    ''' <summary>
    ''' Lists pamphlets given today as "Topic - Pamphlet" lines, each followed by a newline. Every
    ''' pamphlet ID on today's education records is matched against the pamphlet lists of all
    ''' topics.
    ''' </summary>
    Public Function CreatePamphlets() As String
        Dim cNutritionEduTopic As ClientList(Of EducationTopic) = New ClientList(Of EducationTopic)
        Dim sbPamphlet As New System.Text.StringBuilder

        For Each completedNtrEd As cCompletedNtrEd In Participant.cCompletedNtrEdList
            If completedNtrEd.RecordedDt.DateTime.Date = DateTime.Now.Date Then
                For Each pamphlet As cParticipantPamphlet In completedNtrEd.cParticipantPamphletList
                    ' Exit For leaves only the inner pamphlet loop, so a pamphlet ID listed under
                    ' several topics produces one line per topic, and identical lines are kept,
                    ' not merged.
                    For Each topic As cNutritionEducationTopicReadOnly In NutritionPamphlets
                        If topic.cNutritionEducationPamphletReadOnlyList.Count > 0 Then
                            For Each pamphletlink As cNutritionEducationPamphletReadOnly In topic.cNutritionEducationPamphletReadOnlyList
                                If pamphletlink.ID = pamphlet.NEP_ID Then
                                    Dim temp As New EducationTopic
                                    temp.Topic = topic.Name.Trim
                                    temp.point = pamphletlink.Name.Trim
                                    cNutritionEduTopic.Add(temp)
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                Next

            End If
        Next

        Dim sortAndUnduplicatedData As List(Of String) = New List(Of String)
        Dim strPamphletinformation As String = String.Empty
        Dim inc As Integer
        ' The final order comes from the string sort below, which orders by topic and then by
        ' pamphlet name.
        cNutritionEduTopic.SortList("Topic", ComponentModel.ListSortDirection.Ascending)

        If cNutritionEduTopic.Count > 0 Then

            For inc = 0 To cNutritionEduTopic.Count - 1
                strPamphletinformation = cNutritionEduTopic(inc).Topic & " - " & cNutritionEduTopic(inc).point
                sortAndUnduplicatedData.Add(strPamphletinformation)
            Next
        End If
        sortAndUnduplicatedData.Sort()
        For inc = 0 To sortAndUnduplicatedData.Count - 1
            sbPamphlet.Append(sortAndUnduplicatedData.Item(inc) & Environment.NewLine)
        Next

        Return sbPamphlet.ToString
    End Function
#End Region

#Region "Create referrals"

    ''' <summary>
    ''' Empties the validation text and passes an empty message list to DisplayErrorMessages;
    ''' afterwards, a Validate call with Navigating True returns True.
    ''' </summary>
    Public Sub ClearErrorMessages()

        Dim ErrMessages As New ClientList(Of cErrorMessage)


        If _strErrorMsg IsNot Nothing Then
            _strErrorMsg.Length = 0
        End If

        DisplayErrorMessages(ErrMessages)
    End Sub


    ''' <summary>
    ''' Lists referrals recorded today as the organization type's long description, plus "-" and the
    ''' organization name when one is set. The lines are sorted as text, with a newline after each;
    ''' for example, a type with an organization gives "Type-Organization".
    ''' </summary>
    Public Function CreateReferrals()
        Dim Referrals As New List(Of String)
        Dim strreferral As String
        Dim finalstr As String
        For Each partreferral As cParticipantReferral In Participant.cParticipantReferralList
            If partreferral.RecordedDt.DateTime.Date = DateTime.Now.Date Then
                finalstr = String.Empty
                Dim htcodeTypeCd As New Hashtable
                ' The referral's TypeCd is matched as text against AssignedCd in the
                ' organization-type code list.
                htcodeTypeCd.Add("AssignedCd", partreferral.TypeCd.ToString)
                finalstr = finalstr & OrganizationType.FindFirstInTheList(htcodeTypeCd).LongDc
                ' An unset or empty organization ID leaves the line as the type description alone.
                If partreferral.Org_ID IsNot Nothing Then
                    If Not partreferral.Org_ID.Value.Equals(Guid.Empty) Then
                        finalstr = finalstr & "-" & OrganizationName(partreferral.Org_ID)
                    End If

                End If

                Referrals.Add(finalstr)
            End If


        Next

        strreferral = String.Empty

        Referrals.Sort()
        For Each item As String In Referrals
            strreferral = strreferral + item & vbNewLine
        Next

        Return strreferral
    End Function


    ''' <summary>
    ''' Resolves an organization ID to its Name using the cached list, loading that list through the
    ''' organization service on first use.
    ''' </summary>
    Private Function OrganizationName(ByVal value As Guid) As String
        If OrgList Is Nothing Then
            OrgList = _orgService.GetOrganizations(True)
        End If

        Dim htORG As New Hashtable
        htORG.Add("ID", value)

        Return OrgList.FindFirstInTheList(htORG).Name

    End Function

#End Region

#Region "Validation"
    ''' <summary>
    ''' Validates the current plan unless navigating. Goal 1 must have non-blank text, and a
    ''' participant whose latest status code is W, D, I, P or T gets an extra message. Only the Goal
    ''' 1 message goes into _strErrorMsg, so only it makes the result False; the status message is
    ''' shown but does not block.
    ''' </summary>
    Public Function Validate(ByVal item As cParticipantCarePlan, ByVal Navigating As Boolean) As Boolean
        ' When Navigating is True, nothing is checked or shown, and the result reflects the text
        ' left by the last Validate or ClearErrorMessages call.
        If Navigating = False Then
            Dim SysMsg As IErrorMessageService = Me.WorkItem.Services.Get(Of IErrorMessageService)(True)

            Dim errors As ClientList(Of cErrorMessage)

            errors = New ClientList(Of cErrorMessage)
            If _strErrorMsg Is Nothing Then
                _strErrorMsg = New System.Text.StringBuilder
            Else
                _strErrorMsg.Length = 0
            End If

            If Not Me.View.CurrentBoundItem Is Nothing Then
                If Me.View.CurrentBoundItem.Goal1 Is Nothing OrElse String.IsNullOrEmpty(Me.View.CurrentBoundItem.Goal1.Trim) Then

                    ' Message 9001's text is a format string; "Goal 1" fills its placeholder
                    ' before the message is listed and recorded.
                    Dim err As cErrorMessage = SysMsg.GetErrorMessage(9001)
                    err.PublicErrorDc = String.Format(err.PublicErrorDc, "Goal 1")

                    errors.Add(err)
                    _strErrorMsg.AppendLine(err.PublicErrorDc)
                End If
            End If

            ' Message 10437 takes "Participant's" and the formatted status as its two
            ' placeholders.
            Select Case Me.Participant.MostRecentParticipantStatus.WICStatusCd.Trim.ToUpper
                Case "W", "D", "I", "P", "T"
                    Dim err As cErrorMessage = SysMsg.GetErrorMessage(10437)
                    err.PublicErrorDc = String.Format(err.PublicErrorDc, "Participant's", Me.Participant.FormattedWICStatus)

                    errors.Add(err)
            End Select

            ' Messages are passed on every non-navigating call, even when the list is empty.
            Me.DisplayErrorMessages(errors)
        End If

        Return _strErrorMsg.Length = 0

    End Function

#End Region


    ''' <summary>
    ''' Runs only when CheckAndSaveForUIOutputPrompt returns True. The print settings are stored on
    ''' the shared data module before the event is raised, so CarePlanPrintPopup handlers can read
    ''' them from there; the print date is the plan's recorded date.
    ''' </summary>
    Public Sub LoadCarePlanPrintPopup(ByVal currpartplan As cParticipantCarePlan)
        If Me.CheckAndSaveForUIOutputPrompt Then
            Dim printinfo As New CarePlanParticipantPrint
            printinfo.ParticipantID = _dataModule.CurrentParticipant.ID
            printinfo.RightHeader = "sa"
            printinfo.LeftHeader = "as"
            printinfo.CurrentDate = currpartplan.RecordedDt.Date
            _dataModule.CurrentCarePlanParticipantPrint = printinfo
            RaiseEvent CarePlanPrintPopup(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Sets the data module's current family member before raising the event, so handlers receive
    ''' the bound plan and find the matching family member already in the module.
    ''' </summary>
    Public Sub LoadCopyGoalsPopup()
        Dim copygoals As cParticipantCarePlan = Me.View.CurrentBoundItem
        _dataModule.CurrentFamilyMember = Participant.FamilyMember()
        RaiseEvent CopyGoalsPopup(Me, New EventArgs(Of cParticipantCarePlan)(copygoals))

    End Sub

    ''' <summary>
    ''' Saves through SaveBenefitFamily. On success, it rebinds the view to the same plan by ID, or
    ''' calls BindData without an ID when none was bound, then clears messages. On failure, the view
    ''' and messages stay as they are.
    ''' </summary>
    Protected Overrides Function Save() As Boolean
        Me.View.SetFocus()

        Dim success As Boolean

        success = MyBase.SaveBenefitFamily

        If success Then
            If Not Me.View.CurrentBoundItem Is Nothing Then
                Me.View.BindData(Me.View.CurrentBoundItem.ID)
            Else
                Me.View.BindData()
            End If
            ClearErrorMessages()

        End If

        Return success
    End Function


    ''' <summary>
    ''' Marks the view read-only only after a completed save, before the base class finishes.
    ''' </summary>
    Protected Overrides Sub EndSave(ByVal isdone As Boolean)
        If isdone Then
            Me.View.MakeReadOnly(True)
        End If
        MyBase.EndSave(isdone)
    End Sub
    ''' <summary>
    ''' Moves focus to the view before the base class handles the area change.
    ''' </summary>
    Public Overrides Sub OnChangingCSUIArea(ByVal sender As Object, ByVal e As EventArgs(Of String, Boolean))
        Me.View.SetFocus()
        MyBase.OnChangingCSUIArea(sender, e)
    End Sub
    Public Overrides Sub OnCloseView()
        Me.View.SetFocus()
        MyBase.OnCloseView()
    End Sub

    ''' <summary>
    ''' Subscribed to both Close and CloseYourView on the UI thread; it only moves focus to the
    ''' view.
    ''' </summary>
    <EventSubscription("Close", Thread:=ThreadOption.UserInterface)>
    <EventSubscription("CloseYourView", Thread:=ThreadOption.UserInterface)>
    Public Sub CloseClinicServicesView(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))

        Me.View.SetFocus()
    End Sub

    <EventSubscription("CloseYourCSView", Thread:=ThreadOption.UserInterface)>
    Public Sub CloseFoodBenefitsView(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.View.SetFocus()
    End Sub

    ''' <summary>
    ''' Asks for confirmation through ConfirmDeletion with the label "Participant Care Plan".
    ''' </summary>
    Public Function DeletionConfirm() As Boolean
        Return Me.ConfirmDeletion("Participant Care Plan")
    End Function

End Class
