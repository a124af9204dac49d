Namespace Control

    ''' <summary>
    ''' The participant navigator at the top of a screen: first, previous, next, last and the
    ''' position, without add or delete.
    ''' </summary>
    Public Class PrimaryBindingNavigator
        Inherits BindingNavigator

        Private _enableNavigation As Boolean = True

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

        ''' <summary>The record navigator of the current participant; it follows its own list.</summary>
        Public Property MychildNavigator As NavigatorUserControl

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
        ''' again here when navigation is off.
        ''' </summary>
        Protected Overrides Sub RefreshItemsCore()
            MyBase.RefreshItemsCore()
            If Not _enableNavigation Then
                For Each item As ToolStripItem In New ToolStripItem() {MoveFirstItem, MovePreviousItem, MoveNextItem, MoveLastItem, PositionItem}
                    item.Enabled = False
                Next
            End If
        End Sub

    End Class

End Namespace
