Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services

Namespace [Interface]

    ''' <summary>
    ''' Base of the clinic services presenters: the view, the save command, messages, prompts
    ''' and the user's rights.
    ''' </summary>
    Public MustInherit Class ClinicServicePresenter(Of TView)

        <EventPublication("ShowMessages", PublicationScope.Global)>
        Public Event ShowMessages As EventHandler(Of EventArgs(Of ClientList(Of cErrorMessage)))

        Public Property View As TView

        <ServiceDependency()>
        Public Property WorkItem As WorkItem

        Private ReadOnly Property DataModule() As IClinicServicesDataModuleService
            Get
                Return WorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
            End Get
        End Property

        ''' <summary>
        ''' Called by the view once it is loaded: the family is bound, then the view updated.
        ''' </summary>
        Public Overridable Sub OnViewReady()
            OnRefreshFamily()
            UpdateViewData()
        End Sub

        Protected MustOverride Sub OnRefreshFamily()

        Protected MustOverride Sub UpdateViewData()

        Protected Overridable Sub PrepareToClose()
        End Sub

        Protected MustOverride Function Save() As Boolean

        Protected Overridable Sub EndSave(ByVal isdone As Boolean)
        End Sub

        ''' <summary>
        ''' The shell's Save command.
        ''' </summary>
        <EventSubscription("Save", Thread:=ThreadOption.UserInterface)>
        Public Sub OnSave(ByVal sender As Object, ByVal e As System.EventArgs)
            EndSave(Save())
        End Sub

        ''' <summary>
        ''' Another clinic services area opens (e.Data1); e.Data2 tells that this view closes.
        ''' </summary>
        <EventSubscription("ChangingCSUIArea", Thread:=ThreadOption.UserInterface)>
        Public Overridable Sub OnChangingCSUIArea(ByVal sender As Object, ByVal e As EventArgs(Of String, Boolean))
            If e.Data2 Then OnCloseView()
        End Sub

        Public Overridable Sub OnCloseView()
            PrepareToClose()
        End Sub

        Protected Function SaveBenefitFamily() As Boolean
            Return DataModule.SaveBenefitFamily()
        End Function

        Protected Sub DisplayErrorMessages(ByVal messages As ClientList(Of cErrorMessage))
            RaiseEvent ShowMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(messages))
        End Sub

        ''' <summary>
        ''' Before output is made from saved data: with unsaved changes the user is asked to
        ''' save them first. True when there is nothing unsaved or the save went through.
        ''' </summary>
        Protected Function CheckAndSaveForUIOutputPrompt() As Boolean
            If Not DataModule.HasChanges() Then Return True
            If MessageBox.Show("There are unsaved changes. Save them first?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
            Dim saved As Boolean = Save()
            EndSave(saved)
            Return saved
        End Function

        Protected Function ConfirmDeletion(ByVal itemName As String) As Boolean
            Return MessageBox.Show("Delete this " & itemName & "?", "Confirm Deletion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        End Function

        ''' <summary>
        ''' An infant is certified as a child from 11 months of age on asOf, counted from the
        ''' due date instead of the birth date when correctedAge is set.
        ''' </summary>
        Protected Function DetermineCertificationFor11MonthOld(ByVal asOf As Date, ByVal correctedAge As Boolean, ByVal participant As cParticipant) As Boolean
            Return participant.IsCertifiedAsChild(asOf, correctedAge)
        End Function

        Public Function GetAccess(ByVal unitName As String) As IUnitAccess
            Return WorkItem.Services.Get(Of ILoginService)(True).GetUnitAccess(unitName)
        End Function

        ''' <summary>
        ''' Adding needs a participant selected in the header.
        ''' </summary>
        Public Function AddEnabledForParticipantHeader() As Boolean
            Return DataModule.CurrentParticipant IsNot Nothing
        End Function

    End Class

End Namespace
