' Stands in for the sign-in and permission server behind ISecurityService: it grants update
' only on the unit names it is given.
Imports TALMEBEX.SecurityController.Interface.Services

Public Class SecurityService
    Implements ISecurityService

    Private ReadOnly _grantedUnits As String()

    Public Sub New(ByVal ParamArray grantedUnits As String())
        _grantedUnits = grantedUnits
    End Sub

    Public Function GetUnitPermission(ByVal unitName As String) As IUnitAccess Implements ISecurityService.GetUnitPermission
        Return New UnitAccess With {.CanUpdate = _grantedUnits.Contains(unitName)}
    End Function

    Private Class UnitAccess
        Implements IUnitAccess

        Public Property CanUpdate As Boolean Implements IUnitAccess.CanUpdate
    End Class
End Class
