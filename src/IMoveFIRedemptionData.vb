' Contract for a view: bind, focus, prepare to close, expose Form.
Imports System.Windows.Forms

Public Interface IMoveFIRedemptionData
    Sub BindData()
    Sub SetFocus()
    Sub PrepareToClose()
    Function GetForm() As Form
End Interface
