' Stand-in for the Composite UI Application Block (Microsoft.Practices.CompositeUI / ObjectBuilder): event publication and subscription by topic.
Namespace CompositeUI.EventBroker

    ''' <summary>
    ''' Only Global is defined here, and Register never reads a publication's Scope, so a topic
    ''' reaches only subscribers registered with the same WorkItem; in the Composite UI Application
    ''' Block a Global publication also reaches subscribers in other WorkItems.
    ''' </summary>
    Public Enum PublicationScope
        [Global]
    End Enum

    ''' <summary>
    ''' The Composite UI Application Block also offers a Background option, which this stub does not
    ''' define.
    ''' </summary>
    Public Enum ThreadOption
        Publisher
        UserInterface
    End Enum

    ''' <summary>Marks an event whose raising fires the given topic.</summary>
    <AttributeUsage(AttributeTargets.Event)>
    Public Class EventPublicationAttribute
        Inherits Attribute
        Private ReadOnly _topic As String
        Private ReadOnly _scope As PublicationScope

        Public Sub New(ByVal topic As String, ByVal scope As PublicationScope)
            _topic = topic
            _scope = scope
        End Sub

        Public ReadOnly Property Topic() As String
            Get
                Return _topic
            End Get
        End Property

        Public ReadOnly Property Scope() As PublicationScope
            Get
                Return _scope
            End Get
        End Property
    End Class

    ''' <summary>Marks a method (sender, e) to be called when the given topic fires.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class EventSubscriptionAttribute
        Inherits Attribute
        Private ReadOnly _topic As String

        Public Sub New(ByVal topic As String)
            _topic = topic
        End Sub

        Public ReadOnly Property Topic() As String
            Get
                Return _topic
            End Get
        End Property

        Public Property Thread() As ThreadOption = ThreadOption.Publisher
    End Class

    ''' <summary>Publishers and subscribers of one WorkItem, joined by topic.</summary>
    Friend Class EventTopics
        Private ReadOnly _context As SynchronizationContext
        Private ReadOnly _subscribers As New Dictionary(Of String, List(Of Subscriber))

        Public Sub New(ByVal context As SynchronizationContext)
            _context = context
        End Sub

        ''' <summary>Hooks the object's published events and records its subscriber methods.</summary>
        Public Sub Register(ByVal item As Object)
            Dim type As Type = item.GetType()
            For Each ev As EventInfo In type.GetEvents(BindingFlags.Public Or BindingFlags.Instance)
                Dim pub As EventPublicationAttribute = CType(Attribute.GetCustomAttribute(ev, GetType(EventPublicationAttribute)), EventPublicationAttribute)
                If pub IsNot Nothing Then
                    Dim helper As New Publication(Me, pub.Topic)
                    ev.AddEventHandler(item, [Delegate].CreateDelegate(ev.EventHandlerType, helper, GetType(Publication).GetMethod("Fire")))
                End If
            Next
            For Each method As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.Instance)
                For Each subscription As EventSubscriptionAttribute In Attribute.GetCustomAttributes(method, GetType(EventSubscriptionAttribute))
                    If Not _subscribers.ContainsKey(subscription.Topic) Then _subscribers(subscription.Topic) = New List(Of Subscriber)
                    _subscribers(subscription.Topic).Add(New Subscriber With {.Target = item, .Method = method, .Thread = subscription.Thread})
                Next
            Next
        End Sub

        ''' <summary>Calls every subscriber of the topic with (sender, e).</summary>
        Public Sub Fire(ByVal topic As String, ByVal sender As Object, ByVal e As EventArgs)
            Dim list As List(Of Subscriber) = Nothing
            If Not _subscribers.TryGetValue(topic, list) Then Return
            For Each s As Subscriber In list.ToArray()
                If s.Thread = ThreadOption.UserInterface AndAlso _context IsNot Nothing AndAlso _context IsNot SynchronizationContext.Current Then
                    _context.Send(Sub(state) Invoke(s, sender, e), Nothing)
                Else
                    Invoke(s, sender, e)
                End If
            Next
        End Sub

        Private Shared Sub Invoke(ByVal s As Subscriber, ByVal sender As Object, ByVal e As EventArgs)
            Try
                s.Method.Invoke(s.Target, New Object() {sender, e})
            Catch ex As TargetInvocationException
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        Private Class Subscriber
            Public Target As Object
            Public Method As MethodInfo
            Public Thread As ThreadOption
        End Class

        ''' <summary>Handler bound to a published event; fires its topic.</summary>
        Private Class Publication
            Private ReadOnly _owner As EventTopics
            Private ReadOnly _topic As String

            Public Sub New(ByVal owner As EventTopics, ByVal topic As String)
                _owner = owner
                _topic = topic
            End Sub

            Public Sub Fire(ByVal sender As Object, ByVal e As EventArgs)
                _owner.Fire(_topic, sender, e)
            End Sub
        End Class
    End Class

End Namespace
