' Ends an invoice-checking session, runs the side dialogs that create new relations and ledgers in
' King, checks approval comments and links a replacement PDF to the current invoice. CleanUp works
' through a fixed series of steps: it saves, unlocks invoices, stores the last invoice ID, closes
' windows and connections, and finally returns to the start screen. The create-new-value dialogs
' each run on their own STA thread with their own dispatcher. Their Closed handlers stop that
' dispatcher and pass CreateNewRelation.Instance.NewlyCreatedValue back to the application's UI
' thread. The tempcredWindow, templedgerWindow and currentsplitinvoicerow fields, plus the
' KingConfigSingleton and CreateNewRelation singletons, carry the state between opening a dialog
' and handling its close.
Imports System.Data.Odbc
Imports System.IO
Imports System.Windows

Imports SELVINIA.AnalyzePDF

Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons

Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums

Imports SELVINIA.Helpers
Imports SELVINIA.Helpers.ExceptionHelper
Imports SELVINIA.Helpers.ModelConversion
Imports SELVINIA.Helpers.ModuleConverter
Imports SELVINIA.Helpers.SearchObject
Imports SELVINIA.Helpers.UserInteraction


Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Grid

Imports Factuur2King20.Factuur2King2._0

Imports log4net

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Cleanup"
    ''' <summary>
    ''' Each step has its own Try block, so a failing step never stops the steps after it. Some
    ''' catches log only when error logging is enabled, and others swallow the error silently.
    ''' AppClosing is passed ByVal, so the method changes only its local copy and uses it to skip
    ''' later steps within this call.
    ''' </summary>
    Public Sub CleanUp(ByVal Notifications As Boolean, ByVal AppClosing As Boolean)

        If Logging.IsLoggingEnabled Then _logger.Info("  START CLEANUP")
        ' The splash screen is shown first so the user sees progress while the saves and database
        ' updates run; this method never hides it.
        Me.SplashScreenService.ShowSplashScreen()
        Me.SplashScreenService.SetSplashScreenState("Bezig met afronden...")

        If Logging.IsLoggingEnabled Then _logger.Info("    Stop generating thumbnails")
        ' Raises the shared stop flag on the ThumbProcessing singleton; nothing here resets it.
        ThumbProcessing.Instance.StopProcessingThumbs = True

        ' The read-only and edit workflow modes skip SaveChanges(True); in every other mode a save
        ' failure is logged and cleanup continues.
        If Not _processType = ImportProcessType.ShowWorkflowInvoice AndAlso
                Not _processType = ImportProcessType.EditWorkflowInvoice Then
            If Logging.IsLoggingEnabled Then _logger.Info("    SAVE CHANGES")
            Try
                SaveChanges(True)
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("    SaveChanges in CleanUp", ex)
            End Try
        End If

        Try
            ' Only the MU installation type clears in-use locks, and only outside approve and
            ' show-workflow modes. One Try wraps the whole loop, so an exception on one row leaves
            ' the rows after it still marked as in use.
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso
                    Not _processType = ImportProcessType.ApproveInvoice AndAlso
                    Not _processType = ImportProcessType.ShowWorkflowInvoice Then
                If Logging.IsLoggingEnabled Then _logger.Info("    RELEASE INVOICES")
                For Each row As Invoice In InvoiceCollectionView.View
                    If Logging.IsLoggingEnabled Then
                        _logger.Info("  Invoice ID " & row.ID)
                        _logger.Info("  Is invoice " & row.ExternalInvoiceID & " from " & row.CreditorNumber)
                        _logger.Info("  Was used: " & row.isUsed)
                        _logger.Info("  By User: " & row.isUsedByID)
                    End If
                    ' Marks the invoice as no longer in use and sets the user to 0, releasing the
                    ' lock that the other users see.
                    Invoice.UpdateInvoiceInUseStatus(row.ID, False, 0)
                Next
            End If
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("    Release invoices in CleanUp", ex)
        End Try

        Try
            ' The ID is read before the mode check, so in the excluded modes it is only logged. If
            ' there is no current item, the cast yields Nothing, the .ID access throws, and the
            ' catch at the end of this block skips the whole save.
            Dim tempinvoiceid As Long = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ID
            If Logging.IsLoggingEnabled Then _logger.Info("    SAVE LAST INVOICE ID: " & tempinvoiceid)
            If Not _processType = ImportProcessType.ApproveInvoice AndAlso
                Not _processType = ImportProcessType.ShowWorkflowInvoice AndAlso
                Not _processType = ImportProcessType.EditWorkflowInvoice Then
                ' For MU the last position is stored per user in their config-rights record;
                ' otherwise it goes into the shared King configuration record. The slot is chosen
                ' by ProcessType.Instance.ImportProcessType, not by _processType. Example:
                ' ImportUBLSalesInvoice with current ID 42 sets LastUBLSalesInvoiceID = 42; every
                ' type not listed, ImportInvoice included, falls to LastInvoiceID.
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                    Dim tempuserconfigrights As KingConfigUserRight = New KingConfigUserRight
                    ' The rights record is looked up by the logged-in user's ID and the
                    ' configuration ID, narrowed with CInt.
                    Dim userright As KingConfigUserRight = tempuserconfigrights.GetConfigUserRightsByID(LoggedInUser.Instance.UserID, CInt(KingConfiguration.ID))
                    If ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Then
                        userright.LastSalesInvoiceID = tempinvoiceid
                        tempuserconfigrights.SaveUserAccessForConfig(userright)
                    ElseIf ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice Then
                        userright.LastUBLInvoiceID = tempinvoiceid
                        tempuserconfigrights.SaveUserAccessForConfig(userright)
                    ElseIf ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                        userright.LastUBLSalesInvoiceID = tempinvoiceid
                        tempuserconfigrights.SaveUserAccessForConfig(userright)
                    Else
                        userright.LastInvoiceID = tempinvoiceid
                        tempuserconfigrights.SaveUserAccessForConfig(userright)
                    End If
                Else
                    ' Here the in-memory KingConfiguration is updated first and then written back
                    ' by configuration ID, so the running session and the stored value stay the
                    ' same.
                    If ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Then
                        KingConfiguration.LastSalesInvoiceID = tempinvoiceid
                        KingConfig.SaveLastSalesInvoiceID(KingConfiguration.ID, KingConfiguration.LastSalesInvoiceID)
                    ElseIf ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice Then
                        KingConfiguration.LastUBLInvoiceID = tempinvoiceid
                        KingConfig.SaveLastUBLInvoiceID(KingConfiguration.ID, KingConfiguration.LastUBLInvoiceID)
                    ElseIf ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                        KingConfiguration.LastUBLSalesInvoiceID = tempinvoiceid
                        KingConfig.SaveLastUBLSalesInvoiceID(KingConfiguration.ID, KingConfiguration.LastUBLSalesInvoiceID)
                    Else
                        KingConfiguration.LastInvoiceID = tempinvoiceid
                        KingConfig.SaveLastInvoiceID(KingConfiguration.ID, KingConfiguration.LastInvoiceID)
                    End If
                End If
            End If
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("    Save last invoiceid in CleanUp", ex)
        End Try

        'CLEANUP SECOND WINDOW
        Try
            ' Only a second-screen window that was actually opened is closed; if it is already
            ' gone, the field is Nothing and the step is skipped.
            If Not newSecondScreenWindow Is Nothing Then
                If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE SECOND WINDOW")
                Try
                    newSecondScreenWindow.Close()
                Catch ex As InvalidOperationException
                    'Doe niets, vensters is de onderlinge relatie
                End Try
            End If
        Catch ex As Exception
        End Try

        'CLEANUP CREATE NEW VALUE WINDOWS
        If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE ANY CREATE NEW VALUE WINDOWS")
        Try
            If Not tempcredWindow Is Nothing Then
                ' These dialogs are created on their own threads (see OpenCredDebDialog), so Close
                ' must run on the window's own dispatcher. CheckAccess tells whether the current
                ' thread already owns it. Invoke is synchronous, so cleanup waits until the dialog
                ' thread has processed the close.
                If tempcredWindow.Dispatcher.CheckAccess() Then
                    tempcredWindow.Close()
                Else
                    tempcredWindow.Dispatcher.Invoke(Sub() tempcredWindow.Close(),
                                                     System.Windows.Threading.DispatcherPriority.Normal)
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' Same pattern as the relation dialog, for the window started by OpenLedgerDialog.
            If Not templedgerWindow Is Nothing Then
                If templedgerWindow.Dispatcher.CheckAccess() Then
                    templedgerWindow.Close()
                Else
                    templedgerWindow.Dispatcher.Invoke(Sub() templedgerWindow.Close(),
                                                       System.Windows.Threading.DispatcherPriority.Normal)
                End If
            End If
        Catch ex As Exception
        End Try

        'CLOSE EXTERNAL OBJECTS
        Try
            If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE ODBC CONNECTION")
            ' The connection is closed only when its state is Open. It is not disposed, and the
            ' field is not cleared.
            If Not conn Is Nothing Then
                If conn.State = ConnectionState.Open Then
                    conn.Close()
                End If
            End If
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("    Close ODBC connection in CleanUp", ex)
        End Try

        Try
            If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE NEW ADOBE READER INSTANCES")
            ' Any failure from the Adobe release helper is ignored without logging.
            SELVINIA.Helpers.CleanUp.ReleaseFromAdobe()
        Catch ex As Exception
        End Try

        'Closing Screens
        Try
            ' When an approval window is found and closed, AppClosing is set True. This makes the
            ' workflow-window step and the start-screen load below do nothing, so the session does
            ' not go back to the start screen.
            If Not AppClosing Then
                If Not Application.Current.Windows.OfType(Of ApproveInvoice)().FirstOrDefault Is Nothing Then
                    If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE APPROVAL INVOICE WINDOW")
                    Dim findapproveinvoicewindow = Application.Current.Windows.OfType(Of ApproveInvoice)().FirstOrDefault
                    If Not findapproveinvoicewindow Is Nothing Then
                        Try
                            findapproveinvoicewindow.Close()
                        Catch ex As InvalidOperationException
                            'Doe niets, vensters is de onderlinge relatie
                        End Try
                    End If

                    ' Only the local parameter changes; the caller's value is untouched.
                    AppClosing = True
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            If Not AppClosing Then
                ' Runs only if no approval window was handled above, and sets the same local
                ' AppClosing flag when it closes a workflow window.
                If Not Application.Current.Windows.OfType(Of WorkflowInvoice)().FirstOrDefault Is Nothing Then
                    If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE SHOW INVOICE WINDOW")
                    Dim findworkflowinvoicewindow = Application.Current.Windows.OfType(Of WorkflowInvoice)().FirstOrDefault
                    If Not findworkflowinvoicewindow Is Nothing Then
                        Try
                            findworkflowinvoicewindow.Close()
                        Catch ex As InvalidOperationException
                            'Doe niets, vensters is de onderlinge relatie
                        End Try
                    End If

                    AppClosing = True
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE WAREHOUSE WINDOW")
            ' Unlike the approval and workflow steps, the matching and keyword windows are closed
            ' whatever the value of AppClosing.
            Dim findwarehousewindow = Application.Current.Windows.OfType(Of CreateNewMatchingScreen)().FirstOrDefault
            If Not findwarehousewindow Is Nothing Then
                Try
                    findwarehousewindow.Close()
                Catch ex As InvalidOperationException
                    'Doe niets, vensters is de onderlinge relatie
                End Try
            End If
        Catch ex As Exception
        End Try

        Try
            If Logging.IsLoggingEnabled Then _logger.Info("    CLOSE KEYWORD WINDOW")
            Dim findsearchkeyworsdwindow = Application.Current.Windows.OfType(Of CreateNewKeywordScreen)().FirstOrDefault
            If Not findsearchkeyworsdwindow Is Nothing Then
                Try
                    findsearchkeyworsdwindow.Close()
                Catch ex As InvalidOperationException
                    'Doe niets, vensters is de onderlinge relatie
                End Try
            End If
        Catch ex As Exception
        End Try

        Try
            ' The start screen is loaded only when no approval or workflow window was closed, the
            ' caller was not closing the app, and the mode is neither show nor edit workflow.
            If Not AppClosing Then
                If Not _processType = ImportProcessType.ShowWorkflowInvoice AndAlso
                    Not _processType = ImportProcessType.EditWorkflowInvoice Then
                    If Logging.IsLoggingEnabled Then _logger.Info("    LOAD STARTSCREEN")
                    ' DirectCast throws if the main window is not a MainWindow; that error is
                    ' logged by the catch below.
                    Dim window = DirectCast(Application.Current.MainWindow, MainWindow)
                    ' Replaces the navigation content, which takes the user away from this invoice
                    ' screen.
                    window.MainWindowViewNavigation.Content = New StartScreen
                End If
            End If
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("    Error loading startscreen in CleanUp", ex)
        End Try

        If Logging.IsLoggingEnabled Then _logger.Info("  END CLEANUP")

    End Sub
