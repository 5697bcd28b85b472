' Stands in for Microsoft's Composite UI Application Block (CAB), as far as this module calls it: one
' root work item, so every topic is global, and subscribers run on the firing thread.
Imports System.Reflection
Imports Microsoft.Practices.CompositeUI.EventBroker

Namespace Microsoft.Practices.CompositeUI

    Public Class ServiceDependencyAttribute
        Inherits Attribute
    End Class

    Public Class ModuleInit
        Public Overridable Sub Load()
        End Sub
    End Class

    Public Class ServiceCollection
        Inherits Dictionary(Of Type, Object)

        Public Overloads Sub Add(Of T)(ByVal service As T)
            Add(GetType(T), service)
        End Sub

        Public Function [Get](Of T)(ByVal ensureExists As Boolean) As T
            Return DirectCast([Get](GetType(T), ensureExists), T)
        End Function

        Friend Function [Get](ByVal oType As Type, ByVal ensureExists As Boolean) As Object
            ' A missing service with ensureExists gives InvalidOperationException here, while CAB
            ' throws its ServiceMissingException.
            If ensureExists AndAlso Not ContainsKey(oType) Then Throw New InvalidOperationException(oType.FullName & " is not registered.")
            Return If(ContainsKey(oType), Item(oType), Nothing)
        End Function
    End Class

    Public Class ManagedObjectCollection
        Private ReadOnly _workItem As WorkItem
        Private ReadOnly _publications As New List(Of Tuple(Of Object, EventInfo, [Delegate]))

        Friend Sub New(ByVal workItem As WorkItem)
            _workItem = workItem
        End Sub

        Public Function AddNew(Of T)() As T
            Dim oConstructor As ConstructorInfo = GetType(T).GetConstructors()(0)
            Dim oItem As Object = oConstructor.Invoke(oConstructor.GetParameters().Select(Function(o) _workItem.Services.Get(o.ParameterType, True)).ToArray())
            Add(oItem)
            Return DirectCast(oItem, T)
        End Function

        Public Sub Add(ByVal item As Object)
            For Each oProperty As PropertyInfo In item.GetType().GetProperties()
                If oProperty.IsDefined(GetType(ServiceDependencyAttribute), True) Then oProperty.SetValue(item, _workItem.Services.Get(oProperty.PropertyType, True), Nothing)
            Next
            For Each oMethod As MethodInfo In item.GetType().GetMethods()
                For Each oSubscription As EventSubscriptionAttribute In oMethod.GetCustomAttributes(GetType(EventSubscriptionAttribute), True)
                    _workItem.EventTopics(oSubscription.Topic).Subscribers.Add(Tuple.Create(item, oMethod))
                Next
            Next
            For Each oEvent As EventInfo In item.GetType().GetEvents()
                For Each oPublication As EventPublicationAttribute In oEvent.GetCustomAttributes(GetType(EventPublicationAttribute), True)
                    Dim oFire As EventHandler = Sub(sender, e) _workItem.EventTopics(oPublication.Topic).Fire(sender, e, _workItem, oPublication.Scope)
                    _publications.Add(Tuple.Create(item, oEvent, [Delegate].CreateDelegate(oEvent.EventHandlerType, oFire.Target, oFire.Method)))
                    oEvent.AddEventHandler(item, _publications.Last().Item3)
                Next
            Next
        End Sub

        Public Sub Remove(ByVal item As Object)
            For Each oTopic As EventTopic In _workItem.Topics.Values
                oTopic.Subscribers.RemoveAll(Function(o) o.Item1 Is item)
            Next
            For Each oPublication In _publications.FindAll(Function(o) o.Item1 Is item)
                oPublication.Item2.RemoveEventHandler(item, oPublication.Item3)
                _publications.Remove(oPublication)
            Next
        End Sub
    End Class

    Public Class WorkItem
        Public ReadOnly Property State As New Hashtable
        Public ReadOnly Property Services As New ServiceCollection
        Public ReadOnly Property Items As ManagedObjectCollection
        Friend ReadOnly Topics As New Dictionary(Of String, EventTopic)

        Public Sub New()
            Items = New ManagedObjectCollection(Me)
            Services.Add(Me)
        End Sub

        Public ReadOnly Property RootWorkItem As WorkItem
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property EventTopics(ByVal topic As String) As EventTopic
            Get
                If Not Topics.ContainsKey(topic) Then Topics.Add(topic, New EventTopic)
                Return Topics(topic)
            End Get
        End Property
    End Class

End Namespace

Namespace Microsoft.Practices.CompositeUI.EventBroker

    Public Enum PublicationScope
        [Global]
    End Enum

    Public Enum ThreadOption
        UserInterface
    End Enum

    Public Class EventPublicationAttribute
        Inherits Attribute

        Public Sub New(ByVal topic As String, ByVal scope As PublicationScope)
            Me.Topic = topic
            Me.Scope = scope
        End Sub

        Public ReadOnly Property Topic As String
        Public ReadOnly Property Scope As PublicationScope
    End Class

    Public Class EventSubscriptionAttribute
        Inherits Attribute

        Public Sub New(ByVal topic As String)
            Me.Topic = topic
        End Sub

        Public ReadOnly Property Topic As String
        Public Property Thread As ThreadOption
    End Class

    Public Class EventTopic
        Friend ReadOnly Subscribers As New List(Of Tuple(Of Object, MethodInfo))

        ''' <summary>Goes through a copy, since a subscriber may remove itself.</summary>
        Public Sub Fire(ByVal sender As Object, ByVal e As EventArgs, ByVal workItem As WorkItem, ByVal scope As PublicationScope)
            For Each oSubscriber In Subscribers.ToArray()
                ' A subscriber that throws stops this loop and surfaces wrapped in
                ' TargetInvocationException; CAB instead calls the remaining subscribers and then
                ' throws an EventTopicException gathering the failures.
                oSubscriber.Item2.Invoke(oSubscriber.Item1, {sender, e})
            Next
        End Sub
    End Class

End Namespace
