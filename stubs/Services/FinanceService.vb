' Stands in for the finance server behind IFinanceProxyService: the FIs are held in memory.
Imports TALMEBEX.FinanceProxyService
Imports TALMEBEX.Services.Finance.BusinessObjects

Public Class FinanceService
    Implements IFinanceProxyService

    Private ReadOnly _fis As New List(Of RedemptionMoveRow)

    Public Sub Add(ByVal iID As Integer, ByVal strNumber As String, Optional ByVal redemptionDt As Date? = Nothing,
                   Optional ByVal bankRejectDt As Date? = Nothing, Optional ByVal strBankRejectCd As String = Nothing)
        _fis.Add(New RedemptionMoveRow With {.ID = iID, .FI_Number = strNumber, .RedemptionDt = redemptionDt, .BankRejectDt = bankRejectDt, .BankRejectCd = strBankRejectCd})
    End Sub

    Public Function GetRedeemedFIsByNumber(ByVal fromNumber As String, ByVal toNumber As String) As RedemptionMoveDataSetEntity Implements IFinanceProxyService.GetRedeemedFIsByNumber
        Return Answer(_fis.Find(Function(o) o.FI_Number = Trim(fromNumber)), _fis.Find(Function(o) o.FI_Number = Trim(toNumber)))
    End Function

    Public Function GetMoveRedeemedFIByNumber(ByVal fromId As Integer, ByVal toId As Integer) As RedemptionMoveDataSetEntity Implements IFinanceProxyService.GetMoveRedeemedFIByNumber
        Dim oFrom As RedemptionMoveRow = _fis.Find(Function(o) o.ID = fromId)
        Dim oTo As RedemptionMoveRow = _fis.Find(Function(o) o.ID = toId)
        If oFrom Is Nothing OrElse oTo Is Nothing Then Return New RedemptionMoveDataSetEntity
        oTo.RedemptionDt = oFrom.RedemptionDt
        oTo.BankRejectDt = oFrom.BankRejectDt
        oTo.BankRejectCd = oFrom.BankRejectCd
        oFrom.RedemptionDt = Nothing
        oFrom.BankRejectDt = Nothing
        oFrom.BankRejectCd = Nothing
        Return Answer(oFrom, oTo)
    End Function

    Private Function Answer(ByVal ParamArray oRows As RedemptionMoveRow()) As RedemptionMoveDataSetEntity
        Dim oAnswer As New RedemptionMoveDataSetEntity
        For i As Integer = 0 To 1
            Dim o As RedemptionMoveRow = oRows(i)
            If o IsNot Nothing Then oAnswer.Rows.Add(New RedemptionMoveRow With {.ID = o.ID, .FI_Number = o.FI_Number, .WhichFI = {"FROM", "TO"}(i), .RedemptionDt = o.RedemptionDt, .BankRejectDt = o.BankRejectDt, .BankRejectCd = o.BankRejectCd})
        Next
        Return oAnswer
    End Function
End Class
