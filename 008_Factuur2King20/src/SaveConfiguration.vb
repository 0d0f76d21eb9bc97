' Saves an administration configuration edited in the screen, after optionally asking the user to
' confirm and after warning about required fields that are empty or wrong. The configuration whose
' ID matches the stored default is validated and saved as it is. Any other configuration is first
' merged with the default into a shared scratch object, so validation sees the values that will
' take effect. It is then reduced so that only fields whose override checkbox is on and whose
' value differs from the default are stored. The Fill helpers hold these per-type merge and reduce
' rules, and after either save each user-right entry is saved and its workflow approver record is
' refreshed.
Imports System.Windows
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.WindowsUI
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons

''' <summary>
''' Holds only shared members, so callers use SaveConfiguration.SaveConfig directly; the two shared
''' fields below keep their contents between calls.
''' </summary>
Public Class SaveConfiguration
    Inherits NavigationViewModelBase

    ''' <summary>
    ''' Serves only as an instance on which GetAdminKingConfigByID is called when the default
    ''' configuration is loaded.
    ''' </summary>
    Private Shared _KingConfig As New KingConfig()
    ''' <summary>
    ''' Scratch object reused by every call: the non-default branch overwrites its fields one by one
    ''' and then saves it, so it holds whatever the last non-default save put in it.
    ''' </summary>
    Private Shared originalconfig As New KingConfig()

    ''' <summary>
    ''' Returns True when the configuration was saved and False when the user declined either the
    ''' save question or a required-fields warning; asktosave adds the first question, and
    ''' ignoreincomplete skips the required-fields check, but only for a configuration other than
    ''' the default.
    ''' </summary>
    Public Shared Function SaveConfig(asktosave As Boolean, SaveConfiguration As KingConfig, MessageBoxService As WinUIMessageBoxService, ignoreincomplete As Boolean) As Boolean
        If asktosave Then
            ' The edited flag is cleared before the question is shown, so it stays cleared even
            ' when the user answers No and the method returns False.
            ConfigFeedback.Instance.HasConfigBeenEdited = False

            Dim resultquestion = MessageBoxService.Show($"Er zijn wijzigingen gemaakt in de ""{SaveConfiguration.AdministratieCode}"" administratie configuratie.{vbCrLf}Wilt u deze wijzigingen opslaan?", "Wijzigingen opslaan?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)


            ' Any answer other than Yes ends the call here, before the default is loaded and
            ' before anything is saved.
            If resultquestion <> MessageBoxResult.Yes Then Return False
        End If

        ' Used in both branches only to call SaveConfiguration on the object that is finally
        ' stored.
        Dim ConfigSaver As New KingConfig()

        Dim CurrentConfig = SaveConfiguration
        ' This new instance only supplies the call to CreateOrGetDefaultConfigurationID; the next
        ' statement replaces it with the default configuration loaded by that ID.
        Dim DefaultConfig As New KingConfig()

        '' Get default configuration.
        DefaultConfig = _KingConfig.GetAdminKingConfigByID(CInt(DefaultConfig.CreateOrGetDefaultConfigurationID()))

        ' A configuration whose ID differs from the default's is stored as overrides on top of the
        ' default, while the default itself is validated and saved unchanged in the Else branch.
        If DefaultConfig.ID <> CurrentConfig.ID Then
            '' NOT THE DEFAULT CONFIGURATION

            '' Fill originalconfig with original ID & AdmiCode.
            originalconfig.ID = CurrentConfig.ID
            ' Identity and bookkeeping fields such as the last invoice IDs and the portal sync
            ' value are copied straight from the edited configuration, without comparing them to
            ' the default.
            originalconfig.AdmiDescription = CurrentConfig.AdmiDescription
            originalconfig.Actief = CurrentConfig.Actief
            originalconfig.AdministratieCode = CurrentConfig.AdministratieCode
            originalconfig.LastInvoiceID = CurrentConfig.LastInvoiceID
            originalconfig.LastSalesInvoiceID = CurrentConfig.LastSalesInvoiceID
            originalconfig.LastUBLInvoiceID = CurrentConfig.LastUBLInvoiceID
            originalconfig.LastUBLSalesInvoiceID = CurrentConfig.LastUBLSalesInvoiceID
            originalconfig.LastInvoicePortalSync = CurrentConfig.LastInvoicePortalSync

            '' Get current config values (formatted if necessary).
            originalconfig.KingDagboekCode = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_KingDagboekCodeTextBoxCheckBox, CurrentConfig.KingDagboekCode, DefaultConfig.KingDagboekCode)
            ' First pass for this group: each field gets its effective value, which is the edited
            ' value when its override checkbox is on and differs from the default, and the
            ' default's value otherwise. Validation below then checks what will actually be used.
            ' Every field filled this way is filled again after validation in override-only form.
            originalconfig.KingDigitaalArchiefCode = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_KingDigitaalArchiefCodeTextBoxCheckBox, CurrentConfig.KingDigitaalArchiefCode, DefaultConfig.KingDigitaalArchiefCode)
            originalconfig.LocatiePDFScanBestanden = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_LocatiePDFScanBestandenTextBoxCheckBox, CurrentConfig.LocatiePDFScanBestanden, DefaultConfig.LocatiePDFScanBestanden)
            originalconfig.KingDagboekCodeVerkoopfacturen = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox, CurrentConfig.KingDagboekCodeVerkoopfacturen, DefaultConfig.KingDagboekCodeVerkoopfacturen)
            originalconfig.KingDigitaalArchiefsoortCodeSalesInvoice = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox, CurrentConfig.KingDigitaalArchiefsoortCodeSalesInvoice, DefaultConfig.KingDigitaalArchiefsoortCodeSalesInvoice)
            originalconfig.LocatiePDFScanBestandenVerkoopfacturen = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox, CurrentConfig.LocatiePDFScanBestandenVerkoopfacturen, DefaultConfig.LocatiePDFScanBestandenVerkoopfacturen)
            originalconfig.CustomBoekingsgangDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_CustomBoekingsgangDescriptionTextBoxCheckBox, CurrentConfig.CustomBoekingsgangDescription, DefaultConfig.CustomBoekingsgangDescription)
            originalconfig.CustomDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_CustomDescriptionTextBoxCheckBox, CurrentConfig.CustomDescription, DefaultConfig.CustomDescription)
            originalconfig.CustomJournalRowDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_CustomJournalRowDescriptionTextBoxCheckBox, CurrentConfig.CustomJournalRowDescription, DefaultConfig.CustomJournalRowDescription)
            originalconfig.CustomPaymentDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_CustomPaymentDescriptionTextBoxCheckBox, CurrentConfig.CustomPaymentDescription, DefaultConfig.CustomPaymentDescription)
            originalconfig.ArchiefstukOpmerkingveld = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_ArchiefstukOpmerkingveldTextBoxCheckBox, CurrentConfig.ArchiefstukOpmerkingveld, DefaultConfig.ArchiefstukOpmerkingveld)
            ' The location and, on the next line, the port are both governed by the
            ' z_KingWebserviceLocation flag, so they are overridden or inherited together.
            originalconfig.KingWebserviceLocation = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_KingWebserviceLocation, CurrentConfig.KingWebserviceLocation, DefaultConfig.KingWebserviceLocation)
            originalconfig.KingWebservicePort = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_KingWebserviceLocation, CurrentConfig.KingWebservicePort, DefaultConfig.KingWebservicePort)
            ' GetValueOrDefault turns a missing Boolean into False and CStr turns it into "True"
            ' or "False", which is the string form the helper compares and converts back. For
            ' example, checkbox on, current True and default False gives True.
            originalconfig.ProcessPaymentDiscounts = FillWithBooleanDefaultOrCurrentConfig(CurrentConfig.z_ProcessPaymentDiscountsCheckBoxCheckBox, CStr(CurrentConfig.ProcessPaymentDiscounts.GetValueOrDefault), CStr(DefaultConfig.ProcessPaymentDiscounts.GetValueOrDefault))
            originalconfig.PaymentDiscountDefaultDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_PaymentDiscountDefaultDescriptionTextBoxCheckBox, CurrentConfig.PaymentDiscountDefaultDescription, DefaultConfig.PaymentDiscountDefaultDescription)
            originalconfig.ProcessGAccounts = FillWithBooleanDefaultOrCurrentConfig(CurrentConfig.z_ProcessGAccountsCheckBoxCheckBox, CStr(CurrentConfig.ProcessGAccounts.GetValueOrDefault), CStr(DefaultConfig.ProcessGAccounts.GetValueOrDefault))
            originalconfig.ProcessUBLInvoices = FillWithBooleanDefaultOrCurrentConfig(CurrentConfig.z_ProcessUBLInvoicesCheckBoxCheckBox, CStr(CurrentConfig.ProcessUBLInvoices.GetValueOrDefault), CStr(DefaultConfig.ProcessUBLInvoices.GetValueOrDefault))
            originalconfig.GAccountVRName = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_GAccountVRNameComboBoxCheckBox, CurrentConfig.GAccountVRName, DefaultConfig.GAccountVRName)
            originalconfig.GAccountPercentageVRName = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_GAccountPercentageVRNameComboBoxCheckBox, CurrentConfig.GAccountPercentageVRName, DefaultConfig.GAccountPercentageVRName)
            originalconfig.GAccountDefaultDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_GAccountDefaultDescriptionTextBoxCheckBox, CurrentConfig.GAccountDefaultDescription, DefaultConfig.GAccountDefaultDescription)
            ' As on the neighbouring lines, GetValueOrDefault turns a missing ProcessSalesInvoices
            ' on either the current or the default configuration into False.
            originalconfig.ProcessSalesInvoices = FillWithBooleanDefaultOrCurrentConfig(CurrentConfig.z_ProcessSalesInvoicesCheckBoxCheckBox, CStr(CurrentConfig.ProcessSalesInvoices.GetValueOrDefault), CStr(DefaultConfig.ProcessSalesInvoices.GetValueOrDefault))
            originalconfig.ArchiveJobNumber = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_ArchiveJobNumberComboBoxCheckBox, CurrentConfig.ArchiveJobNumber, DefaultConfig.ArchiveJobNumber)
            originalconfig.JournalJobNumber = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_JournalJobNumberComboBoxCheckBox, CurrentConfig.JournalJobNumber, DefaultConfig.JournalJobNumber)
            originalconfig.CreditorJobNumber = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_CreditorJobNumberComboBoxCheckBox, CurrentConfig.CreditorJobNumber, DefaultConfig.CreditorJobNumber)
            originalconfig.DebtorJobNumber = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_DebtorJobNumberComboBoxCheckBox, CurrentConfig.DebtorJobNumber, DefaultConfig.DebtorJobNumber)
            originalconfig.LedgerJobNumber = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_LedgerJobNumberComboBoxCheckBox, CurrentConfig.LedgerJobNumber, DefaultConfig.LedgerJobNumber)
            originalconfig.ProjectMutationJobNumber = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_ProjectMutationJobNumberComboBoxCheckBox, CurrentConfig.ProjectMutationJobNumber, DefaultConfig.ProjectMutationJobNumber)
            ' From here on, fields are filled in override-only form from the start: the edited
            ' value is kept only when its checkbox is on and it differs from the default, else
            ' Nothing. Validation therefore sees these fields as overrides only. The last
            ' argument, False, is what a missing default counts as.
            originalconfig.AllowNewRelations = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_AllowNewRelationsCheckBoxCheckBox, CurrentConfig.AllowNewRelations, DefaultConfig.AllowNewRelations, False)
            originalconfig.SetMiscCreditor = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_SetMiscCreditorTextBoxCheckBox, CurrentConfig.SetMiscCreditor, DefaultConfig.SetMiscCreditor)
            originalconfig.SetDefaultTegenrekening = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_SetDefaultTegenrekeningCheckBoxCheckBox, CurrentConfig.SetDefaultTegenrekening, DefaultConfig.SetDefaultTegenrekening, False)
            originalconfig.DefaultTegenrekening = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_DefaultTegenrekeningTextBoxCheckBox, CurrentConfig.DefaultTegenrekening, DefaultConfig.DefaultTegenrekening)
            originalconfig.DefaultMiscCreditorSalesInvoice = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox, CurrentConfig.DefaultMiscCreditorSalesInvoice, DefaultConfig.DefaultMiscCreditorSalesInvoice)
            originalconfig.SetDefaultTegenrekeningSalesInvoice = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox, CurrentConfig.SetDefaultTegenrekeningSalesInvoice, DefaultConfig.SetDefaultTegenrekeningSalesInvoice, False)
            originalconfig.DefaultTegenrekeningSalesInvoice = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox, CurrentConfig.DefaultTegenrekeningSalesInvoice, DefaultConfig.DefaultTegenrekeningSalesInvoice)
            originalconfig.UseSystemDate = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_UseSystemDateCheckBoxCheckBox, CurrentConfig.UseSystemDate, DefaultConfig.UseSystemDate, False)
            originalconfig.CustomDev_XMLLocation1 = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomDev_XMLLocation1TextBoxCheckBox, CurrentConfig.CustomDev_XMLLocation1, DefaultConfig.CustomDev_XMLLocation1)
            originalconfig.CustomDev_PDFLocation1 = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomDev_PDFLocation1TextBoxCheckBox, CurrentConfig.CustomDev_PDFLocation1, DefaultConfig.CustomDev_PDFLocation1)
            originalconfig.AllowBlockInvoices = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_AllowBlockInvoices, CurrentConfig.AllowBlockInvoices, DefaultConfig.AllowBlockInvoices, False)
            ' True is passed here, so a missing default counts as True. With default Nothing and
            ' checkbox on, a current False differs from True and is stored as False, while a
            ' current True gives Nothing.
            originalconfig.SplitRowsVATIncluded = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_SplitRowsVATIncludedCheckBoxCheckBox, CurrentConfig.SplitRowsVATIncluded, DefaultConfig.SplitRowsVATIncluded, True)
            originalconfig.SplitRowsVATIncludedSalesInvoices = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox, CurrentConfig.SplitRowsVATIncludedSalesInvoices, DefaultConfig.SplitRowsVATIncludedSalesInvoices, True)
            originalconfig.EnableWorkflowTemporaryPDFLocation = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox, CurrentConfig.EnableWorkflowTemporaryPDFLocation, DefaultConfig.EnableWorkflowTemporaryPDFLocation, False)
            originalconfig.WorkflowTemporaryPDFLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_WorkflowTemporaryPDFLocationTextBoxCheckBox, CurrentConfig.WorkflowTemporaryPDFLocation, DefaultConfig.WorkflowTemporaryPDFLocation)
            originalconfig.CalcPaymentDiscountOnTaxIncluded = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox, CurrentConfig.CalcPaymentDiscountOnTaxIncluded, DefaultConfig.CalcPaymentDiscountOnTaxIncluded, False)
            originalconfig.UBLInvoiceLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_UBLInvoiceLocationTextBoxCheckBox, CurrentConfig.UBLInvoiceLocation, DefaultConfig.UBLInvoiceLocation)
            originalconfig.UBLSalesInvoiceLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_UBLSalesInvoiceLocationTextBoxCheckBox, CurrentConfig.UBLSalesInvoiceLocation, DefaultConfig.UBLSalesInvoiceLocation)
            originalconfig.PortalInvoiceHotFolderLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PortalInvoiceHotFolderLocationTextBoxCheckBox, CurrentConfig.PortalInvoiceHotFolderLocation, DefaultConfig.PortalInvoiceHotFolderLocation)
            originalconfig.PortalSalesInvoiceHotFolderLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox, CurrentConfig.PortalSalesInvoiceHotFolderLocation, DefaultConfig.PortalSalesInvoiceHotFolderLocation)
            originalconfig.PortalInternetbankingLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PortalInternetbankingLocationTextBoxCheckBox, CurrentConfig.PortalInternetbankingLocation, DefaultConfig.PortalInternetbankingLocation)
            originalconfig.InvoiceSharingUser = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_InvoiceSharingUserTextBoxCheckBox, CurrentConfig.InvoiceSharingUser, DefaultConfig.InvoiceSharingUser)
            originalconfig.InvoiceSharingPassword = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_InvoiceSharingPasswordTextBoxCheckBox, CurrentConfig.InvoiceSharingPassword, DefaultConfig.InvoiceSharingPassword)
            originalconfig.InvoiceSharingApiKey = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_InvoiceSharingApiKeyTextBoxCheckBox, CurrentConfig.InvoiceSharingApiKey, DefaultConfig.InvoiceSharingApiKey)
            originalconfig.Go2UBLKvK = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_Go2UBLKvKTextBoxCheckBox, CurrentConfig.Go2UBLKvK, DefaultConfig.Go2UBLKvK)
            originalconfig.Go2UBLAccount = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_Go2UBLAccountTextBoxCheckBox, CurrentConfig.Go2UBLAccount, DefaultConfig.Go2UBLAccount)
            originalconfig.Go2UBLPassword = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_Go2UBLPasswordTextBoxCheckBox, CurrentConfig.Go2UBLPassword, DefaultConfig.Go2UBLPassword)
            originalconfig.StoreCoveUser = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_StoreCoveUserTextBoxCheckBox, CurrentConfig.StoreCoveUser, DefaultConfig.StoreCoveUser)
            originalconfig.StoreCovePassword = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_StoreCovePasswordTextBoxCheckBox, CurrentConfig.StoreCovePassword, DefaultConfig.StoreCovePassword)
            originalconfig.StoreCoveApiKey = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_StoreCoveApiKeyTextBoxCheckBox, CurrentConfig.StoreCoveApiKey, DefaultConfig.StoreCoveApiKey)
            originalconfig.WorkflowOverruleStatus = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WorkflowOverruleStatusCheckBoxCheckBox, CurrentConfig.WorkflowOverruleStatus, DefaultConfig.WorkflowOverruleStatus, False)
            ' Integer fields use 0 for "no override". With default 30 and checkbox on, a current
            ' 45 is stored as 45, a current 30 gives 0, and a current 0 also gives 0.
            originalconfig.WorkflowMaxDays = FillWithIntegerCurrentConfigOrNothing(CurrentConfig.z_WorkflowMaxDaysTextBoxCheckBox, CurrentConfig.WorkflowMaxDays, DefaultConfig.WorkflowMaxDays)
            originalconfig.WorkflowKeepBlockWhenApproved = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox, CurrentConfig.WorkflowKeepBlockWhenApproved, DefaultConfig.WorkflowKeepBlockWhenApproved, False)
            ' The default is passed through GetValueOrDefault, so a missing default reaches the
            ' helper as False before the helper's own fallback could apply.
            originalconfig.EnableWorkflow = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EnableWorkflowCheckBoxCheckBox, CurrentConfig.EnableWorkflow, DefaultConfig.EnableWorkflow.GetValueOrDefault, False)
            originalconfig.ExportAsOneBG = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ExportAsOneBGCheckBoxCheckBox, CurrentConfig.ExportAsOneBG, DefaultConfig.ExportAsOneBG.GetValueOrDefault, False)
            originalconfig.ManualItemNumber = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ManualItemNumberCheckBoxCheckBox, CurrentConfig.ManualItemNumber, DefaultConfig.ManualItemNumber.GetValueOrDefault, False)
            originalconfig.ManualItemNumberISExternalInvoiceID = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox, CurrentConfig.ManualItemNumberISExternalInvoiceID, DefaultConfig.ManualItemNumberISExternalInvoiceID, False)
            originalconfig.ManualItemNumberSalesInvoices = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ManualItemNumberSalesInvoicesCheckBoxCheckBox, CurrentConfig.ManualItemNumberSalesInvoices, DefaultConfig.ManualItemNumberSalesInvoices, False)
            originalconfig.SalesInvoiceStripKingNumber = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_SalesInvoiceStripKingNumberCheckBoxCheckBox, CurrentConfig.SalesInvoiceStripKingNumber, DefaultConfig.SalesInvoiceStripKingNumber, False)
            originalconfig.NoneVATCompany = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_NoneVATCompanyCheckBoxCheckBox, CurrentConfig.NoneVATCompany, DefaultConfig.NoneVATCompany.GetValueOrDefault, False)
            originalconfig.EnableOrderMatching = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EnableOrderMatchingCheckBoxCheckBox, CurrentConfig.EnableOrderMatching, DefaultConfig.EnableOrderMatching.GetValueOrDefault, False)
            originalconfig.EnableLedgerMatching = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EnableLedgerMatchingCheckBoxCheckBox, CurrentConfig.EnableLedgerMatching, DefaultConfig.EnableLedgerMatching.GetValueOrDefault, False)
            originalconfig.LedgerMatchingLedgernumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_LedgerMatchingLedgernumberTextBoxCheckBox, CurrentConfig.LedgerMatchingLedgernumber, DefaultConfig.LedgerMatchingLedgernumber)
            originalconfig.LedgerMatchingLedgernumberSalesInvoice = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox, CurrentConfig.LedgerMatchingLedgernumberSalesInvoice, DefaultConfig.LedgerMatchingLedgernumberSalesInvoice)
            originalconfig.EnableProjectMutations = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EnableProjectMutationsCheckBoxCheckBox, CurrentConfig.EnableProjectMutations, DefaultConfig.EnableProjectMutations.GetValueOrDefault, False)
            ' Although it is filled by a combo box, WorkflowCommentRequired is a string and
            ' follows the string override-only rule.
            originalconfig.WorkflowCommentRequired = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_WorkflowCommentRequiredComboBoxCheckBox, CurrentConfig.WorkflowCommentRequired, DefaultConfig.WorkflowCommentRequired)
            originalconfig.HideReferenceWhenBookingMade = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_HideReferenceWhenBookingMadeCheckBoxCheckBox, CurrentConfig.HideReferenceWhenBookingMade, DefaultConfig.HideReferenceWhenBookingMade.GetValueOrDefault, False)
            originalconfig.WarehouseDifferenceNotAllowed = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarehouseDifferenceNotAllowedCheckBoxCheckBox, CurrentConfig.WarehouseDifferenceNotAllowed, DefaultConfig.WarehouseDifferenceNotAllowed.GetValueOrDefault, False)
            ' The nullable limit is passed as it is, so an empty limit reaches the helper as
            ' Nothing and is not stored as an override.
            originalconfig.WarehouseDifferenceLimit = FillWithDecimalCurrentConfigOrNothing(CurrentConfig.z_WarehouseDifferenceLimitTextBoxCheckBox, CurrentConfig.WarehouseDifferenceLimit, DefaultConfig.WarehouseDifferenceLimit)
            originalconfig.WarehouseEnterQuantities = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarehouseEnterQuantitiesCheckBoxCheckBox, CurrentConfig.WarehouseEnterQuantities, DefaultConfig.WarehouseEnterQuantities.GetValueOrDefault, False)
            originalconfig.WebserviceVersion = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_WebserviceVersionComboBoxCheckBox, CurrentConfig.WebserviceVersion, DefaultConfig.WebserviceVersion)
            originalconfig.WebserviceProtocol = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_WebserviceProtocolComboBoxCheckBox, CurrentConfig.WebserviceProtocol, DefaultConfig.WebserviceProtocol)
            originalconfig.PasswordOsp = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PasswordOspTextBoxCheckBox, CurrentConfig.PasswordOsp, DefaultConfig.PasswordOsp)
            originalconfig.PasswordRemoveInvoice = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PasswordRemoveInvoiceTextBoxCheckBox, CurrentConfig.PasswordRemoveInvoice, DefaultConfig.PasswordRemoveInvoice)
            originalconfig.PasswordTest = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PasswordTestTextBoxCheckBox, CurrentConfig.PasswordTest, DefaultConfig.PasswordTest)
            originalconfig.TempPDFLocationSELVINIAServer = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_TempPDFLocationSELVINIAServerTextBoxCheckBox, CurrentConfig.TempPDFLocationSELVINIAServer, DefaultConfig.TempPDFLocationSELVINIAServer)
            originalconfig.AllowedToForwardInvoice = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_AllowedToForwardInvoiceCheckBoxCheckBox, CurrentConfig.AllowedToForwardInvoice, DefaultConfig.AllowedToForwardInvoice.GetValueOrDefault, False)
            originalconfig.ShowWorkflowRemarks = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ShowWorkflowRemarksCheckBoxCheckBox, CurrentConfig.ShowWorkflowRemarks, DefaultConfig.ShowWorkflowRemarks.GetValueOrDefault, False)
            originalconfig.EditInvoiceInKing = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EditInvoiceInKingCheckBoxCheckBox, CurrentConfig.EditInvoiceInKing, DefaultConfig.EditInvoiceInKing.GetValueOrDefault, False)
            originalconfig.EditApproversInDashboard = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_EditApproversInDashboardCheckBoxCheckBox, CurrentConfig.EditApproversInDashboard, DefaultConfig.EditApproversInDashboard.GetValueOrDefault, False)
            originalconfig.SkipZeroSplitRow = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_SkipZeroSplitRowCheckBoxCheckBox, CurrentConfig.SkipZeroSplitRow, DefaultConfig.SkipZeroSplitRow.GetValueOrDefault, False)
            originalconfig.RequireMinimumOneApprover = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_RequireMinimumOneApproverCheckBoxCheckBox, CurrentConfig.RequireMinimumOneApprover, DefaultConfig.RequireMinimumOneApprover.GetValueOrDefault, False)
            originalconfig.ApproverCanAccessDashboard = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ApproverCanAccessDashboardCheckBoxCheckBox, CurrentConfig.ApproverCanAccessDashboard, DefaultConfig.ApproverCanAccessDashboard.GetValueOrDefault, False)
            originalconfig.WarehouseKingDagboekCode = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_WarehouseKingDagboekCodeTextBoxCheckBox, CurrentConfig.WarehouseKingDagboekCode, DefaultConfig.WarehouseKingDagboekCode)
            ' Same integer rule as WorkflowMaxDays: a receipt month count equal to the default, or
            ' 0, is stored as 0.
            originalconfig.WarehouseReceiptMonths = FillWithIntegerCurrentConfigOrNothing(CurrentConfig.z_WarehouseReceiptMonthsTextBoxCheckBox, CurrentConfig.WarehouseReceiptMonths, DefaultConfig.WarehouseReceiptMonths)
            originalconfig.CustomDev_AdmiCode = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomDev_AdmiCodeTextBoxCheckBox, CurrentConfig.CustomDev_AdmiCode, DefaultConfig.CustomDev_AdmiCode)
            originalconfig.CustomDev_VRBuyingLedgerNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox, CurrentConfig.CustomDev_VRBuyingLedgerNumber, DefaultConfig.CustomDev_VRBuyingLedgerNumber)
            originalconfig.ExportInDateOrder = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ExportInDateOrderCheckBoxCheckBox, CurrentConfig.ExportInDateOrder, DefaultConfig.ExportInDateOrder.GetValueOrDefault, False)
            ' This description uses the merged form in the middle of override-only lines; it is
            ' reduced again together with the first group after validation.
            originalconfig.PaymentCreditReductionDefaultDescription = FillWithStringDefaultOrCurrentConfig(CurrentConfig.z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox, CurrentConfig.PaymentCreditReductionDefaultDescription, DefaultConfig.PaymentCreditReductionDefaultDescription)
            originalconfig.UseWarehouseReceiptDate = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_UseWarehouseReceiptDateCheckBoxCheckBox, CurrentConfig.UseWarehouseReceiptDate, DefaultConfig.UseWarehouseReceiptDate.GetValueOrDefault, False)
            originalconfig.WarehouseReceiptNumberInDescription = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox, CurrentConfig.WarehouseReceiptNumberInDescription, DefaultConfig.WarehouseReceiptNumberInDescription.GetValueOrDefault, False)
            originalconfig.WarnForRequiredFields = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarnForRequiredFieldsCheckBoxCheckBox, CurrentConfig.WarnForRequiredFields, DefaultConfig.WarnForRequiredFields.GetValueOrDefault, False)
            originalconfig.WarnForIBANRequired = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarnForIBANRequiredCheckBoxCheckBox, CurrentConfig.WarnForIBANRequired, DefaultConfig.WarnForIBANRequired.GetValueOrDefault, False)
            originalconfig.WarnForVATRequired = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarnForVATRequiredCheckBoxCheckBox, CurrentConfig.WarnForVATRequired, DefaultConfig.WarnForVATRequired.GetValueOrDefault, False)
            originalconfig.WarnForCompanyRequired = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_WarnForCompanyRequiredCheckBoxCheckBox, CurrentConfig.WarnForCompanyRequired, DefaultConfig.WarnForCompanyRequired.GetValueOrDefault, False)
            originalconfig.HideInvoiceBookingDateField = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_HideInvoiceBookingDateFieldCheckBoxCheckBox, CurrentConfig.HideInvoiceBookingDateField, DefaultConfig.HideInvoiceBookingDateField.GetValueOrDefault, False)
            originalconfig.HideInvoiceCostBookingDateField = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox, CurrentConfig.HideInvoiceCostBookingDateField, DefaultConfig.HideInvoiceCostBookingDateField.GetValueOrDefault, False)

            originalconfig.PriceDiffLedgerNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PriceDiffLedgerNumberTextBoxCheckBox, CurrentConfig.PriceDiffLedgerNumber, DefaultConfig.PriceDiffLedgerNumber)

            originalconfig.ProjectKingDagboekCode = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_ProjectKingDagboekCodeTextBoxCheckBox, CurrentConfig.ProjectKingDagboekCode, DefaultConfig.ProjectKingDagboekCode)

            ' IsEnabled is copied as it is, like the identity fields, with no checkbox or default
            ' comparison.
            originalconfig.IsEnabled = CurrentConfig.IsEnabled

            ' The required-fields check is skipped only when ignoreincomplete is True; the default
            ' branch below always checks.
            If Not ignoreincomplete Then
                Dim CurrentVersion As SELVINIAVersion = SELVINIAVersion.Instance
                ' The effective ProcessSalesInvoices value, which may come from the default,
                ' together with the sales invoice license decides which validation applies. Both
                ' conditions are evaluated because And does not short-circuit.
                If originalconfig.ProcessSalesInvoices = True And SELVINIALicense.Instance.SalesInvoicesLicense = True Then
                    If Not originalconfig.isConfigurationSalesInvoicesValid.isConfigurationValid Then
                        ' The warning lists the errors and still offers to save. Only Yes
                        ' continues, and any other answer returns False before the configuration
                        ' or any user rights are saved.
                        Dim result = MessageBoxService.Show($"Let op, er is voor deze configuratie geen juiste waarde ingevoerd in de (verplichte) velden: {Environment.NewLine}{Environment.NewLine}{originalconfig.isConfigurationSalesInvoicesValid.ConfigurationErrors}.{Environment.NewLine}{Environment.NewLine}Het is echter wel mogelijk de configuratie op te slaan. Wilt u deze configuratie nu opslaan?", "Niet alle verplichte velden gevuld", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.OK)
                        If result <> MessageBoxResult.Yes Then Return False
                    End If
                Else
                    ' Without sales invoice processing, or without the license for it, the general
                    ' validation is used instead.
                    If Not originalconfig.isConfigurationValid.isConfigurationValid Then
                        Dim result = MessageBoxService.Show($"Let op, er is voor deze configuratie geen juiste waarde ingevoerd in de (verplichte) velden: {Environment.NewLine}{Environment.NewLine}{originalconfig.isConfigurationValid.ConfigurationErrors}.{Environment.NewLine}{Environment.NewLine}Het is echter wel mogelijk de configuratie op te slaan. Wilt u deze configuratie nu opslaan?", "Niet alle verplichte velden gevuld", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.OK)
                        If result <> MessageBoxResult.Yes Then Return False
                    End If
                End If
            End If

            ' Second pass: each field that was filled with a default-merged value for validation
            ' is refilled in override-only form. The stored record then holds, for these fields,
            ' only values whose checkbox is on and that differ from the default, and Nothing
            ' otherwise.
            originalconfig.KingDagboekCode = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_KingDagboekCodeTextBoxCheckBox, CurrentConfig.KingDagboekCode, DefaultConfig.KingDagboekCode)
            originalconfig.KingDigitaalArchiefCode = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_KingDigitaalArchiefCodeTextBoxCheckBox, CurrentConfig.KingDigitaalArchiefCode, DefaultConfig.KingDigitaalArchiefCode)
            originalconfig.LocatiePDFScanBestanden = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_LocatiePDFScanBestandenTextBoxCheckBox, CurrentConfig.LocatiePDFScanBestanden, DefaultConfig.LocatiePDFScanBestanden)
            originalconfig.KingDagboekCodeVerkoopfacturen = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox, CurrentConfig.KingDagboekCodeVerkoopfacturen, DefaultConfig.KingDagboekCodeVerkoopfacturen)
            originalconfig.KingDigitaalArchiefsoortCodeSalesInvoice = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox, CurrentConfig.KingDigitaalArchiefsoortCodeSalesInvoice, DefaultConfig.KingDigitaalArchiefsoortCodeSalesInvoice)
            originalconfig.LocatiePDFScanBestandenVerkoopfacturen = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox, CurrentConfig.LocatiePDFScanBestandenVerkoopfacturen, DefaultConfig.LocatiePDFScanBestandenVerkoopfacturen)
            originalconfig.CustomBoekingsgangDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomBoekingsgangDescriptionTextBoxCheckBox, CurrentConfig.CustomBoekingsgangDescription, DefaultConfig.CustomBoekingsgangDescription)
            originalconfig.CustomDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomDescriptionTextBoxCheckBox, CurrentConfig.CustomDescription, DefaultConfig.CustomDescription)
            originalconfig.CustomJournalRowDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomJournalRowDescriptionTextBoxCheckBox, CurrentConfig.CustomJournalRowDescription, DefaultConfig.CustomJournalRowDescription)
            originalconfig.CustomPaymentDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CustomPaymentDescriptionTextBoxCheckBox, CurrentConfig.CustomPaymentDescription, DefaultConfig.CustomPaymentDescription)
            originalconfig.ArchiefstukOpmerkingveld = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_ArchiefstukOpmerkingveldTextBoxCheckBox, CurrentConfig.ArchiefstukOpmerkingveld, DefaultConfig.ArchiefstukOpmerkingveld)
            originalconfig.KingWebserviceLocation = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_KingWebserviceLocation, CurrentConfig.KingWebserviceLocation, DefaultConfig.KingWebserviceLocation)
            originalconfig.KingWebservicePort = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_KingWebserviceLocation, CurrentConfig.KingWebservicePort, DefaultConfig.KingWebservicePort)
            ' ProcessSalesInvoices is now compared with the default's nullable value, and a
            ' missing default counts as False.
            originalconfig.ProcessSalesInvoices = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ProcessSalesInvoicesCheckBoxCheckBox, CurrentConfig.ProcessSalesInvoices, DefaultConfig.ProcessSalesInvoices, False)
            originalconfig.ProcessPaymentDiscounts = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ProcessPaymentDiscountsCheckBoxCheckBox, CurrentConfig.ProcessPaymentDiscounts, DefaultConfig.ProcessPaymentDiscounts, False)
            originalconfig.PaymentDiscountDefaultDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PaymentDiscountDefaultDescriptionTextBoxCheckBox, CurrentConfig.PaymentDiscountDefaultDescription, DefaultConfig.PaymentDiscountDefaultDescription)
            originalconfig.ProcessGAccounts = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ProcessGAccountsCheckBoxCheckBox, CurrentConfig.ProcessGAccounts, DefaultConfig.ProcessGAccounts, False)
            originalconfig.ProcessUBLInvoices = FillWithBooleanCurrentConfigOrNothing(CurrentConfig.z_ProcessUBLInvoicesCheckBoxCheckBox, CurrentConfig.ProcessUBLInvoices, DefaultConfig.ProcessUBLInvoices, False)
            originalconfig.GAccountVRName = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_GAccountVRNameComboBoxCheckBox, CurrentConfig.GAccountVRName, DefaultConfig.GAccountVRName)
            originalconfig.GAccountPercentageVRName = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_GAccountPercentageVRNameComboBoxCheckBox, CurrentConfig.GAccountPercentageVRName, DefaultConfig.GAccountPercentageVRName)
            originalconfig.GAccountDefaultDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_GAccountDefaultDescriptionTextBoxCheckBox, CurrentConfig.GAccountDefaultDescription, DefaultConfig.GAccountDefaultDescription)
            originalconfig.ArchiveJobNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_ArchiveJobNumberComboBoxCheckBox, CurrentConfig.ArchiveJobNumber, DefaultConfig.ArchiveJobNumber)
            originalconfig.JournalJobNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_JournalJobNumberComboBoxCheckBox, CurrentConfig.JournalJobNumber, DefaultConfig.JournalJobNumber)
            originalconfig.CreditorJobNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_CreditorJobNumberComboBoxCheckBox, CurrentConfig.CreditorJobNumber, DefaultConfig.CreditorJobNumber)
            originalconfig.DebtorJobNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_DebtorJobNumberComboBoxCheckBox, CurrentConfig.DebtorJobNumber, DefaultConfig.DebtorJobNumber)
            originalconfig.LedgerJobNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_LedgerJobNumberComboBoxCheckBox, CurrentConfig.LedgerJobNumber, DefaultConfig.LedgerJobNumber)
            originalconfig.ProjectMutationJobNumber = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_ProjectMutationJobNumberComboBoxCheckBox, CurrentConfig.ProjectMutationJobNumber, DefaultConfig.ProjectMutationJobNumber)
            originalconfig.PaymentCreditReductionDefaultDescription = FillWithStringCurrentConfigOrNothing(CurrentConfig.z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox, CurrentConfig.PaymentCreditReductionDefaultDescription, DefaultConfig.PaymentCreditReductionDefaultDescription)

            ' The reduced scratch object is what is stored, with True as the second argument; the
            ' default branch passes False.
            Call ConfigSaver.SaveConfiguration(originalconfig, True)
        Else
            '' DEFAULT CONFIGURATION

            Dim CurrentVersion As SELVINIAVersion = SELVINIAVersion.Instance
            ' For the default configuration the edited object is validated directly with the same
            ' license and sales invoice rule as above, and ignoreincomplete has no effect here.
            If CurrentConfig.ProcessSalesInvoices = True And SELVINIALicense.Instance.SalesInvoicesLicense = True Then
                If Not CurrentConfig.isConfigurationSalesInvoicesValid.isConfigurationValid Then
                    Dim result = MessageBoxService.Show($"Let op, er is voor deze configuratie geen juiste waarde ingevoerd in de (verplichte) velden: {Environment.NewLine}{Environment.NewLine}{CurrentConfig.isConfigurationSalesInvoicesValid.ConfigurationErrors}.{Environment.NewLine}{Environment.NewLine}Het is echter wel mogelijk de configuratie op te slaan. Wilt u deze configuratie nu opslaan?", "Niet alle verplichte velden gevuld", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.OK)
                    If result <> MessageBoxResult.Yes Then Return False
                End If
            Else
                If Not CurrentConfig.isConfigurationValid.isConfigurationValid Then
                    Dim result = MessageBoxService.Show($"Let op, er is voor deze configuratie geen juiste waarde ingevoerd in de (verplichte) velden: {Environment.NewLine}{Environment.NewLine}{CurrentConfig.isConfigurationValid.ConfigurationErrors}.{Environment.NewLine}{Environment.NewLine}Het is echter wel mogelijk de configuratie op te slaan. Wilt u deze configuratie nu opslaan?", "Niet alle verplichte velden gevuld", MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.OK)
                    If result <> MessageBoxResult.Yes Then Return False
                End If
            End If

            ' The edited default configuration itself is saved, with no merge or reduction.
            Call ConfigSaver.SaveConfiguration(CurrentConfig, False)
        End If

        ' Reached after either save, so user rights are stored for the default and for other
        ' configurations alike; a Nothing collection skips this step.
        If Not CurrentConfig.KingConfigUserRightCollection Is Nothing Then
            For Each UserRights In CurrentConfig.KingConfigUserRightCollection
                ' Each entry's access is saved before its approver record is read, and each entry
                ' gets its own approver update.
                Call UserRights.SaveUserAccessForConfig(UserRights)

                ' The approver is looked up by the pair of user ID and configuration ID taken from
                ' the rights entry.
                Dim Approver As WorkflowApprover = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(UserRights.UserID, UserRights.KingConfigID)
                Dim UserInfo As User = User.GetUserNameAndEmailByID(UserRights.UserID)

                ' Name and email come from the user record, the approver group comes from the
                ' rights entry, and the IDs are written back from the entry.
                Approver.WorkflowApproverName = UserInfo.UserName
                Approver.WorkflowApproverApproverGroup = UserRights.WorkflowApproverApproverGroup
                Approver.WorkflowApproverEmail = UserInfo.UserEmail
                Approver.KingConfigID = UserRights.KingConfigID
                Approver.UserID = UserRights.UserID

                ' A user who is not a workflow user is always inactive. Otherwise the entry's
                ' Workflowapprover value decides, and Nothing counts as inactive. For example,
                ' WorkflowUser True with Workflowapprover Nothing gives False.
                If UserInfo.WorkflowUser = False Then
                    Approver.isActive = False
                ElseIf UserRights.Workflowapprover IsNot Nothing Then
                    Approver.isActive = UserRights.Workflowapprover.Value
                Else
                    Approver.isActive = False
                End If

                '' Save updated workflowapprover
                Approver.UpdateWorkflowApprover(Approver)
            Next
        End If

        ' The edited flag is cleared again only on this successful path, so screens watching
        ' ConfigFeedback see the configuration as saved.
        ConfigFeedback.Instance.HasConfigBeenEdited = False

        Return True
    End Function

