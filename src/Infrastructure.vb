Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.EnterpriseLibrary.Validation

Namespace Global.TALMEBEX.Infrastructure.Interface

    ''' <summary>
    ''' Wraps one value for a topic's subscribers; Data is set only by the constructor.
    ''' </summary>
    Public Class EventArgs(Of T)
        Inherits System.EventArgs

        Public Sub New(ByVal data As T)
            Me.Data = data
        End Sub

        Public ReadOnly Property Data As T
    End Class

    ''' <summary>
    ''' WorkItem is injected when the presenter is added to a work item's Items; View is set
    ''' afterwards by whoever created it, as the view's constructor does, so View is Nothing until
    ''' then.
    ''' </summary>
    Public MustInherit Class Presenter(Of TView)
        Implements IDisposable

        <ServiceDependency()>
        Public Property WorkItem As WorkItem
        Public Property View As TView

        Public Overridable Sub OnViewReady()
        End Sub

        Protected Overridable Sub PrepareToClose()
        End Sub

        Public Sub CloseView()
            ' PrepareToClose runs first while the view is still registered; removing the view then
            ' drops its topic subscriptions before its window closes.
            PrepareToClose()
            WorkItem.Items.Remove(View)
            ' Gives Nothing, and so closes nothing, when the view is not a Control or is not yet
            ' placed on a form.
            Dim oForm As Form = TryCast(View, Control)?.FindForm()
            oForm?.Close()
        End Sub

        Public Sub ShowSystemMessage()
            ' Publishes the view's Name, which the shell shows in its status label; a view that is
            ' not a Control sends Nothing.
            PublishSystemMessage(TryCast(View, Control)?.Name)
        End Sub

        Public Sub RemoveSystemMessage()
            PublishSystemMessage(String.Empty)
        End Sub

        Private Sub PublishSystemMessage(ByVal strMessage As String)
            WorkItem.EventTopics("SystemMessage").Fire(Me, New EventArgs(Of String)(strMessage), WorkItem, PublicationScope.Global)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Removing the presenter from Items drops its topic subscriptions, so it stops
            ' reacting to later topics.
            WorkItem.Items.Remove(Me)
        End Sub
    End Class

End Namespace

Namespace Global.TALMEBEX.Infrastructure.Interface.BusinessEntities

    Public Class ClientList(Of T)
        Inherits List(Of T)

        Public Function FindFirstInTheList(ByVal htCriteria As Hashtable) As T
            ' Each key names a property, read late-bound with CallByName; an item matches when
            ' every named property Equals the given value, so an Integer 4 does not match a Long
            ' 4. The first match in list order is returned, or Nothing if none; an empty table
            ' matches the first item, and a key naming no property throws. Example: a table with
            ' WhichFI = "FROM" picks the row tagged FROM.
            Return Find(Function(oItem) htCriteria.Keys.Cast(Of String)().All(Function(strKey) Equals(CallByName(oItem, strKey, CallType.Get), htCriteria(strKey))))
        End Function
    End Class

End Namespace

Namespace Global.TALMEBEX.Infrastructure.Interface.Services

    Public Interface IEntityTranslatorService
        Function Translate(Of T)(ByVal source As Object) As T
    End Interface

End Namespace

Namespace Global.TALMEBEX.Infrastructure.Interface.Common

    Public Class WICValidationResult
        Inherits ValidationResult

        Public Sub New(ByVal fields As List(Of String), ByVal message As String, ByVal target As Object, ByVal key As String, ByVal tag As String, ByVal validator As Object)
            MyBase.New(message, target, key, tag, validator)
            ' The field names become Parameters as objects; a Nothing list makes Cast throw
            ' ArgumentNullException.
            Parameters = fields.Cast(Of Object)().ToArray()
        End Sub

        Public ReadOnly Property Parameters As Object()
    End Class

End Namespace
