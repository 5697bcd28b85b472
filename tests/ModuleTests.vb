Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.MoveFIRedemptionData
Imports Xunit

' Mono's Windows Forms is not safe to use from two threads at once, so test classes run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so each test gets its own work item, shell and module
''' window.
''' </summary>
Public Class ModuleTests
    Private ReadOnly _workItem As New WorkItem
    Private _shell As Shell
    Private _form As Form

    Private Sub Open(ByVal ParamArray grantedUnits As String())
        ' Start creates the shell without showing it, so the shell is not among the open forms.
        _shell = Shell.Start(_workItem, grantedUnits)
        _workItem.Items.AddNew(Of MoveFIRedemptionDataModule)().Load()
        ' The module's window is the last form opened; each test closes it, or has it closed, so
        ' the next test does not find it.
        _form = Application.OpenForms.Cast(Of Form)().Last()
    End Sub

    Private Function Find(ByVal strName As String) As Control
        ' Searches nested controls too, since the view's controls sit inside a layout panel; a
        ' missing name throws IndexOutOfRangeException.
        Return _form.Controls.Find(strName, True)(0)
    End Function

    Private Sub Fire(ByVal strTopic As String)
        ' Fires with a Boolean True, as the shell's Close menu item does.
        _workItem.EventTopics(strTopic).Fire(Me, New EventArgs(Of Boolean)(True), _workItem, PublicationScope.Global)
    End Sub

    <Fact>
    Public Sub OpeningShowsTheNumberPassedInAndNamesTheScreen()
        ' Set before Open so that it is in State when the view loads.
        _workItem.State("FI_Nr") = "1001"
        Open()
        Assert.Equal("1001", Find("txtFromFI").Text)
        Assert.Null(_workItem.State("FI_Nr"))
        Assert.Equal("MoveFIRedemptionDataView", _shell.Status.Text)
        _form.Close()
    End Sub

    <Theory>
    <InlineData("MoveFIRedemptionDataView", True)>
    <InlineData("OtherView", False)>
    Public Sub SelectAndMoveThroughTheButtons(ByVal strGrantedUnit As String, ByVal bCanMove As Boolean)
        ' 1001 is bank rejected with R01 and 2001 is free, so Select succeeds; Move is then
        ' enabled only when the view's unit is granted.
        Open(strGrantedUnit)
        Find("txtFromFI").Text = "1001"
        Find("txtToFI").Text = "2001"
        CType(Find("btnSelect"), Button).PerformClick()
        Assert.Equal(bCanMove, Find("btnMove").Enabled)
        ' PerformClick does nothing on a disabled button, so without the grant no move happens and
        ' the To label never shows R01's reason, Insufficient funds.
        CType(Find("btnMove"), Button).PerformClick()
        Assert.Equal(bCanMove, Find("lblToFI").Text.Contains("Insufficient funds"))
        ' Whether or not the move ran, Move is disabled afterwards.
        Assert.False(Find("btnMove").Enabled)
        _form.Close()
    End Sub

    <Theory>
    <InlineData("Close")>
    <InlineData("CloseYourView")>
    Public Sub ClosingTopicClosesTheWindowOnce(ByVal strTopic As String)
        Open()
        ' One firing closes and disposes the window and blanks the status text.
        Fire(strTopic)
        Assert.True(_form.IsDisposed)
        Assert.Equal("", _shell.Status.Text)
        _shell.Status.Text = "Other"
        ' The second firing leaves Other in place, so nothing still subscribed reacts after the
        ' close.
        Fire(strTopic)
        Assert.Equal("Other", _shell.Status.Text)
    End Sub
End Class
