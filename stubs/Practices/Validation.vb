' Stands in for Enterprise Library's Validation Application Block: the results that a validation
' collects, as far as this module calls them.
Namespace Microsoft.Practices.EnterpriseLibrary.Validation

    Public Class ValidationResult
        Public Sub New(ByVal message As String, ByVal target As Object, ByVal key As String, ByVal tag As String, ByVal validator As Object)
            Me.Message = message
        End Sub

        Public ReadOnly Property Message As String
    End Class

    Public Class ValidationResults
        Inherits List(Of ValidationResult)

        Public Sub AddResult(ByVal result As ValidationResult)
            Add(result)
        End Sub
    End Class

End Namespace
