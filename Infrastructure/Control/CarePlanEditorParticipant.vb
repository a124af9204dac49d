Namespace Control

    ''' <summary>
    ''' Shows one care plan as labelled multi-line boxes, top to bottom. The system-supplied boxes
    ''' (the three Auto parts, Topics, Pamphlets, Referrals) are never editable.
    ''' </summary>
    Public Class CarePlanEditorParticipant
        Inherits UserControl

        ''' <summary>Raised when the user changes the Goal 1 text.</summary>
        Public Event txtGoal1Changed As EventHandler

        ''' <summary>
        ''' Fourteen boxes, one per public string property of the same name. Auto boxes hold the
        ''' system-supplied text of a part, and User boxes the typed text of the same part.
        ''' </summary>
        Private txtSubjectiveAuto, txtSubjectiveUser, txtObjectiveAuto, txtObjectiveUser As TextBox
        Private txtAssessmentAuto, txtAssessmentUser, txtPlan, txtCounselingEducation As TextBox
        Private txtTopics, txtPamphlets, txtReferrals, txtGoal1, txtGoal2, txtGoal3 As TextBox
        ''' <summary>
        ''' The eight user-typed boxes are the only ones MakeReadOnly toggles.
        ''' </summary>
        Private _editable As TextBox()
        ' True while a property setter writes a box, so only user typing is written back.
        Private _setting As Boolean
        ''' <summary>
        ''' Y position of the next row. Each AddBox moves it down by the box height plus a 4-pixel
        ''' gap, and the control's height is taken from it.
        ''' </summary>
        Private _top As Integer = 4

        Public Sub New()
            ' Layout is suspended while the rows are added, then resumed with False so no layout
            ' pass runs, because every position is set by hand.
            Me.SuspendLayout()
            ' The height of 100 is temporary and is replaced once all boxes are placed.
            Me.Size = New Size(673, 100)
            ' The call order is the on-screen order. Every box is 40 high, so rows sit 44 pixels
            ' apart: the first box at y 4, its user box at 48, and Goal 3 at 4 + 13 × 44 = 576.
            txtSubjectiveAuto = AddBox("Subjective:", "SubjectiveAuto", 40)
            txtSubjectiveUser = AddBox("", "SubjectiveUser", 40)
            txtObjectiveAuto = AddBox("Objective:", "ObjectiveAuto", 40)
            txtObjectiveUser = AddBox("", "ObjectiveUser", 40)
            txtAssessmentAuto = AddBox("Assessment:", "AssessmentAuto", 40)
            txtAssessmentUser = AddBox("", "AssessmentUser", 40)
            txtPlan = AddBox("Plan:", "Plan", 40)
            txtCounselingEducation = AddBox("Counseling / Education:", "CounselingEducation", 40)
            txtTopics = AddBox("Topics:", "Topics", 40)
            txtPamphlets = AddBox("Pamphlets:", "Pamphlets", 40)
            txtReferrals = AddBox("Referrals:", "Referrals", 40)
            txtGoal1 = AddBox("Goal 1:", "Goal1", 40)
            txtGoal2 = AddBox("Goal 2:", "Goal2", 40)
            txtGoal3 = AddBox("Goal 3:", "Goal3", 40)
            For Each box As TextBox In New TextBox() {txtSubjectiveAuto, txtObjectiveAuto, txtAssessmentAuto, txtTopics, txtPamphlets, txtReferrals}
                box.ReadOnly = True
            Next
            _editable = New TextBox() {txtSubjectiveUser, txtObjectiveUser, txtAssessmentUser, txtPlan, txtCounselingEducation, txtGoal1, txtGoal2, txtGoal3}
            ' After fourteen rows _top is 4 + 14 × 44 = 620, so the height becomes 624. This
            ' leaves a 4-pixel margin below Goal 3, matching the one above the first box.
            Me.Height = _top + 4
            Me.ResumeLayout(False)
            ' Watches the control's own binding collection, so that clearing it blanks every box.
            AddHandler DataBindings.CollectionChanged, AddressOf DataBindings_CollectionChanged
        End Sub

        ''' <summary>
        ''' Blanks the boxes when the bindings are cleared, so that binding again to no record (which
        ''' pushes nothing on Mono) leaves them empty.
        ''' </summary>
        Private Sub DataBindings_CollectionChanged(ByVal sender As Object, ByVal e As CollectionChangeEventArgs)
            ' Only Refresh clears the boxes. Adding or removing a single binding leaves the text
            ' as it is.
            If e.Action <> CollectionChangeAction.Refresh Then Return
            For Each box As TextBox In Controls.OfType(Of TextBox)()
                ' SetBox raises the _setting flag, so blanking writes nothing back through any
                ' binding still present.
                SetBox(box, "")
            Next
        End Sub

        ''' <summary>
        ''' Adds a caption (blank for the second box of a part) and its box below the previous row.
        ''' The box's Tag holds the property name it belongs to.
        ''' </summary>
        Private Function AddBox(ByVal caption As String, ByVal propertyName As String, ByVal height As Integer) As TextBox
            ' Parts that have two boxes pass a blank caption for the second one, so only the first
            ' row gets a label.
            If caption <> "" Then
                Dim lbl As New Label
                lbl.Text = caption
                lbl.Location = New Point(4, _top + 2)
                ' The label is 130 wide from x 4, so it ends before the boxes start at x 138.
                lbl.Size = New Size(130, 30)
                Me.Controls.Add(lbl)
            End If
            Dim box As New TextBox
            box.Multiline = True
            box.ScrollBars = ScrollBars.Vertical
            box.Location = New Point(138, _top)
            ' The box spans x 138 to 668 inside the 673-wide control.
            box.Size = New Size(530, height)
            ' Mono wraps the lines of a box made before its handle at the default width.
            box.CreateControl()
            ' Box_TextChanged compares the Tag with Binding.PropertyName, so it must equal the
            ' public property name exactly, for example "Goal1".
            box.Tag = propertyName
            box.Name = "txt" & propertyName
            AddHandler box.TextChanged, AddressOf Box_TextChanged
            Me.Controls.Add(box)
            ' Advances by the box height plus the 4-pixel gap, so the next row starts below this
            ' box.
            _top += height + 4
            Return box
        End Function

        Private Sub SetBox(ByVal box As TextBox, ByVal value As String)
            ' Nothing is treated as empty, so neither the comparison nor Text ever sees Nothing.
            If value Is Nothing Then value = ""
            ' An equal value is skipped, so no TextChanged fires and the caret stays where it was.
            If box.Text = value Then Return
            ' TextChanged fires synchronously inside the assignment. Box_TextChanged sees this
            ' flag and returns, so values coming from the data source are not written back to it.
            _setting = True
            box.Text = value
            _setting = False
        End Sub

        ''' <summary>
        ''' On user typing: writes the property's bindings back to the data source at once.
        ''' </summary>
        Private Sub Box_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _setting Then Return
            ' The Tag gives the property name this box belongs to.
            Dim name As String = CStr(CType(sender, TextBox).Tag)
            ' Every binding on that property name is written, not just the first.
            For Each b As Binding In Me.DataBindings
                If b.PropertyName = name Then
                    ' WriteValue reads the property through its getter, which is this box's text,
                    ' and stores it in the data source.
                    b.WriteValue()
                    ' Mono's BindingSource does not tell its listeners of the changed value itself.
                    If TypeOf b.DataSource Is BindingSource Then CType(b.DataSource, BindingSource).ResetCurrentItem()
                End If
            Next
            ' The event is raised after the write-back, so listeners already find the new Goal 1
            ' text in the source.
            If name = "Goal1" Then OnTxtGoal1Changed(e)
        End Sub

        Public Sub OnTxtGoal1Changed(ByVal e As EventArgs)
            RaiseEvent txtGoal1Changed(Me, e)
        End Sub

        ''' <summary>The Goal 1 text; the screen checks it to see whether Goal 1 is blank.</summary>
        Public Overrides Property Text() As String
            Get
                ' Text mirrors Goal 1 instead of any caption. Setting it goes through Goal1 and so
                ' gets the same SetBox guard.
                Return txtGoal1.Text
            End Get
            Set(ByVal value As String)
                Goal1 = value
            End Set
        End Property

        ''' <summary>True makes the user boxes read-only; the system-supplied boxes always are.</summary>
        Public Sub MakeReadOnly(ByVal value As Boolean)
            ' Only the user boxes change here. The system-supplied boxes stay ReadOnly as set in
            ' the constructor.
            For Each box As TextBox In _editable
                box.ReadOnly = value
            Next
        End Sub

        Public Sub SetFocusSubjective()
            ' Focuses the first user-typed box.
            txtSubjectiveUser.Focus()
        End Sub

        ''' <summary>
        ''' Each getter reads its box, and each setter goes through SetBox. Values set from code or
        ''' from a binding are therefore not echoed back through Box_TextChanged.
        ''' </summary>
        Public Property SubjectiveAuto() As String
            Get
                Return txtSubjectiveAuto.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtSubjectiveAuto, value)
            End Set
        End Property

        Public Property SubjectiveUser() As String
            Get
                Return txtSubjectiveUser.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtSubjectiveUser, value)
            End Set
        End Property

        Public Property ObjectiveAuto() As String
            Get
                Return txtObjectiveAuto.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtObjectiveAuto, value)
            End Set
        End Property

        Public Property ObjectiveUser() As String
            Get
                Return txtObjectiveUser.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtObjectiveUser, value)
            End Set
        End Property

        Public Property AssessmentAuto() As String
            Get
                Return txtAssessmentAuto.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtAssessmentAuto, value)
            End Set
        End Property

        Public Property AssessmentUser() As String
            Get
                Return txtAssessmentUser.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtAssessmentUser, value)
            End Set
        End Property

        Public Property Plan() As String
            Get
                Return txtPlan.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtPlan, value)
            End Set
        End Property

        Public Property CounselingEducation() As String
            Get
                Return txtCounselingEducation.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtCounselingEducation, value)
            End Set
        End Property

        ''' <summary>
        ''' The box is read-only to the user, so this setter, or blanking on Refresh, is the only
        ''' way its text changes.
        ''' </summary>
        Public Property Topics() As String
            Get
                Return txtTopics.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtTopics, value)
            End Set
        End Property

        Public Property Pamphlets() As String
            Get
                Return txtPamphlets.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtPamphlets, value)
            End Set
        End Property

        Public Property Referrals() As String
            Get
                Return txtReferrals.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtReferrals, value)
            End Set
        End Property

        ''' <summary>
        ''' Setting Goal 1 from code does not raise txtGoal1Changed, because SetBox's flag stops
        ''' Box_TextChanged before the event.
        ''' </summary>
        Public Property Goal1() As String
            Get
                Return txtGoal1.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtGoal1, value)
            End Set
        End Property

        Public Property Goal2() As String
            Get
                Return txtGoal2.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtGoal2, value)
            End Set
        End Property

        Public Property Goal3() As String
            Get
                Return txtGoal3.Text
            End Get
            Set(ByVal value As String)
                SetBox(txtGoal3, value)
            End Set
        End Property

    End Class

End Namespace
