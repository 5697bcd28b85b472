Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.MoveFIRedemptionData.Interface.BusinessEntities

''' <summary>
''' Windows Forms side of the screen: it hands the typed numbers to its presenter and shows back
''' what the presenter holds.
''' </summary>
Public Class MoveFIRedemptionDataView
    Inherits UserControl
    Implements IMoveFIRedemptionData

    Private ReadOnly _presenter As MoveFIRedemptionDataPresenter
    ''' <summary>
    ''' Read once on Load; until then it is False, so Move cannot be enabled before the view has
    ''' loaded.
    ''' </summary>
    Private _bCanUpdate As Boolean
    Private ReadOnly txtFromFI As New TextBox With {.Name = "txtFromFI"}
    Private ReadOnly txtToFI As New TextBox With {.Name = "txtToFI"}
    Private ReadOnly lblFromFI As New Label With {.Name = "lblFromFI", .AutoSize = True}
    Private ReadOnly lblToFI As New Label With {.Name = "lblToFI", .AutoSize = True}
    Private WithEvents btnSelect As New Button With {.Name = "btnSelect", .Text = "Select"}
    Private WithEvents btnMove As New Button With {.Name = "btnMove", .Text = "Move", .Enabled = False}

    ''' <summary>
    ''' The presenter comes through Items.AddNew so that it gets its WorkItem and topic
    ''' subscriptions; its View is set only after that, so it is Nothing while the presenter is
    ''' built.
    ''' </summary>
    Public Sub New(<ServiceDependency()> ByVal workItem As WorkItem)
        ' Serves as the security unit name and, through ShowSystemMessage, as the status text;
        ' Main grants update on this exact name.
        Name = "MoveFIRedemptionDataView"
        Dim oLayout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        oLayout.Controls.AddRange({New Label With {.Text = "From FI"}, txtFromFI, lblFromFI, New Label With {.Text = "To FI"}, txtToFI, lblToFI, btnSelect, btnMove})
        Controls.Add(oLayout)
        _presenter = workItem.Items.AddNew(Of MoveFIRedemptionDataPresenter)()
        _presenter.View = Me
    End Sub

#Region " Events  "

    Private Sub OnViewLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Readied first so that BindData, run next, shows what the presenter set up, such as the
        ' number passed in through State.
        _presenter.OnViewReady()
        BindData()
        SetFocus()
        _bCanUpdate = _presenter.SetSecurity(Name).CanUpdate
    End Sub

    Private Sub OnSelectClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect.Click
        _presenter.FromFI_Number = txtFromFI.Text
        _presenter.ToFI_Number = txtToFI.Text
        ' AndAlso stops at the first False: a failed Validate skips SelectFIs, and the rights
        ' check comes last, so without update rights the records are still selected and shown but
        ' Move stays disabled.
        btnMove.Enabled = _presenter.Validate() AndAlso _presenter.SelectFIs() AndAlso _bCanUpdate
        BindData()
    End Sub

    Private Sub OnMoveClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnMove.Click
        _presenter.MoveFIData()
        BindData()
        ' Disabled after each move, so another move needs a new Select.
        btnMove.Enabled = False
    End Sub

#End Region

#Region " IMoveFIRedemptionData  "

    Public Sub BindData() Implements IMoveFIRedemptionData.BindData
        txtFromFI.Text = _presenter.FromFI_Number
        txtToFI.Text = _presenter.ToFI_Number
        ' Describe reads the record's properties, so FromFI and ToFI must not be Nothing when
        ' binding.
        lblFromFI.Text = Describe(_presenter.FromFI)
        lblToFI.Text = Describe(_presenter.ToFI)
    End Sub

    Public Sub SetFocus() Implements IMoveFIRedemptionData.SetFocus
        txtFromFI.Focus()
    End Sub

    Public Sub PrepareToClose() Implements IMoveFIRedemptionData.PrepareToClose
        ' Clears the two boxes and two labels; the buttons keep their state.
        For Each oControl As Control In {txtFromFI, txtToFI, lblFromFI, lblToFI}
            oControl.Text = String.Empty
        Next
    End Sub

    Public Function GetForm() As Form Implements IMoveFIRedemptionData.GetForm
        ' Nothing until the view is placed on a form.
        Return FindForm()
    End Function

#End Region

    Private Shared Function Describe(ByVal oFI As cRedemptionMove) As String
        ' Null dates and a null reason format as empty text, and dates use the current culture's
        ' short date, so an FI with only a bank reject gives an empty Redeemed part.
        Return String.Format("Redeemed: {0:d}  Bank rejected: {1:d}  {2}", oFI.RedemptionDt, oFI.BankRejectDt, oFI.BankRejectReason)
    End Function

End Class
