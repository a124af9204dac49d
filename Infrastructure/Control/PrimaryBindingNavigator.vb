Namespace Control

    ''' <summary>
    ''' The participant navigator at the top of a screen: first, previous, next, last and the
    ''' position, without add or delete. On a position change it resets the record navigator of
    ''' the participant (MychildNavigator).
    ''' </summary>
    Public Class PrimaryBindingNavigator
        Inherits BindingNavigator

        Private _mychildNavigator As NavigatorUserControl
        Private _enableNavigation As Boolean = True
        ' The BindingSource whose PositionChanged is hooked.
        Private _hooked As BindingSource

        Public Sub New()
            MyBase.New(True)
            Dim addItem As ToolStripItem = Me.AddNewItem
            Dim deleteItem As ToolStripItem = Me.DeleteItem
            Me.AddNewItem = Nothing
            Me.DeleteItem = Nothing
            Me.Items.Remove(addItem)
            Me.Items.Remove(deleteItem)
            ' Drop the separator that stood before the removed items.
            If TypeOf Me.Items(Me.Items.Count - 1) Is ToolStripSeparator Then
                Me.Items.RemoveAt(Me.Items.Count - 1)
            End If
        End Sub

        Public Property MychildNavigator() As NavigatorUserControl
            Get
                Return _mychildNavigator
            End Get
            Set(ByVal value As NavigatorUserControl)
                _mychildNavigator = value
            End Set
        End Property

        ''' <summary>Enables or disables the move items and the position box.</summary>
        Public Property EnableNavigation() As Boolean
            Get
                Return _enableNavigation
            End Get
            Set(ByVal value As Boolean)
                _enableNavigation = value
                RefreshItemsCore()
            End Set
        End Property

        ''' <summary>
        ''' The base enables the items from the position on every refresh, so they are disabled
        ''' again here when navigation is off. A new BindingSource gets its PositionChanged hooked.
        ''' </summary>
        Protected Overrides Sub RefreshItemsCore()
            MyBase.RefreshItemsCore()
            If Me.BindingSource IsNot _hooked Then
                If _hooked IsNot Nothing Then RemoveHandler _hooked.PositionChanged, AddressOf BindingSource_PositionChanged
                _hooked = Me.BindingSource
                If _hooked IsNot Nothing Then AddHandler _hooked.PositionChanged, AddressOf BindingSource_PositionChanged
            End If
            If Not _enableNavigation Then
                For Each item As ToolStripItem In New ToolStripItem() {MoveFirstItem, MovePreviousItem, MoveNextItem, MoveLastItem, PositionItem}
                    item.Enabled = False
                Next
            End If
        End Sub

        Private Sub BindingSource_PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _mychildNavigator IsNot Nothing Then _mychildNavigator.ResetCurrent()
        End Sub

    End Class

End Namespace
