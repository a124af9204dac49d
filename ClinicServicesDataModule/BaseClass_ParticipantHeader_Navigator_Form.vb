Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Control

''' <summary>
''' Base of the participant screens: a header naming the participant selected with the
''' participant navigator (bngPrimary), and a record navigator (baseNavigatorUserControl) whose
''' buttons call the overridable hooks. The screen is shown inside the shell (TopLevel False).
''' </summary>
Public MustInherit Class BaseClass_ParticipantHeader_Navigator_Form
    Inherits Form

    Protected WithEvents bsParticipant As BindingSource
    Protected WithEvents bngPrimary As New PrimaryBindingNavigator
    Protected WithEvents pnlHeader As New Panel
    Protected WithEvents ttpLabels As New ToolTip
    Protected WithEvents lblFMInd As New Label With {.Text = "FM"}
    Protected WithEvents lblFosterInd As New Label With {.Text = "FC"}
    Protected WithEvents lblHighRiskInd As New Label With {.Text = "HR"}
    Protected WithEvents lblSpecialNeedsInd As New Label With {.Text = "SN"}
    Protected WithEvents lblInterpreterInd As New Label With {.Text = "INT"}
    Protected WithEvents lblMiscarriageInd As New Label With {.Text = "M"}
    Protected WithEvents baseNavigatorUserControl As New NavigatorUserControl
    Protected WithEvents lblmodifiedDate As New Label
    Protected WithEvents lblModifiedUser As New Label
    Protected WithEvents txtFocus As New TextBox
    Protected _canAdd As Boolean
    Protected _canEdit As Boolean
    Protected _canDelete As Boolean
    ''' <summary>
    ''' True while a record is added or edited.
    ''' </summary>
    Protected _enableValidate As Boolean
    Private ReadOnly lblHeaderText As New Label
    Private ReadOnly lblParticipant As New Label

    Public Sub New()
        ' Typed before it is assigned, so the derived screen's handlers see no event yet and its
        ' Designer can bind to the participants' lists.
        Dim participants As New BindingSource
        participants.DataSource = GetType(cParticipant)
        bsParticipant = participants
        ' Mono keeps the record position when the next participant's records are bound, even past
        ' their end; .NET starts them at the first record. Added before the derived screen binds
        ' its records, this handler moves them to the first record before they are rebound.
        AddHandler participants.CurrencyManager.CurrentChanged, AddressOf ParticipantMoving

        AutoScaleMode = AutoScaleMode.Font
        bngPrimary.BindingSource = bsParticipant
        bngPrimary.Dock = DockStyle.Top
        pnlHeader.SetBounds(0, 28, 800, 48)
        lblHeaderText.SetBounds(6, 4, 400, 18)
        lblHeaderText.Font = New Font(Font, FontStyle.Bold)
        lblParticipant.SetBounds(6, 24, 480, 18)
        pnlHeader.Controls.AddRange(New Control() {lblHeaderText, lblParticipant})
        Dim x As Integer = 500
        For Each indicator As Label In New Label() {lblFMInd, lblFosterInd, lblHighRiskInd, lblSpecialNeedsInd, lblInterpreterInd, lblMiscarriageInd}
            indicator.SetBounds(x, 24, 36, 18)
            indicator.ForeColor = Color.DarkRed
            pnlHeader.Controls.Add(indicator)
            x += 40
        Next
        baseNavigatorUserControl.Location = New Point(97, 82)
        lblmodifiedDate.SetBounds(668, 84, 130, 16)
        lblModifiedUser.SetBounds(668, 102, 130, 16)
        txtFocus.SetBounds(-200, -200, 10, 20)
        Controls.AddRange(New Control() {pnlHeader, baseNavigatorUserControl, lblmodifiedDate, lblModifiedUser, txtFocus, bngPrimary})
    End Sub

    ''' <summary>
    ''' The family's data, handed in by the Composite UI builder.
    ''' </summary>
    <ServiceDependency()>
    Public Property DataModule As IClinicServicesDataModuleService

    Public Property HeaderText() As String
        Get
            Return lblHeaderText.Text
        End Get
        Set(ByVal value As String)
            lblHeaderText.Text = value
            Text = value
        End Set
    End Property

    Protected ReadOnly Property NavigatorControl() As NavigatorUserControl
        Get
            Return baseNavigatorUserControl
        End Get
    End Property

    Protected ReadOnly Property CurrentParticipant() As cParticipant
        Get
            Return CType(bsParticipant.Current, cParticipant)
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        BindParticipantData()
        AddHandler bsParticipant.CurrentChanged, AddressOf ParticipantChanged
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
        ParticipantHeaderCurrentChanged()
    End Sub

    ''' <summary>
    ''' Lists the family's participants (once) and shows the current one in the header.
    ''' </summary>
    Protected Sub BindParticipantData()
        If bsParticipant.Count = 0 Then
            For Each familyParticipant As cParticipant In DataModule.BenefitFamily.cParticipantList
                bsParticipant.Add(familyParticipant)
            Next
            bsParticipant.ResetBindings(True)
        End If
        Dim participant As cParticipant = CurrentParticipant
        lblParticipant.Text = String.Empty
        If participant IsNot Nothing Then
            lblParticipant.Text = participant.FamilyMember().FullNameFirstNameFirst & "   " & participant.BirthDt.ToString("MM/dd/yyyy")
            If participant.CurrentParticipantType IsNot Nothing Then lblParticipant.Text &= "   " & participant.CurrentParticipantType.Category
        End If
        lblFMInd.Visible = participant IsNot Nothing AndAlso participant.FarmersMarketIn
        lblFosterInd.Visible = participant IsNot Nothing AndAlso participant.FosterChildIn
        lblHighRiskInd.Visible = participant IsNot Nothing AndAlso participant.HighRiskIn
        lblSpecialNeedsInd.Visible = participant IsNot Nothing AndAlso participant.SpecialNeedsIn
        lblInterpreterInd.Visible = participant IsNot Nothing AndAlso participant.InterpreterNeededIn
        lblMiscarriageInd.Visible = participant IsNot Nothing AndAlso participant.MiscarriageIn
    End Sub

    Private Sub ParticipantChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        DataModule.CurrentParticipant = CurrentParticipant
        BindParticipantData()
        ParticipantHeaderCurrentChanged()
    End Sub

    Private Sub ParticipantMoving(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim records As BindingSource = baseNavigatorUserControl.BindingSource
        If records IsNot Nothing AndAlso records.Position > 0 Then records.Position = 0
    End Sub

    ''' <summary>
    ''' Called when another participant is selected in the header.
    ''' </summary>
    Protected MustOverride Sub ParticipantHeaderCurrentChanged()

    ''' <summary>
    ''' Read-only, the user may move between participants and records; editing, not.
    ''' </summary>
    Protected Overridable Sub MakeReadOnly(ByVal value As Boolean)
        _enableValidate = Not value
        bngPrimary.EnableNavigation = value
        baseNavigatorUserControl.EnableNavigation = value
    End Sub

    ''' <summary>
    ''' Applies the add, edit and delete rights to the record navigator.
    ''' </summary>
    Protected Overridable Sub SetSecurity()
        baseNavigatorUserControl.NavigatorAddIsEnabled = _canAdd
        baseNavigatorUserControl.NavigatorEditIsEnabled = _canEdit AndAlso baseNavigatorUserControl.BindingSource.Count > 0
        baseNavigatorUserControl.NavigatorDeleteIsEnabled = _canDelete AndAlso baseNavigatorUserControl.BindingSource.Count > 0
    End Sub

    Protected Overridable Sub OnAddNewItemClick()
        Dim records As BindingSource = baseNavigatorUserControl.BindingSource
        Dim count As Integer = records.Count
        Dim allowNew As Boolean = records.AllowNew
        records.AllowNew = True
        records.AddNew()
        ' Mono adds the record again that the AddingNew handler already added.
        If records.Count > count + 1 Then records.RemoveAt(records.Count - 1)
        records.RaiseListChangedEvents = False
        records.AllowNew = allowNew
        records.RaiseListChangedEvents = True
        _enableValidate = True
    End Sub

    Protected Overridable Sub OnEditItemClick()
        _enableValidate = True
    End Sub

    Protected Overridable Sub OnMoveNextItemClick()
        baseNavigatorUserControl.BindingSource.MoveNext()
    End Sub

    Protected Overridable Sub OnMovePreviousItemClick()
        baseNavigatorUserControl.BindingSource.MovePrevious()
    End Sub

    ''' <summary>
    ''' Deletes the current record; True when it was deleted.
    ''' </summary>
    Protected MustOverride Function DeleteItem() As Boolean

    Private Sub baseNavigatorUserControl_AddNewItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.AddNewItemClick
        OnAddNewItemClick()
    End Sub

    Private Sub baseNavigatorUserControl_EditItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.EditItemClick
        OnEditItemClick()
    End Sub

    ''' <summary>
    ''' After a deletion the record now current is shown read-only, with its own rights.
    ''' </summary>
    Private Sub baseNavigatorUserControl_DeleteItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.DeleteItemClick
        If DeleteItem() Then
            MakeReadOnly(True)
            SetSecurity()
        End If
    End Sub

    ''' <summary>
    ''' The rights are worked out again for the record moved to.
    ''' </summary>
    Private Sub baseNavigatorUserControl_MoveNextItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.MoveNextItemClick
        OnMoveNextItemClick()
        SetSecurity()
    End Sub

    Private Sub baseNavigatorUserControl_MovePreviousItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.MovePreviousItemClick
        OnMovePreviousItemClick()
        SetSecurity()
    End Sub

End Class
