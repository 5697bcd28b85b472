Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' One FI as the screen holds it; the translator fills every property except BankRejectReason,
    ''' which the tests expect to carry the description of BankRejectCd.
    ''' </summary>
    Public Class cRedemptionMove
        Public Property ID As Integer?
        Public Property WhichFI As String
        Public Property RedemptionDt As Date?
        Public Property BankRejectDt As Date?
        Public Property BankRejectCd As String
        Public Property BankRejectReason As String
    End Class

    Public Class cRedemptionMoveDataSetEntity
        Public ReadOnly Property cRedemptionMoveList As New ClientList(Of cRedemptionMove)
    End Class

End Namespace
