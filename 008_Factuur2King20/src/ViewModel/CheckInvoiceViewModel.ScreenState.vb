' Holds the screen state for checking invoices: lookup collections for the editors, visibility and
' enabled flags, button brushes, approver fields and running totals. Most properties use
' SetProperty, which stores the value and notifies bindings only when it changes.
' InvoiceCollectionView is the hub: ApprovalStatus, InvoiceReadyForExport and InvoiceTotal read or
' write its current Invoice. The approval and export setters may also run NextInvoiceCommand,
' moving the view to another invoice. So InvoiceCollectionView must be assigned, with an Invoice
' as its current item, before those setters or the totals are used.
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.Views
Imports DevExpress.Mvvm.ViewModelBase
Imports System.Windows
Imports System.Windows.Data
Imports Factuur2King20.Modules
Imports System.Windows.Media

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Declarations"


    Public Property ApproveOrderCollection As New List(Of Integer)

    Private Property WarehouseReceiptCacheList As New List(Of WarehouseReceiptCache)


#Region "Collections"

    ''' <summary>
    ''' Its View.CurrentItem is the invoice the approval, export and total members work on. Changing
    ''' the current item changes what those members read and write.
    ''' </summary>
    Public Property InvoiceCollectionView As CollectionViewSource

    Public Property CreditorCollection As New FullyObservableCollection(Of Creditor)
    Public Property DebtorCollection As New FullyObservableCollection(Of Debtor)
    Public Property KingVATCodeCollection As New FullyObservableCollection(Of KingVATCode)
    Public Property LedgerCollection As New FullyObservableCollection(Of Ledger)
    Public Property LedgerCollection_GAccount As New FullyObservableCollection(Of Ledger)
    Public Property LedgerCollection_NVT As New FullyObservableCollection(Of Ledger)
    Public Property CurrencyCollection As New FullyObservableCollection(Of Currency)
    Public Property WorkflowApproverCollection As New FullyObservableCollection(Of WorkflowApprover)
    Public Property InvoiceBulkActionCollection As New FullyObservableCollection(Of InvoiceBulkAction)
    Public Property JournalRowCollection As New FullyObservableCollection(Of JournalRow)
    Public Property MatchTypeCollection As New FullyObservableCollection(Of MatchType)
    ''' <summary>
    ''' Unlike the collections above it has no initializer, so it stays Nothing until something
    ''' assigns it.
    ''' </summary>
    Public Property WorkflowApproverFieldRightsCollection As FullyObservableCollection(Of WorkflowApproverFieldRights)