#End Region

#Region "Credit or Debtor"
    'Voor het openen van een nieuwe thread als we 
    'De BP toevoegen
    Private Sub OpenCredDebDialog()
        ' WPF windows need an STA thread. IsBackground makes sure an open dialog does not keep the
        ' process alive once the foreground threads end.
        Dim newWindowThread As New System.Threading.Thread(AddressOf ThreadStartingPoint_CredDeb)
        newWindowThread.SetApartmentState(System.Threading.ApartmentState.STA)
        newWindowThread.IsBackground = True
        newWindowThread.Start()
    End Sub

    ''' <summary>
    ''' The window is created on this new thread, so its Dispatcher belongs to this thread.
    ''' Dispatcher.Run pumps messages until the Closed handler calls InvokeShutdown, after which the
    ''' thread ends. Each call overwrites tempcredWindow, so CleanUp can only close the most
    ''' recently opened one.
    ''' </summary>
    Private Sub ThreadStartingPoint_CredDeb()
        tempcredWindow = New CreateNewValueScreen()
        AddHandler tempcredWindow.Closed, AddressOf CredDev_WindowClosed
        tempcredWindow.Show()
        System.Windows.Threading.Dispatcher.Run()
    End Sub

    Private Sub CredDev_WindowClosed(sender As Object, e As EventArgs)
        ' Stopping the dialog's dispatcher lets Dispatcher.Run return, so the dialog thread exits.
        ' The handler then carries on here, still on the dialog thread.
        DirectCast(sender, CreateNewValueScreen).Dispatcher.InvokeShutdown()

        ' An empty or whitespace value means nothing was created, because AddNewKingValue clears
        ' the value before opening the dialog; in that case nothing is reloaded or assigned.
        If Not String.IsNullOrWhiteSpace(CreateNewRelation.Instance.NewlyCreatedValue) Then
            ' The collections and the invoice are bound to the UI, so the update is marshalled
            ' synchronously onto the application's main dispatcher.
            Application.Current.Dispatcher.Invoke(Sub()
                                                      ' Purchase and edit-workflow modes reload the
                                                      ' creditor list, and sales modes reload the debtor
                                                      ' list, so the new number appears in the lookup
                                                      ' before it is assigned. Any other mode reloads
                                                      ' nothing but still assigns the value.
                                                      If _processType = ImportProcessType.ImportInvoice OrElse
                                                              _processType = ImportProcessType.ImportUBLInvoice OrElse
                                                              _processType = ImportProcessType.EditWorkflowInvoice Then
                                                          ReloadCreditorCollection()
                                                      ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse
                                                          _processType = ImportProcessType.ImportUBLSalesInvoice Then
                                                          ReloadDebtorCollection()
                                                      End If
                                                      ' The value always goes into CreditorNumber, debtors
                                                      ' included. It goes to whichever invoice is current
                                                      ' when the dialog closes, which may differ from the
                                                      ' one current when it opened.
                                                      DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber = CreateNewRelation.Instance.NewlyCreatedValue
                                                  End Sub,
                                                  System.Windows.Threading.DispatcherPriority.Normal)
        End If
    End Sub
