' Shows one participant's care plans inside a participant-header form and lets staff page through
' them, add, edit, delete, print and copy goals. The presenter supplies the data, user identity,
' access rights, generated text sections and popups; this form binds the editor to the current
' plan and switches controls between read-only and edit modes. bsParticipant holds the
' participant, and CParticipantCarePlanListBindingSource is chained to its
' cParticipantCarePlanList, so moving between participants or plans raises PositionChanged
' handlers that rebind the editor and reapply security. Validation runs during editing and keeps
' navigation, print, history and copy-goals disabled until the plan is valid.
Imports TALMEBEX.CarePlanParticipant.Interface
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Control
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.Library.Common.Utility
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Layout
Imports Microsoft.Practices.CompositeUI.SmartParts
Imports Microsoft.Practices.ObjectBuilder
<SmartPartAttribute()> _
Public Class CarePlanParticipant

    Inherits BaseClass_ParticipantHeader_Navigator_Form
    Implements ICarePlanParticipant

#Region "Events"

#End Region

#Region "Member data"
    ''' <summary>
    ''' Injected through the Presenter property before the form loads; most handlers use it, which
    ''' is why the position handlers exit while it is still Nothing.
    ''' </summary>
    Private _presenter As CarePlanParticipantPresenter = Nothing
    Private _extBase As WICExtender = New WICExtender
    Private _isLoading As Boolean = True
    ''' <summary>
    ''' True while moving between records or rebinding, so list changes are not validated; set False
    ''' only when the user starts editing or adds a plan.
    ''' </summary>
    Private _navigating As Boolean
    ''' <summary>
    ''' Recorded date of the current plan, stored only when that plan was inserted by the logged-in
    ''' user.
    ''' </summary>
    Private _ownPlanDate As DateTime
    Private _currPart As cParticipant
    Private _currCarePlan As cParticipantCarePlan
    ''' <summary>
    ''' Re-entrancy guard: set while enabling navigator controls so the ListChanged they raise is
    ''' ignored by bsCarePlan_ListChanged.
    ''' </summary>
    Private _navigtorCtlUpdating As Boolean = False
    ''' <summary>
    ''' Plan whose author and insert date SetSecurity checks; VB names are case-insensitive, so
    ''' _currentitem elsewhere is this same field.
    ''' </summary>
    Private _currentItem As cParticipantCarePlan
#End Region

