Namespace Control

    ''' <summary>
    ''' The record navigator: a combo listing the records of a BindingSource, with Previous, Next,
    ''' Add, Edit and Delete buttons. The buttons only raise events; the host form moves, adds and
    ''' deletes.
    ''' </summary>
    Public Class NavigatorUserControl
        Inherits UserControl

        ''' <summary>
        ''' Raised only for selections the user makes in the combo, not for the rebuilding in
        ''' ResetCurrent, and raised before the BindingSource position moves.
        ''' </summary>
        Public Event cboNavigatorSelectedIndexChanged As EventHandler
        ''' <summary>
        ''' The five button events are raised with this control as sender and the button's own
        ''' EventArgs; nothing in this control moves, adds or deletes records.
        ''' </summary>
        Public Event AddNewItemClick As EventHandler
        Public Event EditItemClick As EventHandler
        Public Event DeleteItemClick As EventHandler
        Public Event MoveNextItemClick As EventHandler
        Public Event MovePreviousItemClick As EventHandler

        Private lblNavigator As New Label
        ''' <summary>
        ''' WithEvents is what connects the Handles clauses below; the label has no handler and is
        ''' declared without it.
        ''' </summary>
        Private WithEvents cboNavigator As New ComboBox
        Private WithEvents btnPrevious As New Button
        Private WithEvents btnNext As New Button
        Private WithEvents btnAdd As New Button
        Private WithEvents btnEdit As New Button
        Private WithEvents btnDelete As New Button
        ''' <summary>
        ''' Stays Nothing until the BindingSource property is set, and ResetCurrent reads its List
        ''' and Position, so the combo cannot be filled before then.
        ''' </summary>
        Private _bindingSource As BindingSource
        Private _displayMember As String = ""
        ''' <summary>
        ''' True only while ResetCurrent rebuilds the combo, so the SelectedIndexChanged caused by
        ''' clearing and reselecting is not taken as a user choice and is not written back to the
        ''' position.
        ''' </summary>
        Private _syncing As Boolean

        Public Sub New()
            ' Layout is suspended while the children are placed, and resumed without a forced
            ' pass, because every position and size is set explicitly.
            Me.SuspendLayout()
            Me.Size = New Size(520, 27)
            lblNavigator.Location = New Point(3, 7)
            lblNavigator.Size = New Size(80, 15)
            lblNavigator.TextAlign = ContentAlignment.MiddleRight
            cboNavigator.DropDownStyle = ComboBoxStyle.DropDownList
            cboNavigator.Location = New Point(86, 3)
            cboNavigator.Size = New Size(140, 21)
            ' The buttons form one row after the combo, each 2 pixels from the top of the
            ' 27-pixel-high control; for example, Delete starts at 438 and is 70 wide, so it ends
            ' at 508, inside the 520 width.
            PlaceButton(btnPrevious, "<", 230, 25)
            PlaceButton(btnNext, ">", 257, 25)
            PlaceButton(btnAdd, "Add", 290, 70)
            PlaceButton(btnEdit, "Edit", 364, 70)
            PlaceButton(btnDelete, "Delete", 438, 70)
            Me.Controls.Add(lblNavigator)
            Me.Controls.Add(cboNavigator)
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Sets the text, position and size on the button and adds it to the controls; every button
        ''' sits at y 2 with height 23.
        ''' </summary>
        Private Sub PlaceButton(ByVal btn As Button, ByVal text As String, ByVal left As Integer, ByVal width As Integer)
            btn.Text = text
            btn.Location = New Point(left, 2)
            btn.Size = New Size(width, 23)
            Me.Controls.Add(btn)
        End Sub

        ''' <summary>The records listed in the combo.</summary>
        Public Property BindingSource() As BindingSource
            Get
                Return _bindingSource
            End Get
            Set(ByVal value As BindingSource)
                _bindingSource = value
                ' Both list changes and position moves rebuild the combo, so it follows the
                ' additions, deletions and moves the host makes on the source.
                AddHandler value.ListChanged, AddressOf BindingSource_Changed
                AddHandler value.PositionChanged, AddressOf BindingSource_Changed
                ' The combo is filled at once, so it shows the records without waiting for the
                ' first change event.
                ResetCurrent()
            End Set
        End Property

        Public Property DisplayMember() As String
            Get
                Return _displayMember
            End Get
            Set(ByVal value As String)
                _displayMember = value
                ' Relists the records, so BindingSource must already be set, because ResetCurrent
                ' reads its List.
                ResetCurrent()
            End Set
        End Property

        Public Property ValueMember As String

        Public Property NavigatorLabelText() As String
            Get
                Return lblNavigator.Text
            End Get
            Set(ByVal value As String)
                lblNavigator.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Each Used property shows or hides its button, while the matching Enabled property keeps
        ''' it visible but greyed; the two can be set independently.
        ''' </summary>
        Public Property NavigatorAddIsUsed() As Boolean
            Get
                Return btnAdd.Visible
            End Get
            Set(ByVal value As Boolean)
                btnAdd.Visible = value
            End Set
        End Property

        Public Property NavigatorEditIsUsed() As Boolean
            Get
                Return btnEdit.Visible
            End Get
            Set(ByVal value As Boolean)
                btnEdit.Visible = value
            End Set
        End Property

        Public Property NavigatorDeleteIsUsed() As Boolean
            Get
                Return btnDelete.Visible
            End Get
            Set(ByVal value As Boolean)
                btnDelete.Visible = value
            End Set
        End Property

        Public Property NavigatorAddIsEnabled() As Boolean
            Get
                Return btnAdd.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnAdd.Enabled = value
            End Set
        End Property

        Public Property NavigatorEditIsEnabled() As Boolean
            Get
                Return btnEdit.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnEdit.Enabled = value
            End Set
        End Property

        Public Property NavigatorDeleteIsEnabled() As Boolean
            Get
                Return btnDelete.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnDelete.Enabled = value
            End Set
        End Property

        ''' <summary>Enables or disables the combo and the Previous and Next buttons.</summary>
        Public Property EnableNavigation() As Boolean
            Get
                Return cboNavigator.Enabled
            End Get
            Set(ByVal value As Boolean)
                ' Add, Edit and Delete are left alone here and keep the Enabled flags set through
                ' the properties above.
                cboNavigator.Enabled = value
                btnPrevious.Enabled = value
                btnNext.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Lists the records by DisplayMember again and selects the current one.
        ''' </summary>
        Public Sub ResetCurrent()
            ' The flag covers Items.Clear and the SelectedIndex assignment below, and both of
            ' these can raise SelectedIndexChanged.
            _syncing = True
            cboNavigator.Items.Clear()
            ' Each entry is the record itself when DisplayMember is empty; otherwise it is the
            ' value of the property of that name, found ignoring case. That property must exist on
            ' every record. A null value is listed as an empty string, so the combo keeps one item
            ' per record and its indexes match list positions.
            For Each record As Object In _bindingSource.List
                Dim text As Object = If(_displayMember = "", record, TypeDescriptor.GetProperties(record).Find(_displayMember, True).GetValue(record))
                cboNavigator.Items.Add(If(text, String.Empty))
            Next
            ' With 3 records at Position 1, the second item is selected. An empty source has
            ' Position -1, which is less than 0 items, so -1 is assigned and nothing is selected.
            cboNavigator.SelectedIndex = If(_bindingSource.Position < cboNavigator.Items.Count, _bindingSource.Position, -1)
            _syncing = False
        End Sub

        ''' <summary>
        ''' Relists from the source first, so the repaint shows current records.
        ''' </summary>
        Public Overrides Sub Refresh()
            ResetCurrent()
            MyBase.Refresh()
        End Sub

        Private Sub BindingSource_Changed(ByVal sender As Object, ByVal e As EventArgs)
            ResetCurrent()
        End Sub

        Public Sub OnCboNavigatorSelectedIndexChanged(ByVal e As EventArgs)
            RaiseEvent cboNavigatorSelectedIndexChanged(Me, e)
        End Sub

        ''' <summary>
        ''' A record chosen in the combo is announced, then made current.
        ''' </summary>
        Private Sub cboNavigator_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboNavigator.SelectedIndexChanged
            ' Setting Position below raises PositionChanged, which runs ResetCurrent; the flag
            ' that ResetCurrent sets keeps its rebuild from re-entering this handler.
            If _syncing Then Return
            OnCboNavigatorSelectedIndexChanged(e)
            ' Items match list positions one to one, so the combo index is written straight to
            ' Position.
            _bindingSource.Position = cboNavigator.SelectedIndex
        End Sub

        ''' <summary>
        ''' The host moves the source; the PositionChanged that follows then reselects the combo
        ''' through ResetCurrent.
        ''' </summary>
        Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevious.Click
            RaiseEvent MovePreviousItemClick(Me, e)
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
            RaiseEvent MoveNextItemClick(Me, e)
        End Sub

        Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
            RaiseEvent AddNewItemClick(Me, e)
        End Sub

        Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
            RaiseEvent EditItemClick(Me, e)
        End Sub

        Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
            RaiseEvent DeleteItemClick(Me, e)
        End Sub

    End Class

End Namespace
