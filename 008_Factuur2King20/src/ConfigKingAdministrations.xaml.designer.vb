Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl
    
    Friend WithEvents PortalSalesInvoiceHotFolderLocationTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PortalSalesInvoiceHotFolderLocationTextBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents SelectPortalSalesInvoiceHotFolderLocation As System.Windows.Controls.Button
    
    Friend WithEvents PortalInternetbankingLocationTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PortalInternetbankingLocationTextBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents SelectPortalInternetbankingLocation As System.Windows.Controls.Button
    
    Friend WithEvents PaymentDiscountTab As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents GridPaymentDiscount As System.Windows.Controls.Grid
    
    Friend WithEvents PaymentDiscountDefaultDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PaymentDiscountDefaultDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents CalcPaymentDiscountOnTaxIncludedCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PaymentCreditReductionDefaultDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PaymentCreditReductionDefaultDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents GAccountTab As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents GridGAccount As System.Windows.Controls.Grid
    
    Friend WithEvents GAccountVRNameComboBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents GAccountVRNameComboBox As SELVINIA.Views.Extensions.MyComboBox
    
    Friend WithEvents GAccountPercentageVRNameComboBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents GAccountPercentageVRNameComboBox As SELVINIA.Views.Extensions.MyComboBox
    
    Friend WithEvents GAccountDefaultDescriptionTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents GAccountDefaultDescriptionTextBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents AccountsTab As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents GridAccounts As System.Windows.Controls.Grid
    
    Friend WithEvents DiversenVeldenProjects As System.Windows.Controls.Label
    
    Friend WithEvents LedgerMatchingLedgernumberTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents LedgerMatchingLedgernumberTextBox As SELVINIA.Views.Extensions.MyComboBox
    
    Friend WithEvents LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents LedgerMatchingLedgernumberSalesInvoiceTextBox As SELVINIA.Views.Extensions.MyComboBox
    
    Friend WithEvents HideReferenceWhenBookingMadeCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents HideReferenceWhenBookingMadeCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents ProjectsTab As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents GridProjects As System.Windows.Controls.Grid
    
    Friend WithEvents ProjecMutationJobNumberComboBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents ProjecMutationJobNumberComboBox As SELVINIA.Views.Extensions.MyComboBox
    
    Friend WithEvents ShowProjecMutationJobNumberSettings As System.Windows.Controls.Button
    
    Friend WithEvents ProjectKingDagboekCodeCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents ProjectKingDagboekCodeTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents WarehouseTab As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents GridWarehouse As System.Windows.Controls.Grid
    
    Friend WithEvents WarehouseKingDagboekCodeCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseKingDagboekCodeTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents WarehouseReceiptMonthsCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseReceiptMonthsTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents WarehouseEnterQuantitiesCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseEnterQuantitiesCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseDifferenceNotAllowedCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseDifferenceNotAllowedCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseDifferenceLimitCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseDifferenceLimitTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents UseWarehouseReceiptDateCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents UseWarehouseReceiptDateCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseReceiptNumberInDescriptionCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents WarehouseReceiptNumberInDescriptionCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PriceDiffLedgerNumberCheckBoxCheckBox As System.Windows.Controls.CheckBox
    
    Friend WithEvents PriceDiffLedgerNumberTextBoxCheckBox As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents RechtenTab As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents Grid21111 As System.Windows.Controls.Grid
    
    Friend WithEvents dgvUserAccessRights As DevExpress.Xpf.Grid.GridControl
    
    Friend WithEvents UserAccessTable As DevExpress.Xpf.Grid.TableView
End Class