#End Region

#Region "Ledger"
    'Voor het openen van een nieuwe thread als we 
    'De BP toevoegen
    Private Sub OpenLedgerDialog()
        Dim newWindowThread As New System.Threading.Thread(AddressOf ThreadStartingPoint_Ledger)
        newWindowThread.SetApartmentState(System.Threading.ApartmentState.STA)
        newWindowThread.IsBackground = True
        newWindowThread.Start()
    End Sub

    Private Sub ThreadStartingPoint_Ledger()
        templedgerWindow = New CreateNewValueScreen()
        AddHandler templedgerWindow.Closed, AddressOf Ledger_WindowClosed
        templedgerWindow.Show()
        System.Windows.Threading.Dispatcher.Run()
    End Sub

    Private Sub Ledger_WindowClosed(sender As Object, e As EventArgs)
        ' Stops this dialog thread's message loop, exactly as in CredDev_WindowClosed.
        DirectCast(sender, CreateNewValueScreen).Dispatcher.InvokeShutdown()

        If Not String.IsNullOrWhiteSpace(CreateNewRelation.Instance.NewlyCreatedValue) Then
            Application.Current.Dispatcher.Invoke(Sub()
                                                      ' The ledger list is reloaded first so the new
                                                      ' ledger number can be chosen when it is assigned
                                                      ' below.
                                                      ReloadLedgerCollection()
                                                      ' The routing depends on currentsplitinvoicerow.
                                                      ' Nothing means the header's LedgerNumber is set. A
                                                      ' stored row means the split row with the same ID is
                                                      ' looked up in SplitInvoiceCollection and its
                                                      ' LineLedgerNumber is set instead.
                                                      If currentsplitinvoicerow Is Nothing Then
                                                          DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).LedgerNumber = CreateNewRelation.Instance.NewlyCreatedValue
                                                      ElseIf Not currentsplitinvoicerow Is Nothing Then
                                                          'CATCH LAST KOSTENPLAATS
                                                          Dim findLastRelation As SplitInvoiceRow = SplitInvoiceCollection.FirstOrDefault(Function(x) x.ID = currentsplitinvoicerow.ID)
                                                          ' If that split row was removed while the dialog was
                                                          ' open, no row matches and the value is dropped.
                                                          If Not findLastRelation Is Nothing Then
                                                              findLastRelation.LineLedgerNumber = CreateNewRelation.Instance.NewlyCreatedValue
                                                          End If
                                                          ' Clearing the field keeps a later header-ledger
                                                          ' creation from being sent to this row.
                                                          currentsplitinvoicerow = Nothing
                                                      End If
                                                  End Sub,
                                                  System.Windows.Threading.DispatcherPriority.Normal)
        End If
    End Sub

