' Declares, in one part of a partial WPF UserControl, the Friend WithEvents fields through which
' the class's code reaches the controls of a configuration screen: a list grid with action
' buttons, a tabbed edit panel, and two DevExpress dialog services. Because every field is
' WithEvents, handler methods anywhere in the partial class can bind to its events with Handles
' clauses, and VB moves those handlers whenever a field is assigned a new instance. Many settings
' come as a pair: a setting control plus a companion CheckBox whose name is the setting name
' followed by CheckBox. No field is assigned here, so each stays Nothing until something assigns
' it.
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.ViewModel.Administrations.Configurations
Imports SELVINIA.Views.Extensions

Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl

#Region "Unloading"

    ''' <summary>
    ''' Both WinUIDialogService fields are DevExpress services rather than visual elements; holding
    ''' them WithEvents lets the class both call them and attach Handles handlers to their events.
    ''' </summary>
    Friend WithEvents NewApproverGroup As DevExpress.Xpf.WindowsUI.WinUIDialogService
    Friend WithEvents KingJobInfo As DevExpress.Xpf.WindowsUI.WinUIDialogService


    ''' <summary>
    ''' Fields of the list view: the Grid1 layout root, the DevExpress GridControl with its
    ''' TableView, and four Button fields. Reassigning one of these detaches its Handles handlers
    ''' from the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents Grid1 As System.Windows.Controls.Grid
    Friend WithEvents KingConfigGrid As DevExpress.Xpf.Grid.GridControl
    Friend WithEvents TableView As DevExpress.Xpf.Grid.TableView
    Friend WithEvents EditConfigurationButton As System.Windows.Controls.Button
    Friend WithEvents ResetConfigurationButton As System.Windows.Controls.Button
    Friend WithEvents EditDefaultConfigurationButton As System.Windows.Controls.Button
    Friend WithEvents DeleteConfigurationButton As System.Windows.Controls.Button

    ''' <summary>
    ''' EditConfiguration is a second Grid for the editor. Each DXTabItem of ConfigTabs owns a
    ''' layout Grid with its own irregular name (Grid1_config, Grid2, Grid21, GridUBL, Grid3, Grid4
    ''' and others), so code reaching a tab's content must use those exact names.
    ''' </summary>
    Friend WithEvents EditConfiguration As System.Windows.Controls.Grid
    Friend WithEvents ConfigTabs As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents AdministratieTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents Grid1_config As System.Windows.Controls.Grid
    ''' <summary>
    ''' Example of the pairing convention: the CheckBox AdministratieCodeTextBoxCheckBox accompanies
    ''' the TextEdit AdministratieCodeTextBox. When the setting is itself a CheckBox, its name
    ''' already ends in CheckBox and the companion ends in CheckBoxCheckBox, as with
    ''' NoneVATCompanyCheckBox and NoneVATCompanyCheckBoxCheckBox.
    ''' </summary>
    Friend WithEvents AdministratieCodeTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents AdministratieCodeTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents IsEnabledCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' IsEnabledCheckBox, AdmiDescriptionLabel and AdmiDescriptionTextBox have no companion
    ''' CheckBox field, so these settings fall outside the pairing convention.
    ''' </summary>
    Friend WithEvents AdmiDescriptionLabel As System.Windows.Controls.Label
    Friend WithEvents AdmiDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents NoneVATCompanyCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents NoneVATCompanyCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' A folder setting uses three fields: the companion CheckBox, the TextEdit holding the path,
    ''' and a Button named Select plus the setting. The same three-field shape recurs for the
    ''' scan-file, UBL, workflow and portal locations below.
    ''' </summary>
    Friend WithEvents TempPDFLocationSELVINIAServerTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents TempPDFLocationSELVINIAServerTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents SelectTempPDFLocationSELVINIAServer As System.Windows.Controls.Button

    ''' <summary>
    ''' From here to EnableProjectMutationsCheckBox, each boolean setting is a WPF CheckBox paired
    ''' with a CheckBoxCheckBox companion; the blank-line grouping carries no meaning for the code.
    ''' </summary>
    Friend WithEvents ProcessSalesInvoicesCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ProcessSalesInvoicesCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents EnableWorkflowCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents EnableWorkflowCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ProcessUBLInvoicesCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ProcessUBLInvoicesCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents AllowNewRelationsCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents AllowNewRelationsCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents ProcessPaymentDiscountsCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ProcessPaymentDiscountsCheckBox As System.Windows.Controls.CheckBox


    Friend WithEvents ProcessGAccountsCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ProcessGAccountsCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents EnableOrderMatchingCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents EnableOrderMatchingCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents EnableLedgerMatchingCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents EnableLedgerMatchingCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents EnableProjectMutationsCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents EnableProjectMutationsCheckBox As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' Fields for InkoopfacturenTab and its Grid2 layout: two code TextEdits and a scan-location
    ''' triple, each with its companion CheckBox.
    ''' </summary>
    Friend WithEvents InkoopfacturenTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents Grid2 As System.Windows.Controls.Grid
    Friend WithEvents KingDagboekCodeTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents KingDagboekCodeTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents KingDigitaalArchiefCodeTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents KingDigitaalArchiefCodeTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents LocatiePDFScanBestandenTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents LocatiePDFScanBestandenTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents SelectLocatiePDFScanBestanden As System.Windows.Controls.Button

    Friend WithEvents DiversenVelden As System.Windows.Controls.Label
    Friend WithEvents SetMiscCreditorTextBoxCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' MyComboBox is written without a namespace, so it must resolve through this file's imports or
    ''' the class's own namespace. SetMiscCreditorTextBox and DefaultTegenrekeningTextBox are
    ''' MyComboBox instances despite the TextBox in their names.
    ''' </summary>
    Friend WithEvents SetMiscCreditorTextBox As MyComboBox
    Friend WithEvents SetDefaultTegenrekeningCheckBoxCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' SetDefaultTegenrekeningCheckBox (a CheckBox) and DefaultTegenrekeningTextBox (a MyComboBox)
    ''' are separate settings, each with its own companion CheckBox.
    ''' </summary>
    Friend WithEvents SetDefaultTegenrekeningCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents DefaultTegenrekeningTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents DefaultTegenrekeningTextBox As MyComboBox
    Friend WithEvents ManualItemNumberCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ManualItemNumberCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SplitRowsVATIncludedCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SplitRowsVATIncludedCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents HideInvoiceBookingDateFieldCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents HideInvoiceBookingDateFieldCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents HideInvoiceCostBookingDateFieldCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents HideInvoiceCostBookingDateFieldCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' KeywordButtonCheckBox accompanies the Button OpenKeywordList rather than an editor.
    ''' AllowBlockInvoices is a CheckBox whose name lacks the CheckBox suffix, so its companion is
    ''' AllowBlockInvoicesCheckBox, not AllowBlockInvoicesCheckBoxCheckBox.
    ''' </summary>
    Friend WithEvents KeywordButtonCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents OpenKeywordList As System.Windows.Controls.Button
    Friend WithEvents AllowBlockInvoicesCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents AllowBlockInvoices As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' WebserviceVersionComboBox is a standard WPF ComboBox, not MyComboBox or a DevExpress editor,
    ''' so it is read and set through the plain ComboBox members.
    ''' </summary>
    Friend WithEvents WebserviceVersionComboBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents WebserviceVersionComboBox As System.Windows.Controls.ComboBox


