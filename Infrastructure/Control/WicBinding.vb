Namespace Control

    ''' <summary>
    ''' A plain Binding, used by the screens for their labels.
    ''' </summary>
    Public Class WicBinding
        Inherits Binding

        Public Sub New(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String, ByVal formattingEnabled As Boolean)
            MyBase.New(propertyName, dataSource, dataMember, formattingEnabled)
            Dim records As BindingSource = TryCast(dataSource, BindingSource)
            If records IsNot Nothing Then AddHandler records.ListChanged, AddressOf Records_ListChanged
        End Sub

        ''' <summary>
        ''' .NET clears the control's value when the list becomes empty; Mono leaves the last one.
        ''' </summary>
        Private Sub Records_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If CType(sender, BindingSource).Count = 0 AndAlso Control IsNot Nothing Then
                TypeDescriptor.GetProperties(Control)(PropertyName).SetValue(Control, Nothing)
            End If
        End Sub

    End Class

End Namespace
