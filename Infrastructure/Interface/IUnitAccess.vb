Namespace [Interface]

    ''' <summary>
    ''' The logged-in user's rights on one unit (screen) of the program.
    ''' </summary>
    Public Interface IUnitAccess
        ReadOnly Property CanAdd() As Boolean
        ReadOnly Property CanEdit() As Boolean
        ReadOnly Property CanDelete() As Boolean
        ReadOnly Property CanView() As Boolean
    End Interface

End Namespace
