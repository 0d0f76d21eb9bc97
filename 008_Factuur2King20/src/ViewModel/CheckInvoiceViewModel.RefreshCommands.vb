' Handles several commands on the invoice check screen, all acting on the Invoice that is current
' in InvoiceCollectionView. Some commands reload lookup lists such as debtors or creditors, VAT
' codes, currencies, ledgers, open journal rows and warehouse receipts, and show a splash screen
' while they run. The split costs command fills SplitInvoiceCollection, in order, from the
' invoice's UBL or Excel source, then from the creditor's saved split rows, and finally from the
' invoice itself. RecalculateInvoiceTotal then derives the invoice, VAT and warehouse receipt
' totals from those rows. Connecting a project row copies the row's project fields into the shared
' ProcessProject singleton before a new project screen is created.
Imports System.Windows
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.Helpers.Extensions
Imports SELVINIA.ViewModel
Imports log4net
Imports Factuur2King20.ViewModel
Imports System.Windows.Input
Imports PortalModel
Imports SELVINIA.Views
Imports SELVINIA.King
Imports Factuur2KingService.FactuurService
Imports Factuur2King20.Factuur2King2._0
Imports System.ServiceModel
Imports Factuur2King20.HelperClasses
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Utils
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common
Imports Newtonsoft.Json
Imports DevExpress.Xpf.Docking
Imports SELVINIA.Workflow

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase
#Region "Properties, Variables and Functions"
#Region "Properties and Variables"

#End Region
    ''' <summary>
    ''' The argument must be a SplitInvoiceRow or Nothing; Nothing does nothing, and any other type
    ''' makes DirectCast throw an InvalidCastException.
    ''' </summary>
    Sub ConnectProjectRowCommand_Execute(arg As Object)
        Dim splitinvoicerorw As SplitInvoiceRow = DirectCast(arg, SplitInvoiceRow)
        If Not splitinvoicerorw Is Nothing Then

            ProcessProject.Instance.SplitInvoiceID = splitinvoicerorw.ID
            ProcessProject.Instance.ProjectCode = splitinvoicerorw.ProjectCode
            ProcessProject.Instance.SubProjectCode = splitinvoicerorw.SubProjectCode
            ProcessProject.Instance.ProjectTariffCode = splitinvoicerorw.ProjectTariffCode
            ProcessProject.Instance.ProjectDescription = splitinvoicerorw.ProjectDescription
            ProcessProject.Instance.ProjectCategories = splitinvoicerorw.ProjectCategories

            ' Only one CreateNewProjectScreen stays open: an existing one is closed first, and any
            ' exception while closing it is swallowed.
            Dim DuplicatedDetailsScreen = Application.Current.Windows.OfType(Of CreateNewProjectScreen).FirstOrDefault
            If Not DuplicatedDetailsScreen Is Nothing Then
                Try
                    DuplicatedDetailsScreen.Close()
                Catch ex As Exception

                End Try
            End If

            ' The screen is shown without blocking, so this method returns at once and later work
            ' runs in MatchProject_WindowClosed when the window closes.
            SetMouseWaitCursor()
            Dim newProjectView = New CreateNewProjectScreen
            AddHandler newProjectView.Closed, AddressOf MatchProject_WindowClosed
            newProjectView.Show()
        End If
    End Sub

