Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' A family served by the clinic: its members, the participants among them and its
    ''' breastfeeding peer counselor.
    ''' </summary>
    Public Class cBenefitFamily
        Public Property ID As Guid
        Public Property BFPC_ID As Guid?
        Public Property cFamilyMemberList As New ClientList(Of cFamilyMember)
        Public Property cParticipantList As New ClientList(Of cParticipant)
    End Class

    Public Class cFamilyMember
        Public Property ID As Guid
        Public Property FirstName As String
        Public Property LastName As String
        Public Property ParentGuardianIn As Boolean

        Public ReadOnly Property FullNameFirstNameFirst() As String
            Get
                Return FirstName & " " & LastName
            End Get
        End Property
    End Class

End Namespace
