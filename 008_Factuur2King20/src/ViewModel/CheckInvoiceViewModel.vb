' Serves as the view model behind the invoice-checking screen, holding the invoice, split-row,
' line-type, payment-condition, approver and keyword collections that the view binds to. Both
' constructors bind each command field to its Execute handler, plus a CanExecute handler where one
' is passed, and wrap InvoiceCollection in a CollectionViewSource. The default constructor also
' builds the keyword, invoice and keyword-matching services and reads the import process type,
' which decides whether workflow field rights are loaded. Several Shared fields, such as the error
' flags, the ODBC connection and the current split row, are shared by every instance rather than
' owned by one.
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports Factuur2King20.Factuur2King2._0
Imports DevExpress.Mvvm.UI
Imports DevExpress.Mvvm
Imports System.Windows.Input
Imports SELVINIA.Common
Imports SELVINIA.Common.Commands
Imports System.Windows.Data
Imports Factuur2King20.Commands
Imports SELVINIA.Views
Imports System.ServiceModel
Imports Factuur2King2._0.Factuur2KingService
Imports SELVINIA.ViewModel
Imports SELVINIA.Common.Major
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports System.Timers
Imports System.Windows.Media
Imports SELVINIA.Helpers
Imports System.Data.Odbc
Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase

#Region "Properties & Variables"
        ''' <summary>
        ''' The logger is Shared and named by the type's full name string, so every instance writes
        ''' through one logger.
        ''' </summary>
        Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(CheckInvoiceViewModel).ToString())
        ''' <summary>
        ''' A Shared initializer runs once, when the class is first used, so this field keeps
        ''' whatever connection the singleton held at that moment even if the singleton's property
        ''' changes later.
        ''' </summary>
        Private Shared conn As OdbcConnection = ODBCSingleton.Instance.KingODBCConnection

        ''' <summary>
        ''' The default constructor passes this row into KeywordService; the Friend constructor
        ''' takes it from the caller instead.
        ''' </summary>
        Private _SplitInvoiceRow As ISplitInvoiceRow
        Private _Keyword As Keyword

        ''' <summary>
        ''' These Shared error and navigation flags are visible to every instance, so a value set by
        ''' one view model is read by all others until it is reset.
        ''' </summary>
        Public Shared Showerror As Boolean = False
        Public Shared ErrrorMessageHeader As String = ""
        Public Shared ErrrorMessage As String = ""
        Private Shared InvoiceCorrection As Boolean = False
        Public Shared JumpToSplitCost As Boolean = False
        ''' <summary>
        ''' A single KingDatabase is created for the whole class, not one per view model.
        ''' </summary>
        Private Shared _kingdatabase As New KingDatabase
        ''' <summary>
        ''' Both services are assigned only in the default constructor; after the Friend constructor
        ''' they stay Nothing.
        ''' </summary>
        Private _InvoiceService As IInvoiceService
        Private _KeywordService As IKeywordService

        ''' <summary>
        ''' Instance field initializers run before the constructor body, so the CollectionViewSource
        ''' built in both constructors always wraps this instance; assigning a new collection to the
        ''' field later would leave the view on the old one.
        ''' </summary>
        Public WithEvents InvoiceCollection As FullyObservableCollection(Of Invoice) = New FullyObservableCollection(Of Invoice)
        Public WithEvents SplitInvoiceCollection As New FullyObservableCollection(Of SplitInvoiceRow)
        Public WithEvents LineTypeCollection As New FullyObservableCollection(Of LineType)
        Public WithEvents CustomPaymentConditionCollection As New FullyObservableCollection(Of CustomPaymentCondition)
        Public WithEvents ApproversInvoiceCollection As New FullyObservableCollection(Of WorkflowApproveInvoice)

        Private _CurrentPosition As String
        Private _ShowControls As Boolean = False
        Private _HideBecauseNoneVATCompany As Boolean = False

        Private _HideCheckInvoiceFieldsColumn As Boolean = False

        ''' <summary>
        ''' Visibility fields start at Visibility.Visible, the enum's zero value, until they are
        ''' assigned.
        ''' </summary>
        Private _AllowedToForwardInvoice As Visibility
        Private _ShowWorkflowRemarks As Visibility
        Private _ExtraApprovalOptionsVisibility As Visibility

        Private _ReadOnlyBecauseNoneVATCompany As Boolean
        Private _EnabledBecauseVATSet As Boolean = True
        Private _SplitRowsContainWarehouseBooking As Boolean = True
        Private _ShowProjectColumns As Boolean = False

        ''' <summary>
        ''' A Dim at class level is Private, like the fields declared with Private.
        ''' </summary>
        Dim errormessageshown As Boolean = False

        Property IsBusy As Boolean

        ''' <summary>
        ''' Set only by the default constructor; after the Friend constructor it keeps the enum's
        ''' zero value.
        ''' </summary>
        Public _processType As ImportProcessType
        Private _IsFocused As Boolean = False

