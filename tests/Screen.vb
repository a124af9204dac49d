Imports System.IO
Imports System.Reflection
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Shell

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program started as the user starts it, on a copy of the sample data that a test may
''' change first; the screen's parts are reached by name.
''' </summary>
Friend Class Screen
    Implements IDisposable

    Public Shared ReadOnly FamilyID As New Guid("11111111-0000-0000-0000-000000000001")
    Public Shared ReadOnly Linda As New Guid("44444444-0000-0000-0000-000000000001")
    Public Shared ReadOnly Mark As New Guid("44444444-0000-0000-0000-000000000002")
    Public Shared ReadOnly Priya As New Guid("44444444-0000-0000-0000-000000000003")

    Public ReadOnly DataFile As String = Path.GetTempFileName()
    Public ReadOnly User As Guid
    Public Shell As ShellForm
    Public View As Form

    ''' <summary>
    ''' prepare changes the family before the program opens it.
    ''' </summary>
    Public Sub New(Optional ByVal user As Guid = Nothing, Optional ByVal prepare As Action(Of cBenefitFamily) = Nothing)
        Me.User = If(user = Guid.Empty, Linda, user)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleData.json"), DataFile, True)
        If prepare IsNot Nothing Then
            Dim server As New ClinicServer.ClinicServer(DataFile, Me.User)
            Dim family As cBenefitFamily = server.GetBenefitFamily(FamilyID)
            prepare(family)
            server.SaveBenefitFamily(family)
        End If
        Restart()
    End Sub

    ''' <summary>
    ''' Closes the program and starts it again on the same data file.
    ''' </summary>
    Public Sub Restart()
        If Shell IsNot Nothing Then Shell.Close()
        Shell = Program.Start(DataFile, FamilyID, User)
        Shell.Show()
        Application.DoEvents()
        View = CType(Shell.Controls(0).Controls(0), Form)
    End Sub

    ''' <summary>
    ''' A field or property of the screen (or of item), public or not, by name.
    ''' </summary>
    Public Function Part(ByVal name As String, Optional ByVal item As Object = Nothing) As Object
        item = If(item, View)
        Dim type As Type = item.GetType()
        Do
            Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
            Dim field As FieldInfo = type.GetField(name, flags)
            If field IsNot Nothing Then Return field.GetValue(item)
            Dim prop As PropertyInfo = type.GetProperty(name, flags)
            If prop IsNot Nothing Then Return prop.GetValue(item)
            type = type.BaseType
        Loop
    End Function

    Public ReadOnly Property Editor() As Object
        Get
            Return Part("cpcareplaneditor")
        End Get
    End Property

    Public ReadOnly Property Presenter() As Object
        Get
            Return Part("_presenter")
        End Get
    End Property

    Public ReadOnly Property Plans() As BindingSource
        Get
            Return CType(Part("CParticipantCarePlanListBindingSource"), BindingSource)
        End Get
    End Property

    Public ReadOnly Property Participants() As BindingSource
        Get
            Return CType(Part("bsParticipant"), BindingSource)
        End Get
    End Property

    Public ReadOnly Property Plan() As cParticipantCarePlan
        Get
            Return CType(Plans.Current, cParticipantCarePlan)
        End Get
    End Property

    Public Function Text(ByVal name As String) As String
        Return CType(Part(name), Control).Text
    End Function

    Public Function Enabled(ByVal name As String, Optional ByVal item As Object = Nothing) As Boolean
        Return CType(Part(name, item), Control).Enabled
    End Function

    ''' <summary>
    ''' Clicks a button of the record navigator: btnAdd, btnEdit, btnDelete, btnNext, btnPrevious.
    ''' </summary>
    Public Sub Navigate(ByVal button As String)
        CType(Part(button, Part("baseNavigatorUserControl")), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Types into a box of the editor, e.g. Goal1, as the user does.
    ''' </summary>
    Public Sub Type(ByVal box As String, ByVal value As String)
        CType(Part("txt" & box, Editor), TextBox).Text = value
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks a control of the screen, which must be enabled.
    ''' </summary>
    Public Sub Click(ByVal name As String)
        Dim target As Control = CType(Part(name), Control)
        Assert.True(target.Enabled, name & " is disabled")
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs action, answering the message box it shows with answer.
    ''' </summary>
    Public Shared Sub Answer(ByVal answer As DialogResult, ByVal action As Action)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                   If box IsNot Nothing Then
                                       timer.Stop()
                                       box.DialogResult = answer
                                   End If
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Shell.Close()
        Shell.Dispose()
        File.Delete(DataFile)
    End Sub

End Class
