' Stands in for the error message server behind IErrorMessageService: the messages this screen raises.
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services

Public Class ErrorMessageService
    Implements IErrorMessageService

    Private ReadOnly _messages As New Dictionary(Of Integer, String) From {
        {9099, "{0} must be numeric."},
        {50001, "FI {0} was not found."},
        {50002, "FI {0} has not been redeemed or bank rejected."},
        {50003, "FI {0} has already been redeemed or bank rejected."},
        {50006, "{0} is required."}}

    Public Function GetErrorMessage(ByVal iErrorCode As Integer) As cErrorMessage Implements IErrorMessageService.GetErrorMessage
        Return New cErrorMessage With {.PublicErrorDc = _messages(iErrorCode)}
    End Function
End Class
