Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.MoveFIRedemptionData.Interface.BusinessEntities
Imports TALMEBEX.Services.Finance.BusinessObjects

Public Class MoveFIRedemptionDataTranslator
    Implements IEntityTranslatorService

    ''' <summary>
    ''' Each finance row becomes a cRedemptionMove in the same order, copying the ID, tag, dates and
    ''' reject code; FI_Number and BankRejectReason are not set. The result is always a
    ''' cRedemptionMoveDataSetEntity, so T must be that type or a base of it, and source must be a
    ''' RedemptionMoveDataSetEntity, or a cast throws InvalidCastException.
    ''' </summary>
    Public Function Translate(Of T)(ByVal source As Object) As T Implements IEntityTranslatorService.Translate
        Dim oEntity As New cRedemptionMoveDataSetEntity
        For Each oRow As RedemptionMoveRow In DirectCast(source, RedemptionMoveDataSetEntity).Rows
            oEntity.cRedemptionMoveList.Add(New cRedemptionMove With {.ID = oRow.ID, .WhichFI = oRow.WhichFI,
                .RedemptionDt = oRow.RedemptionDt, .BankRejectDt = oRow.BankRejectDt, .BankRejectCd = oRow.BankRejectCd})
        Next
        ' Going through CObj lets DirectCast convert to the type parameter T, which it cannot do
        ' straight from a class.
        Return DirectCast(CObj(oEntity), T)
    End Function
End Class