#Region "Shared methods"
    ''' <summary>
    ''' Returns the edited value when the checkbox is on and the value differs from the default,
    ''' else the default. For example, on, "A" and "B" gives "A", and off gives "B". VB string
    ''' comparison treats Nothing and "" as equal, so Nothing against "" returns the default.
    ''' </summary>
    Public Shared Function FillWithStringDefaultOrCurrentConfig(checkboxactive As Boolean, currentvalue As String, defaultvalue As String) As String
        If checkboxactive = True AndAlso currentvalue <> defaultvalue Then
            Return currentvalue
        End If

        Return defaultvalue
    End Function

    ''' <summary>
    ''' Callers pass CStr of a Boolean, so both strings are "True" or "False" and CType converts
    ''' them back. For example, checkbox on, "True" against "False" gives True, while checkbox off
    ''' gives the default converted from its string.
    ''' </summary>
    Public Shared Function FillWithBooleanDefaultOrCurrentConfig(checkboxactive As Boolean, currentvalue As String, defaultvalue As String) As Boolean?
        If checkboxactive = True And currentvalue <> defaultvalue Then
            Return CType(currentvalue, Boolean)
        End If

        Return CType(defaultvalue, Boolean)
    End Function

    ''' <summary>
    ''' Returns the edited value only when the checkbox is on and it differs from the default, else
    ''' Nothing. For example, default "V1" with checkbox on gives Nothing for "V1" and "V2" for
    ''' "V2". Nothing and "" compare equal here as well.
    ''' </summary>
    Public Shared Function FillWithStringCurrentConfigOrNothing(checkboxactive As Boolean, currentvalue As String, defaultvalue As String) As String
        If checkboxactive = True And currentvalue <> defaultvalue Then
            Return currentvalue
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the edited value only when the checkbox is on and a value is present that the
    ''' default either lacks or differs from. For example, default 10 gives 12 for 12, Nothing for
    ''' 10, and Nothing for a missing value.
    ''' </summary>
    Public Shared Function FillWithDecimalCurrentConfigOrNothing(checkboxactive As Boolean, currentvalue As Decimal?, defaultvalue As Decimal?) As Decimal?
        If checkboxactive = True Then

            If defaultvalue Is Nothing AndAlso currentvalue IsNot Nothing Then
                Return currentvalue

            ElseIf defaultvalue IsNot Nothing AndAlso currentvalue IsNot Nothing AndAlso currentvalue <> defaultvalue Then
                Return currentvalue
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps the edited value only when the checkbox is on and the value differs from the default,
    ''' where a missing default counts as DefaultShouldbeTrue. Otherwise it returns Nothing.
    ''' </summary>
    Public Shared Function FillWithBooleanCurrentConfigOrNothing(checkboxactive As Boolean, currentvalue As Boolean?, defaultvalue As Boolean?, DefaultShouldbeTrue As Boolean) As Boolean?
        Dim NullableBoolean As Boolean?

        ' The lifted comparison yields Nothing when currentvalue is Nothing, which the Return line
        ' below treats like False.
        NullableBoolean = currentvalue <> defaultvalue.GetValueOrDefault(DefaultShouldbeTrue)
        ' With the checkbox off the comparison result is discarded, so no override is kept
        ' whatever the values are.
        NullableBoolean = If(checkboxactive = True, NullableBoolean, False)

        ' A Nothing or False condition selects Nothing. For example, with checkbox on, current
        ' True and default Nothing with DefaultShouldbeTrue False, True differs from False and
        ' True is returned.
        Return If(NullableBoolean = True, currentvalue, Nothing)
    End Function

    ''' <summary>
    ''' Returns the edited value when the checkbox is on and the value is non-zero and differs from
    ''' a non-zero default, or when the default is 0. For example, default 0 with current 7 gives 7.
    ''' Because 0 means no override, an override of 0 can't be stored.
    ''' </summary>
    Public Shared Function FillWithIntegerCurrentConfigOrNothing(checkboxactive As Boolean, currentvalue As Integer, defaultvalue As Integer) As Integer
        If checkboxactive = True Then
            If defaultvalue = 0 AndAlso currentvalue <> 0 Then
                Return currentvalue

            ElseIf defaultvalue <> 0 AndAlso currentvalue <> 0 Then
                If currentvalue <> defaultvalue Then
                    Return currentvalue
                End If
            End If
        End If

        ' Nothing converts to 0 for the Integer return type, which callers store as the absence of
        ' an override.
        Return Nothing
    End Function
#End Region
End Class
