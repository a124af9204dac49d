' Stand-in for the clinic server behind the controller services: the services, answered from one JSON data file.
Imports System.IO
Imports TALMEBEX.BFPCController.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.LoginController.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.NutritionController.Interface.Services
Imports TALMEBEX.OrganizationController.Interface.Services
Imports TALMEBEX.RiskController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.Services

''' <summary>
''' Answers the controller services from the data file read when it is made, as the staff user
''' loggedInStfpID. Saving a family writes the whole file back.
''' </summary>
Public Class ClinicServer
    Implements ICodeService, ILoginService, IRiskService, INutritionService, IOrganizationService,
        IBFPCService, ISystemParameterService, IErrorMessageService, IBenefitFamilyService

    Private Shared ReadOnly _settings As New JsonSerializerSettings With {
        .ContractResolver = New WritablePropertiesResolver(),
        .ObjectCreationHandling = ObjectCreationHandling.Replace,
        .DateParseHandling = DateParseHandling.DateTimeOffset,
        .NullValueHandling = NullValueHandling.Ignore}

    Private ReadOnly _dataFile As String
    Private ReadOnly _loggedInStfpID As Guid
    Private ReadOnly _data As ClinicData

    Public Sub New(ByVal dataFile As String, ByVal loggedInStfpID As Guid)
        _dataFile = dataFile
        _loggedInStfpID = loggedInStfpID
        _data = JsonConvert.DeserializeObject(Of ClinicData)(File.ReadAllText(dataFile), _settings)
    End Sub

    Private ReadOnly Property LoggedInUser() As StaffUser
        Get
            Return _data.Staff.Find(Function(s) s.ID = _loggedInStfpID)
        End Get
    End Property

    ''' <summary>
    ''' A new list of the items that are active, or of all items when activeOnly is False.
    ''' </summary>
    Private Shared Function Pick(Of T)(ByVal items As IEnumerable(Of T), ByVal activeOnly As Boolean, ByVal isActive As Func(Of T, Boolean)) As ClientList(Of T)
        Dim result As New ClientList(Of T)
        result.AddRange(items.Where(Function(item) Not activeOnly OrElse isActive(item)))
        Return result
    End Function

    Private Shared Function Copy(Of T)(ByVal value As T) As T
        Return JsonConvert.DeserializeObject(Of T)(JsonConvert.SerializeObject(value, _settings), _settings)
    End Function

#Region "Codes"

    Public Function GetCodeList(ByVal table As CodeTables, ByVal activeOnly As Boolean) As cCodeTable Implements ICodeService.GetCodeList
        Dim result As New cCodeTable
        result.cCodeList = Pick(_data.Codes(table.ToString), activeOnly, Function(c) c.ActiveIn)
        Return result
    End Function

    ''' <summary>
    ''' The LongDc of the code, matched trimmed and ignoring case; String.Empty when none.
    ''' </summary>
    Public Function GetCodeDescription(ByVal table As CodeTables, ByVal code As String) As String Implements ICodeService.GetCodeDescription
        Dim found As cCode = _data.Codes(table.ToString).Find(Function(c) String.Equals(c.AssignedCd.Trim, code.Trim, StringComparison.OrdinalIgnoreCase))
        If found Is Nothing Then Return String.Empty
        Return found.LongDc
    End Function

#End Region

#Region "Login"

    Public Function GetStfpID() As Guid Implements ILoginService.GetStfpID
        Return _loggedInStfpID
    End Function

    ''' <summary>
    ''' "First Last", or String.Empty for an unknown staff user.
    ''' </summary>
    Public Function GetUserName(ByVal stfpID As Guid) As String Implements ILoginService.GetUserName
        Dim user As StaffUser = _data.Staff.Find(Function(s) s.ID = stfpID)
        If user Is Nothing Then Return String.Empty
        Return user.FirstName & " " & user.LastName
    End Function

    Public Function GetUserApplicationSetting() As cUserApplicationSetting Implements ILoginService.GetUserApplicationSetting
        Return New cUserApplicationSetting With {.LAID = LoggedInUser.LAID}
    End Function

    ''' <summary>
    ''' The logged-in user's rights on the unit, or Nothing when the file gives none.
    ''' </summary>
    Public Function GetUnitAccess(ByVal unitName As String) As IUnitAccess Implements ILoginService.GetUnitAccess
        Return LoggedInUser.Units.Find(Function(u) u.UnitName = unitName)
    End Function

