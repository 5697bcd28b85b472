Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FinanceProxyService
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.SecurityController.Interface.Services

''' <summary>Registers the stand-ins as the program will, and keeps the messages that the screen publishes.</summary>
Public Class Registration
    Public Messages As String() = {}

    Public Shared Function Start(ByVal oWorkItem As WorkItem, ByVal ParamArray grantedUnits As String()) As Registration
        Dim oFinance As New FinanceService
        oFinance.Add(1, "1001", bankRejectDt:=#2026-10-05#, strBankRejectCd:="R01")
        oFinance.Add(2, "1002", #2026-11-02#)
        oFinance.Add(3, "2001")
        oFinance.Add(4, "2002")
        oWorkItem.Services.Add(Of IFinanceProxyService)(oFinance)
        oWorkItem.Services.Add(Of IErrorMessageService)(New ErrorMessageService)
        oWorkItem.Services.Add(Of ICodeService)(New CodeService)
        oWorkItem.Services.Add(Of ISecurityService)(New SecurityService(grantedUnits))
        Return oWorkItem.Items.AddNew(Of Registration)()
    End Function

    <EventSubscription("ShowMessages")>
    Public Sub OnShowMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
        Messages = e.Data.Select(Function(o) o.PublicErrorDc).ToArray()
    End Sub
End Class
