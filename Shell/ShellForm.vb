Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities

''' <summary>
''' The main window: the screen, the Save and Close commands, the messages the screen publishes
''' and what its print and copy-goals requests carry.
''' </summary>
Public Class ShellForm
    Inherits Form

    ''' <summary>
    ''' Fills whatever the tool strip and bottom controls leave free; AutoScroll adds scroll bars
    ''' when the screen is larger than that area.
    ''' </summary>
    Private ReadOnly pnlScreen As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
    Private ReadOnly tlsCommands As New ToolStrip
    ''' <summary>
    ''' Both are docked to the bottom. txtMessages shows the latest ShowMessages list, and lblOutput
    ''' shows the latest print or copy-goals text.
    ''' </summary>
    Public ReadOnly txtMessages As New TextBox With {.Dock = DockStyle.Bottom, .Multiline = True, .ReadOnly = True, .Height = 70, .ForeColor = Color.DarkRed}
    Public ReadOnly lblOutput As New Label With {.Dock = DockStyle.Bottom, .Height = 40}

    ''' <summary>
    ''' Global scope delivers these to subscribers anywhere in the WorkItem tree, not only in the
    ''' shell's own WorkItem.
    ''' </summary>
    <EventPublication("Save", PublicationScope.Global)>
    Public Event SaveCommand As EventHandler
    <EventPublication("Close", PublicationScope.Global)>
    Public Event CloseCommand As EventHandler(Of EventArgs(Of Boolean))
    <EventPublication("CloseYourView", PublicationScope.Global)>
    Public Event CloseYourView As EventHandler(Of EventArgs(Of Boolean))
    <EventPublication("CloseYourCSView", PublicationScope.Global)>
    Public Event CloseYourCSView As EventHandler
    <EventPublication("ChangingCSUIArea", PublicationScope.Global)>
    Public Event ChangingCSUIArea As EventHandler(Of EventArgs(Of String, Boolean))

    ''' <summary>
    ''' Filled by the WorkItem when the form is created through root.Items and Nothing when it is
    ''' made with New, so the two subscribers that read it depend on that path.
    ''' </summary>
    <ServiceDependency()>
    Public Property DataModule As IClinicServicesDataModuleService

    Public Sub New()
        Text = "Clinic Services"
        ClientSize = New Size(1000, 720)
        ' Save publishes SaveCommand through Save, and Close goes through the form's Close, which
        ' runs OnFormClosing below.
        tlsCommands.Items.Add("&Save", Nothing, Sub() Save())
        tlsCommands.Items.Add("&Close", Nothing, Sub() Close())
        ' Controls later in the collection are docked first, so the tool strip takes the top,
        ' txtMessages then lblOutput take the bottom, and the panel fills the rest.
        Controls.AddRange(New Control() {pnlScreen, lblOutput, txtMessages, tlsCommands})
    End Sub

    Public Sub Save()
        RaiseEvent SaveCommand(Me, System.EventArgs.Empty)
    End Sub

    Public Sub ShowScreen(ByVal screen As Form)
        ' The border is removed so the screen appears as part of the shell's panel.
        screen.FormBorderStyle = FormBorderStyle.None
        pnlScreen.Controls.Add(screen)
        ' Shown with the shell: on Mono a screen shown before its host never raises Shown.
        AddHandler Shown, Sub() screen.Show()
    End Sub

    ''' <summary>
    ''' Tells the screens to close: they take focus off their editors and let go of their data.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' The base call comes last, so handlers of the form's own FormClosing event run only after
        ' every screen has been told; setting e.Cancel there does not undo these notices.
        RaiseEvent CloseCommand(Me, New EventArgs(Of Boolean)(True))
        RaiseEvent CloseYourView(Me, New EventArgs(Of Boolean)(True))
        RaiseEvent CloseYourCSView(Me, System.EventArgs.Empty)
        RaiseEvent ChangingCSUIArea(Me, New EventArgs(Of String, Boolean)(String.Empty, True))
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' ThreadOption.UserInterface has these handlers called on the UI thread, so they can set
    ''' control text directly whatever thread published the event.
    ''' </summary>
    <EventSubscription("ShowMessages", Thread:=ThreadOption.UserInterface)>
    Public Sub OnShowMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
        ' Each message's PublicErrorDc goes on its own line and replaces what was shown before; an
        ' empty list clears the box.
        txtMessages.Text = String.Join(Environment.NewLine, e.Data.Select(Function(m) m.PublicErrorDc))
    End Sub

    <EventSubscription("CarePlanPrintPopup", Thread:=ThreadOption.UserInterface)>
    Public Sub OnCarePlanPrintPopup(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The request carries no data, so the participant ID and date come from the print the data
        ' module holds as current, matched against the loaded family's participants.
        Dim print As CarePlanParticipantPrint = DataModule.CurrentCarePlanParticipantPrint
        Dim participant As cParticipant = DataModule.BenefitFamily.cParticipantList.Find(Function(p) p.ID = print.ParticipantID)
        ' The "/" in the format is the current culture's date separator, so other cultures can
        ' show a different character.
        lblOutput.Text = "Print care plan of " & participant.FamilyMember().FullNameFirstNameFirst & " recorded " & print.CurrentDate.ToString("MM/dd/yyyy")
    End Sub

    <EventSubscription("CopyNutritionGoals", Thread:=ThreadOption.UserInterface)>
    Public Sub OnCopyNutritionGoals(ByVal sender As Object, ByVal e As EventArgs(Of cParticipantCarePlan))
        ' The name comes from the data module's current family member, not from the plan in the
        ' event. The goals are joined in order, so goals A, empty and C give "A; ; C".
        lblOutput.Text = "Copy goals of " & DataModule.CurrentFamilyMember.FullNameFirstNameFirst & ": " & String.Join("; ", New String() {e.Data.Goal1, e.Data.Goal2, e.Data.Goal3})
    End Sub

End Class
