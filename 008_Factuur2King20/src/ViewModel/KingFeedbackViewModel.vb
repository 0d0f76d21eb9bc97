' Exports a prepared set of invoices to the accounting administration described by
' KingConfiguration and reports the outcome on a feedback screen. ExportToKingCommand loads the
' invoices handed over through ExportToKingConfig.Instance and starts a BackgroundWorker. That
' worker runs StartKingJobs, which for each book year builds the export XML, starts the archive
' and journal jobs, adds their job logs to two result texts and then checks which invoices
' arrived. When the worker completes, the UI thread places comments, blocks open items, uploads to
' the invoice portal and releases locks. It then sets the Shared FinishedCheckingInvoices flag,
' which enables the back-to-start and correction commands. The connection, result texts, job start
' time and finished flag are Shared, so every instance of this view model sees the same values.
Imports System.Collections.ObjectModel
Imports System.Data.Odbc
Imports System.Threading
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Windows.Data
Imports DevExpress.Mvvm
Imports PortalModel
Imports System.Data
Imports Microsoft.VisualBasic
Imports Microsoft.ApplicationInsights
Imports SELVINIA.Common
Imports SELVINIA.Common.KingDatabase
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers
Imports log4net
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums.Enums
Imports SELVINIA.King.ExportToKingService
Imports Factuur2King20.Factuur2King2._0
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Xsl
Imports System.IO
Imports System.Windows

Namespace ViewModel
    Public Class KingFeedbackViewModel

        Inherits NavigationViewModelBase
        ''' <summary>
        ''' Shared connection taken from ODBCSingleton.Instance.KingODBCConnection in
        ''' LoadInvoiceCollection. CleanupAndBackToStartScreen closes this same object if it is
        ''' still open when the screen is left.
        ''' </summary>
        Private Shared conn As OdbcConnection
        ''' <summary>
        ''' Logger named after the full type name. Log calls in this class are guarded by
        ''' Logging.IsLoggingEnabled or Logging.IsErrorLoggingEnabled.
        ''' </summary>
        Private Shared _logger As ILog = log4net.LogManager.GetLogger(GetType(KingFeedbackViewModel).ToString)
        ''' <summary>
        ''' Replaced by the rights from ExportToKingConfig in LoadInvoiceCollection, and handed back
        ''' to that singleton when the correction screen is opened.
        ''' </summary>
        Public Property KingConfigUserRight As New KingConfigUserRight
        ''' <summary>
        ''' Shared gate for the back-to-start and correction commands. LoadInvoiceCollection resets
        ''' it to False, and only the end of bgworker_RunWorkerCompleted sets it to True, so neither
        ''' command can run while the export or its follow-up steps are still going.
        ''' </summary>
        Private Shared FinishedCheckingInvoices As Boolean = False

        ''' <summary>
        ''' Resolved from the view's services on every read. It is also passed into the export
        ''' service and web service settings so those calls can show their own dialogs.
        ''' </summary>
        Friend ReadOnly Property MessageBoxService As IMessageBoxService
            Get
                Return GetService(Of IMessageBoxService)()
            End Get
        End Property

        ''' <summary>
        ''' Resolved on every read. Code on the worker thread changes the splash text through
        ''' Application.Current.Dispatcher.Invoke, while code on the UI thread calls it directly.
        ''' </summary>
        Private ReadOnly Property SplashScreenService As ISplashScreenService
            Get
                Return GetService(Of ISplashScreenService)()
            End Get
        End Property

        ''' <summary>
        ''' Runs StartKingJobs off the UI thread. RunWorkerCompleted is raised on the
        ''' synchronization context that called RunWorkerAsync, which is the UI thread when the
        ''' export command starts it.
        ''' </summary>
        Private WithEvents bgworker As New System.ComponentModel.BackgroundWorker

        ''' <summary>
        ''' The collection is created once here and afterwards only cleared and refilled. Bindings
        ''' and the WithEvents field therefore keep pointing at the same instance.
        ''' </summary>
        Public Sub New()
            InvoiceCollection = New FullyObservableCollection(Of Invoice)
        End Sub

        Dim _UploadPortalColumnVisible As Boolean
        ''' <summary>
        ''' Controls the portal upload column. ExportToKingCommand_Execute sets it to True only for
        ''' SELVINIAType.MU with a portal license and both portal credentials present in the
        ''' registry.
        ''' </summary>
        Property UploadPortalColumnVisible() As Boolean
            Get
                Return _UploadPortalColumnVisible
            End Get
            Set(ByVal Value As Boolean)
                SetProperty(_UploadPortalColumnVisible, Value, Function() UploadPortalColumnVisible)
            End Set
        End Property

        ''' <summary>
        ''' StartKingJobs returns True on every path, so the loop body runs once. An exception
        ''' thrown inside it ends the worker and reaches RunWorkerCompleted as e.Error.
        ''' </summary>
        Private Sub bgworker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgworker.DoWork
            Do While Not StartKingJobs(KingConfiguration, CollectionView, ProcessType)
                'wait for StartKingJobs to be completed
            Loop
        End Sub

        ''' <summary>
        ''' Repeats UpdateCommentAndBlockStatus until it returns True. That method returns False
        ''' only when the block could not be confirmed and the user chose Yes to try again. A
        ''' confirmed block, or a No answer, ends the loop, and the function itself always returns
        ''' True.
        ''' </summary>
        Private Function BlockInvoicesInKing(invoice As Invoice) As Boolean
            'checken welke facturen moeten worden geblokkeerd en deze blokkeren in King
            Dim result As Boolean = False
            Do While Not result
                result = UpdateCommentAndBlockStatus(invoice)
            Loop
            Return True
        End Function

        ''' <summary>
        ''' Places the comment and block on the invoice's open items, then verifies the block with
        ''' ConfirmInvoiceBlocked against the journal code the invoice was booked in. The code is
        ''' chosen in steps that each override the previous one: sales or purchase by ProcessType,
        ''' then the warehouse code for MAGFAC, MAGTUS or MAGGRP lines, then the project code for
        ''' ProjectConnected lines. Example: a purchase invoice with one MAGTUS line and one project
        ''' line, with both codes configured, is checked in ProjectKingDagboekCode.
        ''' </summary>
        Private Function UpdateCommentAndBlockStatus(invoice As Invoice) As Boolean
            Dim WorkflowApproveInvoice = SELVINIA.Common.Model.WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, Nothing, Nothing, Nothing, Nothing)

            ' Passed on as the BlockInvoiceInKing argument, so it is True (block) unless any
            ' approval row has DoNotBlockInvoice set. With no approval rows, ?.Any yields Nothing,
            ' the If treats that as False, and the value stays True.
            Dim DoNotBlockInvoiceInKing As Boolean = True
            If WorkflowApproveInvoice?.Any(Function(x) x.DoNotBlockInvoice) Then DoNotBlockInvoiceInKing = False

            ' Three states. It is Nothing when there are no approval rows or all are Geannuleerd,
            ' which leaves ApproveInvoiceInKing unset in the settings. It becomes False once any
            ' approval is not cancelled. True is never assigned here.
            Dim ApproveInKing As Boolean? = Nothing
            If WorkflowApproveInvoice?.Any(Function(x) x.ApprovalStatus <> ApproveInvoiceStatus.Geannuleerd) Then ApproveInKing = False

            'Kijk als de factuur in King is vastegelegd
            Dim ProcessedInvoice_KingPurchaseDagboekCode As String = ""
            Dim PurchaseDagboekCode As String = KingConfiguration.KingDagboekCode
            Dim SalesDagboekCode As String = KingConfiguration.KingDagboekCodeVerkoopfacturen

            ' Both sales process types, Excel and UBL, use the sales journal code. Every other
            ' process type, including workflow edits and ValidateZENNEDEXInvoice, starts from the
            ' purchase code.
            If ProcessType = ImportProcessType.ImportSalesInvoice OrElse ProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                '***************************************************
                '**** CHECK INVOERING KING VerkoopfacturenTAB   ****
                '***************************************************
                ProcessedInvoice_KingPurchaseDagboekCode = SalesDagboekCode
            Else
                '******************************************
                '**** CHECK INVOERING KING FINANCIEEL  ****
                '******************************************
                ProcessedInvoice_KingPurchaseDagboekCode = PurchaseDagboekCode
            End If

            ' if one of the invoicerows is MAGFAC of MAGTUS, than search in the Warehouse King Dagboek Code
            If invoice?.SplitCollection?.Any(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP") Then
                ' WarehouseKingDagboekCode takes precedence, and the warehouse receipt purchase
                ' journal is the fallback. If both are blank, the code chosen in the previous step
                ' is kept.
                If Not String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.WarehouseKingDagboekCode) Then
                    ProcessedInvoice_KingPurchaseDagboekCode = KingConfigSingleton.Instance.WarehouseKingDagboekCode
                ElseIf Not String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.WarehouseReceiptSettings.KingPurchaseDagboek) Then
                    ProcessedInvoice_KingPurchaseDagboekCode = KingConfigSingleton.Instance.WarehouseReceiptSettings.KingPurchaseDagboek
                End If
            End If

            'if one of the splitinvoicerows has a project, than search in the Project King Dagboek Code
            If invoice?.SplitCollection?.Any(Function(x) x.ProjectConnected) Then
                ' Runs after the warehouse step, so a project line overrides any warehouse journal
                ' code. A blank project code leaves the earlier choice in place.
                If Not String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.ProjectKingDagboekCode) Then
                    ProcessedInvoice_KingPurchaseDagboekCode = KingConfigSingleton.Instance.ProjectKingDagboekCode
                End If
            End If

            'If there is a ZENNEDEX Factuur, than update the Comment for all invoice parts, and set the invoice to blocked for all invoice parts
            If invoice?.SplitCollection?.Where(Function(x) x.LineType = "GREK").Count > 0 Then
                ' Each GREK line is treated as its own open item. It gets its own comment and
                ' block under the line's ledger number and row booking date, and the block is
                ' confirmed after each line. Because the check result is stored on the invoice,
                ' ConfirmedBlockedInKing holds the outcome of the last GREK line after the loop.
                For Each LineItem In invoice.SplitCollection.Where(Function(x) x.LineType = "GREK")
                    UpdateCommentAndBlockInvoiceInKing(LineItem.LineLedgerNumber, LineItem.RowBookingDate, DoNotBlockInvoiceInKing, invoice, ApproveInKing)

                    'check if the invoice is blocked in King
                    invoice.ConfirmedBlockedInKing = ConfirmInvoiceBlocked(invoice, KingConfiguration, ProcessedInvoice_KingPurchaseDagboekCode)
                    ' Yes returns False, which makes BlockInvoicesInKing run this whole method
                    ' again, including GREK lines that were already handled. No carries on with
                    ' the next line and leaves that open item unblocked.
                    If Not invoice.ConfirmedBlockedInKing Then
                        If Logging.IsLoggingEnabled Then _logger.Info($"     ERROR: Invoice {invoice.ExternalInvoiceID} not blocked in King")

                        ' The default result is Yes, so accepting the dialog without choosing
                        ' retries the block.
                        Dim result As MessageResult = MessageBoxService.ShowMessage($"Factuur {invoice.ExternalInvoiceID} van {invoice.CustomerName} die geblokkeerd moet worden in King is niet geblokkeerd in King.{Environment.NewLine}{Environment.NewLine}Blokkeren nogmaals proberen? Als u nee antwoordt moet u de openstaande post handmatig blokkeren.", "Factuur niet geblokkeerd in King", MessageButton.YesNo, MessageIcon.Error, MessageResult.Yes)
                        If result = MessageResult.Yes Then
                            Return False
                        End If
                    End If
                Next
            Else
                'If this is not a ZENNEDEX Factuur, than update the Comment for the invoice, and set the invoice to blocked in King
                'update comment AND block invoice in King
                UpdateCommentAndBlockInvoiceInKing(invoice.CreditorNumber, invoice.InvoiceBookingDate, DoNotBlockInvoiceInKing, invoice, ApproveInKing)

                'check if the invoice is blocked in King
                invoice.ConfirmedBlockedInKing = ConfirmInvoiceBlocked(invoice, KingConfiguration, ProcessedInvoice_KingPurchaseDagboekCode)
                ' Same retry contract as the GREK branch. Yes returns False, so the comment, block
                ' and check are repeated. No falls through to return True with the invoice
                ' unblocked.
                If Not invoice.ConfirmedBlockedInKing Then
                    If Logging.IsLoggingEnabled Then _logger.Info($"     ERROR: Invoice {invoice.ExternalInvoiceID} not blocked in King")

                    Dim result As MessageResult = MessageBoxService.ShowMessage($"Factuur {invoice.ExternalInvoiceID} van {invoice.CustomerName} die geblokkeerd moet worden in King is niet geblokkeerd in King.{Environment.NewLine}{Environment.NewLine}Blokkeren nogmaals proberen? Als u nee antwoordt moet u de openstaande post handmatig blokkeren.", "Factuur niet geblokkeerd in King", MessageButton.YesNo, MessageIcon.Error, MessageResult.Yes)
                    If result = MessageResult.Yes Then
                        Return False
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Builds web service settings from KingConfiguration and the given creditor and date. It
        ''' then calls UpdateCommentInKing with no comment text until Item1 of the result is True.
        ''' Item2 of that final result decides whether a separate block call follows. It always
        ''' returns True, and its callers here ignore the result.
        ''' </summary>
        Private Function UpdateCommentAndBlockInvoiceInKing(CreditorNumber As String, InvoiceDate As DateTime, BlockInvoiceInKing As Boolean, invoice As Invoice, ApproveInKing As Boolean?) As Boolean
            Dim settings As New WebserviceSettings With {
                .AccessCode = KingConfiguration.PasswordOsp,
                .AdministratieCode = KingConfiguration.AdministratieCode,
                .BlockInvoiceInKing = BlockInvoiceInKing,
                .CreditorNumber = CreditorNumber,
                .DeletedInvoiceInSELVINIA = False,
                .ExternalInvoiceID = invoice.ExternalInvoiceID,
                .InvoiceDate = InvoiceDate,
                .KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                .MessageBoxService = MessageBoxService,
                .SplashScreenService = SplashScreenService
            }
            ' When ApproveInKing is Nothing, meaning there are no live approval rows,
            ' ApproveInvoiceInKing keeps the settings default.
            If ApproveInKing.HasValue Then settings.ApproveInvoiceInKing = ApproveInKing.Value

            Dim TupleWebserviceResult As New Tuple(Of Boolean, Boolean)(False, False)
            Do While Not TupleWebserviceResult.Item1
                TupleWebserviceResult = KingConfiguration.WebService.UpdateCommentInKing(settings, invoice.ID, invoice.OriginalApprovalStatus, invoice.ApprovalStatus, Nothing, False)
            Loop

            If TupleWebserviceResult.Item2 Then SetInvoiceBlockedInKing(settings)

            Return True
        End Function

        ''' <summary>
        ''' Calls BlockInvoiceInKing with the same settings until Item1 of the result is True. Item2
        ''' is not read, and the function always returns True.
        ''' </summary>
        Private Function SetInvoiceBlockedInKing(settings As WebserviceSettings) As Boolean
            'block invoice in King
            Dim TupleWebserviceResult As New Tuple(Of Boolean, Boolean)(False, False)
            Do While Not TupleWebserviceResult.Item1
                TupleWebserviceResult = KingConfiguration.WebService.BlockInvoiceInKing(settings)
            Loop
            Return True
        End Function

