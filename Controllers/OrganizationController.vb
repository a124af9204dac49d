Namespace OrganizationController.Interface.BusinessEntities

    ''' <summary>
    ''' ActiveIn marks whether the organization is active, which corresponds to the activeOnly flag
    ''' of GetOrganizations.
    ''' </summary>
    Public Class cOrganizationReadOnly
        Public Property ID As Guid
        Public Property Name As String
        Public Property ActiveIn As Boolean
    End Class

End Namespace

Namespace OrganizationController.Interface.Services

    Public Interface IOrganizationService
        Function GetOrganizations(ByVal activeOnly As Boolean) As ClientList(Of BusinessEntities.cOrganizationReadOnly)
    End Interface

End Namespace

Namespace SystemAdminCSProxyService

    ''' <summary>
    ''' Has no members, so this is a service type only, with nothing to call through it.
    ''' </summary>
    Public Interface ISystemAdminClinicService
    End Interface

End Namespace