#Region "King webservice"
    ''' <summary>
    ''' KingWebserviceLocationCheckBox is the only CheckBox declared ahead of three editors: a
    ''' protocol ComboBox, a location TextEdit and a port TextEdit. The short names CheckBox and
    ''' TextEdit compile only through the Imports of System.Windows.Controls and
    ''' DevExpress.Xpf.Editors, so removing either import breaks these declarations.
    ''' </summary>
    Friend WithEvents KingWebserviceLocationCheckBox As CheckBox
    Friend WithEvents WebserviceProtocolComboBox As System.Windows.Controls.ComboBox
    Friend WithEvents KingWebserviceLocationTextBox As TextEdit
    Friend WithEvents KingWebservicePortTextBox As TextEdit
    Friend WithEvents PasswordOspCheckBoxCheckBox As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' Despite the CheckBox suffix, PasswordOspTextBoxCheckBox,
    ''' PasswordRemoveInvoiceTextBoxCheckBox and PasswordTestTextBoxCheckBox are DevExpress TextEdit
    ''' editors. Each is preceded by a real CheckBox ending in CheckBoxCheckBox, so code must read
    ''' these three as text, not as a checked state.
    ''' </summary>
    Friend WithEvents PasswordOspTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents PasswordRemoveInvoiceCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents PasswordRemoveInvoiceTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents PasswordTestCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents PasswordTestTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit

