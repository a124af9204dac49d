Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services

''' <summary>
''' Holds the loaded family and loads and saves it through the clinic server.
''' </summary>
Public Class ClinicServicesDataModuleService
    Implements IClinicServicesDataModuleService

    Private ReadOnly _server As IBenefitFamilyService
    ''' <summary>
    ''' Stays Nothing until LoadBenefitFamily runs, and SaveBenefitFamily and HasChanges read it
    ''' without a check, so a family must be loaded before either is called.
    ''' </summary>
    Private _family As cBenefitFamily

    Public Sub New(ByVal server As IBenefitFamilyService)
        _server = server
    End Sub

    Public ReadOnly Property BenefitFamily() As cBenefitFamily Implements IClinicServicesDataModuleService.BenefitFamily
        Get
            Return _family
        End Get
    End Property

    Public Property CurrentParticipant As cParticipant Implements IClinicServicesDataModuleService.CurrentParticipant
    Public Property CurrentCarePlanParticipantPrint As CarePlanParticipantPrint Implements IClinicServicesDataModuleService.CurrentCarePlanParticipantPrint
    Public Property CurrentFamilyMember As cFamilyMember Implements IClinicServicesDataModuleService.CurrentFamilyMember

    Public Sub LoadBenefitFamily(ByVal familyID As Guid) Implements IClinicServicesDataModuleService.LoadBenefitFamily
        _family = _server.GetBenefitFamily(familyID)
        ' cParticipant.FamilyMember looks up the member through Family, so this link must be set
        ' before any screen asks a participant for its name.
        For Each participant As cParticipant In _family.cParticipantList
            participant.Family = _family
        Next
        ' The first participant becomes current; a family with no participants leaves it Nothing.
        CurrentParticipant = _family.cParticipantList.FirstOrDefault()
    End Sub

    ''' <summary>
    ''' Writes the family; its plans are then saved ones and the deleted plans are gone.
    ''' </summary>
    Public Function SaveBenefitFamily() As Boolean Implements IClinicServicesDataModuleService.SaveBenefitFamily
        ' Clears the markers HasChanges reads, so it returns False after a save until a plan is
        ' added or deleted again.
        For Each participant As cParticipant In _family.cParticipantList
            participant.cParticipantCarePlanDeletedList.Clear()
            For Each plan As cParticipantCarePlan In participant.cParticipantCarePlanList
                plan.IsNew = False
            Next
        Next
        _server.SaveBenefitFamily(_family)
        ' True is returned whenever the server call returns without throwing.
        Return True
    End Function

    Public Function HasChanges() As Boolean Implements IClinicServicesDataModuleService.HasChanges
        ' Only care plans count: a participant with a deleted plan waiting or a plan still marked
        ' new makes this True, and edits to other records do not.
        Return _family.cParticipantList.Any(Function(p) p.cParticipantCarePlanDeletedList.Count > 0 OrElse p.cParticipantCarePlanList.Any(Function(c) c.IsNew))
    End Function

End Class
