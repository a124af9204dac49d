' Stand-in for the Composite UI Application Block (Microsoft.Practices.CompositeUI / ObjectBuilder): the service collection and the object builder.
Namespace CompositeUI.Collections

    ''' <summary>Services of a WorkItem, keyed by their registered type.</summary>
    Public Class ServiceCollection
        Private ReadOnly _services As New Dictionary(Of Type, Object)

        ''' <summary>Registers a service under the type TService.</summary>
        Public Sub Add(Of TService)(ByVal service As TService)
            _services(GetType(TService)) = service
        End Sub

        ''' <summary>Returns the service, Nothing (or an error if ensureExists) when missing.</summary>
        Public Function [Get](Of TService)(Optional ByVal ensureExists As Boolean = False) As TService
            Return DirectCast([Get](GetType(TService), ensureExists), TService)
        End Function

        Public Function [Get](ByVal serviceType As Type, ByVal ensureExists As Boolean) As Object
            Dim service As Object = Nothing
            If Not _services.TryGetValue(serviceType, service) AndAlso ensureExists Then
                Throw New ServiceMissingException(serviceType)
            End If
            Return service
        End Function
    End Class

    ''' <summary>Objects of a WorkItem; builds them with injection and joins their events.</summary>
    Public Class ManagedObjectCollection
        Private ReadOnly _workItem As WorkItem
        Private ReadOnly _items As New List(Of Object)
        Private ReadOnly _topics As EventBroker.EventTopics

        Friend Sub New(ByVal workItem As WorkItem)
            _workItem = workItem
            _topics = New EventBroker.EventTopics(workItem.Context)
        End Sub

        ''' <summary>Builds a new T with injection applied and keeps it.</summary>
        Public Function AddNew(Of T)() As T
            Return DirectCast(Build(GetType(T), Nothing), T)
        End Function

        ''' <summary>Applies property injection to an existing object and keeps it.</summary>
        Public Sub Add(ByVal item As Object)
            Build(item.GetType(), item)
        End Sub

        Private Function Build(ByVal type As Type, ByVal item As Object) As Object
            Dim services As ServiceCollection = _workItem.Services
            If item Is Nothing Then
                Dim ctor As ConstructorInfo = type.GetConstructors().OrderByDescending(Function(c) c.GetParameters().Length).First()
                Dim args As Object() = ctor.GetParameters().Select(Function(p) If(Attribute.IsDefined(p, GetType(ServiceDependencyAttribute)), services.Get(p.ParameterType, True), Nothing)).ToArray()
                item = ctor.Invoke(args)
            End If
            For Each prop As PropertyInfo In type.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If Attribute.IsDefined(prop, GetType(ServiceDependencyAttribute)) Then
                    prop.SetValue(item, services.Get(prop.PropertyType, True), Nothing)
                ElseIf Attribute.IsDefined(prop, GetType(ObjectBuilder.CreateNewAttribute)) Then
                    prop.SetValue(item, Build(prop.PropertyType, Nothing), Nothing)
                End If
            Next
            _topics.Register(item)
            _items.Add(item)
            Return item
        End Function
    End Class

End Namespace
