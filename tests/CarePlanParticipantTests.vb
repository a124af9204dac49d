Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

''' <summary>
''' One test for each task of the Care Plan - Participant screen, through the program
''' as it starts.
''' </summary>
Public Class CarePlanParticipantTests

    ''' <summary>
    ''' These ids are compared with ParticipantID of the shown plan, so they have to match the ids
    ''' of participants in the prepared family.
    ''' </summary>
    Private Shared ReadOnly Elena As New Guid("33333333-0000-0000-0000-000000000001")
    Private Shared ReadOnly Carmen As New Guid("33333333-0000-0000-0000-000000000003")

    ''' <summary>
    ''' Elena's second plan made today by Linda, so Linda may edit it.
    ''' </summary>
    Private Shared Sub LindasPlanToday(ByVal family As cBenefitFamily)
        ' Index 1 is the second plan of participant 0. With Screen.Linda as author and an insert
        ' time of now, the plan meets the edit rule for Screen.Linda. The tests that move to this
        ' plan and expect btnEdit enabled depend on it.
        Dim plan As cParticipantCarePlan = family.cParticipantList(0).cParticipantCarePlanList(1)
        plan.InsertStfpID = Screen.Linda
        plan.InsertDt = Date.Now
    End Sub

    ''' <summary>
    ''' With no navigation the screen sits on participant 0 and its first plan. Both of that
    ''' participant's plans are listed, and the editor starts read-only.
    ''' </summary>
    <Fact>
    Public Sub OpenScreenShowsTheFirstParticipantsPlansReadOnly()
        Using screen As New Screen()
            Assert.Equal(Elena, screen.Plan.ParticipantID)
            Assert.Equal(2, screen.Plans.Count)
            Assert.Equal(screen.Plan.Goal1, screen.Editor.Goal1)
            ' Label texts are compared exactly, including the run of spaces after the prefix in
            ' lblBFPC.
            Assert.Equal("Linda Carter", screen.Text("lblStaffMemberData"))
            Assert.Equal("BF PC:    Gloria Reyes", screen.Text("lblBFPC"))
            Assert.StartsWith("Elena Martinez", screen.Text("lblParticipant"))
            Assert.True(CType(screen.Part("txtGoal1", screen.Editor), TextBox).ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub MovingToTheNextParticipantShowsTheirFirstPlan()
        ' Rosa keeps one plan, so the second plan's position does not exist for her.
        Using screen As New Screen(prepare:=Sub(family) family.cParticipantList(1).cParticipantCarePlanList.RemoveAt(1))
            ' Moving to plan position 1 first gives the test its point: the next participant has
            ' only one plan, so the position must be reset to 0 rather than kept at 1.
            screen.Navigate("btnNext")
            ' DoEvents lets the binding changes queued by the click run before the asserts read
            ' the screen.
            CType(screen.Part("bngPrimary"), BindingNavigator).MoveNextItem.PerformClick()
            Application.DoEvents()
            Assert.StartsWith("Rosa Martinez", screen.Text("lblParticipant"))
            Assert.Equal(0, screen.Plans.Position)
            ' The plan combo inside the navigator control is refilled for the new participant,
            ' with one item per plan.
            Assert.Equal(screen.Plans.Count, CType(screen.Part("cboNavigator", screen.Part("baseNavigatorUserControl")), ComboBox).Items.Count)
            Assert.Equal(screen.Participants.Current.ID, screen.Plan.ParticipantID)
            Assert.Equal(screen.Plan.Goal1, screen.Editor.Goal1)
            Assert.Equal(screen.Presenter.GetUserNamebyguid(screen.Plan.InsertStfpID), screen.Text("lblStaffMemberData"))
        End Using
    End Sub

    ''' <summary>
    ''' Participants 2 and 4 are emptied. Next, next, next, last, previous, previous and first visit
    ''' indexes 1, 2, 3, 4, 3, 2 and 0. The no-plan state is checked at 2, 4 and 2 again, and plan
    ''' data at 3 and 0.
    ''' </summary>
    <Fact>
    Public Sub ParticipantWithoutPlansShowsNoneAndBack()
        ' Carmen and Sofia, a child, have no plans; Mateo, an infant between them, has one.
        Using screen As New Screen(prepare:=Sub(family)
                                               family.cParticipantList(2).cParticipantCarePlanList.Clear()
                                               family.cParticipantList(4).cParticipantCarePlanList.Clear()
                                           End Sub)
            Dim primary As BindingNavigator = CType(screen.Part("bngPrimary"), BindingNavigator)
            Dim move As Action(Of ToolStripItem) = Sub(button)
                                                       button.PerformClick()
                                                       Application.DoEvents()
                                                   End Sub
            ' Every label must be emptied rather than keep the previous participant's text, and
            ' btnEdit must be disabled when there is no plan to edit.
            Dim showsNoPlan As Action = Sub()
                                            Assert.Equal(0, screen.Plans.Count)
                                            Assert.Equal("", screen.Editor.Goal1)
                                            Assert.False(screen.Enabled("btnEdit", screen.Part("baseNavigatorUserControl")))
                                            For Each label As String In {"lblmodifiedDate", "lblModifiedUser", "lblCertCategory", "lblCertCategoryData"}
                                                Assert.Equal("", screen.Text(label))
                                            Next
                                        End Sub
            move(primary.MoveNextItem)
            move(primary.MoveNextItem)
            showsNoPlan()
            move(primary.MoveNextItem)
            ' Index 3 has one plan, so its category label fills again after coming from a
            ' participant without plans.
            Assert.Equal("Infant", screen.Text("lblCertCategoryData"))
            move(primary.MoveLastItem)
            showsNoPlan()
            move(primary.MovePreviousItem)
            move(primary.MovePreviousItem)
            showsNoPlan()
            ' Returning to a participant with plans must refill both the editor and the
            ' modified-user label.
            move(primary.MoveFirstItem)
            Assert.Equal(screen.Plan.Goal1, screen.Editor.Goal1)
            Assert.Equal(screen.Plan.ModifiedUserName, screen.Text("lblModifiedUser"))
        End Using
    End Sub

    ''' <summary>
    ''' Only the second plan meets the edit rule. btnEdit follows the plan position whichever
    ''' control changes it, the Next button or the combo.
    ''' </summary>
    <Fact>
    Public Sub MovingBetweenPlansAllowsEditOnlyForTheAuthorInTheWindow()
        Using screen As New Screen(prepare:=AddressOf LindasPlanToday)
            Dim navigator As Object = screen.Part("baseNavigatorUserControl")
            Assert.False(screen.Enabled("btnEdit", navigator))
            screen.Navigate("btnNext")
            Assert.Equal(1, screen.Plans.Position)
            Assert.Equal(screen.Plan.Goal1, screen.Editor.Goal1)
            Assert.True(screen.Enabled("btnEdit", navigator))
            Assert.True(screen.Enabled("btnDelete", navigator))
            Assert.False(CType(screen.Part("lblBFPC"), Label).Visible)
            ' Setting SelectedIndex on the combo moves Plans back to 0, so the combo drives the
            ' position as well as showing it.
            CType(screen.Part("cboNavigator", navigator), ComboBox).SelectedIndex = 0
            Application.DoEvents()
            Assert.Equal(0, screen.Plans.Position)
            Assert.False(screen.Enabled("btnEdit", navigator))
        End Using
    End Sub

    ''' <summary>
    ''' Adding raises the plan count from two to three and makes the default user the author. It
    ''' also fills the objective text from CreateObjective at the new plan's RecordedDt and opens
    ''' the editor for input.
    ''' </summary>
    <Fact>
    Public Sub AddingAPlanGeneratesItsNotesAndAsksForGoal1()
        Using screen As New Screen()
            screen.Navigate("btnAdd")
            Assert.Equal(3, screen.Plans.Count)
            Assert.True(screen.Plan.IsNew)
            Assert.Equal(Screen.Linda, screen.Plan.InsertStfpID)
            Assert.Equal(screen.Presenter.CreateObjective(screen.Plan.RecordedDt.DateTime), screen.Editor.ObjectiveAuto)
            Assert.Contains("Participant Category: Pregnant", screen.Editor.ObjectiveAuto)
            Assert.False(CType(screen.Part("txtGoal1", screen.Editor), TextBox).ReadOnly)
            ' Goal 1 starts empty, so the required message shows at once. The combo stays disabled
            ' until Goal 1 is typed, as the next test shows.
            Assert.Equal("Goal 1 is required.", screen.Shell.txtMessages.Text)
            Assert.False(screen.Enabled("cboNavigator", screen.Part("baseNavigatorUserControl")))
        End Using
    End Sub

    <Fact>
    Public Sub EditingAndTypingGoal1ClearsTheError()
        ' Clearing Goal1 of the editable plan makes edit mode show the required message before
        ' anything is typed.
        Using screen As New Screen(prepare:=Sub(family)
                                               LindasPlanToday(family)
                                               family.cParticipantList(0).cParticipantCarePlanList(1).Goal1 = ""
                                           End Sub)
            screen.Navigate("btnNext")
            screen.Navigate("btnEdit")
            Assert.False(CType(screen.Part("txtGoal1", screen.Editor), TextBox).ReadOnly)
            Assert.Equal("Goal 1 is required.", screen.Shell.txtMessages.Text)
            ' Typing into the editor's Goal1 writes through to the plan object. Valid input clears
            ' the message and enables the combo again while editing continues.
            screen.Type("Goal1", "Walk daily")
            Assert.Equal("Walk daily", screen.Plan.Goal1)
            Assert.Equal("", screen.Shell.txtMessages.Text)
            Assert.True(screen.Enabled("cboNavigator", screen.Part("baseNavigatorUserControl")))
        End Using
    End Sub

    <Fact>
    Public Sub SavedPlanComesBackAfterARestart()
        Using screen As New Screen()
            screen.Navigate("btnAdd")
            screen.Type("Goal1", "Drink water")
            screen.Type("SubjectiveUser", "Feels well")
            ' The id is kept because Restart reloads the plans as new objects, so the saved plan
            ' can only be found again by ID.
            Dim id As Guid = screen.Plan.ID
            screen.Shell.Save()
            ' After Save the editor is read-only again and no message remains.
            Assert.True(CType(screen.Part("txtGoal1", screen.Editor), TextBox).ReadOnly)
            Assert.Equal("", screen.Shell.txtMessages.Text)
            screen.Restart()
            Dim saved As cParticipantCarePlan = screen.Plans.List.Cast(Of cParticipantCarePlan).Single(Function(p) p.ID = id)
            Assert.Equal("Drink water", saved.Goal1)
            ' The text typed as SubjectiveUser is stored in SSystemSupUser.
            Assert.Equal("Feels well", saved.SSystemSupUser)
            Assert.Equal(Screen.Linda, saved.InsertStfpID)
        End Using
    End Sub

    <Fact>
    Public Sub DeletedPlanIsGoneAfterSaveAndRestart()
        Using screen As New Screen(prepare:=AddressOf LindasPlanToday)
            screen.Navigate("btnNext")
            Dim id As Guid = screen.Plan.ID
            ' Answer replies Yes to the confirmation shown while the delete button runs.
            Screen.Answer(DialogResult.Yes, Sub() screen.Navigate("btnDelete"))
            Assert.Equal(1, screen.Plans.Count)
            ' A saved plan is not simply dropped: it moves to cParticipantCarePlanDeletedList,
            ' which the following Save uses to remove it for good.
            Assert.Equal(id, screen.Participants.Current.cParticipantCarePlanDeletedList(0).ID)
            screen.Shell.Save()
            screen.Restart()
            Assert.DoesNotContain(screen.Plans.List.Cast(Of cParticipantCarePlan), Function(p) p.ID = id)
            ' A plan that was never saved is deleted without entering the deleted list. The count
            ' returns to one, participant navigation is enabled again, and the remaining plan is
            ' not editable by this user.
            screen.Navigate("btnAdd")
            Screen.Answer(DialogResult.Yes, Sub() screen.Navigate("btnDelete"))
            Assert.Equal(1, screen.Plans.Count)
            Assert.Empty(screen.Participants.Current.cParticipantCarePlanDeletedList)
            Assert.True(CType(screen.Part("bngPrimary"), BindingNavigator).MoveNextItem.Enabled)
            Assert.False(screen.Enabled("btnEdit", screen.Part("baseNavigatorUserControl")))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRegeneratesTheSystemTextAndKeepsTheUsers()
        ' Update regenerates SSystemSup from CreateSubjective at the plan's RecordedDt,
        ' overwriting the planted value. It also shows the new text as SubjectiveAuto and leaves
        ' SSystemSupUser as it was.
        Using screen As New Screen()
            Dim user As String = screen.Plan.SSystemSupUser
            screen.Plan.SSystemSup = "old"
            screen.Click("btnUpdate")
            Assert.Equal(screen.Presenter.CreateSubjective(screen.Plan.RecordedDt.DateTime), screen.Plan.SSystemSup)
            Assert.Equal(screen.Plan.SSystemSup, screen.Editor.SubjectiveAuto)
            Assert.Equal(user, screen.Plan.SSystemSupUser)
        End Using
    End Sub

    <Fact>
    Public Sub PrintAsksToSaveFirstAndPublishesThePrintRequest()
        ' Answering Yes to the save question saves the new plan before printing, so IsNew turns
        ' false. The print request then reaches the shell, which writes the participant name and
        ' the record date in MM/dd/yyyy form.
        Using screen As New Screen()
            screen.Navigate("btnAdd")
            screen.Type("Goal1", "Eat greens")
            Screen.Answer(DialogResult.Yes, Sub() screen.Click("btnPrint"))
            Assert.False(screen.Plan.IsNew)
            Assert.Equal("Print care plan of Elena Martinez recorded " & Date.Today.ToString("MM/dd/yyyy"), screen.Shell.lblOutput.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CopyGoalsPublishesThePlanAndFamilyMember()
        ' Copying goals is tried in edit mode on an editable plan. The published text puts the
        ' family member's name first and joins the three goals with a semicolon and a space.
        Using screen As New Screen(prepare:=AddressOf LindasPlanToday)
            screen.Navigate("btnNext")
            screen.Navigate("btnEdit")
            screen.Click("llbCopyGoals")
            Assert.Equal("Copy goals of Elena Martinez: " & screen.Plan.Goal1 & "; " & screen.Plan.Goal2 & "; " & screen.Plan.Goal3, screen.Shell.lblOutput.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExpandedHistoryStacksEveryPlanNewestFirst()
        ' Checking chkExpandHistory adds four controls to pnlView above the one already there.
        ' Unchecking removes and disposes them, leaving only the control at index 0.
        Using screen As New Screen()
            CType(screen.Part("chkExpandHistory"), CheckBox).Checked = True
            Application.DoEvents()
            Dim panel As Panel = CType(screen.Part("pnlView"), Panel)
            Assert.Equal(5, panel.Controls.Count)
            ' The newest plan is found by RecordedDt, not by list order.
            Dim newest As cParticipantCarePlan = screen.Plans.List.Cast(Of cParticipantCarePlan).OrderBy(Function(p) p.RecordedDt).Last
            ' Docked at the top, the last added control stands first.
            Assert.Equal("Record Date: Current", panel.Controls(4).Controls(0).Text)
            ' The editor is typed Object so its properties are read by late binding.
            Dim editor As Object = panel.Controls(3)
            Assert.Equal({newest.SSystemSupUser, newest.OSystemSupUser, newest.ASystemSupUser, newest.Goal1, newest.Goal2, newest.Goal3},
                         {editor.SubjectiveUser, editor.ObjectiveUser, editor.AssessmentUser, editor.Goal1, editor.Goal2, editor.Goal3})
            ' btnUpdate is disabled while the history is expanded.
            Assert.False(screen.Enabled("btnUpdate"))
            Dim history As Control() = panel.Controls.Cast(Of Control).Skip(1).ToArray
            CType(screen.Part("chkExpandHistory"), CheckBox).Checked = False
            Application.DoEvents()
            Assert.Equal(1, panel.Controls.Count)
            Assert.All(history, Sub(c) Assert.True(c.IsDisposed))
        End Using
    End Sub

    <Fact>
    Public Sub ViewOnlyRoleCanNeitherChangeNorCopyGoals()
        ' Screen.Mark opens the screen as a view-only user. Even on the plan Screen.Linda may
        ' edit, every change button and the copy link stay disabled.
        Using screen As New Screen(Screen.Mark, AddressOf LindasPlanToday)
            screen.Navigate("btnNext")
            Dim navigator As Object = screen.Part("baseNavigatorUserControl")
            Assert.False(screen.Enabled("btnAdd", navigator))
            Assert.False(screen.Enabled("btnEdit", navigator))
            Assert.False(screen.Enabled("btnDelete", navigator))
            Assert.False(screen.Enabled("llbCopyGoals"))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingLetsTheScreenPrepareToClose()
        ' This test does not use a Using block because the view must be read after Dispose, to
        ' check that closing removed bsCarePlan from it.
        Dim screen As New Screen()
        Dim view As Object = screen.View
        screen.Dispose()
        Assert.Null(screen.Part("bsCarePlan", view))
    End Sub

    ''' <summary>
    ''' Publishes what another screen publishes when a participant's header data changes.
    ''' </summary>
    Public Class HeaderPublisher
        ''' <summary>
        ''' The topic string is what joins this event to the screen's subscriber; Items.Add hooks
        ''' the event to the WorkItem's topics.
        ''' </summary>
        <EventPublication("ShowOverAgeAndDeceased", PublicationScope.Global)>
        Public Event Changed As EventHandler

        Public Sub Publish()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub HeaderIsRebindOnShowOverAgeAndDeceased()
        Using screen As New Screen()
            Dim publisher As New HeaderPublisher
            ' The publisher is added to the presenter's own WorkItem because here each WorkItem
            ' joins only its own publishers and subscribers.
            screen.Presenter.WorkItem.Items.Add(publisher)
            ' BirthDt is changed on the data object directly; the label is expected to show it
            ' only after Publish raises the topic.
            screen.Participants.Current.BirthDt = New Date(1990, 1, 2)
            publisher.Publish()
            Assert.Contains("01/02/1990", screen.Text("lblParticipant"))
        End Using
    End Sub

    <Fact>
    Public Sub PresenterNeedsEveryServiceItDependsOn()
        ' A new WorkItem registers only itself as a service. Building the presenter therefore
        ' fails on the first ServiceDependency parameter or property that asks for another type,
        ' and the builder throws ServiceMissingException rather than passing Nothing.
        Dim root As New Microsoft.Practices.CompositeUI.WorkItem
        Assert.Throws(Of Microsoft.Practices.CompositeUI.ServiceMissingException)(Sub() root.Items.AddNew(Of TALMEBEX.CarePlanParticipant.CarePlanParticipantPresenter)())
    End Sub

End Class