#Region "Properties"

        ''' <summary>
        ''' Copied from ExportToKingConfig in LoadInvoiceCollection. Job paths, web service calls
        ''' and journal code lookups all read it, so invoices must be loaded before the worker
        ''' starts.
        ''' </summary>
        Public KingConfiguration As KingConfig
        ''' <summary>
        ''' The invoices of the current run. CollectionView is set to this same instance, and the
        ''' worker passes it to StartKingJobs.
        ''' </summary>
        Public WithEvents InvoiceCollection As FullyObservableCollection(Of Invoice)
        Public CollectionView As FullyObservableCollection(Of Invoice)
        Public Property InvoiceCollectionView() As CollectionViewSource
        ''' <summary>
        ''' Shared instance used only to call GetSplitInvoicesByInvoiceID while invoices are loaded.
        ''' </summary>
        Private Shared _SplitInvoiceRow As New SplitInvoiceRow
        ''' <summary>
        ''' Backing fields for the two job log texts and the screen title. They are Shared, so every
        ''' instance reads and writes the same text.
        ''' </summary>
        Private Shared _boekingsgangImportResult As String
        Private Shared _digitaalArchiefImportResult As String
        Private Shared _KingFeedbackTitle As String
        ''' <summary>
        ''' Copied from ExportToKingConfig. It selects the journal code, the XML builder, the
        ''' ProcessZENNEDEXInvoices route, which source files are deleted and which window the
        ''' screen navigates in.
        ''' </summary>
        Dim ProcessType As ImportProcessType
        ''' <summary>
        ''' Created on first read and cached, so the view binds to a single command instance.
        ''' </summary>
        Public ReadOnly Property ExportToKingCommand() As ICommand
            Get
                If _ExportToKingCommand Is Nothing Then
                    _ExportToKingCommand = New DelegateCommand(AddressOf ExportToKingCommand_Execute)
                End If
                Return _ExportToKingCommand
            End Get
        End Property
        Private _ExportToKingCommand As ICommand
        Private Shared KingExportJobStartTime As DateTime
        Private Shared KingExportJobStartDate As String

#End Region

