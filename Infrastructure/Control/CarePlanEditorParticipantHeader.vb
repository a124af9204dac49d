Namespace Control

    ''' <summary>
    ''' A thin strip above each plan in the expanded history, showing its record date and author.
    ''' </summary>
    Public Class CarePlanEditorParticipantHeader
        Inherits UserControl

        ''' <summary>
        ''' Two labels share one row, the date at x 4 and the staff member at x 210, inside the
        ''' 20-pixel-high strip.
        ''' </summary>
        Private lblRecordDt As New Label
        Private lblStaffMember As New Label

        Public Sub New()
            Me.Size = New Size(673, 20)
            lblRecordDt.Location = New Point(4, 3)
            lblRecordDt.Size = New Size(200, 15)
            lblStaffMember.Location = New Point(210, 3)
            lblStaffMember.Size = New Size(400, 15)
            Me.Controls.Add(lblRecordDt)
            Me.Controls.Add(lblStaffMember)
        End Sub

        ''' <summary>
        ''' The value arrives as already-formatted text and gets a caption prefix. Being write-only,
        ''' it cannot be read back, so callers keep their own value.
        ''' </summary>
        Public WriteOnly Property RecordDt() As String
            Set(ByVal value As String)
                lblRecordDt.Text = "Record Date: " & value
            End Set
        End Property

        ''' <summary>
        ''' Same prefixing for the author's name. A Nothing value leaves just the caption, since
        ''' &amp; treats Nothing as an empty string.
        ''' </summary>
        Public WriteOnly Property StaffMember() As String
            Set(ByVal value As String)
                lblStaffMember.Text = "Staff Member: " & value
            End Set
        End Property

    End Class

End Namespace
