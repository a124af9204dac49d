Namespace LoginController.Interface.BusinessEntities

    Public Class cUserApplicationSetting
        Public Property LAID As Guid
    End Class

End Namespace

Namespace LoginController.Interface.Services

    ''' <summary>
    ''' The logged-in staff user, user names and the user's rights on each unit.
    ''' </summary>
    Public Interface ILoginService
        Function GetStfpID() As Guid
        Function GetUserName(ByVal stfpID As Guid) As String
        Function GetUserApplicationSetting() As BusinessEntities.cUserApplicationSetting
        Function GetUnitAccess(ByVal unitName As String) As IUnitAccess
    End Interface

End Namespace
