' Loads the warehouse receipts that can be matched against an invoice and opens the window where
' they are matched. SetWarehouseReceiptsToProcess fills the invoice's WarehouseReceipts from a
' per-creditor cache or from the King database, then sets WarehouseReceiptsToProcess, which gates
' WarehouseReceiptCommand_CanExecute. WarehouseReceiptCommand_Execute copies the current invoice
' into the ProcessWarehouseReceipt singleton and shows CreateNewMatchingScreen. When that window
' closes, MatchWarehouseReceipt_WindowClosed reads the split invoices that
' WarehouseReceiptMatchingResult holds and flags the remembered invoice as matched or not.
Imports Factuur2King20.Commands
Imports Factuur2King20.Factuur2King2._0
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.MatchWarehouse
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.Native
Imports DevExpress.Mvvm.POCO
Imports log4net
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Threading

Namespace ViewModel
  Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Fields"
#End Region

#Region "Private fields"
    ''' <summary>
    ''' Holds the invoice the matching window was opened for, so the close handler updates that
    ''' invoice even if the grid's current item has changed since.
    ''' </summary>
    Private _matchingWarehouseReceiptInvoice As Invoice
#End Region

#Region "Commands"
#Region "Warehouse actions"
    ''' <summary>
    ''' Returns True on every path. It does work only when CreditorNumber is numeric and the current
    ''' invoice is not in the bulk action collection. The query uses the ledger number from
    ''' KingConfiguration.WarehouseReceiptSettings, and the PurchasesLedgerNumber parameter appears
    ''' only in the log line.
    ''' </summary>
    Public Function SetWarehouseReceiptsToProcess(ByRef sender As Invoice, CreditorNumber As String, PurchasesLedgerNumber As String) As Boolean
      If IsNumeric(CreditorNumber) AndAlso InvoiceBulkActionCollectionDoesNotContainCurrentInvoice() Then
        If Logging.IsLoggingEnabled() Then
          _logger.Info("    CHECK FOR WAREHOUSERECEIPT FOR CREDITOR " & CreditorNumber & " AND LEDGER " & PurchasesLedgerNumber)
        End If

        Me.MatchWarehouseReceiptLoadingTitle = "Laden ontvangsten..."
        ' Remembers whether this method opened the splash screen, so that it closes only a splash
        ' screen it opened itself.
        Dim HideSplashScreen As Boolean = False
        If SplashScreenService.IsSplashScreenActive Then
          SplashScreenService.SetSplashScreenState("Laden magazijn ontvangsten...")
        Else
          HideSplashScreen = True

          SplashScreenService.ShowSplashScreen()
          SplashScreenService.SetSplashScreenState("Laden magazijn ontvangsten...")
        End If

        Dim BuyingLedgers As New List(Of BuyingLedger)
        If CustomDevSingleton.Instance.IsPrideVikCustomDevActive Then
          BuyingLedgers = KingDatabase.GetBuyingLedgers(ODBCSingleton.Instance.PridevikCustomDevConnectionString)
        Else
          BuyingLedgers = KingDatabase.GetBuyingLedgers(ODBCSingleton.Instance.ConnectionString)
        End If

        ' CreditorNumber has already passed IsNumeric, so the whitespace test is always true here.
        ' The early return hides the splash screen even if another caller opened it, and leaves
        ' WarehouseReceiptsToProcess unchanged.
        If BuyingLedgers.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(CreditorNumber) Then
          SplashScreenService.HideSplashScreen()
          MessageBoxService.ShowMessage(String.Format("Bij geen van de opbrengstgroepen in King is een prijsverschillen rekening gekoppeld,{0}dit is vereist voor het kunnen boeken van de magazijnontvangst.", Environment.NewLine), "Geen prijsverschillen rekening gekoppeld", MessageButton.OK, MessageIcon.Error)
          Me.MatchWarehouseReceiptLoadingTitle = "Geen prijsverschil rek."

          If Logging.IsLoggingEnabled() Then
            _logger.Info("    NO BUYING LEDGERS SET IN ADMI")
          End If

          Return True
        End If


        Dim tmpWarehouseReceiptResult As List(Of WarehouseReceipt)


        ' The cache is used only outside the edit, approve and show workflow modes. In those three
        ' modes the receipts are always reloaded from King.
        If WarehouseReceiptCacheList.Any(Function(x) x.CreditorNumber = CreditorNumber) AndAlso _processType <> ImportProcessType.EditWorkflowInvoice AndAlso _processType <> ImportProcessType.ApproveInvoice AndAlso _processType <> ImportProcessType.ShowWorkflowInvoice Then
          tmpWarehouseReceiptResult = New List(Of WarehouseReceipt)
          ' FirstOrDefault cannot return Nothing here because Any has just matched. The receipts
          ' go into a new list, so the invoice does not hold the cached list object itself.
          For Each receipt As WarehouseReceipt In WarehouseReceiptCacheList.Where(Function(x) x.CreditorNumber = CreditorNumber).FirstOrDefault.WarehouseReceiptList
            tmpWarehouseReceiptResult.Add(receipt)
          Next

          sender.WarehouseReceipts = tmpWarehouseReceiptResult

          If Logging.IsLoggingEnabled() Then
            _logger.Info("    Loaded warehousereceipt from cache")
          End If
        Else
          'Only retrieve warehousereceipts that haven't been processed before yet
          Dim processedReceipts As List(Of String) = New List(Of String)

          ' This is true only for EditWorkflowInvoice, ApproveInvoice and ShowWorkflowInvoice.
          ' Outside those modes processedReceipts stays empty.
          If Not (_processType <> ImportProcessType.EditWorkflowInvoice AndAlso _processType <> ImportProcessType.ApproveInvoice) OrElse _processType = ImportProcessType.ShowWorkflowInvoice Then
            ' A set DeleteThisInvoice takes priority in all three modes. Without it,
            ' EditWorkflowInvoice gets no processed receipt numbers, and show and approve use the
            ' sender's own ID.
            If ExportToKingConfig.Instance.DeleteThisInvoice IsNot Nothing Then
              processedReceipts = ProcessedWarehouseReceipt.GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(ExportToKingConfig.Instance.DeleteThisInvoice.ID)
            ElseIf _processType = ImportProcessType.ShowWorkflowInvoice OrElse _processType = ImportProcessType.ApproveInvoice Then
              processedReceipts = ProcessedWarehouseReceipt.GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(sender.ID)
            End If
          End If

          Dim allreceipts As List(Of WarehouseReceipt) = New List(Of WarehouseReceipt)
          If CustomDevSingleton.Instance.IsPrideVikCustomDevActive Then
            allreceipts = _kingdatabase.GetWareHouseReceipts(CreditorNumber, KingConfiguration.WarehouseReceiptSettings.PurchasesLedgerNumber, BuyingLedgers, ODBCSingleton.Instance.PridevikCustomDevConnectionString, processedReceipts)
          Else
            allreceipts = _kingdatabase.GetWareHouseReceipts(CreditorNumber, KingConfiguration.WarehouseReceiptSettings.PurchasesLedgerNumber, BuyingLedgers, ODBCSingleton.Instance.ConnectionString, processedReceipts)

          End If

          ' Replaces any earlier entry, so each creditor has at most one cache entry and the next
          ' call outside workflow modes reuses this result.
          If WarehouseReceiptCacheList.Any(Function(x) x.CreditorNumber = CreditorNumber) Then
            WarehouseReceiptCacheList.RemoveAll(Function(x) x.CreditorNumber = CreditorNumber)
          End If

          WarehouseReceiptCacheList.Add(New WarehouseReceiptCache() With {
                          .CreditorNumber = CreditorNumber,
                          .WarehouseReceiptList = allreceipts
                       })

          tmpWarehouseReceiptResult = New List(Of WarehouseReceipt)
          ' When showing or approving, only receipts whose ID is among this invoice's processed
          ' receipt numbers are listed. In every other mode the full cached list is listed.
          If _processType = ImportProcessType.ShowWorkflowInvoice OrElse _processType = ImportProcessType.ApproveInvoice Then
            For Each receipt As WarehouseReceipt In WarehouseReceiptCacheList.Where(Function(x) x.CreditorNumber = CreditorNumber).FirstOrDefault.WarehouseReceiptList
              If processedReceipts.Any(Function(x) x = receipt.WareHouseReceiptID) Then
                tmpWarehouseReceiptResult.Add(receipt)
              End If
            Next
          Else
            For Each receipt As WarehouseReceipt In WarehouseReceiptCacheList.Where(Function(x) x.CreditorNumber = CreditorNumber).FirstOrDefault.WarehouseReceiptList

              tmpWarehouseReceiptResult.Add(receipt)

            Next


          End If

          sender.WarehouseReceipts = tmpWarehouseReceiptResult

          If Logging.IsLoggingEnabled() Then
            _logger.Info("    Loaded warehousereceipt from King")
          End If
        End If

        'Check if there are warehousereceipts to process
        If sender.WarehouseReceipts.Where(Function(x) Not x.WareHouseReceiptID Is "GEENMATCH").Any Then
          Me.WarehouseReceiptsToProcess = True
        End If

        ' Sets the button caption: "Toon" in read-only workflow modes, otherwise "Koppelen".
        If _processType = ImportProcessType.ApproveInvoice OrElse _processType = ImportProcessType.ShowWorkflowInvoice Then
          Me.MatchWarehouseReceiptLoadingTitle = "Toon"
        Else
          Me.MatchWarehouseReceiptLoadingTitle = "Koppelen"
        End If


        If Logging.IsLoggingEnabled() Then
          _logger.Info("    FINISH CHECK FOR WAREHOUSERECEIPT")
        End If

        If HideSplashScreen Then
          SplashScreenService.HideSplashScreen()
        End If

        ' Makes WPF query CanExecute again, so the warehouse receipt button reflects the updated
        ' WarehouseReceiptsToProcess.
        CommandManager.InvalidateRequerySuggested()
      End If
      Return True
    End Function

    ''' <summary>
    ''' Raises a change notification through SetProperty, so bindings and the command state follow
    ''' it.
    ''' </summary>
    Public Property WarehouseReceiptsToProcess() As Boolean
      Get
        Return _WarehouseReceiptsToProcess
      End Get
      Set(ByVal Value As Boolean)
        SetProperty(Of Boolean)(_WarehouseReceiptsToProcess, Value, Function() WarehouseReceiptsToProcess)
      End Set
    End Property

    ''' <summary>
    ''' A new command object is built on every read, wired to the CanExecute and Execute methods
    ''' below.
    ''' </summary>
    Public ReadOnly Property WarehouseReceiptCommand() As Factuur2King20.Commands.DelegateCommand(Of Object)
      Get
        Return New Factuur2King20.Commands.DelegateCommand(Of Object)(AddressOf WarehouseReceiptCommand_Execute, AddressOf WarehouseReceiptCommand_CanExecute)
      End Get
    End Property

    ''' <summary>
    ''' The command is enabled only when there is a current invoice, that invoice has a non-blank
    ''' CreditorNumber, and receipts to process were found.
    ''' </summary>
    Public Function WarehouseReceiptCommand_CanExecute(ByVal arg As Object) As Boolean
      If CType(InvoiceCollectionView.View.CurrentItem, Invoice) IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber) AndAlso WarehouseReceiptsToProcess Then
        Return True
      End If

      Return False
    End Function

    Private Sub WarehouseReceiptCommand_Execute(ByVal arg As Object)
      ' Without warehouse receipt settings nothing happens, and the cursor is not changed.
      If KingConfigSingleton.Instance.WarehouseReceiptSettings Is Nothing Then
        Exit Sub
      End If

      ' Allows only one matching window. If one is open it is brought forward instead. If Activate
      ' throws, the error is swallowed and a new window is opened below.
      Dim openwarehousereceiptWindow As CreateNewMatchingScreen = Application.Current.Windows.OfType(Of CreateNewMatchingScreen)().FirstOrDefault()
      If openwarehousereceiptWindow IsNot Nothing Then
        Try
          openwarehousereceiptWindow.Activate()
          Return
        Catch ex As Exception
        End Try
      End If

      ' The wait cursor set here is reset only by the window's Closed handler.
      SetMouseWaitCursor()

      ' The singleton is filled from the current invoice before the window is constructed.
      _matchingWarehouseReceiptInvoice = CType(InvoiceCollectionView.View.CurrentItem, Invoice)
      ProcessWarehouseReceipt.Instance.ScannedInvoiceID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID
      ' A warehouse creditor number, when present, takes precedence over the invoice's own
      ' creditor number, for both the number and the looked-up company name.
      If Not String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseCreditorNumber) Then
        ProcessWarehouseReceipt.Instance.CreditorNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseCreditorNumber
        ProcessWarehouseReceipt.Instance.CreditorName = KingDatabase.GetCompanyName(CType(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseCreditorNumber)
      Else
        ProcessWarehouseReceipt.Instance.CreditorNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber
        ProcessWarehouseReceipt.Instance.CreditorName = KingDatabase.GetCompanyName(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
      End If

      ProcessWarehouseReceipt.Instance.UBLLocation = CType(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation
      ProcessWarehouseReceipt.Instance.ExcelLocation = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExcelLocation
      ' If both files exist, the King PDF overrides the plain PDF. If neither exists, PDFLocation
      ' keeps whatever value the singleton already had.
      If File.Exists(CType(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation) Then
        ProcessWarehouseReceipt.Instance.PDFLocation = CType(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation
      End If
      If File.Exists(CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingPDFLocation) Then
        ProcessWarehouseReceipt.Instance.PDFLocation = CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingPDFLocation
      End If
      ProcessWarehouseReceipt.Instance.InvoiceCostBookingDate = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceCostBookingDate
      ProcessWarehouseReceipt.Instance.WarehouseReceipts = CType(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseReceipts
      ' Cleared so that the close handler sees only split invoices produced in this matching
      ' session.
      WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection.Clear()

      ' A splash screen is shown only when there is a UBL or Excel source to analyse, and UBL wins
      ' if both are set. This method does not hide it.
      If Not String.IsNullOrWhiteSpace(ProcessWarehouseReceipt.Instance.UBLLocation) Then
        SplashScreenService.ShowSplashScreen()

        SplashScreenService.SetSplashScreenState("Analyseren UBL bestand...")
      ElseIf Not String.IsNullOrWhiteSpace(ProcessWarehouseReceipt.Instance.ExcelLocation) Then
        SplashScreenService.ShowSplashScreen()

        SplashScreenService.SetSplashScreenState("Analyseren Excel sheet...")
      End If

      Dim wnd = New CreateNewMatchingScreen()

      ' The handler runs after the user closes the window. Show returns immediately, so this
      ' method does not wait for the matching.
      AddHandler wnd.Closed, AddressOf MatchWarehouseReceipt_WindowClosed
      wnd.Show()
    End Sub

    Private Sub MatchWarehouseReceipt_WindowClosed(sender As Object, e As EventArgs)
      If Logging.IsLoggingEnabled() Then
        _logger.Info("  MATCH WAREHOUSERECEIPT WINDOW CLOSED")
      End If


      If Logging.IsLoggingEnabled() Then
        _logger.Info("    Sleep 1 second")
      End If
      ' Blocks the calling thread for one second before reading the matching result.
      Thread.Sleep(1000)
      ' The null-conditional makes a missing collection behave like an empty one, so nothing is
      ' processed and only the cursor is reset.
      If WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection?.Count > 0 Then
        If Logging.IsLoggingEnabled() Then
          _logger.Info("    " & WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection.Count & " splitinvoices from warehousereceipt")
        End If

        SetMouseWaitCursor()
        ProcessWarehouseReceiptMatch(WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection)
        SetMouseNormalCursor()
      Else
        If Logging.IsLoggingEnabled() Then
          _logger.Info("    No splitinvoices from warehousereceipt")
        End If

        SetMouseNormalCursor()
      End If

      ' Checks this view model's own SplitInvoiceCollection, not the singleton's. The flag is set
      ' on the invoice for which the window was opened.
      If SplitInvoiceCollection.Any(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP") = True Then
        _matchingWarehouseReceiptInvoice.WarehouseReceiptMatched = True
      Else
        _matchingWarehouseReceiptInvoice.WarehouseReceiptMatched = False
      End If
    End Sub

#End Region

#End Region

  End Class
End Namespace