#End Region

    Public Property KingConfiguration As KingConfig
    Public Property KingConfigUserRight As KingConfigUserRight

    Public Property ContentRendered As Boolean


    Public Property CancelLoad() As Boolean

    Public Property CancelLoadErrorHeader() As String

    Public Property CancelLoadError() As String


    ''' <summary>
    ''' This and the other SetProperty-backed properties raise PropertyChanged only when the new
    ''' value differs from the stored one.
    ''' </summary>
    Public Property IsFocused As Boolean
        Set(value As Boolean)
            SetProperty(_IsFocused, value, Function() IsFocused)
        End Set
        Get
            Return _IsFocused
        End Get
    End Property

    Public Property CurrentPosition As String
        Set(ByVal value As String)
            SetProperty(_CurrentPosition, value, Function() CurrentPosition)
        End Set
        Get
            Return _CurrentPosition
        End Get
    End Property

    Public Property ShowInvoiceApprovalStatus As String
        Set(ByVal value As String)
            SetProperty(_ShowInvoiceApprovalStatus, value, Function() ShowInvoiceApprovalStatus)
        End Set
        Get
            Return _ShowInvoiceApprovalStatus
        End Get
    End Property


    ''' <summary>
    ''' Stores the status only if ApprovedInvoiceValid accepts it. Either way, it mirrors the result
    ''' onto the current Invoice as both a text status and isApproved, and recolours the two
    ''' approval buttons. The side effects run on every assignment, even when SetProperty sees no
    ''' change.
    ''' </summary>
    Public Property ApprovalStatus As ApproveInvoiceStatus
        Set(ByVal value As ApproveInvoiceStatus)
            ' If the value is rejected, the else branch resets the invoice to "Nieuw" but leaves
            ' _ApprovalStatus as it was. The getter can then return the earlier status while the
            ' invoice shows "Nieuw".
            If ApprovedInvoiceValid(value) Then
                SetProperty(_ApprovalStatus, value, Function() ApprovalStatus)
                If _ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd Then
                    ApprovalButtonColor = New SolidColorBrush(Colors.LimeGreen)
                    DisapprovalButtonColor = Brushes.Gray
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApprovalStatus = "Goedgekeurd"
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).isApproved = True
                    If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                        ' The status is written to the invoice before this call, because
                        ' NextInvoiceCommand may move CurrentItem. Moving first would put the
                        ' status on the next invoice. It only advances while the user is editing
                        ' and the command's CanExecute allows it.
                        If NextInvoiceCommand_CanExecute(Nothing) Then NextInvoiceCommand.Execute(Nothing)
                    End If
                ElseIf _ApprovalStatus = ApproveInvoiceStatus.Afgekeurd Then
                    ApprovalButtonColor = Brushes.Gray
                    DisapprovalButtonColor = Brushes.Red
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApprovalStatus = "Afgekeurd"
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).isApproved = False
                    If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                        If NextInvoiceCommand_CanExecute(Nothing) Then NextInvoiceCommand.Execute(Nothing)
                    End If
                Else
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApprovalStatus = "Nieuw"
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).isApproved = False
                    ApprovalButtonColor = Brushes.Black
                    DisapprovalButtonColor = Brushes.Black
                End If
            Else
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApprovalStatus = "Nieuw"
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).isApproved = False
                ApprovalButtonColor = Brushes.Black
                DisapprovalButtonColor = Brushes.Black
            End If
        End Set
        Get
            Return _ApprovalStatus
        End Get
    End Property

    ''' <summary>
    ''' These Visibility properties are plain bound flags with no side effects when they are set.
    ''' </summary>
    Public Property SelectInvoiceFileVisible As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_SelectInvoiceFileVisible, value, Function() SelectInvoiceFileVisible)
        End Set
        Get
            Return _SelectInvoiceFileVisible
        End Get
    End Property


    Public Property MatchJournalRowDropdownVisible As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_MatchJournalRowDropdownVisible, value, Function() MatchJournalRowDropdownVisible)
        End Set
        Get
            Return _MatchJournalRowDropdownVisible
        End Get
    End Property

    Public Property CustomPaymentTypeVisible As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_CustomPaymentTypeVisible, value, Function() CustomPaymentTypeVisible)
        End Set
        Get
            Return _CustomPaymentTypeVisible
        End Get
    End Property

    Public Property WebbrowserVisible As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_WebbrowserVisible, value, Function() WebbrowserVisible)
        End Set
        Get
            Return _WebbrowserVisible
        End Get
    End Property

    Public Property LineTypeColumnVisible As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_LineTypeColumnVisible, value, Function() LineTypeColumnVisible)
        End Set
        Get
            Return _LineTypeColumnVisible
        End Get
    End Property

    ''' <summary>
    ''' Typed SolidColorBrush, so only solid brushes can be assigned. The Brushes members used in
    ''' ApprovalStatus qualify.
    ''' </summary>
    Public Property ApprovalButtonColor As SolidColorBrush
        Set(ByVal value As SolidColorBrush)
            SetProperty(_ApprovalButtonColor, value, Function() ApprovalButtonColor)
        End Set
        Get
            Return _ApprovalButtonColor
        End Get
    End Property

    Public Property DisapprovalButtonColor As SolidColorBrush
        Set(ByVal value As SolidColorBrush)
            SetProperty(_DisapprovalButtonColor, value, Function() DisapprovalButtonColor)
        End Set
        Get
            Return _DisapprovalButtonColor
        End Get
    End Property

    ''' <summary>
    ''' Clearing the comment, whether to Nothing, empty or whitespace, also raises PropertyChanged
    ''' for ApprovalStatus, so bound views read the approval state again.
    ''' </summary>
    Public Property ApproverComments As String
        Set(ByVal value As String)
            SetProperty(_ApproverComments, value, Function() ApproverComments)
            If String.IsNullOrWhiteSpace(value) Then
                MyBase.RaisePropertyChanged("ApprovalStatus")
            End If
        End Set
        Get
            Return _ApproverComments
        End Get
    End Property

    ''' <summary>
    ''' A Long whose default is 0 until an approver is chosen.
    ''' </summary>
    Public Property ForwardToApproverID As Long
        Set(ByVal value As Long)
            SetProperty(_ForwardToApproverID, value, Function() ForwardToApproverID)
        End Set
        Get
            Return _ForwardToApproverID
        End Get
    End Property

    Public Property CreatedByApproverComment As String
        Set(ByVal value As String)
            SetProperty(_CreatedByApproverComment, value, Function() CreatedByApproverComment)
        End Set
        Get
            Return _CreatedByApproverComment
        End Get
    End Property

    Public Property ApproverCommentForNextApprover As String
        Set(ByVal value As String)
            SetProperty(_ApproverCommentForNextApprover, value, Function() ApproverCommentForNextApprover)
        End Set
        Get
            Return _ApproverCommentForNextApprover
        End Get
    End Property

    Public Property CreatedByApproverName As String
        Set(ByVal value As String)
            SetProperty(_CreatedByApproverName, value, Function() CreatedByApproverName)
        End Set
        Get
            Return _CreatedByApproverName
        End Get
    End Property

    ''' <summary>
    ''' The getter returns _LockForwarding unchanged, so that field holds the AllowForwarding value
    ''' itself, not its inverse.
    ''' </summary>
    Public Property AllowForwarding As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_LockForwarding, value, Function() AllowForwarding)
        End Set
        Get
            Return _LockForwarding
        End Get
    End Property

    Public Property ProcessorQuestion As String
        Set(ByVal value As String)
            SetProperty(_ProcessorQuestion, value, Function() ProcessorQuestion)
        End Set
        Get
            Return _ProcessorQuestion
        End Get
    End Property
    Public Property DeleteButtonEnabled As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_deletebuttonenabled, value, Function() DeleteButtonEnabled)
        End Set
        Get
            Return _deletebuttonenabled
        End Get
    End Property

    Public Property MiscCreditorButtonEnabled As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_misccreditorbuttonenabled, value, Function() MiscCreditorButtonEnabled)
        End Set
        Get
            Return _misccreditorbuttonenabled
        End Get
    End Property

    Public Property AllowBlockInvoicesEnabled As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_allowblockinvoicesenabled, value, Function() AllowBlockInvoicesEnabled)
        End Set
        Get
            Return _allowblockinvoicesenabled
        End Get
    End Property

    Public Property MatchWarehouseReceiptButtonVisible As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_MatchWarehouseReceiptButtonVisible, value, Function() MatchWarehouseReceiptButtonVisible)
        End Set
        Get
            Return _MatchWarehouseReceiptButtonVisible
        End Get
    End Property

    ''' <summary>
    ''' Typed Brush, not SolidColorBrush like the approval colours. InvoiceReadyForExport assigns
    ''' it.
    ''' </summary>
    Public Property ReadyForExportButtonColor As Brush
        Set(ByVal value As Brush)
            SetProperty(_ReadyForExportButtonColor, value, Function() ReadyForExportButtonColor)
        End Set
        Get
            Return _ReadyForExportButtonColor
        End Get
    End Property

    ''' <summary>
    ''' Each assignment recolours the export button: lime green when true, black when false. A true
    ''' value also advances to the next invoice, as ApprovalStatus does, if the current invoice is
    ''' being edited and NextInvoiceCommand can execute.
    ''' </summary>
    Public Property InvoiceReadyForExport As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_InvoiceReadyForExport, value, Function() InvoiceReadyForExport)
            If _InvoiceReadyForExport = True Then
                ReadyForExportButtonColor = New SolidColorBrush(Colors.LimeGreen)
                ' Requires a current Invoice. CType of an empty CurrentItem gives Nothing, and
                ' reading UserIsEditing on it would throw.
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                    If NextInvoiceCommand_CanExecute(Nothing) Then NextInvoiceCommand.Execute(Nothing)
                End If
            ElseIf _InvoiceReadyForExport = False Then
                ReadyForExportButtonColor = Brushes.Black
            End If
        End Set
        Get
            Return _InvoiceReadyForExport
        End Get
    End Property

    Public Property AddNewButtonVisibilityCreditor As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_AddNewButtonVisibilityCreditor, value, Function() AddNewButtonVisibilityCreditor)
        End Set
        Get
            Return _AddNewButtonVisibilityCreditor
        End Get
    End Property

    Public Property AddNewButtonVisibilityLedger As Visibility
        Set(ByVal value As Visibility)
            SetProperty(_AddNewButtonVisibilityLedger, value, Function() AddNewButtonVisibilityLedger)
        End Set
        Get
            Return _AddNewButtonVisibilityLedger
        End Get
    End Property

    ''' <summary>
    ''' The extra RaisePropertyChanged notifies listeners on every set, even when SetProperty found
    ''' the value unchanged and raised nothing.
    ''' </summary>
    Public Property BlockInKingButtonEnabled As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_BlockInKingButtonEnabled, value, Function() BlockInKingButtonEnabled)
            RaisePropertyChanged("BlockInKingButtonEnabled")
        End Set
        Get
            Return _BlockInKingButtonEnabled
        End Get
    End Property

    Public Property IgnoreWorkflowOnDelete As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_IgnoreWorkflowOnDelete, value, Function() IgnoreWorkflowOnDelete)
        End Set
        Get
            Return _IgnoreWorkflowOnDelete
        End Get
    End Property

    ''' <summary>
    ''' Protected, so other parts of this class and derived classes can create or reuse the
    ''' creditor/debtor and ledger dialogs.
    ''' </summary>
    Protected Property NewCredDebDialogViewModel As NewCredDebDialogViewModel
    Protected Property NewLedgerDialogViewModel As NewLedgerDialogViewModel

#End Region


    ''' <summary>
    ''' The setter notifies twice: once through SetProperty and once through the explicit
    ''' RaisePropertyChanged call. The getter has a side effect: it rebuilds InvoiceTotalDifference
    ''' by comparing the stored total with the current invoice's header total.
    ''' </summary>
    Public Property InvoiceTotal As Decimal
        Set(ByVal value As Decimal)
            SetProperty(_InvoiceTotal, value, Function() InvoiceTotal)
            RaisePropertyChanged("InvoiceTotal")
        End Set
        Get
            ' The difference text is cleared first. It stays empty when the totals match or there
            ' is no current invoice.
            InvoiceTotalDifference = ""
            If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                ' If() turns a missing header total into 0. With no header total, the whole stored
                ' total then appears as a positive difference.
                Dim HeaderTotal As Decimal = If(CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal, 0)
                ' An exact match falls through this empty branch and leaves the difference text
                ' blank.
                If _InvoiceTotal - HeaderTotal = 0 Then
                ElseIf CDbl(_InvoiceTotal) - CDbl(HeaderTotal) > 0.0 Then
                    InvoiceTotalDifference = String.Format("(+{0})", Format(_InvoiceTotal - HeaderTotal, "N2"))
                Else
                    InvoiceTotalDifference = String.Format("({0})", Format(_InvoiceTotal - HeaderTotal, "N2"))
                End If
                Return _InvoiceTotal
            Else
                ' With no current invoice the getter returns 0, whatever was last stored in
                ' _InvoiceTotal.
                Return 0
            End If

        End Get
    End Property

    ''' <summary>
    ''' The setter stores a value, but the getter never returns it. The getter always derives the
    ''' subtotal from InvoiceTotal and InvoiceVATTotal.
    ''' </summary>
    Public Property InvoiceSubTotal As Decimal
        Set(ByVal value As Decimal)
            SetProperty(_InvoiceSubTotal, value, Function() InvoiceSubTotal)
        End Set
        Get
            If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                ' Example: a total of 121.00 and a VAT total of 21.00 give 100.00. Reading
                ' InvoiceTotal here also refreshes InvoiceTotalDifference.
                Return InvoiceTotal - InvoiceVATTotal
            Else
                Return 0
            End If
        End Get
    End Property


    ''' <summary>
    ''' A bound flag with no side effects.
    ''' </summary>
    Public Property WarehouseReceiptTotalIsVisible As Boolean
        Set(ByVal value As Boolean)
            SetProperty(_WarehouseReceiptTotalIsVisible, value, Function() WarehouseReceiptTotalIsVisible)

        End Set
        Get
            Return _WarehouseReceiptTotalIsVisible
        End Get
    End Property

End Class
End Namespace
