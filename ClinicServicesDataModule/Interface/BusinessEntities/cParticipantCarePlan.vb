Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' One care plan note of a participant: system-supplied and user-entered Subjective,
    ''' Objective and Assessment text, plan, education, topics, pamphlets, referrals and goals.
    ''' </summary>
    Public Class cParticipantCarePlan

        ''' <summary>
        ''' Leaves every property at its type default, with no new ID and no timestamps, unlike the
        ''' constructor below.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A plan made now for the participant, with a new ID.
        ''' </summary>
        Public Sub New(ByVal isNew As Boolean, ByVal participantID As Guid)
            Me.IsNew = isNew
            Me.ParticipantID = participantID
            ' Each call draws a fresh Guid, so two plans made through this constructor never share
            ' an ID.
            ID = Guid.NewGuid()
            ' RecordedDt keeps the local clock with its UTC offset, and ModifyDt copies it so a
            ' new plan starts with equal recorded and modified times. InsertDt is a plain local
            ' Date read a moment later, so its ticks may differ slightly.
            RecordedDt = DateTimeOffset.Now
            InsertDt = Date.Now
            ModifyDt = RecordedDt
        End Sub

        Public Property ID As Guid
        Public Property ParticipantID As Guid
        Public Property IsNew As Boolean
        Public Property InsertStfpID As Guid
        Public Property ModifyStfpID As Guid
        Public Property RecordedDt As DateTimeOffset
        Public Property InsertDt As Date
        Public Property ModifyDt As DateTimeOffset
        Public Property ModifiedUserName As String
        Public Property SSystemSup As String
        Public Property OSystemSup As String
        Public Property ASystemSup As String
        Public Property SSystemSupUser As String
        Public Property OSystemSupUser As String
        Public Property ASystemSupUser As String
        Public Property PSystemSupUser As String
        Public Property CESystemSupUser As String
        Public Property topicval As String
        Public Property Pamval As String
        Public Property Refval As String
        Public Property CounselingPoint As String
        Public Property Goal1 As String
        Public Property Goal2 As String
        Public Property Goal3 As String
        Public Property recordednull As String

        Public ReadOnly Property FormattedDate() As String
            Get
                ' RecordedDt is formatted in the offset it was stored with, not converted to local
                ' time. In a custom format "/" stands for the current culture's date separator.
                Return RecordedDt.ToString("MM/dd/yyyy")
            End Get
        End Property

        Public ReadOnly Property LocalModifiedDate() As Date
            Get
                ' LocalDateTime converts the stored offset to this machine's time zone. A change
                ' saved at a different offset therefore shows shifted hours here, while
                ' FormattedDate does not shift.
                Return ModifyDt.LocalDateTime
            End Get
        End Property

    End Class

End Namespace
