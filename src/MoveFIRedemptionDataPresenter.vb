' Drives a screen that moves redemption data from one FI to another, identified by their numbers.
' The from and to numbers reach the presenter through FromFI_Number and ToFI_Number, and the from
' number may be preset from root work item state. Validate checks the format of the numbers, and
' SelectFIs loads both records and checks that they fit the move. MoveFIData then calls the move
' service with the loaded IDs and replaces FromFI and ToFI with what it returns. Each of these
' methods turns its results into messages and publishes them on the global ShowMessages event.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Text
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Enums
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.SecurityController.Interface.Services
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.MoveFIRedemptionData.Interface.BusinessEntities
Imports TALMEBEX.FinanceProxyService
Imports TALMEBEX.Services.Finance.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.Common

Public Class MoveFIRedemptionDataPresenter
    Inherits Presenter(Of IMoveFIRedemptionData)

    Private _service As IFinanceProxyService
    Private _translator As IEntityTranslatorService
    Private _strErrorMsg As StringBuilder
    Private _errors As New ClientList(Of cErrorMessage)
    Private _codeService As ICodeService
    ''' <summary>
    ''' Numbers typed into the view; the entity fields hold the records loaded for those numbers and
    ''' may be Nothing until loaded.
    ''' </summary>
    Private _fromFI_Number, _toFI_Number As String
    Private _fromFIentity As cRedemptionMove
    Private _toFIentity As cRedemptionMove

    ''' <summary>
    ''' The finance proxy, entity translator and code service are injected by the CompositeUI
    ''' container through ServiceDependency.
    ''' </summary>
    Sub New(<ServiceDependency()> ByVal service As IFinanceProxyService _
            , <ServiceDependency()> ByVal translator As IEntityTranslatorService _
            , <ServiceDependency()> ByVal codeService As ICodeService)
        _service = service
        _translator = translator
        _codeService = codeService

        _strErrorMsg = New StringBuilder
    End Sub

    ''' <summary>
    ''' The Boolean carried by the close events is ignored; every close request takes the same path.
    ''' </summary>
    Private Sub CloseMyView(ByVal e As TALMEBEX.Infrastructure.Interface.EventArgs(Of Boolean))
        OnCloseView()
    End Sub

#Region " Properties  "

    Public Property FromFI_Number() As String
        Get
            Return _fromFI_Number
        End Get
        Set(ByVal value As String)
            _fromFI_Number = value
        End Set
    End Property

    Public Property ToFI_Number() As String
        Get
            Return _toFI_Number
        End Get
        Set(ByVal value As String)
            _toFI_Number = value
        End Set
    End Property

    ''' <summary>
    ''' The getter lazily creates an empty entity, so callers never see Nothing through the
    ''' property, although the setter can store Nothing in the field.
    ''' </summary>
    Public Property FromFI() As cRedemptionMove
        Get
            If _fromFIentity Is Nothing Then
                _fromFIentity = New cRedemptionMove
            End If
            Return _fromFIentity
        End Get
        Set(ByVal value As cRedemptionMove)
            _fromFIentity = value
        End Set
    End Property

    Public Property ToFI() As cRedemptionMove
        Get
            If _toFIentity Is Nothing Then
                _toFIentity = New cRedemptionMove
            End If
            Return _toFIentity
        End Get
        Set(ByVal value As cRedemptionMove)
            _toFIentity = value
        End Set
    End Property

#End Region

#Region " Overrides  "

    Public Overrides Sub OnViewReady()
        MyBase.OnViewReady()
        ShowSystemMessage()

        ' The FI number left in shared root state by another part of the program is taken once and
        ' then removed, so a later view does not pick it up again.
        Dim oFiNr As Object = WorkItem.RootWorkItem.State("FI_Nr")
        If Not oFiNr Is Nothing Then
            FromFI_Number = DirectCast(oFiNr, String)
            WorkItem.RootWorkItem.State.Remove("FI_Nr")
        End If
    End Sub

    Protected Overrides Sub PrepareToClose()
        MyBase.PrepareToClose()
        View.PrepareToClose()
    End Sub

#End Region

#Region " Methods  "

    Public Function Validate() As Boolean
        Dim oValidationResults As New ValidationResults
        ' The builder is shared across calls, so it is emptied before new messages are appended.
        _strErrorMsg.Length = 0
        Dim oErrorService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        Dim oErrorMessage As cErrorMessage
        Dim oValidateResult As WICValidationResult

        _errors.Clear()
        Dim strFields As List(Of String)
        ' Blank numbers pass here; only non-blank, non-numeric text fails, e.g. "12A" adds code
        ' 9099 with the parameter "From FI".
        If FromFI_Number.Trim.Length > 0 AndAlso Not IsNumeric(FromFI_Number) Then
            strFields = New List(Of String) From {"From FI"}
            oValidationResults.AddResult(New WICValidationResult(strFields, "9099", Me, "From FI", Nothing, Nothing))
        End If
        If ToFI_Number.Trim.Length > 0 AndAlso Not IsNumeric(ToFI_Number) Then
            strFields = New List(Of String) From {"To FI"}
            oValidationResults.AddResult(New WICValidationResult(strFields, "9099", Me, "To FI", Nothing, Nothing))
        End If

        ' Messages
        For Each oValidateResult In oValidationResults
            ' Each result's Message holds a numeric code; the matching message text is a format
            ' string filled with the result's parameters.
            oErrorMessage = oErrorService.GetErrorMessage(Convert.ToInt32(oValidateResult.Message))
            oErrorMessage.PublicErrorDc = String.Format(oErrorMessage.PublicErrorDc, oValidateResult.Parameters)
            _strErrorMsg.AppendLine(oErrorMessage.PublicErrorDc)
            _errors.Add(oErrorMessage)
        Next
        ' Raised even when no errors were found, so listeners also receive an empty list.
        RaiseEvent SendMessages(Me, New Infrastructure.Interface.EventArgs(Of ClientList(Of cErrorMessage))(_errors))

        Return _errors.Count = 0
    End Function

    Public Function SelectFIs() As Boolean
        Dim oValidationResults As New ValidationResults
        Dim strFields As New List(Of String)
        _strErrorMsg.Length = 0
        ' Both entities are cleared so that a failed lookup cannot leave the records from an
        ' earlier selection in place.
        _toFIentity = Nothing
        _fromFIentity = Nothing

        Dim oErrorService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        Dim oErrorMessage As cErrorMessage
        Dim oValidateResult As WICValidationResult

        _errors.Clear()
        ' One call returns both records; each is marked FROM or TO in its WhichFI field.
        Dim oData As RedemptionMoveDataSetEntity = _service.GetRedeemedFIsByNumber(FromFI_Number, ToFI_Number)
        Dim oEntity As cRedemptionMoveDataSetEntity = _translator.Translate(Of cRedemptionMoveDataSetEntity)(oData)
        ' An empty result reports code 50001 for both numbers, even a blank one, instead of the
        ' per-side checks below.
        If oEntity.cRedemptionMoveList.Count > 0 Then
            Dim ht As New Hashtable
            Dim oToFI As cRedemptionMove
            ht.Add("WhichFI", "FROM")
            ' FindFirstInTheList may return Nothing, which the setter stores as is.
            FromFI = oEntity.cRedemptionMoveList.FindFirstInTheList(ht)
            strFields.Clear()
            strFields.Add(Trim(FromFI_Number))
            ' The checks run in order of precedence: blank number (50006), record not found
            ' (50001), then the state checks.
            If FromFI_Number.Trim.Length = 0 Then
                strFields.Clear()
                strFields.Add("From FI Number")
                oValidationResults.AddResult(New WICValidationResult(strFields, "50006", Me, "Move FIs", Nothing, Nothing))
            ElseIf _fromFIentity Is Nothing Then
                oValidationResults.AddResult(New WICValidationResult(strFields, "50001", Me, "Move FIs", Nothing, Nothing))
            Else
                FromFI.BankRejectReason = Trim(BankRejectReason(Trim(FromFI.BankRejectCd)))
                ' The source FI must already have a redemption date or a bank reject date;
                ' otherwise code 50002 is added.
                If Not (FromFI.RedemptionDt.HasValue Or FromFI.BankRejectDt.HasValue) Then
                    oValidationResults.AddResult(New WICValidationResult(strFields, "50002", Me, "Move FIs", Nothing, Nothing))
                End If
            End If
            ht.Clear()
            ht.Add("WhichFI", "TO")
            oToFI = oEntity.cRedemptionMoveList.FindFirstInTheList(ht)
            ' When no TO record is returned, the field stays Nothing from the reset above.
            If oToFI IsNot Nothing Then
                ToFI = oToFI
            End If
            strFields = New List(Of String)
            strFields.Add(Trim(ToFI_Number))
            If ToFI_Number.Trim.Length = 0 Then
                strFields.Clear()
                strFields.Add("To FI Number")
                oValidationResults.AddResult(New WICValidationResult(strFields, "50006", Me, "Move FIs", Nothing, Nothing))
            ElseIf oToFI Is Nothing Then
                oValidationResults.AddResult(New WICValidationResult(strFields, "50001", Me, "Move FIs", Nothing, Nothing))
            Else
                ToFI.BankRejectReason = Trim(BankRejectReason(Trim(ToFI.BankRejectCd)))
                ' The target FI must have neither date; either one present adds code 50003.
                If ToFI.RedemptionDt.HasValue Or ToFI.BankRejectDt.HasValue Then
                    oValidationResults.AddResult(New WICValidationResult(strFields, "50003", Me, "Move FIs", Nothing, Nothing))
                End If
            End If
        Else
            ' Both sides get code 50001, each with its own number as the parameter.
            strFields.Clear()
            strFields.Add(Trim(FromFI_Number))
            oValidationResults.AddResult(New WICValidationResult(strFields, "50001", Me, "Move FIs", Nothing, Nothing))
            strFields = New List(Of String)
            strFields.Add(Trim(ToFI_Number))
            oValidationResults.AddResult(New WICValidationResult(strFields, "50001", Me, "Move FIs", Nothing, Nothing))
        End If

        ' Messages
        For Each oValidateResult In oValidationResults
            oErrorMessage = oErrorService.GetErrorMessage(Convert.ToInt32(oValidateResult.Message))
            oErrorMessage.PublicErrorDc = String.Format(oErrorMessage.PublicErrorDc, oValidateResult.Parameters)
            _strErrorMsg.AppendLine(oErrorMessage.PublicErrorDc)
            _errors.Add(oErrorMessage)
        Next
        RaiseEvent SendMessages(Me, New Infrastructure.Interface.EventArgs(Of ClientList(Of cErrorMessage))(_errors))

        Return _errors.Count = 0
    End Function

    Public Sub MoveFIData()
        Dim oValidationResults As New ValidationResults
        Dim strFields As New List(Of String)
        _strErrorMsg.Length = 0

        Dim oErrorService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        Dim oErrorMessage As cErrorMessage
        Dim oValidateResult As WICValidationResult

        _errors.Clear()
        ' Reads ID.Value of both entities, so it expects the records loaded by SelectFIs; the
        ' empty entities made by the lazy getters carry no loaded ID.
        Dim oData As RedemptionMoveDataSetEntity = _service.GetMoveRedeemedFIByNumber( _
                                                   FromFI.ID.Value, ToFI.ID.Value)
        Dim oEntity As cRedemptionMoveDataSetEntity = _translator.Translate(Of cRedemptionMoveDataSetEntity)(oData)
        ' The returned records replace FromFI and ToFI, so after the move the view shows data as
        ' the service returned it.
        If oEntity.cRedemptionMoveList.Count > 0 Then
            Dim ht As New Hashtable
            ht.Add("WhichFI", "FROM")
            FromFI = oEntity.cRedemptionMoveList.FindFirstInTheList(ht)
            strFields.Clear()
            strFields.Add(Trim(FromFI_Number))
            FromFI.BankRejectReason = Trim(BankRejectReason(Trim(FromFI.BankRejectCd)))

            ht.Clear()
            ht.Add("WhichFI", "TO")
            ToFI = oEntity.cRedemptionMoveList.FindFirstInTheList(ht)
            strFields.Clear()
            strFields.Add(Trim(ToFI_Number))
            ToFI.BankRejectReason = Trim(BankRejectReason(Trim(ToFI.BankRejectCd)))
        Else
            ' Reports the same double 50001 result as SelectFIs when the service returns no
            ' records.
            strFields.Clear()
            strFields.Add(Trim(FromFI_Number))
            oValidationResults.AddResult(New WICValidationResult(strFields, "50001", Me, "Move FIs", Nothing, Nothing))
            strFields = New List(Of String)
            strFields.Add(Trim(ToFI_Number))
            oValidationResults.AddResult(New WICValidationResult(strFields, "50001", Me, "Move FIs", Nothing, Nothing))
        End If

        ' Messages
        For Each oValidateResult In oValidationResults
            oErrorMessage = oErrorService.GetErrorMessage(Convert.ToInt32(oValidateResult.Message))
            oErrorMessage.PublicErrorDc = String.Format(oErrorMessage.PublicErrorDc, oValidateResult.Parameters)
            _strErrorMsg.AppendLine(oErrorMessage.PublicErrorDc)
            _errors.Add(oErrorMessage)
        Next
        ' Raised with the list even when it is empty; unlike the check methods, success is not
        ' returned to the caller.
        RaiseEvent SendMessages(Me, New Infrastructure.Interface.EventArgs(Of ClientList(Of cErrorMessage))(_errors))

    End Sub

#End Region

#Region " Helper Functions  "

    Private ReadOnly Property BankRejectReason(ByVal sBankRejectReasonCd As String) As String
        Get
            Dim strReason As String = String.Empty
            ' A Nothing or empty code yields String.Empty without calling the code service;
            ' otherwise the description is looked up under code category 169.
            If Not String.IsNullOrEmpty(sBankRejectReasonCd) Then
                strReason = _codeService.GetCodeDescription(169, sBankRejectReasonCd)
            End If

            Return strReason
        End Get
    End Property

#End Region

#Region " Event Handlers, Subscriptions and Publications  "

    ''' <summary>
    ''' Both the Close and the CloseYourView broker events run on the UI thread and end in the same
    ''' teardown.
    ''' </summary>
    <EventSubscription("Close", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnClose(ByVal sender As Object, ByVal e As TALMEBEX.Infrastructure.Interface.EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

    <EventSubscription("CloseYourView", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnCloseMyView(ByVal sender As Object, ByVal e As TALMEBEX.Infrastructure.Interface.EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

    ''' <summary>
    ''' Order matters: the view is closed and the system message removed before the view and then
    ''' the presenter are disposed.
    ''' </summary>
    Public Sub OnCloseView()
        MyBase.CloseView()
        RemoveSystemMessage()

        If TypeOf View Is IDisposable Then
            CType(View, IDisposable).Dispose()
        End If
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Published with global scope, so any subscriber to ShowMessages in the application receives
    ''' the error lists.
    ''' </summary>
    <EventPublication("ShowMessages", PublicationScope.Global)> _
    Public Event SendMessages As EventHandler(Of TALMEBEX.Infrastructure.Interface.EventArgs(Of ClientList(Of cErrorMessage)))

#End Region

#Region "Security"
    ''' <summary>
    ''' Asks the security service for the unit permission that belongs to the given view name and
    ''' returns it unchanged.
    ''' </summary>
    Friend Function SetSecurity(ByVal viewName As String) As IUnitAccess
        Dim oService As ISecurityService = WorkItem.Services.Get(Of ISecurityService)(True)
        Return oService.GetUnitPermission(viewName)
    End Function
#End Region

End Class