#Region "Invoice properties"

        Private _ShowInvoiceApprovalStatus As String
        Private _ApprovalStatus As ApproveInvoiceStatus
        Private _SelectInvoiceFileVisible As Visibility
        Private _MatchJournalRowDropdownVisible As Visibility
        Private _CustomPaymentTypeVisible As Visibility
        Private _WebbrowserVisible As Visibility
        Private _LineTypeColumnVisible As Boolean

        ''' <summary>
        ''' Both brushes are Nothing until assigned.
        ''' </summary>
        Private _ApprovalButtonColor As SolidColorBrush
        Private _DisapprovalButtonColor As SolidColorBrush
        Private _ApproverComments As String
        Private _ForwardToApproverID As Long
        Private _CreatedByApproverComment As String
        Private _ApproverCommentForNextApprover As String
        Private _CreatedByApproverName As String
        Private _LockForwarding As Boolean
        Private _ProcessorQuestion As String

        Private _deletebuttonenabled As Boolean
        Private _misccreditorbuttonenabled As Boolean
        Private _allowblockinvoicesenabled As Boolean
        Private _MatchWarehouseReceiptButtonVisible As Visibility
        Private _ReadyForExportButtonColor As Brush
        Private _InvoiceReadyForExport As Boolean
        Private _AddNewButtonVisibilityCreditor As Visibility
        Private _AddNewButtonVisibilityLedger As Visibility
        Private _BlockInKingButtonEnabled As Boolean
        Private _IgnoreWorkflowOnDelete As Boolean


        ''' <summary>
        ''' Decimal totals start at 0, while the two difference fields are strings and start as
        ''' Nothing.
        ''' </summary>
        Private _InvoiceTotal As Decimal
        Private _InvoiceSubTotal As Decimal
        Private _WarehouseReceiptTotalIsVisible As Boolean
        Private _WarehouseReceiptTotal As Decimal
        Private _WarehouseReceiptTotalDifference As String
        Private _InvoiceTotalDifference As String
        Private _InvoiceVATTotal As Decimal
        Private _KingAdministratieCode As String
        Private _GebruikersNaam As String
        Private _MatchWarehouseReceiptLoadingTitle As String

        ''' <summary>
        ''' The string settings start as Nothing rather than empty, and the Boolean ones start as
        ''' False.
        ''' </summary>
        Private _SplitRowConfig_CreditorNumber As String
        Private _SplitRowConfig_LineDescription As String
        Private _SplitRowConfig_LineTotal As String
        Private _SplitRowConfig_VATTotal As String
        Private _SplitRowConfig_VATPercentage As String
        Private _SplitRowConfig_Enabled As Boolean
        Private _SplitRowConfig_LineIncludesVAT As Boolean
        Private _SplitRowConfig_FirstLineAreValues As Boolean
        Private _SplitRowConfig_TrimDescription As Boolean
        Private _SplitRowConfig_ValuesChangedCurrentSession As Boolean

#End Region

        ''' <summary>
        ''' Being Shared, this date is common to every instance and starts at Date.MinValue.
        ''' </summary>
        Private Shared lastchecked As Date
        Private _IBANWarning As String

        ''' <summary>
        ''' Shared array that stays Nothing until something assigns it.
        ''' </summary>
        Private Shared SplitInvoiceLines As String()
#End Region

#Region "Commands"

        ''' <summary>
        ''' None of these ICommand fields is assigned in either constructor.
        ''' </summary>
        Private _RefreshCreditorsCommand As ICommand
        Private _RefreshKingVATcodesCommand As ICommand
        Private _RefreshCurrenciesCommand As ICommand
        Private _RefreshLedgerNumbersCommand As ICommand
        Private _RefreshWarehouseReceiptsCommand As ICommand
        Private _SplitCostsCommand As ICommand
        Private _RefresJournalReferenceCommand As ICommand
        Private _PaymentDiscountCommand As ICommand
        Private _PaymentCreditReductionCommand As ICommand
        Private _GAccountCommand As ICommand
        Private _LoadedRowCommand As ICommand
        Private _UnloadedCommand As ICommand
        Private _UseMiscCreditorCommand As ICommand
        Private _ExportToKingCommand As ICommand
        Private _StopEditCommand As ICommand
        ''' <summary>
        ''' These five fields are typed as the project's Commands.DelegateCommand(Of Object) rather
        ''' than as ICommand.
        ''' </summary>
        Private _DeleteInvoiceCommand As Commands.DelegateCommand(Of Object)
        Private _WarehouseReceiptCommand As Commands.DelegateCommand(Of Object)
        Private _KeywordMatchingCommand As Commands.DelegateCommand(Of Object)
        Private _ProjectMatchCommand As Commands.DelegateCommand(Of Object)
        Private _DeleteKeywordRowCommand As Commands.DelegateCommand(Of Object)

        Private tempcredWindow As CreateNewValueScreen
        Private templedgerWindow As CreateNewValueScreen
        ''' <summary>
        ''' Shared, so only one current split row exists across all instances.
        ''' </summary>
        Private Shared currentsplitinvoicerow As SplitInvoiceRow
        Private _WarehouseReceiptsToProcess As Boolean

#End Region

#Region "Filters"
        Public WithEvents KeywordCollection As FullyObservableCollection(Of Keyword) = New FullyObservableCollection(Of Keyword)
        Public WithEvents FilterTypeCollection As FullyObservableCollection(Of FilterType) = New FullyObservableCollection(Of FilterType)

        Public WithEvents KeywordCreditorCollection As FullyObservableCollection(Of Creditor) = New FullyObservableCollection(Of Creditor)

        Dim _filterString As String
#End Region

        Public SecondScreenLoaded As Boolean = False
        Private newSecondScreenWindow As SecondScreen

#Region "Constructors"
        ''' <summary>
        ''' The three dependencies are created before KeywordService because it takes all of them;
        ''' reversing that order would hand the service Nothing.
        ''' </summary>
        Public Sub New()
            _SplitInvoiceRow = New SplitInvoiceRow()
            _Keyword = New Keyword()
            _InvoiceService = New InvoiceService()
            _KeywordService = New KeywordService(_Keyword, _InvoiceService, _SplitInvoiceRow)
            ' Commands built with two delegates get a CanExecute handler; those built with one get
            ' none.
            _NextInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf NextInvoiceCommand_Execute, AddressOf NextInvoiceCommand_CanExecute)
            _PreviousInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf PreviousInvoiceCommand_Execute, AddressOf PreviousInvoiceCommand_CanExecute)
            _DeleteInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteInvoiceCommand_Execute)
            _ApproveInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf ApproveInvoiceCommand_Execute)
            _ReadyForExportCommand = New Commands.DelegateCommand(Of Object)(AddressOf ReadyForExportCommand_Execute)
            _UnpinInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf UnpinInvoiceCommand_Execute, AddressOf UnpinInvoiceCommand_CanExecute)
            _DeleteSplitRowCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteSplitRowCommand_Execute)
            _WarehouseReceiptCommand = New Commands.DelegateCommand(Of Object)(AddressOf WarehouseReceiptCommand_Execute, AddressOf WarehouseReceiptCommand_CanExecute)
            _KeywordMatchingCommand = New Commands.DelegateCommand(Of Object)(AddressOf KeywordMatchingCommand_Execute, AddressOf KeywordMatchingCommand_CanExecute)
            _ProjectMatchCommand = New Commands.DelegateCommand(Of Object)(AddressOf ProjectMatchCommand_Execute, AddressOf ProjectMatchCommand_CanExecute)
            _ConnectProjectRowCommand = New Commands.DelegateCommand(Of Object)(AddressOf ConnectProjectRowCommand_Execute, AddressOf ConnectProjectRowCommand_CanExecute)
            ShowCheckInvoiceSecondScreenCommand = New Commands.DelegateCommand(Of Object)(AddressOf ShowCheckInvoiceSecondScreenCommand_Execute)
            ' The view is created here, after the field initializer has filled InvoiceCollection.
            InvoiceCollectionView = New CollectionViewSource With {.Source = InvoiceCollection}
            Me.NewCredDebDialogViewModel = New NewCredDebDialogViewModel()
            Me.NewLedgerDialogViewModel = New NewLedgerDialogViewModel()
            _DeleteKeywordRowCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteKeywordRowCommand_Execute)
            ' The process type is read once, at construction; later changes to the singleton do
            ' not reach this instance.
            _processType = ProcessType.Instance.ImportProcessType
            ' The three checks must all pass: for example, with the ApproveInvoice type and an
            ' enterprise license but the custom development inactive, KingConfigUserRight and
            ' WorkflowApproverFieldRightsCollection are left unassigned.
            If _processType = ImportProcessType.ApproveInvoice Then
                If SELVINIALicense.Instance.EnterpriseLicense Then
                    If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                        KingConfigUserRight = ExportToKingConfig.Instance.UserConfigRights
                        ' The collection is taken from the rights object assigned on the line
                        ' above, so that line must come first.
                        WorkflowApproverFieldRightsCollection = KingConfigUserRight.WorkflowApproverFieldRightsCollection
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes the split row from the caller, but creates no Keyword, services or ProjectMatch,
        ''' ConnectProjectRow or DeleteKeywordRow commands, and does not read the process type.
        ''' </summary>
        Friend Sub New(ByVal SplitInvoiceRow As ISplitInvoiceRow)
            _SplitInvoiceRow = SplitInvoiceRow
            _NextInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf NextInvoiceCommand_Execute, AddressOf NextInvoiceCommand_CanExecute)
            _PreviousInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf PreviousInvoiceCommand_Execute, AddressOf PreviousInvoiceCommand_CanExecute)
            _DeleteInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteInvoiceCommand_Execute)
            _ApproveInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf ApproveInvoiceCommand_Execute)
            _ReadyForExportCommand = New Commands.DelegateCommand(Of Object)(AddressOf ReadyForExportCommand_Execute)
            _UnpinInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf UnpinInvoiceCommand_Execute, AddressOf UnpinInvoiceCommand_CanExecute)
            _DeleteSplitRowCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteSplitRowCommand_Execute)
            _WarehouseReceiptCommand = New Commands.DelegateCommand(Of Object)(AddressOf WarehouseReceiptCommand_Execute, AddressOf WarehouseReceiptCommand_CanExecute)
            _KeywordMatchingCommand = New Commands.DelegateCommand(Of Object)(AddressOf KeywordMatchingCommand_Execute, AddressOf KeywordMatchingCommand_CanExecute)
            ShowCheckInvoiceSecondScreenCommand = New Commands.DelegateCommand(Of Object)(AddressOf ShowCheckInvoiceSecondScreenCommand_Execute)
            InvoiceCollectionView = New CollectionViewSource With {.Source = InvoiceCollection}
            Me.NewCredDebDialogViewModel = New NewCredDebDialogViewModel()
            Me.NewLedgerDialogViewModel = New NewLedgerDialogViewModel()
        End Sub

#End Region

        ''' <summary>
        ''' Resolved through GetService on every access, so each call asks the service container
        ''' again rather than caching a reference.
        ''' </summary>
        Friend ReadOnly Property MessageBoxService As IMessageBoxService
            Get
                Return Me.GetService(Of IMessageBoxService)()
            End Get
        End Property

        ''' <summary>
        ''' Looked up the same way as MessageBoxService, on every access.
        ''' </summary>
        Friend ReadOnly Property SplashScreenService As ISplashScreenService
            Get
                Return Me.GetService(Of ISplashScreenService)()
            End Get
        End Property

    End Class
End Namespace