#Region "Command Execution"

        ''' <summary>
        ''' Decides whether the portal column is visible, loads the invoices, shows the splash
        ''' screen and starts the worker. LoadInvoiceCollection must come before RunWorkerAsync,
        ''' because the worker reads the KingConfiguration, CollectionView and ProcessType that it
        ''' sets. RunWorkerAsync throws InvalidOperationException while an earlier run is still
        ''' busy.
        ''' </summary>
        Private Sub ExportToKingCommand_Execute()
            If Logging.IsLoggingEnabled Then _logger.Info("  EXPORT INVOICES TO KING")

            'InvoicePortal
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
                If Logging.IsLoggingEnabled Then _logger.Info("    Get invoiceportal configuration from registry")
                Dim InvoicePortalUsername As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                Dim InvoicePortalPassword As String = ""

                ' The password is decrypted when possible. If decryption throws, the raw registry
                ' value is used, so a password stored unencrypted still counts as present.
                Try
                    InvoicePortalPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                Catch ex As Exception
                    InvoicePortalPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                End Try

                ' Only the presence of both values is checked here. SendInvoiceToPortalAsync reads
                ' them again for each invoice it uploads.
                If Not String.IsNullOrWhiteSpace(InvoicePortalUsername) AndAlso Not String.IsNullOrWhiteSpace(InvoicePortalPassword) Then
                    UploadPortalColumnVisible = True
                Else
                    UploadPortalColumnVisible = False
                End If
            Else
                UploadPortalColumnVisible = False
            End If

            If Logging.IsLoggingEnabled Then _logger.Info("  LOAD INVOICE COLLECTION")
            LoadInvoiceCollection()

            'Start Getting Feedback
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Exporteren facturen naar King...")
            KingFeedbackTitle = "Terugkoppeling King Export - Start Jobs"
            If Logging.IsLoggingEnabled Then _logger.Info("    Run worker async")
            bgworker.WorkerReportsProgress = True
            ' DoWork runs on a thread-pool thread, which is why StartKingJobs updates the splash
            ' text through the dispatcher.
            bgworker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' Resets the result texts, the title and the finished flag. It then copies every invoice
        ''' from ExportToKingConfig.Instance into InvoiceCollection with freshly loaded split lines,
        ''' sorted by InvoiceDate or kept in the singleton's order. FAingelezen is cleared on each
        ''' invoice so the validation after the jobs decides it again. KingPDFLocation is cleared
        ''' only where DAingelezen is blank. Last, configuration, process type and rights are copied
        ''' from the singleton.
        ''' </summary>
        Private Sub LoadInvoiceCollection()
            conn = ODBCSingleton.Instance.KingODBCConnection
            ' Each run starts both result texts from these headers. Later steps add their job
            ' output and notes below them.
            DigitaalArchiefImportResult = "KING DIGITAAL ARCHIEF EXPORT JOB TERUGKOPPELING:"
            BoekingsgangImportResult = "KING BOEKINGSGANG EXPORT JOB TERUGKOPPELING:"

            KingFeedbackTitle = "Terugkoppeling King Export"
            FinishedCheckingInvoices = False

            If Logging.IsLoggingEnabled Then _logger.Info("    Get invoices to export")
            Dim InvoiceInstance As ExportToKingConfig = ExportToKingConfig.Instance
            Dim x As FullyObservableCollection(Of Invoice) = InvoiceInstance.InvoiceCollection
            InvoiceCollection.Clear()
            ' Both branches do the same per-invoice work and differ only in order. OrderBy is
            ' stable, so invoices with the same InvoiceDate keep the singleton's relative order.
            If KingConfigSingleton.Instance.ExportInDateOrder = True Then
                'sorteren van de facturen op factuurdatum
                For Each i In x.OrderBy(Function(a) a.InvoiceDate)
                    If Logging.IsLoggingEnabled Then _logger.Info("      Load invoice " & i.ID)
                    ' Cleared so a value from an earlier run cannot make the invoice look already
                    ' read in. ValidateImportedInvoices reads it again after
                    ' CheckIfJournaalpostExists.
                    i.FAingelezen = Nothing
                    If String.IsNullOrWhiteSpace(i.DAingelezen) Then i.KingPDFLocation = Nothing

                    If Logging.IsLoggingEnabled Then _logger.Info("      Get splitinvoicelines to export")
                    Dim splitinvoicelines As New FullyObservableCollection(Of SplitInvoiceRow)
                    ' The split lines are reloaded through GetSplitInvoicesByInvoiceID with True
                    ' as the last argument. They replace whatever SplitCollection the invoice
                    ' carried when it came from the singleton.
                    For Each line In _SplitInvoiceRow.GetSplitInvoicesByInvoiceID(i.ID, Nothing, Nothing, True)
                        splitinvoicelines.Add(line)
                    Next
                    If Logging.IsLoggingEnabled Then _logger.Info("      " & splitinvoicelines.Count & " splitinvoicelines to export")
                    i.SplitCollection = splitinvoicelines
                    InvoiceCollection.Add(i)
                Next
            Else
                For Each i In x
                    If Logging.IsLoggingEnabled Then _logger.Info("      Load invoice " & i.ID)
                    i.FAingelezen = Nothing
                    If String.IsNullOrWhiteSpace(i.DAingelezen) Then i.KingPDFLocation = Nothing

                    If Logging.IsLoggingEnabled Then _logger.Info("      Get splitinvoicelines to export")
                    Dim splitinvoicelines As New FullyObservableCollection(Of SplitInvoiceRow)
                    For Each line In _SplitInvoiceRow.GetSplitInvoicesByInvoiceID(i.ID, Nothing, Nothing, True)
                        splitinvoicelines.Add(line)
                    Next
                    If Logging.IsLoggingEnabled Then _logger.Info("      " & splitinvoicelines.Count & " splitinvoicelines to export")
                    i.SplitCollection = splitinvoicelines
                    InvoiceCollection.Add(i)
                Next
            End If

            If Logging.IsLoggingEnabled Then _logger.Info("      Set collectionview")
            KingConfiguration = InvoiceInstance.KingConfiguration
            ' CollectionView and InvoiceCollection are the same object from here on. StartKingJobs
            ' receives it as its InvoiceCollection parameter.
            CollectionView = InvoiceCollection
            ProcessType = InvoiceInstance.ImportProcessType
            KingConfigUserRight = InvoiceInstance.UserConfigRights
        End Sub

        Public ReadOnly Property CheckInvoicesCommand() As ICommand
            Get
                If _CheckInvoicesCommand Is Nothing Then
                    _CheckInvoicesCommand = New DelegateCommand(AddressOf CheckInvoicesCommand_Execute, AddressOf CheckInvoicesCommand_CanExecute, Nothing)
                End If
                Return _CheckInvoicesCommand
            End Get
        End Property
        Private _CheckInvoicesCommand As ICommand

        ''' <summary>
        ''' True only after the run has finished and at least one invoice still has a blank
        ''' DAingelezen or FAingelezen. VB's string = treats Nothing as equal to "", so an invoice
        ''' whose FAingelezen stayed Nothing after loading counts as not read in.
        ''' </summary>
        Private Function CheckInvoicesCommand_CanExecute() As Boolean
            If FinishedCheckingInvoices Then
                Dim x = InvoiceCollection.Where(Function(invoice) invoice.DAingelezen = "" Or invoice.FAingelezen = "").Select(Function(invoice) invoice)
                If x.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Private Sub CheckInvoicesCommand_Execute()
            ' Same selection as CheckInvoicesCommand_CanExecute: invoices missing the archive
            ' confirmation, the journal confirmation, or both.
            Dim x = InvoiceCollection.Where(Function(invoice) invoice.DAingelezen = "" Or invoice.FAingelezen = "").Select(Function(invoice) invoice)
            Dim InvoicesToCorrect As New FullyObservableCollection(Of Invoice)
            For Each invoice In x
                If Logging.IsLoggingEnabled Then _logger.Info("    Correct invoice: " & invoice.ID)
                ' When KingPDFLocation is set, it replaces PDFLocation and isReadyForExport is
                ' cleared before the invoice is handed to the correction screen.
                If Not String.IsNullOrWhiteSpace(invoice.KingPDFLocation) Then
                    If Logging.IsLoggingEnabled Then _logger.Info("    Update King PDF Location to " & invoice.KingPDFLocation)
                    invoice.PDFLocation = invoice.KingPDFLocation
                    invoice.isReadyForExport = False
                End If
                InvoicesToCorrect.Add(invoice)
            Next

            'openen screen checkinvoice
            If Logging.IsLoggingEnabled Then _logger.Info("    Create objects for error correcting invoices")
            ' The singleton is the hand-off to CheckInvoice. It receives only the invoices to
            ' correct, along with the current configuration, process type and rights, and
            ' InvoiceCorrection is set to True.
            ExportToKingConfig.Instance.InvoiceCollection = InvoicesToCorrect
            ExportToKingConfig.Instance.KingConfiguration = KingConfiguration
            ExportToKingConfig.Instance.ImportProcessType = ProcessType
            ExportToKingConfig.Instance.UserConfigRights = KingConfigUserRight
            ExportToKingConfig.Instance.InvoiceCorrection = True
            If Logging.IsLoggingEnabled Then _logger.Info("    LOAD CHECKINVOICE SCREEN")
            ' Workflow edits run inside a WorkflowInvoice window, so the check screen replaces
            ' that window's content, and nothing is shown if no such window is open. Other process
            ' types navigate the main window instead.
            If ProcessType = ImportProcessType.EditWorkflowInvoice Then
                Dim openWindow As WorkflowInvoice
                openWindow = Application.Current.Windows.OfType(Of WorkflowInvoice)().FirstOrDefault
                If openWindow IsNot Nothing Then
                    openWindow.Content = New CheckInvoice
                End If
            Else
                CType(Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New CheckInvoice
            End If
        End Sub

        Public ReadOnly Property BackToStartCommand() As ICommand
            Get
                If _BackToStartCommand Is Nothing Then
                    _BackToStartCommand = New DelegateCommand(AddressOf backToStartCommand_Execute, AddressOf backToStartCommand_CanExecute, Nothing)
                End If
                Return _BackToStartCommand
            End Get
        End Property
        Private _BackToStartCommand As ICommand


        ''' <summary>
        ''' Enabled only after the completion handler sets FinishedCheckingInvoices.
        ''' CommandManager.InvalidateRequerySuggested there makes the view ask this again.
        ''' </summary>
        Private Function backToStartCommand_CanExecute() As Boolean
            If FinishedCheckingInvoices Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Counts invoices without both confirmations. If any remain, the user must confirm leaving
        ''' without correcting them, and No keeps the screen open. With none remaining, it cleans up
        ''' straight away.
        ''' </summary>
        Private Sub backToStartCommand_Execute()
            Dim x = InvoiceCollection.Where(Function(invoice) invoice.DAingelezen = "" Or invoice.FAingelezen = "").Select(Function(invoice) invoice)
            Dim count As Integer = x.Count
            If count > 0 Then
                SplashScreenService.HideSplashScreen()
                Dim result As MessageBoxResult = MessageBoxService.Show($"Er zijn {count} facturen die niet in King zijn ingelezen,{vbNewLine}weet u zeker dat u deze niet wilt corrigeren?", "Niet corrigeren?", MessageBoxButton.YesNo, MessageBoxImage.Warning)
                If result = MessageBoxResult.Yes Then
                    CleanupAndBackToStartScreen()
                End If
            Else
                CleanupAndBackToStartScreen()
            End If
        End Sub

        ''' <summary>
        ''' For SELVINIAType.MU, releases the in-use lock on every invoice still marked isUsed,
        ''' including those not read in that the completion handler left locked. Errors during that
        ''' release are logged and do not stop the rest. The shared ODBC connection is then closed
        ''' if open. Finally the screen returns, either by closing the WorkflowInvoice window or by
        ''' loading StartScreen in the main window.
        ''' </summary>
        Private Sub CleanupAndBackToStartScreen()
            Try
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                    If Logging.IsLoggingEnabled Then _logger.Info("  RELEASE INVOICES AND BACK TO STARTSCREEN")
                    For Each selectedinvoice In InvoiceCollection
                        If selectedinvoice.isUsed Then
                            selectedinvoice.isUsed = False
                            Invoice.UpdateInvoiceInUseStatus(selectedinvoice.ID, selectedinvoice.isUsed, Nothing)
                        End If
                    Next
                End If
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("Release invoices in CleanupAndBackToStartScreen", ex)
            End Try

            If Logging.IsLoggingEnabled Then _logger.Info("  CLOSE ODBC CONNECTION")
            If conn IsNot Nothing AndAlso conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            If ProcessType = ImportProcessType.EditWorkflowInvoice Then
                Dim currentWindow As WorkflowInvoice
                currentWindow = Application.Current.Windows.OfType(Of WorkflowInvoice)().FirstOrDefault
                If currentWindow IsNot Nothing Then
                    ' Window.Close throws InvalidOperationException when the window is already
                    ' closing, and that exception is caught and ignored here.
                    Try
                        currentWindow.Close()
                    Catch ex As InvalidOperationException
                    End Try
                End If
            Else
                If Logging.IsLoggingEnabled Then _logger.Info("  LOAD STARTSCREEN")
                Dim currentWindow As MainWindow
                currentWindow = Application.Current.MainWindow
                currentWindow.MainWindowViewNavigation.Content = New StartScreen
            End If
        End Sub

#End Region

#Region "Get Feedback"

        ''' <summary>
        ''' The setter assigns the field before calling SetProperty, so SetProperty finds no change.
        ''' The explicit RaisePropertyChanged is what notifies the view. The backing field is
        ''' Shared, so every instance reads the same text.
        ''' </summary>
        Public Property DigitaalArchiefImportResult As String
            Get
                Return _digitaalArchiefImportResult
            End Get
            Set
                _digitaalArchiefImportResult = Value
                SetProperty(_digitaalArchiefImportResult, Value, Function() DigitaalArchiefImportResult)
                RaisePropertyChanged("DigitaalArchiefImportResult")
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as DigitaalArchiefImportResult: the field is written first, and the
        ''' explicit RaisePropertyChanged notifies the view.
        ''' </summary>
        Public Property BoekingsgangImportResult As String
            Get
                Return _boekingsgangImportResult
            End Get
            Set
                _boekingsgangImportResult = Value
                SetProperty(_boekingsgangImportResult, Value, Function() BoekingsgangImportResult)
                RaisePropertyChanged("BoekingsgangImportResult")
            End Set
        End Property
        ''' <summary>
        ''' Same pattern again. StartKingJobs and the completion handler change this title to show
        ''' the stage of the run.
        ''' </summary>
        Public Property KingFeedbackTitle As String
            Get
                Return _KingFeedbackTitle
            End Get
            Set
                _KingFeedbackTitle = Value
                SetProperty(_KingFeedbackTitle, Value, Function() KingFeedbackTitle)
                RaisePropertyChanged("KingFeedbackTitle")
            End Set
        End Property

        ''' <summary>
        ''' Runs on the worker thread. For each book year with invoices in its range, it builds the
        ''' export XML and runs the archive job when archive rows exist. It then runs the journal
        ''' job, or the ProcessZENNEDEXInvoices route, and adds the job logs. A failed XML or
        ''' archive job skips only the rest of that book year. Afterwards every invoice is
        ''' validated, and the extra ExportToPridevik run follows when custom-dev mode is active and
        ''' a MAGTUS line exists. The parameter InvoiceCollection shadows the field, but the caller
        ''' passes the same object.
        ''' </summary>
        Public Function StartKingJobs(KingConfiguration As KingConfig, InvoiceCollection As FullyObservableCollection(Of Invoice), process As ImportProcessType) As Boolean
            If Logging.IsLoggingEnabled Then _logger.Info("  START KING JOBS")
            ' This is captured once per run and stored in Shared fields. The start time is passed
            ' to every GetKingJobLog call, including the Pridevik export. The date string in
            ' yyyy-MM-dd format goes to CheckIfJournaalpostExists.
            KingExportJobStartTime = DateTime.Now()
            KingExportJobStartDate = DateTime.Today.ToString("yyyy-MM-dd")

            If Logging.IsLoggingEnabled Then
                _logger.Info("    KingExportJobStartTime: " & KingExportJobStartTime)
                _logger.Info("    KingExportJobStartDate: " & KingExportJobStartDate)
            End If

            'Get list of distinct bookyears
            If Logging.IsLoggingEnabled Then _logger.Info("    GROUP ALL TRANSACTIONS BY YEAR")
            ' The book-year list is fetched once and later handed to ExportToPridevik, so both
            ' exports split invoices by the same years.
            Dim bookyearlist = GetBookYearList()
            For Each KingBookyear In bookyearlist
                ' The range is inclusive on both ends. This list only decides whether the year has
                ' any invoices; the XML builders receive the whole collection together with the
                ' year's start and end dates.
                Dim InvoicesPerBookyear = (From invoice In InvoiceCollection
                                           Where invoice.InvoiceBookingDate >= $"#{KingBookyear.StartDate}#" AndAlso invoice.InvoiceBookingDate <= $"#{KingBookyear.EndDate}#"
                                           Select invoice).ToList
                If InvoicesPerBookyear.Count > 0 Then
                    If Logging.IsLoggingEnabled Then _logger.Info($"    Bookyear code: {KingBookyear.Code}")
                    'Archiefstukken importeren in King
                    'Show JobFoutlogDigitaalArchief when finished
                    Application.Current.Dispatcher.Invoke(Sub()
                                                              SplashScreenService.SetSplashScreenState("Aanmaken exportbestanden...")
                                                          End Sub)

                    'First create the XML
                    Dim result As Boolean = False
                    ' ValidateZENNEDEXInvoice has its own XML builder. Every other process uses
                    ' CreateXML with the optional argument after process left at its default.
                    If (process = ImportProcessType.ValidateZENNEDEXInvoice) Then
                        If Logging.IsLoggingEnabled Then _logger.Info("    CREATE ZENNEDEX XML")
                        result = Custom_CreateXML_ZENNEDEX(KingBookyear.StartDate, KingBookyear.EndDate, KingConfiguration, InvoiceCollection, process, MessageBoxService)
                    Else
                        If Logging.IsLoggingEnabled Then _logger.Info("    CREATE XML")
                        result = CreateXML(KingBookyear.StartDate, KingBookyear.EndDate, KingConfiguration, InvoiceCollection, process,, MessageBoxService)
                    End If

                    ' On failure the splash screen is hidden and the loop moves on to the next
                    ' book year. ValidateImportedInvoices still runs after the loop.
                    If result = False Then
                        If Logging.IsLoggingEnabled Then _logger.Info("    Stop export because of error creating XML")
                        SplashScreenService.HideSplashScreen()
                    ElseIf result Then
                        ' Dispatcher.Invoke is synchronous, so the worker waits until the UI
                        ' thread has applied the splash text before it continues.
                        Application.Current.Dispatcher.Invoke(Sub()
                                                                  SplashScreenService.SetSplashScreenState("Archiefstukken exporteren...")
                                                              End Sub)

                        'Set default value for 'Start Archiefstukken Job'
                        Dim ArchiveJobLogged As Boolean = True
                        'Set default value for 'Start Journaalposten Job'
                        Dim JournalJobLogged As Boolean = True

                        'Omdat de archiefstukken maar 1 maal hoeven te worden aangemaakt worden deze naar de eerste administratie geëxporteerd
                        If dsDIGITAAL_ARCHIEF.DIGITAAL_ARCHIEFSTUK.Rows.Count > 0 Then
                            If Logging.IsLoggingEnabled Then _logger.Info("    Archiefstukken to export")
                            'Start the Archiefstukken job
                            If Logging.IsLoggingEnabled Then _logger.Info("    Get Archiefstukken Job")
                            ' The archive job runs once per book year with that year's end date,
                            ' and its Boolean result gates the journal step. When there are no
                            ' archive rows, ArchiveJobLogged keeps its default True, so the
                            ' journal job still runs.
                            ArchiveJobLogged = SELVINIA.King.ExportToKingService.StartKingJobs(KingConfiguration.LocatieKingjobexe, KingConfiguration.AdministratieCode, KingConfiguration.ArchiveJobNumber, KingBookyear.EndDate, MessageBoxService)

                            'Get the King Archiefstukken Joblog file
                            If Logging.IsLoggingEnabled Then _logger.Info("    Get Archiefstukken Joblog file")
                            Thread.Sleep(1000)
                            GetKingJobLog(KingConfiguration.KingJobFoutlogDigitaalArchief, KingExportJobStartTime, DigitaalArchiefImportResult)
                        Else
                            If Logging.IsLoggingEnabled Then _logger.Info("    No Archiefstukken to export, already exist in King")
                            ' With no archive rows, this note takes the place of a job log in the
                            ' archive result text.
                            DigitaalArchiefImportResult = DigitaalArchiefImportResult & $"{Environment.NewLine}{Environment.NewLine}Geen digitaal archiefstuk export job uitgevoerd,{Environment.NewLine}want alle digitale archiefstukken komen al voor in King"
                        End If

                        If Logging.IsLoggingEnabled Then _logger.Info("    Sleep 1 second")
                        Thread.Sleep(1000)

                        ' A failed archive job skips the journal job and its log for this book
                        ' year.
                        If Not ArchiveJobLogged Then
                            If Logging.IsLoggingEnabled Then _logger.Info("    Export Archiefstukken error")
                            SplashScreenService.HideSplashScreen()
                        ElseIf ArchiveJobLogged Then
                            'Start the Boekingsgang Journaalposten import process
                            Application.Current.Dispatcher.Invoke(Sub()
                                                                      SplashScreenService.SetSplashScreenState("Journaalposten exporteren...")
                                                                  End Sub)
                            If process = ImportProcessType.ValidateZENNEDEXInvoice Then
                                If Logging.IsLoggingEnabled Then _logger.Info("    Edit ZENNEDEX XML files and start Journaalposten Job")
                                ' For ZENNEDEX the journal job is started inside ProcessZENNEDEXInvoices,
                                ' once per custom XML file, so JournalJobLogged keeps its default
                                ' True.
                                ProcessZENNEDEXInvoices(KingBookyear.StartDate, KingBookyear.EndDate)
                            Else
                                If Logging.IsLoggingEnabled Then _logger.Info("    Start Journaalposten Job")
                                'Start the Journaalposten job
                                JournalJobLogged = SELVINIA.King.ExportToKingService.StartKingJobs(KingConfiguration.LocatieKingjobexe, KingConfiguration.AdministratieCode, KingConfiguration.JournalJobNumber, KingBookyear.EndDate, MessageBoxService)
                            End If

                            'Get the King Journaalposten Joblog file
                            If Logging.IsLoggingEnabled Then _logger.Info("    Get the King Journaalposten Joblog file")
                            Thread.Sleep(1000)
                            ' The journal log is read on both routes. On the
                            ' ProcessZENNEDEXInvoices route this happens after one job has been
                            ' started per custom XML file.
                            GetKingJobLog(KingConfiguration.KingJobFoutlogJournaal, KingExportJobStartTime, BoekingsgangImportResult)
                        End If
                    End If
                End If
            Next

            If Logging.IsLoggingEnabled Then _logger.Info("    VALIDATE IMPORTED INVOICES")
            Application.Current.Dispatcher.Invoke(Sub()
                                                      SplashScreenService.SetSplashScreenState("Controleren aanwezigheid in King...")
                                                  End Sub)
            ' Runs after all book years, including years that failed, and also when no book year
            ' had any invoices.
            ValidateImportedInvoices(process)

            'als de klant Pridevik is dan moeten ook de factuurregels met magazijnontvangsten (MAGTUS) worden ingelezen in de custom dev King administratie in King
            If CustomDevSingleton.Instance.IsPrideVikCustomDevActive Then If InvoiceCollection?.Any(Function(x) x.SplitCollection?.Where(Function(y) y.LineType = "MAGTUS")?.Count > 0) Then ExportToPridevik(bookyearlist, process)

            Return True
        End Function

        ''' <summary>
        ''' Re-exports invoices that were read in and have a MAGTUS line to the administration named
        ''' by CustomDev_AdmiCode, using that administration's own configuration. For each book year
        ''' it rewrites MAGTUS and MAGGRP lines to the warehouse receipt purchases ledger, builds
        ''' the XML and starts only the journal job; no archive job runs. The shared
        ''' WarehouseKingDagboekCode holds the custom-dev value during the loop and gets its old
        ''' value back after it.
        ''' </summary>
        Private Sub ExportToPridevik(bookyearlist As List(Of KingBookingYear), process As ImportProcessType)
            If Logging.IsLoggingEnabled Then _logger.Info("    EXTRA EXPORT TO ALTERNATIVE KING DATABASE FOR CUSTOM DEV PRIDEVIK")

            ' Runs on the UI thread. The splash screen is hidden, and a blocking information
            ' message keeps the worker waiting at Invoke until the user clicks OK. The splash text
            ' is then set for the extra run.
            Application.Current.Dispatcher.Invoke(Sub()
                                                      SplashScreenService.HideSplashScreen()
                                                      MessageBoxService.ShowMessage($"Alle succesvol ingelezen facturen met magazijnontvangsten worden nu ook verwerkt{Environment.NewLine}op de Tussenrekening Inkopen {KingConfigSingleton.Instance.WarehouseReceiptSettings.PurchasesLedgerNumber} in King administratie {KingConfiguration.CustomDev_AdmiCode}.", "Extra King Job wordt gestart", MessageButton.OK, MessageIcon.Information)
                                                      SplashScreenService.SetSplashScreenState($"Journaalposten exporteren naar {KingConfiguration.CustomDev_AdmiCode}...")
                                                  End Sub)
            Dim OriginalWarehouseKingDagboekCode As String = KingConfigSingleton.Instance.WarehouseKingDagboekCode

            For Each KingBookyear In bookyearlist
                ' Besides the book-year range, only invoices whose FAingelezen was filled during
                ' ValidateImportedInvoices are taken. Distinct guards against the same invoice
                ' object appearing twice.
                Dim InvoicesPerBookyear = (From invoice In InvoiceCollection
                                           Where invoice.InvoiceBookingDate >= $"#{KingBookyear.StartDate}#" AndAlso invoice.InvoiceBookingDate <= $"#{KingBookyear.EndDate}#" AndAlso Not String.IsNullOrWhiteSpace(invoice.FAingelezen)
                                           Select invoice).Distinct()?.ToList
                If InvoicesPerBookyear.Count > 0 Then
                    If Logging.IsLoggingEnabled Then _logger.Info($"    Bookyear code: {KingBookyear.Code}")
                    'Archiefstukken importeren in King
                    'Show JobFoutlogDigitaalArchief when finished
                    Dim result As Boolean = False

                    'eerst de KingConfig van de administratie laden (CustomDev_Admicode), zodat die gebruikt kan worden voor de extra import naar deze administratie, uiteindelijk worden gebruikt: KingWebserviceLocation, LocatieKingjobexe, Locatie_Kwadraad, AdministratieCode, ArchiveJobNumber en JournalJobNumber, KingJobFoutlogDigitaalArchief, KingJobFoutlogJournaal
                    If Logging.IsLoggingEnabled Then _logger.Info($"    Load King config : {KingConfiguration.CustomDev_AdmiCode}")
                    Dim KingConfigForExtraExport As New KingConfig
                    ' The configuration is loaded through the dispatcher because this runs on the
                    ' worker thread. It uses the Pridevik custom connection string and the
                    ' KingConfigCollection entry whose AdministratieCode matches
                    ' CustomDev_AdmiCode.
                    Application.Current.Dispatcher.Invoke(Sub() KingConfigForExtraExport = (New LoadKingConfiguration(MessageBoxService, SplashScreenService)).loadConfiguration(ExportToKingConfig.Instance.KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = KingConfiguration.CustomDev_AdmiCode), ImportProcessType.ImportInvoice, False, False, False, ODBCSingleton.Instance.PridevikCustomDevConnectionString))
                    ' This overwrites the shared KingConfigSingleton setting during the extra
                    ' export. The previous value is restored at the end of this sub, because
                    ' UpdateCommentAndBlockStatus later reads it when it picks the journal code
                    ' for MAGFAC, MAGTUS and MAGGRP invoices.
                    KingConfigSingleton.Instance.WarehouseKingDagboekCode = KingConfigForExtraExport.WarehouseKingDagboekCode 'Verkrijg de Journaalcode die gebruikt moet worden voor de Magazijnontvangsten (Journaalpostlijnen met 'MAGTUS')

                    'verwijder alle factuurregels die geen MAGTUS bevat, en stuur de MAGTUS regels door naar de tussenrekening, vervolgens de invoice. xml bestand aanmaken en daarna de journaalpostjob laden
                    Dim FilteredInvoiceCollection As New FullyObservableCollection(Of Invoice)
                    ' Only invoices with a MAGTUS line are exported. An invoice with only a MAGGRP
                    ' line is skipped, even though MAGGRP lines are rewritten below.
                    For Each invoice In InvoicesPerBookyear
                        If invoice.SplitCollection.Any(Function(x) x.LineType = "MAGTUS") Then
                            If Logging.IsLoggingEnabled Then _logger.Info($"    Invoice {invoice.ID} has MAGTUS line")
                            Dim filteredsplitinvoicelines As New FullyObservableCollection(Of SplitInvoiceRow)
                            'eerst verwijderen van alle lijnen die niet 'MAGTUS' zijn, en vervolgens de MAGTUS lijn doorsturen naar de tussenrekening
                            For Each linetype In invoice.SplitCollection
                                ' Lines of other types are kept unchanged, and only MAGTUS and
                                ' MAGGRP lines are replaced by a copy on PurchasesLedgerNumber.
                                ' Example: an invoice with a MAGTUS line of 100 and one other line
                                ' exports the other line as it was and the 100 on the warehouse
                                ' receipt purchases ledger.
                                If linetype.LineType <> "MAGTUS" AndAlso linetype.LineType <> "MAGGRP" Then
                                    filteredsplitinvoicelines.Add(linetype)
                                Else
                                    If Logging.IsLoggingEnabled Then _logger.Info($"    Send {linetype.LineType} to {KingConfigSingleton.Instance.WarehouseReceiptSettings.PurchasesLedgerNumber}")
                                    ' The copy keeps the line's ID, amounts, VAT, booking date,
                                    ' reference and description, and missing nullable amounts
                                    ' become 0 through GetValueOrDefault.
                                    filteredsplitinvoicelines.Add(New SplitInvoiceRow With {
                                            .DoNotPerformKingChecks = True, 'na het naar Pridevik exporteren hoeft er niet meer gecontroleerd te worden in King op bijvoorbeeld dubbele facturen
                                            .ExtraLineLedgerNumber = linetype?.ExtraLineLedgerNumber,
                                            .ID = linetype.ID,
                                            .LineCurrencyCode = linetype?.LineCurrencyCode,
                                            .LineInvoiceReference = linetype?.LineInvoiceReference,
                                            .LineKingVATCode = linetype?.LineKingVATCode,
                                            .LineLedgerNumber = KingConfigSingleton.Instance.WarehouseReceiptSettings.PurchasesLedgerNumber,
                                            .LineTotal = linetype.LineTotal.GetValueOrDefault,
                                            .LineType = linetype?.LineType,
                                            .LineVATTarriff = linetype.LineVATTarriff.GetValueOrDefault,
                                            .LineVATTotal = linetype.LineVATTotal.GetValueOrDefault,
                                            .RememberForThisCreditor = False,
                                            .RowBookingDate = linetype.RowBookingDate,
                                            .RowDescription = linetype?.RowDescription,
                                            .ScannedInvoiceID = linetype.ScannedInvoiceID,
                                            .SkipInvoice = False,
                                            .UserIsEditing = False,
                                            .VATIncluded = linetype.VATIncluded
                                        }
                                    )
                                End If
                            Next
                            ' The rewritten lines replace SplitCollection on the invoice object
                            ' itself, which is the same object held in InvoiceCollection. Steps
                            ' that run after the worker therefore see the rewritten lines.
                            invoice.SplitCollection = filteredsplitinvoicelines
                            FilteredInvoiceCollection.Add(invoice)
                        End If
                    Next

                    'gefilterde facturen laden in CreateXML
                    If FilteredInvoiceCollection.Count > 0 Then
                        If Logging.IsLoggingEnabled Then _logger.Info("    CREATE XML")
                        ' CreateXML gets the custom-dev configuration, only the filtered invoices
                        ' and True for the optional argument, unlike the main export.
                        result = (CreateXML(KingBookyear.StartDate, KingBookyear.EndDate, KingConfigForExtraExport, FilteredInvoiceCollection, process, True, MessageBoxService))

                        'geëxporteerde Journaalposten naar King importeren voor administratie KingConfigExtraExport.AdministratieCode
                        If result = False Then
                            If Logging.IsLoggingEnabled Then _logger.Info("    Stop export because of error creating XML")
                            SplashScreenService.HideSplashScreen()
                        ElseIf result Then
                            'Start the Boekingsgang Journaalposten import process
                            If Logging.IsLoggingEnabled Then _logger.Info("    Start Journaalposten Job")
                            'Start the Journaalposten job
                            SELVINIA.King.ExportToKingService.StartKingJobs(KingConfigForExtraExport.LocatieKingjobexe, KingConfigForExtraExport.AdministratieCode, KingConfigForExtraExport.JournalJobNumber, KingBookyear.EndDate, MessageBoxService)

                            'Get the King Journaalposten Joblog file
                            If Logging.IsLoggingEnabled Then _logger.Info("    Get the King Journaalposten Joblog file")
                            Thread.Sleep(1000)
                            ' The extra run's journal log goes into the same
                            ' BoekingsgangImportResult text, after a marker line naming the
                            ' custom-dev administration.
                            BoekingsgangImportResult = BoekingsgangImportResult & $"{Environment.NewLine}{Environment.NewLine}** MAGAZIJNONTVANGST INGELEZEN IN ADMINISTRATIE {KingConfiguration.CustomDev_AdmiCode.ToUpper} **"
                            GetKingJobLog(KingConfigForExtraExport.KingJobFoutlogJournaal, KingExportJobStartTime, BoekingsgangImportResult)
                        End If
                    End If
                End If
            Next
            KingConfigSingleton.Instance.WarehouseKingDagboekCode = OriginalWarehouseKingDagboekCode
        End Sub

        'maak ZENNEDEX XML bestand aan, daarna wordt pas de Journaalposten job geladen
        Private Sub ProcessZENNEDEXInvoices(StartDate As String, EndDate As String)
            ' Collects the distinct CustomXMLLocation paths of invoices in the book year. Each
            ' existing file is transformed with the embedded ConvertXML.xslt into
            ' JournalJobFilename, and the journal job is started right after that transform. Every
            ' transform writes to the same JournalJobFilename, so each job runs on the file just
            ' written, before the next file overwrites it. Missing files are skipped without a
            ' message.
            If Logging.IsLoggingEnabled Then _logger.Info("    PROCESS ZENNEDEX INVOICES")
            'Verwerk custom ZENNEDEX XML
            Dim ZENNEDEXCollection = (From invoice In InvoiceCollection
                                 Where invoice.InvoiceBookingDate >= $"#{StartDate}#" AndAlso invoice.InvoiceBookingDate <= $"#{EndDate}#"
                                 Select invoice.CustomXMLLocation).Distinct


            'Get custom JournalJobFilename from config
            Dim JournalJobFilename = KingConfiguration.JournalJobFilename
            ' Several invoices can share one XML file, and Distinct makes each file processed
            ' once. An invoice without a CustomXMLLocation gives a Nothing entry, for which
            ' File.Exists returns False.
            For Each ZENNEDEXInvoice In ZENNEDEXCollection
                'check if the original xml exists
                If System.IO.File.Exists(ZENNEDEXInvoice) Then
                    If Logging.IsLoggingEnabled Then _logger.Info("    ZENNEDEX File " & ZENNEDEXInvoice & "exists")
                    Try
                        ' The XSLT is an embedded resource of this assembly, and CloseInput = True
                        ' makes disposing the reader close this stream too. If the resource is
                        ' missing, the stream is Nothing and XmlReader.Create throws, which the
                        ' Catch below reports.
                        Dim xslStream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("Factuur2King20.ConvertXML.xslt")
                        Using xsltReader As XmlReader = XmlReader.Create(xslStream, New XmlReaderSettings With {.CloseInput = True})
                            'create an custom xslt for creating a custom xml for pridevik

                            If Logging.IsLoggingEnabled Then _logger.Info("    Transform ZENNEDEX XML File")
                            Dim xslt As New XslCompiledTransform
                            xslt.Load(xsltReader)
                            ' Transform(String, String) writes its output to the
                            ' JournalJobFilename path, replacing that file's earlier content.
                            xslt.Transform(ZENNEDEXInvoice, JournalJobFilename)
                        End Using

                        If Logging.IsLoggingEnabled Then _logger.Info("    Start Journaalposten Job")
                        'Start the Journaalposten job
                        SELVINIA.King.ExportToKingService.StartKingJobs(KingConfiguration.LocatieKingjobexe, KingConfiguration.AdministratieCode, KingConfiguration.JournalJobNumber, EndDate, MessageBoxService)
                    Catch ex As Exception
                        ' A failed transform or job start is logged, the splash screen is hidden
                        ' and an error is shown. The loop then carries on with the next file.
                        If Logging.IsErrorLoggingEnabled Then _logger.Error("Error creating ZENNEDEX XML file", ex)

                        'als hier een fout wordt getoond, moet het xml bestand verwijderd worden. De volgende keer gaat ie weer goed
                        SplashScreenService.HideSplashScreen()
                        ' After this error the loop continues with the next ZENNEDEX file.
                        MessageBox.Show($"Fout bij het aanmaken van het XML bestand {JournalJobFilename}: {ex.Message}{vbNewLine}{vbNewLine}Controleer de instellingen en herstart het verwerken van gescande facturen om de facturen nogmaals te exporteren.", "Fout bij export", MessageBoxButton.OK, MessageBoxImage.Error)
                    End Try
                End If
            Next
        End Sub

        'Controleren of factuur correct is geïmporteerd in King. Wanneer dit niet het geval is de oorzaak zoeken en onderdrukken
        Private Sub ValidateImportedInvoices(process As ImportProcessType)
            ' For every loaded invoice, the archive and journal checks run first, and the invoice
            ' counts as exported only when FAingelezen is filled afterwards. An exported invoice
            ' is marked Geexporteerd and unlocked. The workflow original is removed when that
            ' applies, and the source file for the process type is deleted.
            For Each invoice In InvoiceCollection
                invoice = CheckIfArchiefstukExists(invoice, KingConfiguration)
                ' The journal check receives the run's start date in yyyy-MM-dd form, as captured
                ' at the start of StartKingJobs.
                invoice = CheckIfJournaalpostExists(invoice, KingConfiguration, KingExportJobStartDate)

                If Not String.IsNullOrWhiteSpace(invoice.FAingelezen) Then
                    If Logging.IsLoggingEnabled Then _logger.Info("   Journaalpost exists in King at " & invoice.FAingelezen)
                    'deze sub wordt alleen gebruikt voor het bewerken van gescande factureren. De originele factuur wordt nu gekopieert, en de kopie bewerkt en geëxporteerd. De originele factuur wordt nu van de exportgroep gehaald en krijgt de status 'Geexporteerd'
                    If Logging.IsLoggingEnabled Then _logger.Info("   Set export status, UserID and remove lock")
                    invoice = RemoveIsUsedStatus(invoice)

                    ' Called for each exported invoice, but it acts on
                    ' ExportToKingConfig.Instance.DeleteThisInvoice rather than on this invoice,
                    ' and only for EditWorkflowInvoice.
                    DeleteJournalEntryInKing(process, True) 'True = deleted invoice from SELVINIA, and False = invoice cannot be deleted from SELVINIA

                    If process = ImportProcessType.ValidateZENNEDEXInvoice Then
                        If Not String.IsNullOrWhiteSpace(invoice.CustomXMLLocation) Then
                            If Logging.IsLoggingEnabled Then _logger.Info("   Delete ZENNEDEX XML file " & invoice.CustomXMLLocation)
                            DeleteZENNEDEXCustomXML(invoice.CustomXMLLocation)
                        End If
                    End If
                    ' Excel files are deleted only for ImportInvoice and ImportSalesInvoice, and
                    ' UBL files only for the two UBL types. ZENNEDEX XML is handled above.
                    If process = ImportProcessType.ImportInvoice OrElse process = ImportProcessType.ImportSalesInvoice Then
                        If Not String.IsNullOrWhiteSpace(invoice.ExcelLocation) Then
                            If Logging.IsLoggingEnabled Then _logger.Info("   Delete Excel file " & invoice.ExcelLocation)
                            DeleteExcelFile(invoice.ExcelLocation)
                        End If
                    End If
                    If process = ImportProcessType.ImportUBLInvoice OrElse process = ImportProcessType.ImportUBLSalesInvoice Then
                        If Not String.IsNullOrWhiteSpace(invoice.UBLLocation) Then
                            If Logging.IsLoggingEnabled Then _logger.Info("   Delete UBL file " & invoice.UBLLocation)
                            DeleteUBLFile(invoice.UBLLocation)
                        End If
                    End If
                Else
                    If Logging.IsLoggingEnabled Then _logger.Info("   Journaalpost does not exist in King")
                End If
            Next
        End Sub

        ''' <summary>
        ''' For SELVINIAType.MU, clears the lock and the locking user. In every edition it records
        ''' the exporting user, sets the status to Geexporteerd and saves the invoice with
        ''' UpdateInvoice. It is Shared because it uses only its argument and singletons.
        ''' </summary>
        Private Shared Function RemoveIsUsedStatus(invoice As Invoice) As Invoice
            'setting the InUse property to false, so the 'Unlock Invoice' command will be hidden
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                invoice.isUsed = False
                invoice.isUsedByID = Nothing
            End If
            invoice.ExportUserID = LoggedInUser.Instance.UserID
            invoice.FactuurStatus = SELVINIA.Enums.Enums.InvoiceStatus.Geexporteerd 'niet meer bewerkbaar maken, en factuurstatus op geexporteerd zetten
            invoice.UpdateInvoice(invoice, True, False, False, Nothing)
            Return invoice
        End Function

        ''' <summary>
        ''' Acts only for EditWorkflowInvoice when DeleteThisInvoice is set. With
        ''' DeleteFromFactuur2King True, it first deletes the processed warehouse receipts of that
        ''' original. It then has DeleteOldInvoiceInKing remove the original's journal entry, using
        ''' the original's FAingelezen and InvoiceDate. ValidateImportedInvoices always passes True.
        ''' </summary>
        Private Sub DeleteJournalEntryInKing(process As ImportProcessType, DeleteFromFactuur2King As Boolean)
            If process = ImportProcessType.EditWorkflowInvoice Then
                If ExportToKingConfig.Instance.DeleteThisInvoice IsNot Nothing Then

                    If Logging.IsLoggingEnabled Then _logger.Info("    DeleteFromFactuur2King = " & CStr(DeleteFromFactuur2King))
                    If DeleteFromFactuur2King Then
                        'delete it from the factuur2king database
                        ProcessedWarehouseReceipt.DeleteProcessedWarehouseReceiptByScannedInvoiceID(ExportToKingConfig.Instance.DeleteThisInvoice.ID)

                        'Try to delete the Invoice from King
                        If Logging.IsLoggingEnabled Then _logger.Info("    REMOVE ORIGINAL WORKFLOW INVOICE FROM KING")
                        Application.Current.Dispatcher.Invoke(Sub()
                                                                  SplashScreenService.SetSplashScreenState("Verwijderen oude journaalpost...")
                                                              End Sub)
                        Dim OriginalWorkflowInvoice = ExportToKingConfig.Instance.DeleteThisInvoice
                        DeleteOldInvoiceInKing(KingConfiguration, OriginalWorkflowInvoice.ID, OriginalWorkflowInvoice.ExternalInvoiceID, OriginalWorkflowInvoice.FAingelezen, OriginalWorkflowInvoice.InvoiceDate, SplashScreenService, MessageBoxService, DeleteFromFactuur2King)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes the UBL source once its invoice is exported. A missing file is ignored, and a
        ''' delete error is logged and shown without stopping validation of the other invoices.
        ''' </summary>
        Private Sub DeleteUBLFile(UBLLocation As String)
            If System.IO.File.Exists(UBLLocation) Then
                Try
                    System.IO.File.Delete(UBLLocation)
                Catch ex As Exception
                    If Logging.IsErrorLoggingEnabled Then _logger.Error("   Error removing UBL file " & UBLLocation, ex)

                    SplashScreenService.HideSplashScreen()
                    MessageBox.Show($"Fout bij het verwijderen van het UBL bestand {UBLLocation}: {ex.Message}", "Fout bij verwijderen UBL bestand", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same contract as DeleteUBLFile, applied to the Excel source of an exported invoice.
        ''' </summary>
        Private Sub DeleteExcelFile(ExcelLocation As String)
            If System.IO.File.Exists(ExcelLocation) Then
                Try
                    System.IO.File.Delete(ExcelLocation)
                Catch ex As Exception
                    If Logging.IsErrorLoggingEnabled Then _logger.Error("   Error removing Excel file " & ExcelLocation, ex)

                    SplashScreenService.HideSplashScreen()
                    MessageBox.Show($"Fout bij het verwijderen van het Excel bestand {ExcelLocation}: {ex.Message}", "Fout bij verwijderen Excel bestand", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same contract as DeleteUBLFile, applied to the custom XML file of an exported invoice on
        ''' the ValidateZENNEDEXInvoice route.
        ''' </summary>
        Private Sub DeleteZENNEDEXCustomXML(CustomXMLLocation As String)
            If System.IO.File.Exists(CustomXMLLocation) Then
                Try
                    System.IO.File.Delete(CustomXMLLocation)
                Catch ex As Exception
                    If Logging.IsErrorLoggingEnabled Then _logger.Error("   Error removing ZENNEDEX XML file " & CustomXMLLocation, ex)

                    'als hier een fout wordt getoond, moet het xml bestand verwijderd worden. De volgende keer gaat ie weer goed
                    SplashScreenService.HideSplashScreen()
                    MessageBox.Show($"Fout bij het verwijderen van het originele XML bestand {CustomXMLLocation}: {ex.Message}", "Fout bij verwijderen xml bestand", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try
            End If
        End Sub

#End Region

#Region "Backgroundworker"

        ''' <summary>
        ''' Runs on the UI thread after the worker. For each invoice it places the BlockInKing
        ''' comment, and for read-in invoices with BlockInKing set it blocks the open item. It then
        ''' uploads to the invoice portal when licensed and workflow is enabled, releases locks on
        ''' fully read-in invoices and finally sets FinishedCheckingInvoices. As an Async Sub, it
        ''' returns to its caller at the first Await that does not complete at once, and the
        ''' remaining steps continue later on the UI thread.
        ''' </summary>
        Private Async Sub bgworker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgworker.RunWorkerCompleted
            'Update Status for imported invoices

            For Each invoice In InvoiceCollection
                'Update comment in King, and block invoice in King
                If Not String.IsNullOrWhiteSpace(invoice.BlockInKingComments) Then
                    ' Comments are placed only when a web service is configured. Without one, this
                    ' invoice's comment step is skipped.
                    If Not KingConfiguration.WebService Is Nothing Then
                        'make sure there is no existing comment with the comments for this invoice. No dubble comments are allowed in the system
                        SplashScreenService.SetSplashScreenState("Opmerking bij openstaande post plaatsen...")

                        Dim commentresult As Boolean = False
                        ' UpdateCommentInKingAsync always returns True, so this loop runs once;
                        ' the retrying happens in its inner loops.
                        Do While Not commentresult
                            commentresult = Await UpdateCommentInKingAsync(invoice)
                        Loop
                    End If
                End If

                'Block invoice in King
                If invoice.BlockInKing Then
                    ' Blocking needs the journal entry to be confirmed in FAingelezen.
                    ' BlockInvoicesInKing returns True on every path, so this loop also runs once.
                    If Not String.IsNullOrWhiteSpace(invoice.FAingelezen) Then
                        If Not KingConfiguration.WebService Is Nothing Then 'add directly the comments, so no separate comments need to be added afterwards

                            SplashScreenService.SetSplashScreenState("Facturen markeren als geblokkeerd...")
                            Dim blockinvoiceresult As Boolean = False
                            Do While Not blockinvoiceresult
                                blockinvoiceresult = BlockInvoicesInKing(invoice)
                            Loop
                        End If
                    End If
                End If
            Next

            'sending invoice in import to factuur2king portal
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense AndAlso KingConfiguration.EnableWorkflow Then
                ' SendInvoiceToPortalAsync always returns True, so the upload pass runs once.
                Dim uploadresult As Boolean = False
                Do While Not uploadresult
                    uploadresult = Await SendInvoiceToPortalAsync()
                Loop
            End If

            ' Only invoices with both DAingelezen and FAingelezen filled are released here. VB's
            ' <> "" treats Nothing as empty, so invoices still Nothing stay locked until
            ' CleanupAndBackToStartScreen releases them.
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                'remove the IsUsed status from all the invoices, so other users can use them again
                For Each selectedinvoice In From invoice In InvoiceCollection Where invoice.DAingelezen <> "" AndAlso invoice.FAingelezen <> ""
                    If selectedinvoice.isUsed Then
                        selectedinvoice.isUsed = False
                        Invoice.UpdateInvoiceInUseStatus(selectedinvoice.ID, selectedinvoice.isUsed, Nothing)
                    End If
                Next
            End If

            KingFeedbackTitle = "Terugkoppeling King Export - Controleren boekingen voltooid"
            SplashScreenService.SetSplashScreenState("Exporteren facturen naar King... Voltooid")
            SplashScreenService.HideSplashScreen()

            ' Set last, so the commands enable only after every follow-up step is done.
            ' InvalidateRequerySuggested makes bound commands query CanExecute again straight
            ' away.
            FinishedCheckingInvoices = True
            CommandManager.InvalidateRequerySuggested()
        End Sub

        ''' <summary>
        ''' Places invoice.BlockInKingComments on the open item, once per GREK line with the line's
        ''' ledger number and row booking date, or else once for the creditor and booking date.
        ''' BlockInvoiceInKing is the invoice's BlockInKing flag, forced to False if any approval
        ''' row has DoNotBlockInvoice. It contains no Await, so it runs synchronously and returns a
        ''' completed task holding True.
        ''' </summary>
        Private Async Function UpdateCommentInKingAsync(invoice As Invoice) As Task(Of Boolean)
            'this function is used to update comments in King

            Dim BlockInvoiceInKing As Boolean
            BlockInvoiceInKing = invoice.BlockInKing

            Dim WorkflowApproveInvoice = SELVINIA.Common.Model.WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, Nothing, Nothing, Nothing, Nothing)

            If WorkflowApproveInvoice?.Any(Function(x) x.DoNotBlockInvoice) Then BlockInvoiceInKing = False

            ' Same GREK rule as UpdateCommentAndBlockStatus: each GREK line is its own open item.
            ' Unlike that path, these settings carry the comment text and never set
            ' ApproveInvoiceInKing.
            If invoice.SplitCollection.Where(Function(x) x.LineType = "GREK").Count > 0 Then
                For Each LineItem In invoice.SplitCollection.Where(Function(x) x.LineType = "GREK")
                    Dim settings As New WebserviceSettings With {
                        .AdministratieCode = KingConfiguration.AdministratieCode,
                        .BlockInvoiceInKing = BlockInvoiceInKing,
                        .CreditorNumber = LineItem.LineLedgerNumber,
                        .DeletedInvoiceInSELVINIA = False,
                        .ExternalInvoiceID = invoice.ExternalInvoiceID,
                        .InvoiceDate = LineItem.RowBookingDate,
                        .KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                        .MessageBoxService = MessageBoxService,
                        .SplashScreenService = SplashScreenService,
                        .AccessCode = KingConfiguration.PasswordOsp
                    }

                    Dim TupleWebserviceResult As New Tuple(Of Boolean, Boolean)(False, False)
                    ' Repeated until Item1 is True. Item2 is not used here, so no separate block
                    ' call follows from this method.
                    Do While Not TupleWebserviceResult.Item1
                        TupleWebserviceResult = KingConfiguration.WebService.UpdateCommentInKing(settings, invoice.ID, invoice.OriginalApprovalStatus, invoice.ApprovalStatus, invoice.BlockInKingComments, False)
                    Loop
                Next
            Else
                Dim settings As New WebserviceSettings With {
                        .AdministratieCode = KingConfiguration.AdministratieCode,
                        .BlockInvoiceInKing = BlockInvoiceInKing,
                        .CreditorNumber = invoice.CreditorNumber,
                        .DeletedInvoiceInSELVINIA = False,
                        .ExternalInvoiceID = invoice.ExternalInvoiceID,
                        .InvoiceDate = invoice.InvoiceBookingDate,
                        .KingWebserviceLocation = KingConfiguration.KingWebserviceLocation,
                        .MessageBoxService = MessageBoxService,
                        .SplashScreenService = SplashScreenService,
                        .AccessCode = KingConfiguration.PasswordOsp
                }

                Dim TupleWebserviceResult As New Tuple(Of Boolean, Boolean)(False, False)
                Do While Not TupleWebserviceResult.Item1
                    TupleWebserviceResult = KingConfiguration.WebService.UpdateCommentInKing(settings, invoice.ID, invoice.OriginalApprovalStatus, invoice.ApprovalStatus, invoice.BlockInKingComments, False)
                Loop
            End If

            Return True
        End Function

#End Region

        ''' <summary>
        ''' For each invoice with at least one non-cancelled approval row and a filled FAingelezen,
        ''' it reads the portal credentials and sends the invoice with InvoicePortalSync, storing
        ''' Success in UploadedToPortal. Invoices failing either condition, or meeting blank
        ''' credentials, are left unchanged. A result with StopSync ends the whole pass. It always
        ''' returns True.
        ''' </summary>
        Private Async Function SendInvoiceToPortalAsync() As Task(Of Boolean)
            'check settings, and if correct send invoices to portal
            For Each invoice In InvoiceCollection
                ' Fills a missing CustomerName from the creditor number for every invoice,
                ' including those that are not uploaded.
                If String.IsNullOrWhiteSpace(invoice.CustomerName) Then invoice.CustomerName = SELVINIA.Common.KingDatabase.GetCompanyName(invoice.CreditorNumber)

                'Als een van de facturen in King is vastgelegd dan ophalen
                Dim WorkflowApproveInvoices As New FullyObservableCollection(Of WorkflowApproveInvoice)
                For Each WorkflowApproveInvoice In SELVINIA.Common.Model.WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, Nothing, Nothing, Nothing, Nothing).Where(Function(x) x.ApprovalStatus <> ApproveInvoiceStatus.Geannuleerd)
                    WorkflowApproveInvoices.Add(WorkflowApproveInvoice)
                Next
                If WorkflowApproveInvoices.Any Then
                    If Not String.IsNullOrWhiteSpace(invoice.FAingelezen) Then
                        'Factuur naar factuurportal sturen met de status die is omschreven in 'WorkflowApproveInvoice'

                        SplashScreenService.SetSplashScreenState("Uploaden facturen naar factuurportal...")

                        Dim username = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                        Dim password As String = ""
                        ' Same decrypt-or-raw fallback as ExportToKingCommand_Execute. The
                        ' credentials are read again for each invoice that qualifies.
                        Try
                            password = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                        Catch ex As Exception
                            password = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                        End Try
                        If Not String.IsNullOrWhiteSpace(username) AndAlso Not String.IsNullOrWhiteSpace(password) Then

                            'settings aanmaken voor factuur2portal sync
                            Dim sync = New InvoicePortalSync() 'create new settings for Invoiceportal synchronisation
                            Dim syncresult = New PortalModel.SyncInvoiceResult

                            ' Awaited, so uploads run one invoice at a time in collection order.
                            syncresult = Await sync.SendInvoiceToPortalAsync(username, password, invoice, KingConfiguration, MessageBoxService, SplashScreenService) 'syncen facturen naar invoiceportal

                            invoice.UploadedToPortal = syncresult.Success

                            ' Exit For leaves the invoice loop, so the remaining invoices keep
                            ' their current UploadedToPortal value.
                            If syncresult.StopSync Then Exit For
                        End If
                    End If
                End If
            Next
            Return True
        End Function

    End Class
End Namespace