#Region "Commands"

    ''' <summary>
    ''' Each command property builds its DelegateCommand on first read and caches it in its backing
    ''' field, so every binding gets the same instance.
    ''' </summary>
    Public ReadOnly Property RefreshCreditorsCommand As ICommand
        Get
            If _RefreshCreditorsCommand Is Nothing Then _RefreshCreditorsCommand = New DelegateCommand(AddressOf RefreshCreditorsCommand_Execute)
            Return _RefreshCreditorsCommand
        End Get
    End Property
    ''' <summary>
    ''' Sales invoice imports, plain or UBL, reload debtors; every other process type reloads
    ''' creditors. The choice is made from ProcessType.Instance, not from the _processType field.
    ''' </summary>
    Private Sub RefreshCreditorsCommand_Execute()
        SplashScreenService.ShowSplashScreen()
        If ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice OrElse ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
            SplashScreenService.SetSplashScreenState("Bijwerken debiteuren...")
            ReloadDebtorCollection()
        Else
            SplashScreenService.SetSplashScreenState("Bijwerken crediteuren...")
            ReloadCreditorCollection()
            'Dirty trick to force change
            Dim creditornumber As String = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).VATNumber
            DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).VATNumber = ""
            DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).VATNumber = creditornumber
        End If
        SplashScreenService.HideSplashScreen()
    End Sub

    Public ReadOnly Property RefreshKingVATcodesCommand As ICommand
        Get
            If _RefreshKingVATcodesCommand Is Nothing Then _RefreshKingVATcodesCommand = New DelegateCommand(AddressOf RefreshKingVATcodesCommand_Execute)
            Return _RefreshKingVATcodesCommand
        End Get
    End Property

    ''' <summary>
    ''' VAT codes are reloaded for this view model's _processType.
    ''' </summary>
    Private Sub RefreshKingVATcodesCommand_Execute()
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Bijwerken btw-tarieven...")
        ReloadKingVATCodeCollection(_processType)
        SplashScreenService.HideSplashScreen()
    End Sub

    Public ReadOnly Property RefreshCurrenciesCommand As ICommand
        Get
            If _RefreshCurrenciesCommand Is Nothing Then _RefreshCurrenciesCommand = New DelegateCommand(AddressOf RefreshCurrenciesCommand_Execute)
            Return _RefreshCurrenciesCommand
        End Get
    End Property

    Private Sub RefreshCurrenciesCommand_Execute()
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Bijwerken valuta...")
        ReloadCurrencyCollection()
        SplashScreenService.HideSplashScreen()
    End Sub

    Public ReadOnly Property RefreshLedgerNumbersCommand As ICommand
        Get
            If _RefreshLedgerNumbersCommand Is Nothing Then _RefreshLedgerNumbersCommand = New DelegateCommand(AddressOf RefreshLedgerNumbersCommand_Execute)
            Return _RefreshLedgerNumbersCommand
        End Get
    End Property

    Private Sub RefreshLedgerNumbersCommand_Execute()
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Bijwerken tegenrekeningen...")
        ReloadLedgerCollection()
        SplashScreenService.HideSplashScreen()
    End Sub

    Public ReadOnly Property RefreshWarehouseReceiptsCommand As ICommand
        Get
            If _RefreshWarehouseReceiptsCommand Is Nothing Then _RefreshWarehouseReceiptsCommand = New DelegateCommand(AddressOf RefreshWarehouseReceiptsCommand_Execute)
            Return _RefreshWarehouseReceiptsCommand
        End Get
    End Property

    ''' <summary>
    ''' The cache key is WarehouseCreditorNumber when it is not blank, otherwise CreditorNumber. For
    ''' example, with WarehouseCreditorNumber "" and CreditorNumber "1001", the cache entry for
    ''' "1001" is dropped.
    ''' </summary>
    Private Sub RefreshWarehouseReceiptsCommand_Execute()
        WarehouseReceiptsToProcess = False
        Dim creditornumber As String = ""
        If Not String.IsNullOrWhiteSpace(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice)?.WarehouseCreditorNumber) Then
            creditornumber = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice)?.WarehouseCreditorNumber
        Else
            creditornumber = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice)?.CreditorNumber
        End If

        ' Only the first cache entry with a matching creditor is removed.
        WarehouseReceiptCacheList.Remove(WarehouseReceiptCacheList.Where(Function(c) c.CreditorNumber = creditornumber).FirstOrDefault)

        ' The receipts are set up again with the invoice's CreditorNumber, even when the warehouse
        ' creditor was used as the cache key, and with the purchases ledger from the warehouse
        ' receipt settings.
        SetWarehouseReceiptsToProcess(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice), DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, KingConfigSingleton.Instance.WarehouseReceiptSettings.PurchasesLedgerNumber)

    End Sub

    Public ReadOnly Property SplitCostsCommand As ICommand
        Get
            If _SplitCostsCommand Is Nothing Then _SplitCostsCommand = New DelegateCommand(AddressOf SplitCostsCommand_Execute, AddressOf SplitCostsCommand_CanExecute)
            Return _SplitCostsCommand
        End Get
    End Property

    ''' <summary>
    ''' Requires a current Invoice. It is marked as being edited before any rows are built.
    ''' </summary>
    Private Sub SplitCostsCommand_Execute()
        If IsInDesignMode Then Exit Sub
        SetMouseWaitCursor()
        Dim TempSplitInvoiceCollection As FullyObservableCollection(Of SplitInvoiceRow)
        DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
        ' UBL process types read the UBLLocation file and all other types read the ExcelLocation
        ' file, both only when SplitRowConfig_Enabled is set. When the path is blank, no rows come
        ' from a file.
        If (_processType = ImportProcessType.ImportUBLInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice) AndAlso
                Not String.IsNullOrWhiteSpace(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation) AndAlso SplitRowConfig_Enabled Then
            GenerateSplitRowsFromUBL(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
        ElseIf Not _processType = ImportProcessType.ImportUBLInvoice AndAlso Not _processType = ImportProcessType.ImportUBLSalesInvoice AndAlso
                Not String.IsNullOrWhiteSpace(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ExcelLocation) AndAlso SplitRowConfig_Enabled Then
            GenerateSplitRowsFromExcel(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ExcelLocation, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
        End If
        ' The saved split rows of this creditor, for the same KingConfigID, are used only when no
        ' rows exist yet.
        If SplitInvoiceCollection.Count = 0 Then
            TempSplitInvoiceCollection = New FullyObservableCollection(Of SplitInvoiceRow)
            Dim OldSplitInvoice As New SplitInvoiceRow
            For Each historicsplitinvoice In OldSplitInvoice.GetSavedSplitInvoicesByCreditorID(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).KingConfigID, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
                TempSplitInvoiceCollection.Add(historicsplitinvoice)
            Next
            If TempSplitInvoiceCollection.Count > 0 Then
                ' The scanned invoice ID comes from the first saved row. If it is 0,
                ' ScannedInvoice stays "" and only saved rows with an empty RowDescription take
                ' the current invoice's journal row description.
                Dim ScannedInvoiceID As Long = TempSplitInvoiceCollection.FirstOrDefault.ScannedInvoiceID
                Dim ScannedInvoice As String = ""
                If ScannedInvoiceID > 0 Then
                    Dim InvoiceModel As New Invoice
                    ScannedInvoice = InvoiceModel.GetInvoiceByID(ScannedInvoiceID).JournalRowDescription
                End If
                For Each item In TempSplitInvoiceCollection
                    Dim newTempInvoice = InvoiceService.GenerateTempInvoice(item, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice), LedgerCollection_GAccount)
                    ' A saved row whose description came from the old scanned invoice gets the
                    ' current invoice's JournalRowDescription instead.
                    If item.RowDescription = ScannedInvoice Then
                        newTempInvoice.JournalRowDescription = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).JournalRowDescription
                    End If
                    ' Each saved row becomes a temporary invoice using the G-account ledger list,
                    ' and is then added with the flag True while keeping its own VATIncluded and
                    ' LineType.
                    SplitInvoiceCollection.Add(OldSplitInvoice.AddNewSplitInvoiceRow(newTempInvoice, SplitInvoiceCollection, True, item.VATIncluded, item.LineType))
                Next
            Else
                ' With no history, one row is built from the current invoice itself, using the
                ' flag False, the configured SplitRowsVATIncluded and line type "FAC".
                SplitInvoiceCollection.Add(OldSplitInvoice.AddNewSplitInvoiceRow(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice), SplitInvoiceCollection, False, KingConfigSingleton.Instance.SplitRowsVATIncluded, "FAC"))
            End If
        End If

        DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).DoNotPerformKingChecks = False
        ' Totals and the workflow notification run after the rows are in place, so they see the
        ' final collection.
        RecalculateInvoiceTotal()
        ValueOfInterestToWorkflowChanged()

        ' When rows exist, the plain invoice controls are hidden and the VAT code doubt is
        ' cleared. When there are none, the controls return, and the journal row dropdown also
        ' appears if ledger matching is enabled.
        If SplitInvoiceCollection.Count > 0 Then
            ShowControls = False
            DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False
        Else
            ShowControls = True
            If KingConfiguration.EnableLedgerMatching = True Then MatchJournalRowDropdownVisible = Visibility.Visible
        End If
        DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).DoNotPerformKingChecks = False
        DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
        SetMouseNormalCursor()

    End Sub

    ''' <summary>
    ''' Returns False in design mode, when there is no current invoice, or when the invoice is
    ''' skipped; otherwise it returns the invoice's own split cost validity.
    ''' </summary>
    Private Function SplitCostsCommand_CanExecute() As Boolean
        If IsInDesignMode Then Return False
        If Not DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
            If DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).SkipInvoice = True Then
                Return False
            End If
            Return DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceValidForSplitCost

        End If
        Return False
    End Function

    Public ReadOnly Property RefresJournalReferenceCommand As ICommand
        Get
            If _RefresJournalReferenceCommand Is Nothing Then _RefresJournalReferenceCommand = New DelegateCommand(AddressOf RefresJournalReferenceCommand_Execute)
            Return _RefresJournalReferenceCommand
        End Get
    End Property
    Private Sub RefresJournalReferenceCommand_Execute()
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Ophalen openstaande posten...")
        ' HideReferenceWhenBookingMade is nullable and is read with .Value, so it must have a
        ' value here.
        ReloadJournalRowCollection(KingConfiguration.HideReferenceWhenBookingMade.Value)
        SplashScreenService.HideSplashScreen()
    End Sub

#End Region

    ''' <summary>
    ''' Rows of type GREK, MAGTUS and MAGGRP never count toward the invoice totals. VAT-excluded
    ''' rows add LineTotal plus LineVATTotal, VAT-included rows add only LineTotal, and the sum is
    ''' rounded to 2 decimals away from zero. For example, an excluded row of 100 plus 21 and an
    ''' included row of 50 give 171. An excluded row missing either value yields Nothing, which the
    ''' nullable Sum skips.
    ''' </summary>
    Private Sub RecalculateInvoiceTotal()
        If SplitInvoiceCollection.Any(Function(x) x.LineType <> "GREK" AndAlso
                                               x.LineType <> "MAGTUS" AndAlso
                                               x.LineType <> "MAGGRP") Then
            InvoiceTotal = Decimal.Round(SplitInvoiceCollection.Where(Function(x) x.LineType <> "GREK" AndAlso
                                                               x.LineType <> "MAGTUS" AndAlso
                                                               x.LineType <> "MAGGRP").Sum(Function(splitinvoice) If(Not splitinvoice.VATIncluded, If(Not splitinvoice.LineTotal Is Nothing And Not splitinvoice.LineVATTotal Is Nothing, splitinvoice.LineTotal + splitinvoice.LineVATTotal, Nothing), splitinvoice.LineTotal)).Value, 2, MidpointRounding.AwayFromZero)
            ' The VAT total adds LineVATTotal over the same rows and counts a missing value as 0.
            InvoiceVATTotal = Decimal.Round(SplitInvoiceCollection.Where(Function(x) x.LineType <> "GREK" AndAlso
                                                               x.LineType <> "MAGTUS" AndAlso
                                               x.LineType <> "MAGGRP").Sum(Function(splitinvoice) splitinvoice.LineVATTotal.GetValueOrDefault(0D)), 2, MidpointRounding.AwayFromZero)

        Else
            ' Without any counted rows, the totals are copied from the current invoice, with
            ' missing values read as 0.
            InvoiceTotal = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.GetValueOrDefault(0D)
            InvoiceVATTotal = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal.GetValueOrDefault(0D)
        End If

        ' InvoiceSubTotal is raised by name because nothing in this method assigns it directly.
        RaisePropertyChanged("InvoiceSubTotal")

        ' The warehouse receipt total covers only MAGTUS and MAGGRP rows, which are the same rows
        ' left out of the invoice total.
        WarehouseReceiptTotal = SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP").Sum(Function(splitinvoice) splitinvoice.LineTotal).Value

        ' The line type column is shown only when some row is not "FAC". For example, the single
        ' fallback row built from the invoice keeps it hidden.
        If SplitInvoiceCollection.Where(Function(x) x.LineType <> "FAC").Count > 0 Then LineTypeColumnVisible = True Else LineTypeColumnVisible = False
    End Sub

    ''' <summary>
    ''' Built without a CanExecute delegate, so the DelegateCommand is always enabled.
    ''' </summary>
    Public ReadOnly Property PaymentDiscountCommand As ICommand
        Get
            If _PaymentDiscountCommand Is Nothing Then _PaymentDiscountCommand = New DelegateCommand(AddressOf PaymentDiscountCommand_Execute)
            Return _PaymentDiscountCommand
        End Get
    End Property

#End Region

End Class
End Namespace
