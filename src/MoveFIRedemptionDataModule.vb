Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.Infrastructure.Interface.Services

Public Class MoveFIRedemptionDataModule
    Inherits ModuleInit

    Private ReadOnly _workItem As WorkItem

    ''' <summary>
    ''' The work item comes in by constructor injection when the module is created through
    ''' Items.AddNew.
    ''' </summary>
    Public Sub New(<ServiceDependency()> ByVal workItem As WorkItem)
        _workItem = workItem
    End Sub

    Public Overrides Sub Load()
        ' Registered before the view is created, since the view's constructor builds the
        ' presenter; PresenterTests also register it before building the presenter.
        _workItem.Services.Add(Of IEntityTranslatorService)(New MoveFIRedemptionDataTranslator)
        Dim oForm As New Form With {.Text = "Move FI Redemption Data", .Width = 480, .Height = 320}
        Dim oView As MoveFIRedemptionDataView = _workItem.Items.AddNew(Of MoveFIRedemptionDataView)()
        oView.Dock = DockStyle.Fill
        oForm.Controls.Add(oView)
        ' Showing the form raises the view's Load, where the presenter is readied, data is bound
        ' and update rights are read.
        oForm.Show()
    End Sub
End Class
