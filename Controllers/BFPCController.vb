Namespace BFPCController.Interface.BusinessEntities

    ''' <summary>
    ''' A breastfeeding peer counselor of an agency.
    ''' </summary>
    Public Class cBFPCReadOnly
        ''' <summary>
        ''' ID identifies one counselor, and LAID holds the agency value that GetAgencyBFPCs takes
        ''' as laid.
        ''' </summary>
        Public Property ID As Guid
        Public Property LAID As Guid
        Public Property FirstName As String
        Public Property LastName As String
        Public Property ActiveIn As Boolean
    End Class

End Namespace

Namespace BFPCController.Interface.Services

    Public Interface IBFPCService
        ''' <summary>
        ''' activeOnly asks for active counselors only. GetBFPC returns a single record by its ID.
        ''' </summary>
        Function GetAgencyBFPCs(ByVal laid As Guid, ByVal activeOnly As Boolean) As ClientList(Of BusinessEntities.cBFPCReadOnly)
        Function GetBFPC(ByVal id As Guid) As BusinessEntities.cBFPCReadOnly
    End Interface

End Namespace
