Namespace CodeController.Interface.BusinessEntities

    ''' <summary>
    ''' The code tables the clinic server keeps.
    ''' </summary>
    Public Enum CodeTables
        ''' <summary>
        ''' Enum values follow declaration order. Inserting a member above another shifts the
        ''' numeric value of every member after it.
        ''' </summary>
        Organization_Cd
        FollowupCode
        BF_Action_Cd
        ''' <summary>
        ''' The ParticipantRisk members differ only by their numeric suffix. Each one names its own
        ''' table.
        ''' </summary>
        ParticipantRisk_341
        ParticipantRisk_342
        ParticipantRisk_346
        ParticipantRisk_348
        ParticipantRisk_349
        ParticipantRisk_351
        ParticipantRisk_352
        ParticipantRisk_358
        ParticipantRisk_360
    End Enum

    Public Class cCode
        Public Property AssignedCd As String
        Public Property LongDc As String
        Public Property ActiveIn As Boolean
    End Class

    Public Class cCodeTable
        ''' <summary>
        ''' The list is created with the object, so a new table holds an empty list, not Nothing.
        ''' </summary>
        Public Property cCodeList As New ClientList(Of cCode)
    End Class

End Namespace

Namespace CodeController.Interface.Services

    Public Interface ICodeService
        ''' <summary>
        ''' GetCodeList returns a table's codes wrapped in cCodeTable, and activeOnly asks for
        ''' active codes only. GetCodeDescription looks up the text of one code in one table.
        ''' </summary>
        Function GetCodeList(ByVal table As BusinessEntities.CodeTables, ByVal activeOnly As Boolean) As BusinessEntities.cCodeTable
        Function GetCodeDescription(ByVal table As BusinessEntities.CodeTables, ByVal code As String) As String
    End Interface

End Namespace