#End Region

#Region "Reference data"

    Public Function GetRisks(ByVal activeOnly As Boolean) As ClientList(Of cParticipantRiskCode) Implements IRiskService.GetRisks
        Return Pick(_data.RiskCodes, activeOnly, Function(r) r.ActiveIn)
    End Function

    Public Function GetNutritionEducationTopicsWithCouselingPoints(ByVal activeOnly As Boolean) As ClientList(Of cNutritionEducationTopicReadOnly) Implements INutritionService.GetNutritionEducationTopicsWithCouselingPoints
        Return Pick(_data.NutritionTopics, activeOnly, Function(t) t.ActiveIn)
    End Function

    Public Function GetNutritionEducationTopics(ByVal activeOnly As Boolean) As ClientList(Of cNutritionEducationTopicReadOnly) Implements INutritionService.GetNutritionEducationTopics
        Return Pick(_data.NutritionTopics, activeOnly, Function(t) t.ActiveIn)
    End Function

    Public Function GetOrganizations(ByVal activeOnly As Boolean) As ClientList(Of cOrganizationReadOnly) Implements IOrganizationService.GetOrganizations
        Return Pick(_data.Organizations, activeOnly, Function(o) o.ActiveIn)
    End Function

    Public Function GetAgencyBFPCs(ByVal laid As Guid, ByVal activeOnly As Boolean) As ClientList(Of cBFPCReadOnly) Implements IBFPCService.GetAgencyBFPCs
        Return Pick(_data.BFPCs.Where(Function(b) b.LAID = laid), activeOnly, Function(b) b.ActiveIn)
    End Function

    Public Function GetBFPC(ByVal id As Guid) As cBFPCReadOnly Implements IBFPCService.GetBFPC
        Return _data.BFPCs.Find(Function(b) b.ID = id)
    End Function

    Public Function GetSystemParameter(ByVal name As String) As cSystemParameter Implements ISystemParameterService.GetSystemParameter
        Return New cSystemParameter With {.IntegerValue = _data.SystemParameters(name)}
    End Function

    ''' <summary>
    ''' A new message each call, since callers format PublicErrorDc in place.
    ''' </summary>
    Public Function GetErrorMessage(ByVal errorNumber As Integer) As cErrorMessage Implements IErrorMessageService.GetErrorMessage
        Return New cErrorMessage With {.PublicErrorDc = _data.ErrorMessages(errorNumber)}
    End Function

#End Region

#Region "Families"

    ''' <summary>
    ''' A copy of the stored family, with each care plan's ModifiedUserName filled in.
    ''' </summary>
    Public Function GetBenefitFamily(ByVal familyID As Guid) As cBenefitFamily Implements IBenefitFamilyService.GetBenefitFamily
        Dim family As cBenefitFamily = Copy(_data.Families.First(Function(f) f.ID = familyID))
        For Each participant As cParticipant In family.cParticipantList
            For Each plan As cParticipantCarePlan In participant.cParticipantCarePlanList
                plan.ModifiedUserName = GetUserName(plan.ModifyStfpID)
            Next
        Next
        Return family
    End Function

    ''' <summary>
    ''' Stores a copy of the family in place of the old one and writes the data file.
    ''' </summary>
    Public Sub SaveBenefitFamily(ByVal family As cBenefitFamily) Implements IBenefitFamilyService.SaveBenefitFamily
        _data.Families(_data.Families.FindIndex(Function(f) f.ID = family.ID)) = Copy(family)
        File.WriteAllText(_dataFile, JsonConvert.SerializeObject(_data, Formatting.Indented, _settings))
    End Sub

#End Region

End Class
