Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom

Namespace [Interface].Services

    ''' <summary>
    ''' The family that the clinic services screens work on, and what they hand each other.
    ''' </summary>
    Public Interface IClinicServicesDataModuleService
        ReadOnly Property BenefitFamily() As cBenefitFamily
        ''' <summary>
        ''' The participant selected in the screen header.
        ''' </summary>
        Property CurrentParticipant() As cParticipant
        Property CurrentCarePlanParticipantPrint() As CarePlanParticipantPrint
        Property CurrentFamilyMember() As cFamilyMember
        Sub LoadBenefitFamily(ByVal familyID As Guid)
        Function SaveBenefitFamily() As Boolean
        ''' <summary>
        ''' True when a care plan was added or deleted since the family was loaded or saved.
        ''' </summary>
        Function HasChanges() As Boolean
    End Interface

    ''' <summary>
    ''' The clinic server's store of families.
    ''' </summary>
    Public Interface IBenefitFamilyService
        Function GetBenefitFamily(ByVal familyID As Guid) As cBenefitFamily
        Sub SaveBenefitFamily(ByVal family As cBenefitFamily)
    End Interface

End Namespace