#Region "Constructor/Startup"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.bngPrimary.MychildNavigator = Me.baseNavigatorUserControl

        ' Not a top-level window, so the form can be hosted inside another container.
        MyBase.TopLevel = False
    End Sub

    ''' <summary>
    ''' Order matters: the presenter prepares its data after the base load, then the editor is bound
    ''' and left read-only, and navigation mode is set last.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)


        MyBase.OnLoad(e)
        _presenter.OnViewReady()
        bindValues(True)
        _navigating = True

    End Sub

    ''' <summary>
    ''' Rebinds every editor property to the same-named field of the current plan. The "Auto"
    ''' properties hold text the presenter generates and the "User" ones hold staff entries.
    ''' Existing bindings are cleared first because this runs on every position change, and WinForms
    ''' throws if two bindings target the same control property.
    ''' </summary>
    Public Sub bindValues(ByVal enableReadOnly As Boolean)
        Me.cpcareplaneditor.DataBindings.Clear()
        Me.cpcareplaneditor.DataBindings.Add("SubjectiveAuto", Me.CParticipantCarePlanListBindingSource, "SSystemSup")
        Me.cpcareplaneditor.DataBindings.Add("SubjectiveUser", Me.CParticipantCarePlanListBindingSource, "SSystemSupUser")
        Me.cpcareplaneditor.DataBindings.Add("ObjectiveAuto", Me.CParticipantCarePlanListBindingSource, "OSystemSup")
        Me.cpcareplaneditor.DataBindings.Add("ObjectiveUser", Me.CParticipantCarePlanListBindingSource, "OSystemSupUser")
        Me.cpcareplaneditor.DataBindings.Add("AssessmentAuto", Me.CParticipantCarePlanListBindingSource, "ASystemSup")
        Me.cpcareplaneditor.DataBindings.Add("AssessmentUser", Me.CParticipantCarePlanListBindingSource, "ASystemSupUser")
        Me.cpcareplaneditor.DataBindings.Add("Plan", Me.CParticipantCarePlanListBindingSource, "PSystemSupUser")
        Me.cpcareplaneditor.DataBindings.Add("CounselingEducation", Me.CParticipantCarePlanListBindingSource, "CESystemSupUser")

        Me.cpcareplaneditor.DataBindings.Add("Topics", Me.CParticipantCarePlanListBindingSource, "topicval")
        Me.cpcareplaneditor.DataBindings.Add("Pamphlets", Me.CParticipantCarePlanListBindingSource, "Pamval")
        Me.cpcareplaneditor.DataBindings.Add("Referrals", Me.CParticipantCarePlanListBindingSource, "Refval")
        Me.cpcareplaneditor.DataBindings.Add("Goal1", Me.CParticipantCarePlanListBindingSource, "Goal1")
        Me.cpcareplaneditor.DataBindings.Add("Goal2", Me.CParticipantCarePlanListBindingSource, "Goal2")
        Me.cpcareplaneditor.DataBindings.Add("Goal3", Me.CParticipantCarePlanListBindingSource, "Goal3")
        ' The navigator lists plans by formatted date and uses the plan ID as its value.
        Me.NavigatorControl.DisplayMember = "FormattedDate"
        Me.NavigatorControl.ValueMember = "ID"
        ' Passing False (from btnUpdate_Click) refreshes the editor without changing its edit
        ' state.
        If enableReadOnly Then

            MakeReadOnlyControl(True)
            _isLoading = False
            MakeReadOnly(True)
        End If
        Me.NavigatorControl.EnableNavigation = True
    End Sub

    ''' <summary>
    ''' ObjectBuilder builds a new presenter for this attribute and assigns it here; the setter
    ''' points the presenter back at this view.
    ''' </summary>
    <CreateNew()> Public WriteOnly Property Presenter() As CarePlanParticipantPresenter
        Set(ByVal Value As CarePlanParticipantPresenter)
            _presenter = Value
            Me._presenter.View = Me

        End Set
    End Property

    ''' <summary>
    ''' Locks or unlocks the editor. The navigator's Edit button is enabled exactly while the editor
    ''' is read-only. When locking, focus moves to txtFocus so it leaves the editor.
    ''' </summary>
    Private Sub MakeReadOnlyControl(ByVal value As Boolean)
        If value = True Then
            SetFocus()
        End If

        Me.cpcareplaneditor.MakeReadOnly(value)
        Me.NavigatorControl.NavigatorEditIsEnabled = value


    End Sub

    ''' <summary>
    ''' Applies the base read-only state and then sets copy-goals, print and history. Print and
    ''' history stay disabled while the participant has no plans. The block is skipped while the
    ''' presenter has no data.
    ''' </summary>
    Protected Overrides Sub MakeReadOnly(ByVal value As Boolean) Implements ICarePlanParticipant.MakeReadOnly

        MyBase.MakeReadOnly(value)

        Me.llbCopyGoals.Enabled = Not (value)
        Me.chkExpandHistory.Enabled = True

        If Not (_presenter.Data Is Nothing) Then

            If Not (CurrentParticipant Is Nothing) AndAlso CurrentParticipant.cParticipantCarePlanList.Count > 0 Then
                Me.btnPrint.Enabled = True
                Me.llbCopyGoals.Enabled = Not (value)

            Else
                Me.btnPrint.Enabled = False
                Me.chkExpandHistory.Enabled = False
                Me.llbCopyGoals.Enabled = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' Rebinds, then moves to the plan with the given ID, such as a just-saved record. If no plan
    ''' matches, the position BindData left stays in place.
    ''' </summary>
    Public Sub BindData(ByVal newID As Guid) Implements ICarePlanParticipant.BindData
        BindData()
        For i As Integer = 0 To CParticipantCarePlanListBindingSource.Count - 1
            If (CType(CParticipantCarePlanListBindingSource(i), cParticipantCarePlan).ID = newID) Then
                CParticipantCarePlanListBindingSource.Position = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Connects the plan list to the participant only when a participant is bound; DataMember is
    ''' set before DataSource so the list property is resolved as soon as the source is attached.
    ''' The form ends read-only with navigation enabled, and the staff label shows the author of the
    ''' current plan.
    ''' </summary>
    Public Sub BindData() Implements ICarePlanParticipant.BindData

        _navigating = True
        If (Me.bsParticipant.Count > 0) Then
            Me.CParticipantCarePlanListBindingSource.DataMember = "cParticipantCarePlanList"
            Me.CParticipantCarePlanListBindingSource.DataSource = Me.bsParticipant
        End If
        Me.NavigatorControl.ResetCurrent()
        MakeReadOnly(True)
        MakeReadOnlyControl(True)

        _isLoading = False
        Me.NavigatorControl.EnableNavigation = True
        If CurrentBoundItem IsNot Nothing Then
            If CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
                _ownPlanDate = CurrentBoundItem.RecordedDt.Date
            End If
            Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
        End If


    End Sub

    ''' <summary>
    ''' Sends focus to txtFocus, which gives focus a target outside the editor.
    ''' </summary>
    Public Sub SetFocus() Implements ICarePlanParticipant.SetFocus

        Me.txtFocus.Focus()

    End Sub

    ''' <summary>
    ''' Captures the current plan before the base OnShown runs. Add stays disabled unless unit
    ''' access allows it and the presenter also permits adding for this participant header.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        _currentitem = CurrentBoundItem
        MyBase.OnShown(e)

        If Not CurrentBoundItem Is Nothing Then
            Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
            If CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
                _ownPlanDate = CurrentBoundItem.RecordedDt.Date
            End If
        End If

        Me.NavigatorControl.NavigatorAddIsEnabled = _canAdd AndAlso _presenter.AddEnabledForParticipantHeader()

    End Sub

    ''' <summary>
    ''' Set the Care Plan tab information
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ParticipantHeaderCurrentChanged()
        ' On a participant change the first plan in the list drives the edit/delete check; with no
        ' plans only unit access applies.
        If Not CurrentParticipant Is Nothing AndAlso CurrentParticipant.cParticipantCarePlanList.Count > 0 Then
            _currentitem = CurrentParticipant.cParticipantCarePlanList(0)
            SetSecurity()
        Else
            _currentitem = Nothing
            SetSecurity()
        End If

    End Sub

    ''' <summary>
    ''' Combines unit access for "ED Care Plan - Participant" with a per-record rule. Missing access
    ''' denies add, edit and delete.
    ''' </summary>
    Protected Overrides Sub SetSecurity()
        Dim unitAccess As IUnitAccess = _presenter.GetAccess("ED Care Plan - Participant")

        If Not unitAccess Is Nothing Then
            _canAdd = unitAccess.CanAdd
            _canEdit = unitAccess.CanEdit
            _canDelete = unitAccess.CanDelete
        Else
            _canAdd = False
            _canEdit = False
            _canDelete = False
        End If

        ' Only the author may edit or delete, and only within SysParamCarePlanDays of the local
        ' insert date. Example: with 3 days and a plan inserted on day 10, edits are allowed
        ' through day 13 and blocked from day 14.
        If Not _currentitem Is Nothing Then
            If _currentitem.InsertStfpID <> _presenter.GetUserId() OrElse Date.Now.Date > DateAdd(DateInterval.Day, _presenter.SysParamCarePlanDays, _currentitem.InsertDt.ToLocalTime()).Date Then
                _canEdit = False
                _canDelete = False
            End If
        End If

        ' View-only users cannot copy goals, whatever other code enabled before.
        If Not unitAccess Is Nothing AndAlso Not unitAccess.CanEdit AndAlso unitAccess.CanView Then

            Me.llbCopyGoals.Enabled = False

        End If
        ' The base applies the _canAdd, _canEdit and _canDelete flags set above.
        MyBase.SetSecurity()
    End Sub

    ''' <summary>
    ''' Regenerates the automatic subjective, objective and assessment sections for the plan's
    ''' recorded date, plus topics, pamphlets and referrals. Fields entered by staff are not
    ''' touched. The editor is then rebound without changing its edit state.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If Not CurrentBoundItem Is Nothing Then
            If CurrentBoundParticipant.cParticipantCarePlanList.Count > 0 Then
                With CurrentBoundItem
                    Dim recordedDate As DateTimeOffset = CurrentBoundItem.RecordedDt
                    .SSystemSup = _presenter.CreateSubjective(recordedDate.DateTime)
                    .OSystemSup = _presenter.CreateObjective(recordedDate.DateTime)
                    .ASystemSup = _presenter.CreateAssessment(recordedDate.DateTime)
                    .topicval = _presenter.CreateTopics()
                    .Pamval = _presenter.CreatePamphlets()
                    .Refval = _presenter.CreateReferrals()

                End With

            End If
        End If

        bindValues(False)
    End Sub

    ''' <summary>
    ''' With history expanded this prints the last plan in the bound list, otherwise the current
    ''' one. An empty list in history mode prints the blank plan created here.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click


        Dim cp As New cParticipantCarePlan

        If Me.chkExpandHistory.Checked Then
            If Me.CParticipantCarePlanListBindingSource.List.Count > 0 Then
                Dim c As Integer = Me.CParticipantCarePlanListBindingSource.List.Count
                cp = CParticipantCarePlanListBindingSource.List(c - 1)
            End If
        Else
            cp = Me.CurrentBoundItem
        End If


        _presenter.LoadCarePlanPrintPopup(cp)

    End Sub

    Private Sub llbCopyGoals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles llbCopyGoals.Click

        _presenter.LoadCopyGoalsPopup()

    End Sub
    ''' <summary>
    ''' Toggles between the single bound editor and a read-only history of all plans. Checking fills
    ''' pnlView with one header and one editor per plan, sorted by recorded date, and locks
    ''' navigation and update. Unchecking removes and disposes those controls and brings back the
    ''' bound editor. Both paths end by adjusting labels and navigator text.
    ''' </summary>
    Private Sub chkExpandHistory_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExpandHistory.CheckedChanged

        Dim SortedCarePlan As New ClientList(Of cParticipantCarePlan)

        If chkExpandHistory.Checked Then
            btnPrint.Enabled = True
            cpcareplaneditor.Visible = False
            ' Sorts a copy so the participant's bound list keeps its order.
            SortedCarePlan.AddRange(CurrentBoundParticipant.cParticipantCarePlanList)
            SortedCarePlan.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Ascending)

            Dim iCarePlanNotes As Integer = 0
            For Each oCarePlan As cParticipantCarePlan In SortedCarePlan
                Dim ucParticipantCarePlanHeader As New CarePlanEditorParticipantHeader
                ucParticipantCarePlanHeader.Dock = DockStyle.Top
                iCarePlanNotes += 1
                ' The newest plan, last after the ascending sort, is labelled "Current" instead of
                ' showing its date.
                If iCarePlanNotes = SortedCarePlan.Count Then
                    ucParticipantCarePlanHeader.RecordDt = "Current"
                Else
                    ucParticipantCarePlanHeader.RecordDt = oCarePlan.RecordedDt.ToString("MM/dd/yyyy")
                End If

                ucParticipantCarePlanHeader.StaffMember = _presenter.GetUserNamebyguid(oCarePlan.InsertStfpID)


                Dim ucParticipantCarePlan As New CarePlanEditorParticipant
                ' Named by plan ID so these controls differ from cpcareplaneditor, which the
                ' unchecked branch keeps by name.
                ucParticipantCarePlan.Name = oCarePlan.ID.ToString
                ucParticipantCarePlan.Dock = DockStyle.Top
                ucParticipantCarePlan.SubjectiveAuto = oCarePlan.SSystemSup
                ucParticipantCarePlan.SubjectiveUser = oCarePlan.SSystemSupUser
                ucParticipantCarePlan.ObjectiveAuto = oCarePlan.OSystemSup
                ucParticipantCarePlan.ObjectiveUser = oCarePlan.OSystemSupUser
                ucParticipantCarePlan.AssessmentAuto = oCarePlan.ASystemSup
                ucParticipantCarePlan.AssessmentUser = oCarePlan.ASystemSupUser
                ucParticipantCarePlan.Plan = oCarePlan.PSystemSupUser
                ucParticipantCarePlan.Topics = oCarePlan.topicval
                ucParticipantCarePlan.Pamphlets = oCarePlan.Pamval
                ucParticipantCarePlan.Referrals = oCarePlan.Refval
                ucParticipantCarePlan.Goal1 = oCarePlan.Goal1
                ucParticipantCarePlan.Goal2 = oCarePlan.Goal2
                ucParticipantCarePlan.Goal3 = oCarePlan.Goal3
                ucParticipantCarePlan.CounselingEducation = oCarePlan.CESystemSupUser

                ucParticipantCarePlan.MakeReadOnly(True)
                ' With DockStyle.Top, later-added controls dock above earlier ones, so each header
                ' lands above its editor and newer plans appear above older ones.
                Me.pnlView.Controls.Add(ucParticipantCarePlan)
                Me.pnlView.Controls.Add(ucParticipantCarePlanHeader)
            Next

            NavigatorControl.EnableNavigation = False
            bngPrimary.EnableNavigation = False
            btnUpdate.Enabled = False
            NavigatorControl.Refresh()

        Else
            NavigatorControl.Refresh()
            ' Removes every control except the bound editor. Index 0 is taken unless it is the
            ' editor, then index 1, until the editor is the only one left. Each removed control is
            ' disposed because removal alone does not free it.
            Do While pnlView.Controls.Count <> 1
                Dim iControlIndex As Integer = 0
                If pnlView.Controls(iControlIndex).Name.Equals(cpcareplaneditor.Name) Then
                    iControlIndex += 1
                End If
                Dim historyControl As Control = pnlView.Controls(iControlIndex)
                pnlView.Controls.RemoveAt(iControlIndex)
                historyControl.Dispose()
            Loop
            cpcareplaneditor.Visible = True
            NavigatorControl.EnableNavigation = True
            NavigatorControl.NavigatorEditIsEnabled = True
            bngPrimary.EnableNavigation = True

        End If

        MakeReadOnlyControl(True)

        If chkExpandHistory.Checked Then
            llbCopyGoals.Enabled = False
            lblStaffMemberData.Text = ""
            ' Navigator text becomes this empty property, so no date appears while the history is
            ' shown; unchecking goes back to FormattedDate.
            CurrentBoundItem.recordednull = ""

            NavigatorControl.DisplayMember = "recordednull"
            NavigatorControl.Refresh()
            NavigatorControl.NavigatorEditIsEnabled = False
            NavigatorControl.NavigatorDeleteIsEnabled = False
        Else
            llbCopyGoals.Enabled = True
            NavigatorControl.DisplayMember = "FormattedDate"
            NavigatorControl.Refresh()
            If CurrentBoundItem IsNot Nothing Then
                Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
                If CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
                    _ownPlanDate = CurrentBoundItem.RecordedDt.Date
                End If
            End If

        End If
        btnPrint.Enabled = True
        chkExpandHistory.Enabled = True


    End Sub
    ''' <summary>
    ''' Switches the current plan to edit mode and validates it at once. An invalid plan blocks
    ''' navigation, history, print and copy-goals until bsCarePlan_ListChanged finds it valid.
    ''' Delete stays enabled so an unwanted edit can be dropped.
    ''' </summary>
    Protected Overrides Sub OnEditItemClick()


        SetFocus()
        MyBase.OnEditItemClick()
        Me.MakeReadOnlyControl(False)
        _navigating = False
        Dim isValid As Boolean = _presenter.Validate(CurrentBoundItem, _navigating)

        Me.bngPrimary.EnableNavigation = isValid
        Me.NavigatorControl.EnableNavigation = isValid
        Me.NavigatorControl.NavigatorDeleteIsEnabled = True

        Me.chkExpandHistory.Enabled = isValid
        Me.btnPrint.Enabled = isValid
        Me.llbCopyGoals.Enabled = isValid
        Me.cpcareplaneditor.Focus()
        Me.cpcareplaneditor.SetFocusSubjective()
    End Sub

    ''' <summary>
    ''' Moving to another plan always goes back to read-only and navigation mode.
    ''' </summary>
    Protected Overrides Sub OnMoveNextItemClick()

        SetFocus()
        MyBase.OnMoveNextItemClick()
        Me.MakeReadOnlyControl(True)
        _navigating = True


    End Sub

    Protected Overrides Sub OnMovePreviousItemClick()

        SetFocus()
        MyBase.OnMovePreviousItemClick()
        Me.MakeReadOnlyControl(True)

        _navigating = True


    End Sub

    ''' <summary>
    ''' Edit and Delete are enabled only when the current participant has at least one plan; the
    ''' staff label follows the selected plan.
    ''' </summary>
    Public Sub comboval(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.cboNavigatorSelectedIndexChanged
        If Not DirectCast(Me.bsParticipant.Current, cParticipant) Is Nothing Then
            If DirectCast(Me.bsParticipant.Current, cParticipant).cParticipantCarePlanList.Count > 0 Then
                Me.NavigatorControl.NavigatorEditIsEnabled = True
                Me.NavigatorControl.NavigatorDeleteIsEnabled = True
            Else
                Me.NavigatorControl.NavigatorEditIsEnabled = False
                Me.NavigatorControl.NavigatorDeleteIsEnabled = False
            End If
        End If

        If CurrentBoundItem IsNot Nothing Then
            Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
            If CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
                _ownPlanDate = CurrentBoundItem.RecordedDt.Date
            End If
        End If
    End Sub

    ''' <summary>
    ''' The new plan itself is built in the AddingNew handler; here the editor is only unlocked.
    ''' </summary>
    Protected Overrides Sub OnAddNewItemClick()

        MyBase.OnAddNewItemClick()
        Me.MakeReadOnlyControl(False)

    End Sub

    ''' <summary>
    ''' Asks for confirmation and removes the current plan. Saved plans are also added to the
    ''' participant's deleted list; new, unsaved ones are just dropped. Returns True only if the
    ''' user confirmed.
    ''' </summary>
    Protected Overrides Function DeleteItem() As Boolean
        Dim blnResult As Boolean = False
        If _presenter.Participant.cParticipantCarePlanList.Count > 0 Then
            blnResult = _presenter.DeletionConfirm()
            If blnResult Then
                If Not CurrentBoundItem.isNew Then
                    DirectCast(Me.bsParticipant.Current, cParticipant).cParticipantCarePlanDeletedList.Add(CurrentBoundItem)
                End If
                ' Set before RemoveCurrent so the list change it raises is not validated.
                _navigating = True
                Me.CParticipantCarePlanListBindingSource.RemoveCurrent()
                _presenter.ClearErrorMessages()

                Me.MakeReadOnlyControl(True)

            End If
        End If

        ' After removal the next current plan, if any, drives security and the staff label.
        If CurrentBoundItem IsNot Nothing Then
            _currentitem = CurrentBoundItem

            If CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
                _ownPlanDate = CurrentBoundItem.RecordedDt.Date
            End If

            Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
        Else
            Me.lblStaffMemberData.Text = ""
            _currentitem = Nothing
        End If

        Return blnResult
    End Function

    ''' <summary>
    ''' Returns the participant at the current position, or Nothing when bsParticipant has no
    ''' position.
    ''' </summary>
    Public ReadOnly Property CurrentBoundParticipant() As cParticipant Implements ICarePlanParticipant.CurrentBoundParticipant
        Get
            _currPart = Nothing
            If bsParticipant.Position >= 0 Then

                _currPart = CType(bsParticipant.Current, cParticipant)

            End If

            Return _currPart
        End Get
    End Property

    ''' <summary>
    ''' Returns the plan at the current position only when that position lies inside the list, else
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property CurrentBoundItem() As cParticipantCarePlan Implements ICarePlanParticipant.CurrentBoundItem
        Get
            _currCarePlan = Nothing
            ' Mono can still hold the old position while a new list is bound; .NET never does.
            If Not Me.CParticipantCarePlanListBindingSource Is Nothing AndAlso Me.CParticipantCarePlanListBindingSource.Position > -1 AndAlso Me.CParticipantCarePlanListBindingSource.Position < Me.CParticipantCarePlanListBindingSource.Count Then
                If Not (Me.CParticipantCarePlanListBindingSource.Current Is Nothing) Then
                    _currCarePlan = CType(Me.CParticipantCarePlanListBindingSource.Current, cParticipantCarePlan)
                End If
            End If

            Return _currCarePlan
        End Get
    End Property

    ''' <summary>
    ''' Moves to the first plan and refreshes the bound controls in read-only mode.
    ''' </summary>
    Public Sub SetBindingSource() Implements ICarePlanParticipant.SetBindingSource
        Me.CParticipantCarePlanListBindingSource.MoveFirst()
        Me.CParticipantCarePlanListBindingSource.ResetBindings(False)
        Me.MakeReadOnlyControl(True)

    End Sub


    ''' <summary>
    ''' Builds the new plan through the presenter, stamps the current user as author and adds it to
    ''' the participant's list directly. Setting e.NewObject makes the binding source use this same
    ''' object. The form then moves to it, unlocks the editor and validates it so navigation stays
    ''' blocked until required fields are filled.
    ''' </summary>
    Private Sub CParticipantCarePlanListBindingSource_AddingNew(ByVal sender As System.Object, ByVal e As System.ComponentModel.AddingNewEventArgs) Handles CParticipantCarePlanListBindingSource.AddingNew
        ' Suppresses validation while the list and position change during the add.
        _navigating = True
        Dim cpc As cParticipantCarePlan = _presenter.CreateCarePlan
        cpc.InsertStfpID = _presenter.GetUserId()
        CType(Me.bsParticipant.Current, cParticipant).cParticipantCarePlanList.Add(cpc)
        e.NewObject = cpc

        Me.CParticipantCarePlanListBindingSource.ResetBindings(False)
        ' The BFPC label is shown only on the first plan, and only when the presenter data has a
        ' non-empty BFPC_ID that resolves to a record.
        If Me.CParticipantCarePlanListBindingSource.Position = 0 Then
            If Not _presenter.Data Is Nothing Then
                If _presenter.Data.BFPC_ID.HasValue Then
                    If Not _presenter.Data.BFPC_ID.Value = Guid.Empty Then
                        Dim objBFPC As TALMEBEX.BFPCController.Interface.BusinessEntities.cBFPCReadOnly = _presenter.GetBFPC(_presenter.Data.BFPC_ID.Value)

                        If Not objBFPC Is Nothing Then
                            Me.lblBFPC.Visible = True
                            Me.lblBFPC.Text = "BF PC:    " & objBFPC.FirstName & " " & objBFPC.LastName
                        Else
                            Me.lblBFPC.Visible = False
                        End If
                    Else
                        Me.lblBFPC.Visible = False
                    End If
                End If
            End If
        End If

        Me.CParticipantCarePlanListBindingSource.MoveLast()


        Me.MakeReadOnlyControl(False)
        SetFocus()
        Me.lblStaffMemberData.Text = _presenter.GetUserName()
        Me.lblBFPC.Visible = True
        SetFocus()
        Me.btnPrint.Enabled = True
        Me.chkExpandHistory.Enabled = True
        Me.llbCopyGoals.Enabled = True

        ' Editing now begins, so list changes after this point are validated.
        _navigating = False
        Dim isValid As Boolean = _presenter.Validate(CType(e.NewObject, cParticipantCarePlan), _navigating)
        Me.NavigatorControl.EnableNavigation = isValid
        Me.NavigatorControl.NavigatorDeleteIsEnabled = True
        Me.bngPrimary.EnableNavigation = isValid
        Me.chkExpandHistory.Enabled = isValid
        Me.btnPrint.Enabled = isValid
        Me.llbCopyGoals.Enabled = isValid
        ' A valid plan moves focus to print; otherwise focus goes to the subjective field for
        ' entry.
        If (isValid) Then
            btnPrint.Focus()
        Else
            Me.cpcareplaneditor.Focus()
            cpcareplaneditor.SetFocusSubjective()
        End If


    End Sub


    ''' <summary>
    ''' Resets the labels for the new current plan, rebinds the editor read-only and recalculates
    ''' edit/delete rights for it.
    ''' </summary>
    Private Sub CParticipantCarePlanListBindingSource_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CParticipantCarePlanListBindingSource.PositionChanged
        ' Mono raises PositionChanged inside InitializeComponent, before the presenter is injected;
        ' .NET does not. Likewise in bsParticipant_PositionChanged.
        If _presenter Is Nothing Then Exit Sub
        Me.lblStaffMemberData.Text = ""
        lblBFPC.Visible = False
        If Me.CParticipantCarePlanListBindingSource.Position = 0 Then
            If Not _presenter.Data Is Nothing Then
                If _presenter.Data.BFPC_ID.HasValue Then
                    If Not _presenter.Data.BFPC_ID.Value = Guid.Empty Then
                        Dim objBFPC As TALMEBEX.BFPCController.Interface.BusinessEntities.cBFPCReadOnly = _presenter.GetBFPC(_presenter.Data.BFPC_ID.Value)

                        If Not objBFPC Is Nothing Then
                            Me.lblBFPC.Visible = True
                            Me.lblBFPC.Text = "BF PC:    " & objBFPC.FirstName & " " & objBFPC.LastName
                        Else
                            Me.lblBFPC.Visible = False
                        End If
                    Else
                        Me.lblBFPC.Visible = False
                    End If
                End If
            End If

        End If

        If CurrentBoundItem IsNot Nothing Then
            Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
        End If

        If CurrentBoundItem IsNot Nothing Then
            _currentitem = CurrentBoundItem
        Else
            _currentitem = Nothing
            ' .NET also raises CurrentItemChanged when the list becomes empty; Mono does not.
            DisplayCertificationCategory()
        End If

        ' Rebinding on every move keeps the editor showing the new current plan in read-only mode.
        bindValues(True)
        SetSecurity()


    End Sub


    ''' <summary>
    ''' Changing participant drops any edit mode and error messages, then rebinds and reapplies
    ''' security for the new participant's current plan.
    ''' </summary>
    Private Sub bsParticipant_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsParticipant.PositionChanged
        If _presenter Is Nothing Then Exit Sub
        MakeReadOnlyControl(True)
        _navigating = True
        _presenter.ClearErrorMessages()
        If bsParticipant.Current IsNot Nothing Then


            MakeReadOnlyControl(True)

            If CurrentBoundItem IsNot Nothing Then
                Me.lblStaffMemberData.Text = _presenter.GetUserNamebyguid(CurrentBoundItem.InsertStfpID)
            End If

        End If
        bindValues(True)
        SetSecurity()
    End Sub
    ''' <summary>
    ''' Validates the current plan while the user edits, for an added new plan or any item change,
    ''' and enables navigation and related controls only when it is valid. Changes made while
    ''' navigating or with validation off are ignored.
    ''' </summary>
    Private Sub bsCarePlan_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bsCarePlan.ListChanged
        If _navigtorCtlUpdating Then
            Exit Sub
        End If

        If Not _presenter Is Nothing AndAlso (_enableValidate And Not _navigating) Then
            If (e.ListChangedType = ListChangedType.ItemAdded AndAlso Not CurrentBoundItem Is Nothing AndAlso CurrentBoundItem.isNew) OrElse e.ListChangedType = ListChangedType.ItemChanged Then
                ' Saves the focused editor field so focus can go back to it after the enable
                ' toggles, which may move focus.
                Dim ctl As Control = Nothing
                If cpcareplaneditor.ActiveControl IsNot Nothing Then
                    ctl = cpcareplaneditor.ActiveControl
                End If

                Dim isValid As Boolean = _presenter.Validate(CurrentBoundItem, _navigating)
                _navigtorCtlUpdating = True
                Me.bngPrimary.EnableNavigation = isValid
                Me.NavigatorControl.EnableNavigation = isValid
                Me.NavigatorControl.NavigatorDeleteIsEnabled = True
                Me.chkExpandHistory.Enabled = isValid
                _navigtorCtlUpdating = False
                Me.btnPrint.Enabled = isValid
                Me.llbCopyGoals.Enabled = isValid
                If Not ctl Is Nothing Then
                    Me.cpcareplaneditor.Focus()
                    ctl.Focus()
                End If
            End If
        End If

        _navigtorCtlUpdating = True
        If Not CurrentBoundItem Is Nothing AndAlso CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
            _ownPlanDate = CurrentBoundItem.RecordedDt.Date
        End If
        _navigtorCtlUpdating = False

    End Sub

    ''' <summary>
    ''' Keeps the stored own-plan date and the certification label in step with the current plan.
    ''' </summary>
    Private Sub CParticipantCarePlanListBindingSource_CurrentItemChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CParticipantCarePlanListBindingSource.CurrentItemChanged
        _navigtorCtlUpdating = True
        If Not CurrentBoundItem Is Nothing AndAlso CurrentBoundItem.InsertStfpID = _presenter.GetUserId() Then
            _ownPlanDate = CurrentBoundItem.RecordedDt.Date
        End If
        _navigtorCtlUpdating = False
        DisplayCertificationCategory()
    End Sub

    ''' <summary>
    ''' While editing outside history mode, a blank or whitespace-only editor text disables print,
    ''' copy-goals and history. This handler never re-enables them; validation does.
    ''' </summary>
    Private Sub cpCarePlanEditor_txtGoal1Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cpcareplaneditor.txtGoal1Changed
        If Not Me._navigating Then
            If Not chkExpandHistory.Checked Then
                If String.IsNullOrEmpty(cpcareplaneditor.Text) Then
                    btnPrint.Enabled = False
                    llbCopyGoals.Enabled = False
                    chkExpandHistory.Enabled = False
                ElseIf String.IsNullOrEmpty(cpcareplaneditor.Text.Trim()) Then
                    btnPrint.Enabled = False
                    llbCopyGoals.Enabled = False
                    chkExpandHistory.Enabled = False
                End If
            End If
        End If
    End Sub

    Public Sub BindParticipantHeaderData() Implements ICarePlanParticipant.BindParticipantHeaderData
        MyBase.BindParticipantData()
    End Sub

    ''' <summary>
    ''' Stops list-change events and drops the reference so bsCarePlan_ListChanged no longer runs
    ''' while the view closes.
    ''' </summary>
    Private Sub PrepareToClose() Implements ICarePlanParticipant.PrepareToClose
        If Not bsCarePlan Is Nothing Then
            bsCarePlan.RaiseListChangedEvents = False
            bsCarePlan = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shows the certification category only for infants and children with a current plan, taken
    ''' for that plan's recorded date; otherwise both labels are cleared.
    ''' </summary>
    Private Sub DisplayCertificationCategory()

        If CurrentParticipant IsNot Nothing AndAlso Not CurrentBoundItem Is Nothing AndAlso (CurrentParticipant.IsInfant OrElse CurrentParticipant.IsChild) Then
            Dim certCatCode As String
            certCatCode = CurrentParticipant.DisplayCertificationCategory(CurrentBoundItem.RecordedDt.DateTime)
            If String.IsNullOrEmpty(certCatCode) Then
                lblCertCategory.Text = String.Empty
                lblCertCategoryData.Text = String.Empty
            Else
                lblCertCategory.Text = "Certification Category:"
                lblCertCategoryData.Text = certCatCode
            End If

        Else
            lblCertCategory.Text = String.Empty
            lblCertCategoryData.Text = String.Empty
        End If

    End Sub

#End Region

End Class
