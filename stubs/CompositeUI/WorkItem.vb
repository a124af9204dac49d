' Stand-in for the Composite UI Application Block (Microsoft.Practices.CompositeUI / ObjectBuilder): the WorkItem container and ServiceMissingException.
Namespace CompositeUI

    ''' <summary>Holds the services and the built objects of one application part.</summary>
    Public Class WorkItem
        Private ReadOnly _services As New Collections.ServiceCollection
        Private ReadOnly _items As Collections.ManagedObjectCollection

        ''' <summary>The synchronization context current when the WorkItem was created.</summary>
        Friend ReadOnly Context As SynchronizationContext

        Public Sub New()
            Context = SynchronizationContext.Current
            _services.Add(Of WorkItem)(Me)
            _items = New Collections.ManagedObjectCollection(Me)
        End Sub

        Public ReadOnly Property Services() As Collections.ServiceCollection
            Get
                Return _services
            End Get
        End Property

        Public ReadOnly Property Items() As Collections.ManagedObjectCollection
            Get
                Return _items
            End Get
        End Property
    End Class

    ''' <summary>Thrown when a required service is not registered.</summary>
    Public Class ServiceMissingException
        Inherits Exception

        Public Sub New(ByVal serviceType As Type)
            MyBase.New("Service " & serviceType.FullName & " is not available in the current WorkItem.")
        End Sub
    End Class

End Namespace
