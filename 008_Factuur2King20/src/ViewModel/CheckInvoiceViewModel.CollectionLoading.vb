' Prepares the invoice-checking screen for one batch of invoices. Settings and user rights from
' the ExportToKingConfig singleton become button and field flags, and are copied onto
' KingConfigSingleton. Each invoice in the singleton's InvoiceCollection is then adjusted for the
' current _processType, given its PDF file, and added to this view-model's InvoiceCollection. An
' empty batch sets CancelLoad with a header and a message. Otherwise two Try blocks mark the
' invoices as in use, reload the lookup collections and set up matching, and any failure there
' also sets CancelLoad. Only when nothing cancelled is the view refreshed, positioned and the
' current invoice loaded.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Resources
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports DevExpress.Utils
Imports DevExpress.Data.Extensions
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Serialization
Imports SELVINIA
Imports SELVINIA.Common
Imports SELVINIA.Common.Kernel
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Views
Imports System.Reflection.Emit

Namespace ViewModel

  Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region " Public Methods "

    ''' <summary>
    ''' _processType must be set and ExportToKingConfig.Instance.InvoiceCollection filled before
    ''' this runs. InvoiceCollectionView is built only on the first call, so later calls reuse the
    ''' same view over the same source collection.
    ''' </summary>
    Public Sub GetInvoiceCollectionData()
      If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("GET INVOICE COLLECTION DATA")
      ' Cleared first and set back to True on the last line on every path that does not throw,
      ' including design mode and a cancelled load. An exception before the Try blocks, for
      ' example from the database lookup in the invoice loop, leaves it False.
      LoadingFinished = False
      ' Both matching controls start hidden on each load. They are made visible only inside the
      ' second Try, when ledger matching or order matching is switched on.
      MatchJournalRowDropdownVisible = Visibility.Collapsed
      MatchWarehouseReceiptButtonVisible = Visibility.Collapsed

      Dim SingletonKingConfig = Common.Singletons.ExportToKingConfig.Instance
      ' In design mode none of the loading below runs, so the designer never touches the
      ' singletons or the databases.
      If Not (DevExpress.Mvvm.ViewModelBase.IsInDesignMode) Then

        Dim currentUser = Common.Singletons.LoggedInUser.Instance

        KingConfiguration = SingletonKingConfig.KingConfiguration
        KingConfigUserRight = SingletonKingConfig.UserConfigRights

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Enable/disable buttons based on user rights")
        DeleteButtonEnabled = KingConfigUserRight.DeleteInvoices
        ' The two sales-invoice processes need DefaultMiscCreditorSalesInvoice to be filled in.
        ' Every other process checks SetMiscCreditor instead.
        If _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
          MiscCreditorButtonEnabled = Not String.IsNullOrWhiteSpace(KingConfiguration.DefaultMiscCreditorSalesInvoice)
        Else
          MiscCreditorButtonEnabled = Not String.IsNullOrWhiteSpace(KingConfiguration.SetMiscCreditor)
        End If
        AllowBlockInvoicesEnabled = KingConfiguration.AllowBlockInvoices

        ' Blocking is possible only when AllowBlockInvoices is on, and with workflow enabled it
        ' also needs both webservice settings. Example: AllowBlockInvoices True, EnableWorkflow
        ' True and a blank KingWebservicePort gives False.
        If KingConfiguration.AllowBlockInvoices = True Then
          BlockInKingButtonEnabled = True

          If KingConfiguration.EnableWorkflow = True Then
            If String.IsNullOrWhiteSpace(KingConfiguration.KingWebserviceLocation) OrElse String.IsNullOrWhiteSpace(KingConfiguration.KingWebservicePort) Then
              BlockInKingButtonEnabled = False
            End If
          End If
        Else
          BlockInKingButtonEnabled = False

        End If


        ' The three VAT flags always change together, and each branch is the mirror of the other.
        If KingConfiguration.NoneVATCompany = True Then
          'Hide field
          HideBecauseNoneVATCompany = False
          'Read only
          ReadOnlyBecauseNoneVATCompany = True
          EnabledBecauseVATSet = False
        Else
          'Hide field
          HideBecauseNoneVATCompany = True
          'Read only
          ReadOnlyBecauseNoneVATCompany = False
          EnabledBecauseVATSet = True
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load King Configuration values")
        ' Each setting is copied one by one onto KingConfigSingleton, so code reading that
        ' singleton sees the current configuration. A new configuration setting reaches it only if
        ' a line is added here.
        KingConfigSingleton.Instance.AdministratieCode = KingConfiguration.AdministratieCode
        KingConfigSingleton.Instance.CustomDescription = KingConfiguration.CustomDescription
        KingConfigSingleton.Instance.CustomBoekingsgangDescription = KingConfiguration.CustomBoekingsgangDescription
        KingConfigSingleton.Instance.CustomJournalRowDescription = KingConfiguration.CustomJournalRowDescription
        KingConfigSingleton.Instance.CustomPaymentDescription = KingConfiguration.CustomPaymentDescription
        KingConfigSingleton.Instance.SetDefaultTegenrekening = KingConfiguration.SetDefaultTegenrekening
        KingConfigSingleton.Instance.DefaultTegenrekening = KingConfiguration.DefaultTegenrekening
        KingConfigSingleton.Instance.SetDefaultTegenrekeningSalesInvoice = KingConfiguration.SetDefaultTegenrekeningSalesInvoice
        KingConfigSingleton.Instance.DefaultTegenrekeningSalesInvoice = KingConfiguration.DefaultTegenrekeningSalesInvoice
        KingConfigSingleton.Instance.ManualItemNumber = KingConfiguration.ManualItemNumber
        ' EditWorkflowInvoice always forces manual item numbers, whatever the configuration says.
        ' This line must stay after the copy above, or that copy would overwrite it.
        If _processType = ImportProcessType.EditWorkflowInvoice Then
          KingConfigSingleton.Instance.ManualItemNumber = True
        End If

        KingConfigSingleton.Instance.ManualItemNumberSalesInvoices = KingConfiguration.ManualItemNumberSalesInvoices
        KingConfigSingleton.Instance.ManualItemNumberISExternalInvoiceID = KingConfiguration.ManualItemNumberISExternalInvoiceID
        KingConfigSingleton.Instance.KingDagboekCode = KingConfiguration.KingDagboekCode
        KingConfigSingleton.Instance.KingDagboekCodeVerkoopfacturen = KingConfiguration.KingDagboekCodeVerkoopfacturen
        KingConfigSingleton.Instance.UseSystemDate = KingConfiguration.UseSystemDate
        KingConfigSingleton.Instance.NoneVATCompany = KingConfiguration.NoneVATCompany
        KingConfigSingleton.Instance.SplitRowsVATIncluded = KingConfiguration.SplitRowsVATIncluded
        KingConfigSingleton.Instance.KingWebserviceLocation = KingConfiguration.KingWebserviceLocation
        KingConfigSingleton.Instance.KingWebservicePort = KingConfiguration.KingWebservicePort
        KingConfigSingleton.Instance.SkipZeroSplitRow = KingConfiguration.SkipZeroSplitRow
        KingConfigSingleton.Instance.ExportInDateOrder = KingConfiguration.ExportInDateOrder
        KingConfigSingleton.Instance.HideInvoiceBookingDateField = KingConfiguration.HideInvoiceBookingDateField
        KingConfigSingleton.Instance.HideInvoiceCostBookingDateField = KingConfiguration.HideInvoiceCostBookingDateField
        KingConfigSingleton.Instance.ProcessPaymentDiscounts = KingConfiguration.ProcessPaymentDiscounts
        KingConfigSingleton.Instance.PaymentDiscountDefaultDescription = KingConfiguration.PaymentDiscountDefaultDescription
        KingConfigSingleton.Instance.PaymentCreditReductionDefaultDescription = KingConfiguration.PaymentCreditReductionDefaultDescription
        KingConfigSingleton.Instance.CalcPaymentDiscountOnTaxIncluded = KingConfiguration.CalcPaymentDiscountOnTaxIncluded
        KingConfigSingleton.Instance.ProcessGAccounts = KingConfiguration.ProcessGAccounts
        KingConfigSingleton.Instance.GAccountDefaultDescription = KingConfiguration.GAccountDefaultDescription
        KingConfigSingleton.Instance.GAccountPercentageVRName = KingConfiguration.GAccountPercentageVRName
        KingConfigSingleton.Instance.GAccountVRName = KingConfiguration.GAccountVRName
        KingConfigSingleton.Instance.EnableWorkflowTemporaryPDFLocation = KingConfiguration.EnableWorkflowTemporaryPDFLocation
        KingConfigSingleton.Instance.WorkflowTemporaryPDFLocation = KingConfiguration.WorkflowTemporaryPDFLocation
        KingConfigSingleton.Instance.EnableOrderMatching = KingConfiguration.EnableOrderMatching
        KingConfigSingleton.Instance.WarehouseKingDagboekCode = KingConfiguration.WarehouseKingDagboekCode
        KingConfigSingleton.Instance.WarehouseReceiptMonths = KingConfiguration.WarehouseReceiptMonths
        KingConfigSingleton.Instance.WarehouseReceiptSettings = KingConfiguration.WarehouseReceiptSettings
        KingConfigSingleton.Instance.WarehouseDifferenceNotAllowed = KingConfiguration.WarehouseDifferenceNotAllowed
        KingConfigSingleton.Instance.WarehouseDifferenceLimit = KingConfiguration.WarehouseDifferenceLimit
        KingConfigSingleton.Instance.WarehouseEnterQuantities = KingConfiguration.WarehouseEnterQuantities
        KingConfigSingleton.Instance.UseWarehouseReceiptDate = KingConfiguration.UseWarehouseReceiptDate
        KingConfigSingleton.Instance.WarehouseReceiptNumberInDescription = KingConfiguration.WarehouseReceiptNumberInDescription
        KingConfigSingleton.Instance.PriceDiffLedgerNumber = KingConfiguration.PriceDiffLedgerNumber
        KingConfigSingleton.Instance.EnableLedgerMatching = KingConfiguration.EnableLedgerMatching
        KingConfigSingleton.Instance.LedgerMatchingLedgernumber = KingConfiguration.LedgerMatchingLedgernumber
        KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice = KingConfiguration.LedgerMatchingLedgernumberSalesInvoice
        KingConfigSingleton.Instance.ProjectKingDagboekCode = KingConfiguration.ProjectKingDagboekCode
        ' EnableProjectMutations can be empty, and an empty value hides the project columns.
        ShowProjectColumns = KingConfiguration.EnableProjectMutations.GetValueOrDefault(False)

        Dim versionSingleton = Common.Singletons.SELVINIAVersion.Instance

        ' GebruikersNaam becomes "SU" only when the version type is not MU and the login name is
        ' exactly "Beheerder". Every other case shows the login name.
        If versionSingleton.Type <> SELVINIAType.MU AndAlso currentUser.UserName = "Beheerder" Then
          GebruikersNaam = "SU"
        Else
          GebruikersNaam = currentUser.UserName
        End If

        ' Both add-new buttons start hidden and can become visible only in the MU version type.
        AddNewButtonVisibilityCreditor = Visibility.Collapsed
        AddNewButtonVisibilityLedger = Visibility.Collapsed

        If versionSingleton.Type = SELVINIAType.MU Then

          ' For the purchase-side and workflow-edit processes, the creditor button needs the
          ' CreateNewCreditor right, AllowNewRelations, and no MissingConfigForNewCreditor.
          If (_processType = ImportProcessType.ImportInvoice OrElse
              _processType = ImportProcessType.ValidateZENNEDEXInvoice OrElse
              _processType = ImportProcessType.ImportUBLInvoice) OrElse _processType = ImportProcessType.EditWorkflowInvoice Then
            Dim ButtonEnabled = KingConfigUserRight.CreateNewCreditor AndAlso KingConfiguration.AllowNewRelations
            If ButtonEnabled AndAlso Not KingConfiguration.MissingConfigForNewCreditor Then AddNewButtonVisibilityCreditor = Visibility.Visible
          End If

          ' Sales processes use the same AddNewButtonVisibilityCreditor property and the same
          ' CreateNewCreditor right, but test MissingConfigForNewDebtor.
          If _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
            Dim ButtonEnabled = KingConfigUserRight.CreateNewCreditor AndAlso KingConfiguration.AllowNewRelations
            If ButtonEnabled AndAlso Not KingConfiguration.MissingConfigForNewDebtor Then AddNewButtonVisibilityCreditor = Visibility.Visible
          End If

          ' The ledger button is possible for every process except ApproveInvoice, under the same
          ' right and relation setting, plus no MissingConfigForNewLedger.
          If Not _processType = ImportProcessType.ApproveInvoice Then
            Dim ButtonEnabled = KingConfigUserRight.CreateNewCreditor AndAlso KingConfiguration.AllowNewRelations
            If ButtonEnabled AndAlso Not KingConfiguration.MissingConfigForNewLedger Then AddNewButtonVisibilityLedger = Visibility.Visible
          End If
        End If
        KingAdministratieCode = KingConfiguration.AdministratieCode
        InvoiceCorrection = Common.Singletons.ExportToKingConfig.Instance.InvoiceCorrection
        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     CREATE INVOICE BATCH COLLECTION")
        ' The invoices come from the ExportToKingConfig singleton. InvoiceCollection is cleared
        ' first, so a repeated call does not add them twice.
        Dim tempInvoiceCollection = SingletonKingConfig.InvoiceCollection
        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info($"     Loading {tempInvoiceCollection.Count} invoices")

        InvoiceCollection.Clear()

        For Each currentInvoice As Invoice In tempInvoiceCollection
          ' In approve and show modes, invoices normally get DoNotPerformKingChecks True and
          ' UserIsEditing False. Approving with the enterprise license and the custom development
          ' active is different: checks and editing are switched on only when
          ' WorkflowApproverFieldRightsCollection has entries. With no entries, both flags keep
          ' their old values.
          If _processType = ImportProcessType.ApproveInvoice OrElse _processType = ImportProcessType.ShowWorkflowInvoice Then


            If _processType = ImportProcessType.ApproveInvoice AndAlso SELVINIALicense.Instance.EnterpriseLicense AndAlso
                CustomDevSingleton.Instance.IsDalvotorCustomDevActive Then
              If WorkflowApproverFieldRightsCollection.Any Then
                currentInvoice.DoNotPerformKingChecks = False
                currentInvoice.UserIsEditing = True
              End If
            Else
              currentInvoice.DoNotPerformKingChecks = True
              currentInvoice.UserIsEditing = False
            End If

          End If
          ' SkipInvoice is reset on every invoice at each load, so no earlier skip carries over.
          currentInvoice.SkipInvoice = False

          If _processType = ImportProcessType.ShowWorkflowInvoice Then
            ' Only the exact status text "Goedgekeurd" sets isApproved. Nothing here sets it back
            ' to False.
            If currentInvoice.ApprovalStatus = "Goedgekeurd" Then
              currentInvoice.isApproved = True
            End If
          End If

          ' Only invoices with a DAExternID are looked up in the archive, by that ID and the
          ' creditor number with an empty third argument. The archive's PDF location and
          ' DAIngelezen value are taken, and UpdateInvoice is called, only when that PDF file
          ' exists on disk.
          If Not String.IsNullOrWhiteSpace(currentInvoice.DAExternID) Then
            Dim daInvoice = KingDatabase.DoesArchiefstukExist(currentInvoice.DAExternID, currentInvoice.CreditorNumber, "")
            Dim kingPDFLocation = daInvoice.KingPDFLocation
            Dim daIngelezen = daInvoice.DAIngelezen

            If IO.File.Exists(kingPDFLocation) Then
              currentInvoice.KingPDFLocation = kingPDFLocation
              currentInvoice.DAingelezen = daIngelezen
              currentInvoice.UpdateInvoice(currentInvoice, False, False, False, 0)
            End If

            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info($"PDF Location is {currentInvoice.PDFLocation}")
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("Process is " & _processType.ToString)

            ' The approve-mode PDF choice runs in order, and a later assignment wins over an
            ' earlier one. The archive PDF comes first, then the approver record's temporary PDF.
            ' The invoice's own temporary PDF is tried only when the approver record has no
            ' temporary path at all, not when its path is set but the file is missing. Example: if
            ' both the archive file and the approver's temporary file exist, the temporary file is
            ' shown.
            If _processType = ImportProcessType.ApproveInvoice Then
              If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("** Check alternative file locations **")
              Dim approveInvoice = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(currentInvoice.ApproveInvoiceID)

              If (currentInvoice.KingPDFLocation IsNot Nothing) Then
                If (IO.File.Exists(currentInvoice.KingPDFLocation)) Then
                  If Helpers.Logging.IsLoggingEnabled() Then _logger.Info($"    Set King Location {currentInvoice.KingPDFLocation} as pdf location")
                  currentInvoice.PDFLocation = currentInvoice.KingPDFLocation
                End If
              End If

              ' Without an approver record for ApproveInvoiceID, only the archive location can
              ' replace PDFLocation.
              If approveInvoice IsNot Nothing Then
                If approveInvoice.TemporaryPDFLocation IsNot Nothing Then
                  If IO.File.Exists(approveInvoice.TemporaryPDFLocation) Then
                    If Helpers.Logging.IsLoggingEnabled() Then _logger.Info($"    Set Approver Temporary Location {approveInvoice.TemporaryPDFLocation} as pdf location")
                    currentInvoice.PDFLocation = approveInvoice.TemporaryPDFLocation
                  End If
                ElseIf currentInvoice.TemporaryPDFLocation IsNot Nothing Then
                  If IO.File.Exists(currentInvoice.TemporaryPDFLocation) Then
                    If Helpers.Logging.IsLoggingEnabled() Then _logger.Info($"    Set Temporary Location {currentInvoice.TemporaryPDFLocation} as pdf location")
                    currentInvoice.PDFLocation = currentInvoice.TemporaryPDFLocation
                  End If
                End If
              End If
            End If

          End If
          ' Every invoice is added, also those without a DAExternID, which keep the PDFLocation
          ' they came with.
          InvoiceCollection.Add(currentInvoice)
        Next

        ' The view is bound to the singleton's collection, not to InvoiceCollection. Because it is
        ' created only when missing, a later call keeps the Source it got the first time.
        If InvoiceCollectionView Is Nothing Then
          InvoiceCollectionView = New CollectionViewSource() With {.Source = tempInvoiceCollection}
        End If

        ' Emptiness is tested on the view rather than the collection. It is tested only when no
        ' earlier reason has already cancelled, so that reason is not overwritten. Each import
        ' message names the folder configured for that process type. A process type not listed
        ' sets only the header and leaves CancelLoadError as it was.
        If InvoiceCollectionView.View.IsEmpty AndAlso Not CancelLoad Then
          If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     NO INVOICES FOUND TO PROCESS!")

          CancelLoad = True
          CancelLoadErrorHeader = "Geen facturen om te verwerken"

          If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.EditWorkflowInvoice Then
            CancelLoadError = "Er zijn geen (nieuwe) facturen gevonden voor deze administratie." & vbNewLine & vbNewLine & "Plaats facturen voor deze administratie in de map" & vbNewLine & """" & KingConfiguration.LocatiePDFScanBestanden & """"
          ElseIf _processType = ImportProcessType.ImportSalesInvoice Then
            CancelLoadError = "Er zijn geen (nieuwe) facturen gevonden voor deze administratie." & vbNewLine & vbNewLine & "Plaats facturen voor deze administratie in de map" & vbNewLine & """" & KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen & """"
          ElseIf _processType = ImportProcessType.ImportUBLInvoice Then
            CancelLoadError = "Er zijn geen (nieuwe) UBL inkoopfacturen gevonden voor deze administratie." & vbNewLine & vbNewLine & "Plaats facturen voor deze administratie in de map" & vbNewLine & """" & KingConfiguration.UBLInvoiceLocation & """"
          ElseIf _processType = ImportProcessType.ImportUBLSalesInvoice Then
            CancelLoadError = "Er zijn geen (nieuwe) UBL verkoopfacturen gevonden voor deze administratie." & vbNewLine & vbNewLine & "Plaats facturen voor deze administratie in de map" & vbNewLine & """" & KingConfiguration.UBLSalesInvoiceLocation & """"
          ElseIf _processType = ImportProcessType.ApproveInvoice OrElse _processType = ImportProcessType.ShowWorkflowInvoice Then
            CancelLoadErrorHeader = "Geen facturen om te fiatteren"
            CancelLoadError = "Er zijn geen (nieuwe) goed te keuren facturen gevonden voor deze administratie."
          ElseIf _processType = ImportProcessType.ValidateZENNEDEXInvoice Then
            CancelLoadError = "Er zijn geen (nieuwe) facturen gevonden voor deze administratie." & vbNewLine & vbNewLine & "Plaats facturen voor deze administratie in de map" & vbNewLine & """" & KingConfiguration.CustomDev_PDFLocation1 & """"
          End If
        End If

        ' CancelLoad is tested here and again after both Try blocks below. If either Try fails, it
        ' sets CancelLoad, and the view is then not refreshed or positioned, and no invoice is
        ' loaded.
        If Not CancelLoad Then
          ' Only the MU version type marks the invoices as in use, and never in approve or show
          ' mode. Each invoice in the view is marked with the current user's ID. A failure reports
          ' a problem with the program's own database.
          Try
            If Common.Singletons.SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
              If _processType <> ImportProcessType.ApproveInvoice AndAlso _processType <> ImportProcessType.ShowWorkflowInvoice Then
                If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("  SET INVOICES AS USED")
                For Each usedInvoice As Invoice In InvoiceCollectionView.View
                  If Helpers.Logging.IsLoggingEnabled() Then
                    _logger.Info("  Invoice ID " & usedInvoice.ID)
                    _logger.Info("  Is invoice " & usedInvoice.ExternalInvoiceID & " from " & usedInvoice.CreditorNumber)
                    _logger.Info("  Is used: True")
                    _logger.Info("  By User: " & currentUser.UserID)
                  End If

                  Invoice.UpdateInvoiceInUseStatus(usedInvoice.ID, True, currentUser.UserID)
                Next
              End If
            End If
          Catch ex As System.Exception
            If Helpers.Logging.IsErrorLoggingEnabled() Then _logger.Error("  GetInvoiceCollectionData - Set isUsed", ex)
            CancelLoad = True
            CancelLoadErrorHeader = "Verbindingsprobleem"
            CancelLoadError = "Tijdens het maken van de verbinding met de Factuur2King database is een fout opgetreden: " & vbNewLine & ex.Message
          End Try

          ' This block runs even when the first Try has already cancelled, because nothing checks
          ' CancelLoad between the two. If both fail, this block's message replaces the first one.
          Try
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     GET KING DATA")
            'Load Ledger, Relation and VatCode info
            SplashScreenService.SetSplashScreenState("Verbinding maken met King administratie...")
            ' Sales processes load debtors and all others load creditors, matching the relation
            ' type the invoices refer to.
            If _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
              ReloadDebtorCollection()
            Else
              ReloadCreditorCollection()
            End If

            ReloadKingVATCodeCollection(_processType)

            ReloadLedgerCollection()
            ReloadLedgerCollection_NVT()
            ReloadCurrencyCollection()

            ' The line types are rebuilt on each call from seven fixed codes. The Clear keeps a
            ' repeated load from doubling them.
            LineTypeCollection.Clear()
            LineTypeCollection.Add(New LineType() With {.TypeCode = "FAC", .Description = "Factuurregel"})
            LineTypeCollection.Add(New LineType() With {.TypeCode = "KOR", .Description = "Betalingskortingregel"})
            LineTypeCollection.Add(New LineType() With {.TypeCode = "KRD", .Description = "Kredietbeperkingregel"})
            LineTypeCollection.Add(New LineType() With {.TypeCode = "GREK", .Description = "G-rekeningregel"})
            LineTypeCollection.Add(New LineType() With {.TypeCode = "MAGFAC", .Description = "Magazijnontvangst crediteur"})
            LineTypeCollection.Add(New LineType() With {.TypeCode = "MAGTUS", .Description = "Magazijnontvangst tussenrekening inkopen"})
            LineTypeCollection.Add(New LineType() With {.TypeCode = "MAGGRP", .Description = "Magazijnontvangst prijsverschillen groep"})

            ' This uses the same license and custom-development test as the approver rule in the
            ' invoice loop. The condition list is cleared and refilled only in the visible branch,
            ' so when it is hidden any earlier entries stay.
            If SELVINIALicense.Instance.EnterpriseLicense AndAlso CustomDevSingleton.Instance.IsDalvotorCustomDevActive Then
              CustomPaymentTypeVisible = Visibility.Visible
              CustomPaymentConditionCollection.Clear()
              CustomPaymentConditionCollection.Add(New CustomPaymentCondition With {.ConditionCode = PaymentConditionDalvotor.DalvotorPaymentConditionType.KingDefault, .Description = "Gebruik King instelling"})
              CustomPaymentConditionCollection.Add(New CustomPaymentCondition With {.ConditionCode = PaymentConditionDalvotor.DalvotorPaymentConditionType.FifteenthOfNextMonth, .Description = "15e volgende maand"})
              CustomPaymentConditionCollection.Add(New CustomPaymentCondition With {.ConditionCode = PaymentConditionDalvotor.DalvotorPaymentConditionType.EndOfNextMonth, .Description = "Einde volgende maand"})
              CustomPaymentConditionCollection.Add(New CustomPaymentCondition With {.ConditionCode = PaymentConditionDalvotor.DalvotorPaymentConditionType.EndOfMonthIn60Days, .Description = "60 dagen einde maand"})
            Else
              CustomPaymentTypeVisible = Visibility.Collapsed
            End If

            ' The configuration collection is reloaded only for the import processes and workflow
            ' editing, not for approve, show or ZENNEDEX validation.
            If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice OrElse
               _processType = ImportProcessType.ImportUBLSalesInvoice OrElse _processType = ImportProcessType.EditWorkflowInvoice Then
              ReloadKingConfigCollection()
            End If


            ' The approver list is loaded for this configuration's ID. The combined extra-options
            ' panel is visible when either forwarding or remarks is on, and each option also sets
            ' its own visibility.
            If _processType = ImportProcessType.ApproveInvoice Then 'Only for approving relevant invoices
              If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Create aprover collection")
              ReloadWorkflowApproverCollection(KingConfiguration.ID)

              If KingConfiguration.AllowedToForwardInvoice.Value = True OrElse KingConfiguration.ShowWorkflowRemarks.Value = True Then
                ExtraApprovalOptionsVisibility = Visibility.Visible
              Else
                ExtraApprovalOptionsVisibility = Visibility.Collapsed
              End If
              If KingConfiguration.AllowedToForwardInvoice.Value = True Then
                AllowedToForwardInvoice = Visibility.Visible
              Else
                AllowedToForwardInvoice = Visibility.Collapsed
              End If
              If KingConfiguration.ShowWorkflowRemarks.Value = True Then
                ShowWorkflowRemarks = Visibility.Visible
              Else
                ShowWorkflowRemarks = Visibility.Collapsed
              End If
            End If
            ' With ledger matching on, the open journal rows are loaded, honouring
            ' HideReferenceWhenBookingMade, before the dropdown is shown.
            If KingConfiguration.EnableLedgerMatching = True Then
              If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("    Reference matching enabled")
              SplashScreenService.SetSplashScreenState("Ophalen openstaande posten...")
              ReloadJournalRowCollection(KingConfiguration.HideReferenceWhenBookingMade.Value)
              MatchJournalRowDropdownVisible = Visibility.Visible
            End If

            ' Warehouse matching never applies to sales invoices or ZENNEDEX validation, even when
            ' order matching is on.
            If KingConfiguration.EnableOrderMatching = True _
                AndAlso (Not _processType = ImportProcessType.ImportSalesInvoice AndAlso Not _processType = ImportProcessType.ImportUBLSalesInvoice AndAlso Not _processType = ImportProcessType.ValidateZENNEDEXInvoice) Then
              If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("    Warehouse matching enabled")
              MatchWarehouseReceiptButtonVisible = Visibility.Visible

              ' Item1 is the stock decimals and Item2 the price decimals. With the PrideVik custom
              ' development active, they are read through its own connection string.
              Dim decimals As (Integer, Integer)

              If CustomDevSingleton.Instance.IsPrideVikCustomDevActive() Then
                decimals = KingDatabase.GetNumberOfDecimals(ODBCSingleton.Instance.PridevikCustomDevConnectionString)
              Else
                decimals = KingDatabase.GetNumberOfDecimals(ODBCSingleton.Instance.ConnectionString)
              End If

              ProcessWarehouseReceipt.Instance.PriceDecimals = decimals.Item2
              ProcessWarehouseReceipt.Instance.StockDecimals = decimals.Item1
            End If

            ' One match type is made for each MatchNumberType member, in the order Enum.GetValues
            ' returns them. Each description is the member's name followed by "-nummer". The Clear
            ' keeps repeated loads from doubling the list.
            MatchTypeCollection.Clear()
            Dim valueArray As System.Array = System.[Enum].GetValues(GetType(MatchNumberType))

            Dim newMatchType As MatchType
            For Each value As MatchNumberType In valueArray
              newMatchType = New MatchType()
              newMatchType.typedescription = $"{value}-nummer"
              newMatchType.typevalue = value
              MatchTypeCollection.Add(newMatchType)
            Next
          Catch ex As System.Exception
            ' Any failure while loading the lookup data or setting up matching ends up here, and
            ' the load is cancelled with the ODBC connection message.
            CancelLoad = True
            CancelLoadErrorHeader = "Verbindingsprobleem"
            CancelLoadError = "Tijdens het maken van de ODBC verbinding met de King administratie is een fout opgetreden: " & vbNewLine & ex.Message
          End Try

          ' Reached only when neither the empty-batch check nor either Try block cancelled the
          ' load.
          If Not CancelLoad Then

          If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("    Refresh view")
          InvoiceCollectionView.View.Refresh()

          If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("    Jump to last seen invoice by user")
          ' The last-seen ID is chosen by ProcessType.Instance.ImportProcessType, not by
          ' _processType. Its index is looked up in InvoiceCollection and then used as a position
          ' in the view. Example: LastInvoiceID 57 at index 3 moves to position 3. If the ID is
          ' not found, IndexOf returns -1, which falls through to MoveCurrentToFirst, as index 0
          ' does.
          If Not _processType = ImportProcessType.ApproveInvoice AndAlso Not _processType = ImportProcessType.ShowWorkflowInvoice Then
            Dim invoiceIndexNumber As Integer = 0
            If Common.Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice Then
              If KingConfiguration.LastSalesInvoiceID > 0 Then
                invoiceIndexNumber = InvoiceCollection.IndexOf(InvoiceCollection.FirstOrDefault(Function(x) x.ID = KingConfiguration.LastSalesInvoiceID))
              End If
            ElseIf Common.Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice Then
              If KingConfiguration.LastUBLInvoiceID > 0 Then
                invoiceIndexNumber = InvoiceCollection.IndexOf(InvoiceCollection.FirstOrDefault(Function(x) x.ID = KingConfiguration.LastUBLInvoiceID))
              End If
            ElseIf Common.Singletons.ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLSalesInvoice Then
              If KingConfiguration.LastUBLSalesInvoiceID > 0 Then
                invoiceIndexNumber = InvoiceCollection.IndexOf(InvoiceCollection.FirstOrDefault(Function(x) x.ID = KingConfiguration.LastUBLSalesInvoiceID))
              End If
            Else
              If KingConfiguration.LastInvoiceID > 0 Then
                invoiceIndexNumber = InvoiceCollection.IndexOf(InvoiceCollection.FirstOrDefault(Function(x) x.ID = KingConfiguration.LastInvoiceID))
              End If
            End If

            If invoiceIndexNumber > 0 Then
              InvoiceCollectionView.View.MoveCurrentToPosition(invoiceIndexNumber)
            Else
              InvoiceCollectionView.View.MoveCurrentToFirst()
            End If
          Else
            InvoiceCollectionView.View.MoveCurrentToFirst()
          End If

          ' In show mode the view first goes to the first invoice, then moves to ShowInvoiceID
          ' when that invoice is found past index 0.
          If _processType = ImportProcessType.ShowWorkflowInvoice Then
            Dim invoiceIndexNumber As Integer = 0
            invoiceIndexNumber = InvoiceCollection.IndexOf(InvoiceCollection.FirstOrDefault(Function(x) x.ID = ExportToKingConfig.Instance.ShowInvoiceID))
            If invoiceIndexNumber > 0 Then InvoiceCollectionView.View.MoveCurrentToPosition(invoiceIndexNumber)
          End If

          If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("    Set UserIsEditing to False")
          ' CurrentItem is cast without a null test. This block is reached only after the
          ' emptiness check above passed without cancelling.
          DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
          ' A freshly imported invoice is processed here unless it comes from a UBL import. UBL
          ' invoices are handled by the next step instead.
          If DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd _
             AndAlso Not _processType = ImportProcessType.ImportUBLInvoice _
             AndAlso Not _processType = ImportProcessType.ImportUBLSalesInvoice Then
            ProcessNewInvoice(_processType)
          End If

          SplashScreenService.SetSplashScreenState("Laden factuur...")
          ' AndAlso binds tighter than OrElse, so this reads as "UBL purchase import with an
          ' imported current invoice" or "any workflow edit". Example: EditWorkflowInvoice with an
          ' invoice in any status still runs the workflow update and the save.
          If _processType = ImportProcessType.ImportUBLInvoice AndAlso DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd _
            OrElse _processType = ImportProcessType.EditWorkflowInvoice Then
            ValueOfInterestToWorkflowChanged()
            SaveChanges(False)
          End If
          ' The current invoice is loaded last, after positioning and any processing or saving
          ' above, so it shows the final state.
          LoadInvoice(True)
          End If
        End If
      End If

      If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("FINISHED GETTING INVOICE COLLECTION DATA")
      ' Set on every path that does not throw, so the screen knows loading has ended even when
      ' CancelLoad holds an error to show.
      LoadingFinished = True
    End Sub

#End Region

  End Class

End Namespace