#End Region

#Region "Add new Kingvalues"
    ''' <summary>
    ''' Copies the King job executable location, the administration code, and the job file, job
    ''' number and error log for the chosen kind from KingConfiguration into the shared singleton.
    ''' It then resets CreateNewRelation and opens the matching dialog. A ValueType other than
    ''' "CRED", "DEB" or "LED" does nothing.
    ''' </summary>
    Public Sub AddNewKingValue(ByVal ValueType As String)
        KingConfigSingleton.Instance.LocatieKingjobexe = KingConfiguration.LocatieKingjobexe
        KingConfigSingleton.Instance.AdministratieCode = KingConfiguration.AdministratieCode
        If ValueType = "CRED" Then
            KingConfigSingleton.Instance.CreditorJobFilename = KingConfiguration.CreditorJobFilename
            KingConfigSingleton.Instance.CreditorJobNumber = KingConfiguration.CreditorJobNumber
            KingConfigSingleton.Instance.KingJobFoutLogCreditors = KingConfiguration.KingJobFoutLogCreditors

            CreateNewRelation.Instance.CreateType = CreateNewRelation.CreateTypeEnum.Cred
            CreateNewRelation.Instance.ScreenClosed = False
            ' Clearing NewlyCreatedValue makes sure the Closed handler only acts on a value
            ' created by this dialog.
            CreateNewRelation.Instance.NewlyCreatedValue = ""
            ' If there is no current invoice, this line throws before the dialog opens.
            CreateNewRelation.Instance.UBLLocation = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation
            OpenCredDebDialog()
        ElseIf ValueType = "DEB" Then
            KingConfigSingleton.Instance.DebtorJobFilename = KingConfiguration.DebtorJobFilename
            KingConfigSingleton.Instance.DebtorJobNumber = KingConfiguration.DebtorJobNumber
            KingConfigSingleton.Instance.KingJobFoutLogDebtors = KingConfiguration.KingJobFoutLogDebtors

            CreateNewRelation.Instance.CreateType = CreateNewRelation.CreateTypeEnum.Deb
            CreateNewRelation.Instance.ScreenClosed = False
            CreateNewRelation.Instance.NewlyCreatedValue = ""
            CreateNewRelation.Instance.UBLLocation = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation
            OpenCredDebDialog()
        ElseIf ValueType = "LED" Then
            KingConfigSingleton.Instance.LedgerJobFilename = KingConfiguration.LedgerJobFilename
            KingConfigSingleton.Instance.LedgerJobNumber = KingConfiguration.LedgerJobNumber
            KingConfigSingleton.Instance.KingJobFoutLogLedgers = KingConfiguration.KingJobFoutLogLedgers
            CreateNewRelation.Instance.CreateType = CreateNewRelation.CreateTypeEnum.Ledger
            CreateNewRelation.Instance.ScreenClosed = False
            CreateNewRelation.Instance.NewlyCreatedValue = ""
            ' Clearing the split row sends the created ledger to the invoice header rather than to
            ' a line.
            currentsplitinvoicerow = Nothing
            OpenLedgerDialog()
        End If
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and it always returns True. Storing
    ''' splitinvoicerow makes Ledger_WindowClosed write the new ledger to that row, found by its ID.
    ''' It does not copy KingJobFoutLogLedgers.
    ''' </summary>
    Public Function AddNewKingLineLedger(ByVal splitinvoicerow As SplitInvoiceRow)
        KingConfigSingleton.Instance.LocatieKingjobexe = KingConfiguration.LocatieKingjobexe
        KingConfigSingleton.Instance.AdministratieCode = KingConfiguration.AdministratieCode
        KingConfigSingleton.Instance.LedgerJobFilename = KingConfiguration.LedgerJobFilename
        KingConfigSingleton.Instance.LedgerJobNumber = KingConfiguration.LedgerJobNumber
        CreateNewRelation.Instance.CreateType = CreateNewRelation.CreateTypeEnum.Ledger
        CreateNewRelation.Instance.ScreenClosed = False
        CreateNewRelation.Instance.NewlyCreatedValue = ""
        currentsplitinvoicerow = splitinvoicerow
        OpenLedgerDialog()
        Return True
    End Function
#End Region

#Region "ValidateApproveInvoice"
    ''' <summary>
    ''' Approval needs a comment only when WorkflowCommentRequired is "Altijd"; rejection needs one
    ''' for "Altijd" or "Indien Afgekeurd". Example: with "Indien Afgekeurd" and an empty comment,
    ''' approving returns True, while rejecting returns False and resets the status. Any other
    ''' status always returns True.
    ''' </summary>
    Public Function ApprovedInvoiceValid(ByVal ApproveInvoiceStatus As ApproveInvoiceStatus) As Boolean
        If ApproveInvoiceStatus = ApproveInvoiceStatus.Goedgekeurd Then
            If KingConfiguration.WorkflowCommentRequired = "Altijd" Then
                If String.IsNullOrWhiteSpace(ApproverComments) Then
                    'Incorrect invoice not approved
                    'Check if its locked by the current user
                    If DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                        ' The message is shown only if the current user is editing the invoice,
                        ' but the status is reset and False is returned either way.
                        MessageBoxService.Show(String.Format("Deze factuur kan niet worden goedgekeurd,{0}er is geen commentaar ingevoerd en dit is verplicht.", Environment.NewLine), "Fiattering kan niet worden verwerkt", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    End If
                    ' Resetting the bound ApprovalStatus to Nieuw undoes the user's choice in the
                    ' UI.
                    ApprovalStatus = ApproveInvoiceStatus.Nieuw
                    Return False
                End If
            End If
        ElseIf ApproveInvoiceStatus = ApproveInvoiceStatus.Afgekeurd Then
            If KingConfiguration.WorkflowCommentRequired = "Altijd" OrElse
                KingConfiguration.WorkflowCommentRequired = "Indien Afgekeurd" Then
                If String.IsNullOrWhiteSpace(ApproverComments) Then
                    'Incorrect invoice not rejected
                    'Check if its locked by the current user
                    If DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                        MessageBoxService.Show(String.Format("Deze factuur kan niet worden afgekeurd,{0}er is geen commentaar ingevoerd en dit is verplicht.", Environment.NewLine), "Fiattering kan niet worden verwerkt", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    End If

                    ' As with approval, the reset to Nieuw and the False result do not depend on
                    ' the message being shown.
                    ApprovalStatus = ApproveInvoiceStatus.Nieuw
                    Return False
                End If
            End If
        End If
        Return True
    End Function
#End Region

#Region "Rematch"
    ''' <summary>
    ''' Returns the moved file's new location, or "" when the user declines, the move fails, or the
    ''' process type has no branch below.
    ''' </summary>
    Public Function CheckPDFMatch(FileName As String) As String
        'Validate invoicenumber in PDF
        'PDF Rule
        If Analyze.ValidatePDF(FileName, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID, KingConfiguration) = "" Then
            Dim result As MessageBoxResult = MessageBox.Show("De geselecteerde factuur kan niet automatisch worden gevalideerd op basis van het factuurnummer, wilt u deze factuur toch koppelen?", "Factuur niet automatisch gevalideerd", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If result = MessageBoxResult.Yes Then
            Else
                Return ""
            End If
        End If

        'Move new File and return new location
        Try
            ' PDFLocation is cleared and the thread waits one second before the move. If the move
            ' fails or no branch matches, PDFLocation stays empty.
            DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation = ""
            System.Threading.Thread.Sleep(1000)
            ' The process type picks the source folder for the move; every branch passes the same
            ' temporary server location.
            If _processType = ImportProcessType.ImportInvoice Then
                Return ProcessInvoices.MoveInvoicesForProcessing(FileName,
                                                                 True,
                                                                 KingConfiguration.LocatiePDFScanBestanden,
                                                                 KingConfiguration.TempPDFLocationSELVINIAServer)
            ElseIf _processType = ImportProcessType.ImportSalesInvoice Then
                Return ProcessInvoices.MoveInvoicesForProcessing(FileName,
                                                                 True,
                                                                 KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen,
                                                                 KingConfiguration.TempPDFLocationSELVINIAServer)
            ElseIf _processType = ImportProcessType.ImportUBLInvoice Then
                Return ProcessInvoices.MoveInvoicesForProcessing(FileName,
                                                                 True,
                                                                 KingConfiguration.UBLInvoiceLocation,
                                                                 KingConfiguration.TempPDFLocationSELVINIAServer)
            ElseIf _processType = ImportProcessType.ImportUBLSalesInvoice Then
                Return ProcessInvoices.MoveInvoicesForProcessing(FileName,
                                                                 True,
                                                                 KingConfiguration.UBLSalesInvoiceLocation,
                                                                 KingConfiguration.TempPDFLocationSELVINIAServer)
            ElseIf _processType = ImportProcessType.ValidateZENNEDEXInvoice Then
                Return ProcessInvoices.MoveInvoicesForProcessing(FileName,
                                                                 True,
                                                                 KingConfiguration.CustomDev_PDFLocation1,
                                                                 KingConfiguration.TempPDFLocationSELVINIAServer)
            End If
        Catch ex As Exception
            ' The message includes the file name and the exception text, and execution then falls
            ' through to return "".
            MessageBoxService.Show(String.Format("Het bestand {0} kon niet worden verplaatst naar de 'processing' map.{1}Het systeem gaf de volgende reden: {2}", FileName, vbNewLine, ex.Message), "Bestand kan niet worden verplaatst", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
        End Try

        ' Reached after a failed move or a process type with no branch; callers get "" just as
        ' when the user declines the link.
        Return ""
    End Function
#End Region

End Class
End Namespace
