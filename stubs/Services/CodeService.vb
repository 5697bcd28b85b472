' Stands in for the code table server behind ICodeService: the bank reject reasons, code type 169.
Imports TALMEBEX.CodeController.Interface.Services

Public Class CodeService
    Implements ICodeService

    Private ReadOnly _bankRejectReasons As New Dictionary(Of String, String) From {
        {"R01", "Insufficient funds"}, {"R02", "Account closed"}, {"R03", "No account found"}}

    Public Function GetCodeDescription(ByVal iCodeType As Integer, ByVal strCode As String) As String Implements ICodeService.GetCodeDescription
        If iCodeType = 169 AndAlso _bankRejectReasons.ContainsKey(strCode) Then Return _bankRejectReasons(strCode)
        Return String.Empty
    End Function
End Class
