' Stand-in for the clinic server behind the controller services: the data it keeps, as held in its JSON file.

''' <summary>
''' Everything the clinic server answers from: reference data, staff and families.
''' </summary>
Public Class ClinicData
    ''' <summary>
    ''' Codes by table, keyed by the CodeTables member name, e.g. "Organization_Cd".
    ''' </summary>
    Public Property Codes As New Dictionary(Of String, ClientList(Of cCode))
    Public Property Staff As New List(Of StaffUser)
    Public Property RiskCodes As New ClientList(Of cParticipantRiskCode)
    Public Property NutritionTopics As New ClientList(Of cNutritionEducationTopicReadOnly)
    Public Property Organizations As New ClientList(Of cOrganizationReadOnly)
    Public Property BFPCs As New ClientList(Of cBFPCReadOnly)
    Public Property SystemParameters As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Format strings by error number.
    ''' </summary>
    Public Property ErrorMessages As New Dictionary(Of Integer, String)
    Public Property Families As New List(Of cBenefitFamily)
End Class

''' <summary>
''' A staff user, the agency (LAID) the user works for and the user's rights on units.
''' </summary>
Public Class StaffUser
    Public Property ID As Guid
    Public Property FirstName As String
    Public Property LastName As String
    Public Property LAID As Guid
    Public Property Units As New List(Of UnitRights)
End Class

''' <summary>
''' A staff user's rights on one unit (screen).
''' </summary>
Public Class UnitRights
    Implements IUnitAccess
    Public Property UnitName As String
    Public Property CanAdd As Boolean Implements IUnitAccess.CanAdd
    Public Property CanEdit As Boolean Implements IUnitAccess.CanEdit
    Public Property CanDelete As Boolean Implements IUnitAccess.CanDelete
    Public Property CanView As Boolean Implements IUnitAccess.CanView
End Class
