' Declares the contract that implementers follow to bind a participant and care plan, report what
' is currently bound, switch to read-only and prepare for closing.
Option Strict On
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Public Interface ICarePlanParticipant
    Sub SetFocus()
    Sub BindData(ByVal newID As System.Guid)
    Sub SetBindingSource()
    Sub BindData()
    Sub PrepareToClose()
    Sub MakeReadOnly(ByVal value As Boolean)
    ReadOnly Property CurrentBoundParticipant() As cParticipant
    ReadOnly Property CurrentBoundItem() As cParticipantCarePlan
    Sub BindParticipantHeaderData()
End Interface
