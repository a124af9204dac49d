Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

''' <summary>
''' One test a job of the Care Plan - Participant screen (shared/JOBS.md), through the program
''' as it starts.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub OpenScreenShowsTheFirstParticipantsPlans()
        Using screen As New Screen()
            Assert.Equal(2, screen.Plans.Count)
            Assert.Equal(screen.Plan.Goal1, screen.Editor.Goal1)
            Assert.Equal("Linda Carter", screen.Text("lblStaffMemberData"))
            Assert.False(CType(screen.Part("txtGoal1", screen.Editor), TextBox).Enabled AndAlso Not CType(screen.Part("txtGoal1", screen.Editor), TextBox).ReadOnly)
        End Using
    End Sub

End Class
