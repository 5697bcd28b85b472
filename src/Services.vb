Imports TALMEBEX.Services.Finance.BusinessObjects

Namespace Global.TALMEBEX.ErrorMessageController.Interface.BusinessEntities

    ''' <summary>
    ''' Text of one message; the shell lists these PublicErrorDc values in its message area.
    ''' </summary>
    Public Class cErrorMessage
        Public Property PublicErrorDc As String
    End Class

End Namespace

Namespace Global.TALMEBEX.ErrorMessageController.Interface.Services

    Public Interface IErrorMessageService
        ''' <summary>
        ''' Looks up a message by its number.
        ''' </summary>
        Function GetErrorMessage(ByVal iErrorCode As Integer) As BusinessEntities.cErrorMessage
    End Interface

End Namespace

Namespace Global.TALMEBEX.CodeController.Interface.Services

    Public Interface ICodeService
        ''' <summary>
        ''' Describes a code within a code type; the tests show bank reject code R01 read as
        ''' Insufficient funds.
        ''' </summary>
        Function GetCodeDescription(ByVal iCodeType As Integer, ByVal strCode As String) As String
    End Interface

End Namespace

Namespace Global.TALMEBEX.SecurityController.Interface.Services

    Public Interface ISecurityService
        ''' <summary>
        ''' The view asks this with its own Name, and only CanUpdate is read.
        ''' </summary>
        Function GetUnitPermission(ByVal unitName As String) As IUnitAccess
    End Interface

    Public Interface IUnitAccess
        ReadOnly Property CanUpdate As Boolean
    End Interface

End Namespace

Namespace Global.TALMEBEX.Services.Finance.BusinessObjects

    ''' <summary>The finance service's answer: one row for each FI found, tagged FROM or TO in WhichFI.</summary>
    Public Class RedemptionMoveDataSetEntity
        ''' <summary>
        ''' The translator copies these rows in list order into the screen's entity.
        ''' </summary>
        Public ReadOnly Property Rows As New List(Of RedemptionMoveRow)
    End Class

    Public Class RedemptionMoveRow
        ''' <summary>
        ''' Integer here but Integer? on cRedemptionMove, so a translated ID always has a value.
        ''' </summary>
        Public Property ID As Integer
        Public Property FI_Number As String
        Public Property WhichFI As String
        Public Property RedemptionDt As Date?
        Public Property BankRejectDt As Date?
        Public Property BankRejectCd As String
    End Class

End Namespace

Namespace Global.TALMEBEX.FinanceProxyService

    Public Interface IFinanceProxyService
        ''' <summary>
        ''' Looks up both FIs by their numbers.
        ''' </summary>
        Function GetRedeemedFIsByNumber(ByVal fromNumber As String, ByVal toNumber As String) As RedemptionMoveDataSetEntity
        ''' <summary>
        ''' Takes the two rows' IDs rather than their numbers.
        ''' </summary>
        Function GetMoveRedeemedFIByNumber(ByVal fromId As Integer, ByVal toId As Integer) As RedemptionMoveDataSetEntity
    End Interface

End Namespace
