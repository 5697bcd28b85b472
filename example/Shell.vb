' Does the part of the CAB shell that hosts this module: it builds the root work item, registers
' the stand-ins of stubs/Services, shows the main window with its message area, and loads the module.
Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FinanceProxyService
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.MoveFIRedemptionData
Imports TALMEBEX.SecurityController.Interface.Services

''' <summary>
''' Main window of the example: a list of messages set by the ShowMessages topic and a status label
''' set by the SystemMessage topic, both wired only once Start adds the shell to the work item's
''' Items.
''' </summary>
Public Class Shell
    Inherits Form

    Public ReadOnly Messages As New ListBox With {.Dock = DockStyle.Fill}
    Public ReadOnly Status As New ToolStripStatusLabel

    ''' <summary>
    ''' Private, so a shell comes only from Start, which registers it in the work item and so
    ''' connects its two subscriptions.
    ''' </summary>
    Private Sub New(ByVal workItem As WorkItem)
        Dim oMenu As New MenuStrip
        ' The shell has no subscriber of its own for Close; the menu item only fires the global
        ' topic with True, and whatever subscribes to it closes the view.
        oMenu.Items.Add("Close", Nothing, Sub() workItem.EventTopics("Close").Fire(Me, New EventArgs(Of Boolean)(True), workItem, PublicationScope.Global))
        Dim oStatus As New StatusStrip
        oStatus.Items.Add(Status)
        ' Messages goes in first, so it sits at index 0 and is docked last, filling only the space
        ' the top menu and the bottom status strip leave.
        Controls.AddRange({Messages, oMenu, oStatus})
    End Sub

    <EventSubscription("ShowMessages")>
    Public Sub OnShowMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
        Messages.Items.Clear()
        ' Each message replaces the whole list with its PublicErrorDc strings, so an empty list
        ' clears it and callers can read Items back as strings.
        Messages.Items.AddRange(e.Data.Select(Function(o) o.PublicErrorDc).ToArray())
    End Sub

    <EventSubscription("SystemMessage")>
    Public Sub OnSystemMessage(ByVal sender As Object, ByVal e As EventArgs(Of String))
        ' An empty string, as RemoveSystemMessage sends, blanks the label.
        Status.Text = e.Data
    End Sub

    ''' <summary>Registers the stand-ins, granting update on the given units, and adds the shell.</summary>
    Public Shared Function Start(ByVal oWorkItem As WorkItem, ByVal ParamArray grantedUnits As String()) As Shell
        ' Test data by number: 1001 is bank rejected with code R01, 1002 and 1003 are redeemed,
        ' and 2001 and 2002 are neither; the tests lean on this, such as moving 1001 onto 2001.
        Dim oFinance As New FinanceService
        oFinance.Add(1, "1001", bankRejectDt:=#2026-10-05#, strBankRejectCd:="R01")
        oFinance.Add(2, "1002", #2026-11-02#)
        oFinance.Add(3, "1003", #2026-12-01#)
        oFinance.Add(4, "2001")
        oFinance.Add(5, "2002")
        oWorkItem.Services.Add(Of IFinanceProxyService)(oFinance)
        oWorkItem.Services.Add(Of IErrorMessageService)(New ErrorMessageService)
        oWorkItem.Services.Add(Of ICodeService)(New CodeService)
        ' Update is granted only on the unit names passed here; Main passes the view's Name, so
        ' Move can become enabled there.
        oWorkItem.Services.Add(Of ISecurityService)(New SecurityService(grantedUnits))
        Dim oShell As New Shell(oWorkItem)
        oWorkItem.Items.Add(oShell)
        Return oShell
    End Function

    <STAThread>
    Public Shared Sub Main(ByVal args As String())
        Dim oWorkItem As New WorkItem
        Dim oShell As Shell = Start(oWorkItem, "MoveFIRedemptionDataView")
        ' Set before the module loads; the opening test shows that, once the view loads, the
        ' number appears in the From box and the key is gone from State.
        If args.Length > 0 Then oWorkItem.State("FI_Nr") = args(0)
        oShell.Show()
        oWorkItem.Items.AddNew(Of MoveFIRedemptionDataModule)().Load()
        ' The module's window is a separate form, so closing the shell ends the message loop,
        ' while closing the module's window does not.
        Application.Run(oShell)
    End Sub
End Class
