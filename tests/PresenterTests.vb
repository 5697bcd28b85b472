Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.MoveFIRedemptionData
Imports TALMEBEX.MoveFIRedemptionData.Interface.BusinessEntities
Imports Xunit

''' <summary>
''' Drives the presenter with no view, reading its outcome from the shell's message list.
''' </summary>
Public Class PresenterTests
    Private ReadOnly _workItem As New WorkItem
    ''' <summary>
    ''' Start registers the stub services with no unit granted and adds the shell, so its message
    ''' list receives ShowMessages.
    ''' </summary>
    Private ReadOnly _shell As Shell = Shell.Start(_workItem)
    Private ReadOnly _presenter As MoveFIRedemptionDataPresenter

    Public Sub New()
        ' Module Load, which otherwise registers the translator, never runs here.
        _workItem.Services.Add(Of IEntityTranslatorService)(New MoveFIRedemptionDataTranslator)
        ' Built through AddNew so it gets the work item and its subscriptions.
        _presenter = _workItem.Items.AddNew(Of MoveFIRedemptionDataPresenter)()
    End Sub

    Private Function Messages() As IEnumerable(Of String)
        ' Holds only what the last ShowMessages sent.
        Return _shell.Messages.Items.Cast(Of String)()
    End Function

    Private Function SelectFIs(ByVal strFrom As String, ByVal strTo As String) As Boolean
        _presenter.FromFI_Number = strFrom
        _presenter.ToFI_Number = strTo
        Return _presenter.SelectFIs()
    End Function

    <Fact>
    Public Sub ValidateReportsEachNumberThatIsNotNumeric()
        _presenter.FromFI_Number = "10a1"
        _presenter.ToFI_Number = "x"
        Assert.False(_presenter.Validate())
        ' Both numbers are reported in one list, From first, each naming its field.
        Assert.Equal({"From FI must be numeric.", "To FI must be numeric."}, Messages)
        _presenter.FromFI_Number = " 1001 "
        _presenter.ToFI_Number = ""
        ' Spaces around digits pass, and an empty number is not a numeric error; the required
        ' check comes in SelectFIs, as the theory below shows.
        Assert.True(_presenter.Validate())
        ' A passing Validate sends an empty list, clearing the two earlier messages.
        Assert.Empty(Messages())
    End Sub

    <Fact>
    Public Sub SelectFIsLoadsBothRecordsWithTheReason()
        Assert.True(SelectFIs("1001", "2001"))
        Assert.Empty(Messages())
        ' 1001's reject code R01 is turned into its description.
        Assert.Equal("Insufficient funds", _presenter.FromFI.BankRejectReason)
        ' 2001 is the fourth FI added by Start, with ID 4.
        Assert.Equal(4, _presenter.ToFI.ID.Value)
    End Sub

    ''' <summary>
    ''' 2002 was never redeemed or rejected, so it cannot be the From FI; 1002 is already redeemed,
    ''' so it cannot be the To FI; when both are missing both are reported, From first.
    ''' </summary>
    <Theory>
    <InlineData("", "2001", "From FI Number is required.")>
    <InlineData("1001", "", "To FI Number is required.")>
    <InlineData("9999", "2001", "FI 9999 was not found.")>
    <InlineData("1001", "9999", "FI 9999 was not found.")>
    <InlineData("2002", "2001", "FI 2002 has not been redeemed or bank rejected.")>
    <InlineData("1001", "1002", "FI 1002 has already been redeemed or bank rejected.")>
    <InlineData("8888", "9999", "FI 8888 was not found.|FI 9999 was not found.")>
    Public Sub SelectFIsReportsWhatForbidsTheMove(ByVal strFrom As String, ByVal strTo As String, ByVal strMessages As String)
        Assert.False(SelectFIs(strFrom, strTo))
        ' The expected messages are split on the bar and compared with the list in order.
        Assert.Equal(strMessages.Split("|"c), Messages)
    End Sub

    <Fact>
    Public Sub MoveFIDataMovesTheRedemptionDataOrReportsBothNumbers()
        Assert.True(SelectFIs("1001", "2001"))
        _presenter.MoveFIData()
        Assert.Empty(Messages())
        ' After the move the From FI no longer has a bank reject date, and the To FI carries the
        ' rejection and its reason.
        Assert.False(_presenter.FromFI.BankRejectDt.HasValue)
        Assert.Equal("Insufficient funds", _presenter.ToFI.BankRejectReason)
        ' ID 99 matches no FI, so the move finds nothing; both numbers still set on the presenter,
        ' 1001 and 2001, are reported as not found.
        _presenter.ToFI = New cRedemptionMove With {.ID = 99}
        _presenter.MoveFIData()
        Assert.Equal({"FI 1001 was not found.", "FI 2001 was not found."}, Messages)
    End Sub
End Class