#End Region


    ''' <summary>
    ''' VerkoopfacturenTab and its Grid21 layout mirror the purchase-invoice fields under names
    ''' containing Verkoopfacturen or SalesInvoice. They add the ManualItemNumberISExternalInvoiceID
    ''' and SalesInvoiceStripKingNumber settings, which have no counterpart on the other tab.
    ''' </summary>
    Friend WithEvents VerkoopfacturenTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents Grid21 As System.Windows.Controls.Grid


    Friend WithEvents KingDagboekCodeVerkoopfacturenTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents KingDagboekCodeVerkoopfacturenTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents KingDigitaalArchiefsoortCodeSalesInvoiceTextBox As DevExpress.Xpf.Editors.TextEdit


    Friend WithEvents LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents LocatiePDFScanBestandenVerkoopfacturenTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents SelectLocatiePDFScanBestandenVerkoopFacturen As System.Windows.Controls.Button

    Friend WithEvents DiversenVelden2 As System.Windows.Controls.Label

    Friend WithEvents DefaultMiscCreditorSalesInvoiceTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents DefaultMiscCreditorSalesInvoiceTextBox As MyComboBox

    Friend WithEvents SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SetDefaultTegenrekeningSalesInvoiceCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents DefaultTegenrekeningSalesInvoiceTextBoxCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' The trailing 2 is part of this field's name, so references must spell
    ''' DefaultTegenrekeningSalesInvoiceTextBox2 exactly. Like its purchase counterpart, it is a
    ''' MyComboBox.
    ''' </summary>
    Friend WithEvents DefaultTegenrekeningSalesInvoiceTextBox2 As MyComboBox

    Friend WithEvents ManualItemNumberSalesInvoicesCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ManualItemNumberSalesInvoicesCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ManualItemNumberISExternalInvoiceIDCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SplitRowsVATIncludedSalesInvoicesCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents SalesInvoiceStripKingNumberCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SalesInvoiceStripKingNumberCheckBox As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' As on the other invoice tab, this keyword CheckBox accompanies a Button. Its suffix
    ''' SalesInvoice follows the word CheckBox instead of preceding it.
    ''' </summary>
    Friend WithEvents KeywordButtonCheckBoxSalesInvoice As System.Windows.Controls.CheckBox
    Friend WithEvents OpenKeywordListSalesInvoice As System.Windows.Controls.Button


    ''' <summary>
    ''' UBLTab holds two location triples, then account and password settings grouped under the
    ''' labels go2UBLVelden and InvoiceSharingVelden.
    ''' </summary>
    Friend WithEvents UBLTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents GridUBL As System.Windows.Controls.Grid


    Friend WithEvents UBLInvoiceLocationTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents UBLInvoiceLocationTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents SelectUBLInvoiceLocation As System.Windows.Controls.Button

    Friend WithEvents UBLSalesInvoiceLocationTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents UBLSalesInvoiceLocationTextBox As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents SelectUBLSalesInvoiceLocation As System.Windows.Controls.Button

    Friend WithEvents go2UBLVelden As System.Windows.Controls.Label
    Friend WithEvents Go2UBLAccountTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents Go2UBLAccountTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents Go2UBLPasswordTextBoxCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' Go2UBLPasswordTextBox and InvoiceSharingPasswordTextBox are DevExpress PasswordBoxEdit
    ''' controls, which mask typed characters, unlike the TextEdit password fields in the webservice
    ''' region.
    ''' </summary>
    Friend WithEvents Go2UBLPasswordTextBox As DevExpress.Xpf.Editors.PasswordBoxEdit


    Friend WithEvents InvoiceSharingVelden As System.Windows.Controls.Label
    Friend WithEvents InvoiceSharingUserTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents InvoiceSharingUserTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents InvoiceSharingPasswordTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents InvoiceSharingPasswordTextBox As DevExpress.Xpf.Editors.PasswordBoxEdit

    Friend WithEvents InvoiceSharingApiKeyTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents InvoiceSharingApiKeyTextBox As DevExpress.Xpf.Editors.TextEdit

    ''' <summary>
    ''' Grid3 groups a job-number MyComboBox with its Show Button, four custom description TextEdits
    ''' and four boolean export options. The ComboBox plus Show Button shape repeats for the
    ''' archive, creditor, debtor and ledger job numbers.
    ''' </summary>
    Friend WithEvents Grid3 As System.Windows.Controls.Grid

    ''' <summary>
    ''' CheckBox and Button are written unqualified here, so they resolve through Imports
    ''' System.Windows.Controls to the same WPF types that neighbouring fields name in full.
    ''' </summary>
    Friend WithEvents JournalJobNumberComboBoxCheckBox As CheckBox
    Friend WithEvents JournalJobNumberComboBox As MyComboBox
    Friend WithEvents ShowJournalJobNumberSettings As Button


    Friend WithEvents CustomBoekingsgangDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents CustomBoekingsgangDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents CustomDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents CustomDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents CustomJournalRowDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents CustomJournalRowDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents CustomPaymentDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents CustomPaymentDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents UseSystemDateCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents UseSystemDateCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ExportAsOneBGCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ExportAsOneBGCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SkipZeroSplitRowCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents SkipZeroSplitRowCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ExportInDateOrderCheckBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ExportInDateOrderCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents Grid4 As System.Windows.Controls.Grid
    Friend WithEvents ArchiveJobNumberComboBoxCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents ArchiveJobNumberComboBox As MyComboBox
    Friend WithEvents ShowArchiveJobNumberSettings As Button
    Friend WithEvents ArchiefstukOpmerkingveldTextBoxCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' ArchiefstukOpmerkingveldTextBox is a plain WPF ComboBox despite its TextBox suffix.
    ''' </summary>
    Friend WithEvents ArchiefstukOpmerkingveldTextBox As System.Windows.Controls.ComboBox


    ''' <summary>
    ''' DebCredGrootTab holds three job-number groups, one each for creditor, debtor and ledger,
    ''' each made of a companion CheckBox, a MyComboBox and a Show Button.
    ''' </summary>
    Friend WithEvents DebCredGrootTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents Grid_debcredgroot As System.Windows.Controls.Grid
    Friend WithEvents CreditorJobNumberComboBoxCheckBox As CheckBox
    Friend WithEvents CreditorJobNumberComboBox As MyComboBox
    Friend WithEvents ShowCreditorJobNumberSettings As Button
    Friend WithEvents DebtorJobNumberComboBoxCheckBox As CheckBox
    Friend WithEvents DebtorJobNumberComboBox As MyComboBox
    Friend WithEvents ShowDebtorJobNumberSettings As Button
    Friend WithEvents LedgerJobNumberComboBoxCheckBox As CheckBox
    Friend WithEvents LedgerJobNumberComboBox As MyComboBox
    Friend WithEvents ShowLedgerJobNumberSettings As Button


    Friend WithEvents WorkflowTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents GridWorkflow As System.Windows.Controls.Grid
    ''' <summary>
    ''' The Global. prefix starts name lookup at the root namespace, so
    ''' Global.System.Windows.Controls.CheckBox is the same type as the CheckBox used elsewhere in
    ''' this class. Mixing both spellings changes nothing at run time.
    ''' </summary>
    Friend WithEvents WorkflowMaxDaysTextBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents WorkflowMaxDaysTextBox As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents WorkflowOverruleStatusCheckBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents WorkflowOverruleStatusCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents EditInvoiceInKingCheckBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents EditInvoiceInKingCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents EditApproversInDashboardCheckBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents EditApproversInDashboardCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents RequireMinimumOneApproverCheckBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents RequireMinimumOneApproverCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents ShowWorkflowRemarksCheckBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents ShowWorkflowRemarksCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents AllowedToForwardInvoiceCheckBoxCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents AllowedToForwardInvoiceCheckBox As Global.System.Windows.Controls.CheckBox
    Friend WithEvents WorkflowCommentRequiredComboBoxCheckBox As Global.System.Windows.Controls.CheckBox
    ''' <summary>
    ''' WorkflowCommentRequiredComboBox is a standard WPF ComboBox among otherwise CheckBox and
    ''' TextEdit settings on this tab.
    ''' </summary>
    Friend WithEvents WorkflowCommentRequiredComboBox As Global.System.Windows.Controls.ComboBox
    Friend WithEvents WorkflowKeepBlockWhenApprovedCheckBoxCheckBox As CheckBox
    Friend WithEvents WorkflowKeepBlockWhenApprovedCheckBox As CheckBox

    Friend WithEvents ApproverCanAccessDashboardCheckBoxCheckBox As CheckBox
    Friend WithEvents ApproverCanAccessDashboardCheckBox As CheckBox

    Friend WithEvents EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox As CheckBox
    ''' <summary>
    ''' This setting's name ends in CheckBoxC, not CheckBox, while its companion above ends in
    ''' CheckBoxCheckBox. References must use the names exactly as declared, and the location triple
    ''' after it follows the usual shape.
    ''' </summary>
    Friend WithEvents EnableWorkflowTemporaryPDFLocationCheckBoxC As CheckBox
    Friend WithEvents WorkflowTemporaryPDFLocationTextBoxCheckBox As CheckBox
    Friend WithEvents WorkflowTemporaryPDFLocationTextBox As TextEdit
    Friend WithEvents SelectLocatieWorkflowTemporaryPDFLocation As Button

    ''' <summary>
    ''' PortalTab and its GridPortal layout contain a single location triple for the invoice hot
    ''' folder.
    ''' </summary>
    Friend WithEvents PortalTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents GridPortal As System.Windows.Controls.Grid
    Friend WithEvents PortalInvoiceHotFolderLocationTextBoxCheckBox As CheckBox
    Friend WithEvents PortalInvoiceHotFolderLocationTextBox As TextEdit
    Friend WithEvents SelectPortalInvoiceHotFolderLocation As Button



    ''' <summary>
    ''' These chk fields use DevExpress CheckEdit rather than WPF CheckBox, so they expose
    ''' CheckEdit's members. They are interleaved with GridColumn fields ending in _db, and
    ''' WorkflowapproverapprovergroupColumn_db is the one column without a chk field after it.
    ''' </summary>
    Friend WithEvents chkAccessAdministration As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents chkExportToKing As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents chkDeleteInvoice As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents chkCreateCreditor As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents chkOwnInvoicesOnly As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents EditInvoiceApproverListColumn_db As DevExpress.Xpf.Grid.GridColumn
    Friend WithEvents chkEditInvoiceApproverList As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents ManageWorkflowColumn_db As DevExpress.Xpf.Grid.GridColumn
    Friend WithEvents chkManageWorkflow As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents DeleteApproveInvoicesColumn_db As DevExpress.Xpf.Grid.GridColumn
    Friend WithEvents chkDeleteApproveInvoices As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents WorkflowapproverColumn_db As DevExpress.Xpf.Grid.GridColumn
    Friend WithEvents chkWorkflowApprover As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents WorkflowapproverapprovergroupColumn_db As DevExpress.Xpf.Grid.GridColumn

    ''' <summary>
    ''' The next two tabs hold CustomDev_ prefixed settings, each a TextEdit with a companion
    ''' CheckBox, laid out in grids named Grid2111 and Grid211112.
    ''' </summary>
    Friend WithEvents ZENNEDEXTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents Grid2111 As System.Windows.Controls.Grid

    Friend WithEvents CustomDev_XMLLocation1TextBoxCheckBox As CheckBox
    Friend WithEvents CustomDev_XMLLocation1TextBox As TextEdit
    Friend WithEvents CustomDev_PDFLocation1TextBoxCheckBox As CheckBox
    Friend WithEvents CustomDev_PDFLocation1TextBox As TextEdit

    Friend WithEvents PridevikTab As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents Grid211112 As System.Windows.Controls.Grid

    Friend WithEvents CustomDev_AdmiCodeTextBoxCheckBox As CheckBox
    Friend WithEvents CustomDev_AdmiCodeTextBox As TextEdit
    Friend WithEvents CustomDev_VRBuyingLedgerNumberTextBoxCheckBox As CheckBox
    Friend WithEvents CustomDev_VRBuyingLedgerNumberTextBox As TextEdit

    ''' <summary>
    ''' These two buttons close the edit panel's field list. Like the list buttons, they are
    ''' WithEvents, so their Click events can be bound with Handles elsewhere in the class.
    ''' </summary>
    Friend WithEvents BackToConfigurationButton As System.Windows.Controls.Button
    Friend WithEvents SaveConfigurationButton As System.Windows.Controls.Button



#End Region
End Class
