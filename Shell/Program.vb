Imports System.Configuration
Imports TALMEBEX.ClinicServer
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.Infrastructure.Interface.Services

''' <summary>
''' Starts the program: the clinic server's services, the family's data module and the care
''' plan screen, joined through the root WorkItem and shown in the shell window.
''' </summary>
Public Module Program

    <STAThread()>
    Public Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        ' Settings start from every appSettings key in the config file, and the command line can
        ' then override them.
        Dim settings As New Dictionary(Of String, String)
        For Each key As String In ConfigurationManager.AppSettings.AllKeys
            settings(key) = ConfigurationManager.AppSettings(key)
        Next
        ' Switches map onto setting names, so "-family" followed by a GUID replaces FamilyID.
        ' Arguments are read in pairs, and with an odd count the last one is ignored because the
        ' loop stops at Length - 2; a switch missing from this table fails the lookup.
        Dim options As New Dictionary(Of String, String) From {{"-data", "DataFile"}, {"-family", "FamilyID"}, {"-user", "StaffUserID"}}
        For i As Integer = 0 To args.Length - 2 Step 2
            settings(options(args(i))) = args(i + 1)
        Next
        ' DataFile, FamilyID and StaffUserID must be present after both sources, and the IDs must
        ' parse as GUIDs, or startup fails before any window opens.
        Application.Run(Start(settings("DataFile"), New Guid(settings("FamilyID")), New Guid(settings("StaffUserID"))))
    End Sub

    ''' <summary>
    ''' Builds the shell with the care plan screen of the family in it.
    ''' </summary>
    Public Function Start(ByVal dataFile As String, ByVal familyID As Guid, ByVal staffUserID As Guid) As ShellForm
        ' A relative data file is resolved against the program directory, not the working
        ' directory; a rooted path in dataFile is returned unchanged by Path.Combine.
        Dim server As New ClinicServer.ClinicServer(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dataFile), staffUserID)
        Dim root As New WorkItem
        ' One server object is registered under each of these service interfaces, so every lookup
        ' gets the same instance and its single in-memory copy of the data.
        root.Services.Add(Of CodeController.Interface.Services.ICodeService)(server)
        root.Services.Add(Of LoginController.Interface.Services.ILoginService)(server)
        root.Services.Add(Of RiskController.Interface.Services.IRiskService)(server)
        root.Services.Add(Of NutritionController.Interface.Services.INutritionService)(server)
        root.Services.Add(Of OrganizationController.Interface.Services.IOrganizationService)(server)
        root.Services.Add(Of BFPCController.Interface.Services.IBFPCService)(server)
        root.Services.Add(Of SystemParameterController.Interface.Services.ISystemParameterService)(server)
        root.Services.Add(Of ErrorMessageController.Interface.Services.IErrorMessageService)(server)
        root.Services.Add(Of IEntityTranslatorService)(New EntityTranslatorService)
        ' The family is loaded before the data module is registered and before any screen is
        ' created, so anything built through the WorkItem sees it already loaded.
        Dim dataModule As New ClinicServicesDataModuleService(server)
        dataModule.LoadBenefitFamily(familyID)
        root.Services.Add(Of IClinicServicesDataModuleService)(dataModule)

        ' Creating the shell and the screen through root.Items lets the WorkItem fill their
        ' ServiceDependency properties and wire their event publications and subscriptions.
        Dim shell As ShellForm = root.Items.AddNew(Of ShellForm)()
        shell.ShowScreen(root.Items.AddNew(Of CarePlanParticipant.CarePlanParticipant)())
        Return shell
    End Function

End Module
