Option Strict On
Option Explicit On


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class ConfigUsers
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector
    
    '''<summary>
    '''EditPassword naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents EditPassword As DevExpress.Xpf.WindowsUI.WinUIDialogService
    
    '''<summary>
    '''NewApproverGroup naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents NewApproverGroup As DevExpress.Xpf.WindowsUI.WinUIDialogService
    
    '''<summary>
    '''UserGrid1 naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents UserGrid1 As System.Windows.Controls.Grid
    
    '''<summary>
    '''UserGrid naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents UserGrid As DevExpress.Xpf.Grid.GridControl
    
    '''<summary>
    '''UserTableView naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents UserTableView As DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''PortalCustomerColumn naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents PortalCustomerColumn As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''NewUserButton naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents NewUserButton As System.Windows.Controls.Button
    
    '''<summary>
    '''EditUserButton naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents EditUserButton As System.Windows.Controls.Button
    
    '''<summary>
    '''DeleteUserButton naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents DeleteUserButton As System.Windows.Controls.Button
    
    '''<summary>
    '''UserConfigRights naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents UserConfigRights As System.Windows.Controls.Grid
    
    '''<summary>
    '''lblPassword naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblPassword As System.Windows.Controls.Label
    
    '''<summary>
    '''txtUserName naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents txtUserName As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''txtPassword naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents txtPassword As DevExpress.Xpf.Editors.PasswordBoxEdit
    
    '''<summary>
    '''lnkPassword naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lnkPassword As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''linkPassword naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents linkPassword As System.Windows.Documents.Hyperlink
    
    '''<summary>
    '''lblUserEmail_customer naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblUserEmail_customer As System.Windows.Controls.Label
    
    '''<summary>
    '''txtUserEmail_customer naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents txtUserEmail_customer As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''lblUserEmail_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblUserEmail_user As System.Windows.Controls.Label
    
    '''<summary>
    '''txtUserEmail_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents txtUserEmail_user As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''lblUserEmail_user_why naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblUserEmail_user_why As System.Windows.Controls.Label
    
    '''<summary>
    '''chkWorkflowUser_noportal naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkWorkflowUser_noportal As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''lblInvoicePortalSettings naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblInvoicePortalSettings As System.Windows.Controls.Label
    
    '''<summary>
    '''lblAzureADAccount naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblAzureADAccount As System.Windows.Controls.Label
    
    '''<summary>
    '''txtAzureADAccount naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents txtAzureADAccount As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''lblSelectKingconfigPortalCustomer naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents lblSelectKingconfigPortalCustomer As System.Windows.Controls.Label
    
    '''<summary>
    '''cmbSelectKingconfigPortalCustomer naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents cmbSelectKingconfigPortalCustomer As SELVINIA.Views.Extensions.MyComboBox
    
    '''<summary>
    '''chkAllowedLogin naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkAllowedLogin As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''chkAdminRights naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkAdminRights As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''chkWorkflowUser naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkWorkflowUser As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''chkPortalCustomer naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkPortalCustomer As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''dgvUserConfigRights naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents dgvUserConfigRights As DevExpress.Xpf.Grid.GridControl
    
    '''<summary>
    '''UserConfigTable naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents UserConfigTable As DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''chkAccessAdministration_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkAccessAdministration_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''chkExportToKing_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkExportToKing_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''chkDeleteInvoice_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkDeleteInvoice_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''chkCreateCreditor_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkCreateCreditor_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''chkOwnInvoicesOnly_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkOwnInvoicesOnly_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''EditInvoiceApproverListColumn naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents EditInvoiceApproverListColumn As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''chkEditInvoiceApproverList_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkEditInvoiceApproverList_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''ManageworkflowColumn naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents ManageworkflowColumn As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''chkManageWorkflow_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkManageWorkflow_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''DeleteApproveInvoicesColumn naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents DeleteApproveInvoicesColumn As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''chkDeleteApproveInvoices_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkDeleteApproveInvoices_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''WorkflowapproverColumn naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents WorkflowapproverColumn As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''chkWorkflowApprover_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents chkWorkflowApprover_user As DevExpress.Xpf.Editors.CheckEdit
    
    '''<summary>
    '''WorkflowapproverapprovergroupColumn_user naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents WorkflowapproverapprovergroupColumn_user As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''dgvUserEditRights naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents dgvUserEditRights As DevExpress.Xpf.Grid.GridColumn
    
    '''<summary>
    '''BackToUsersListButton naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents BackToUsersListButton As System.Windows.Controls.Button
    
    '''<summary>
    '''SaveUserAccessButton naam veld.
    '''</summary>
    '''<remarks>
    '''Automatisch gegenereerd veld.
    '''Om te wijzigen moet de bestandsdeclaratie naar het code-achter-bestand worden verplaatst.
    '''</remarks>
    Friend WithEvents SaveUserAccessButton As System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent methode werd automatisch gegenereerd en kan niet worden gebruikt om de initialisatie te sturen
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/Factuur2King2.0;component/view/configusers.xaml", System.UriKind.Relative)
        
        #If  Not _WINDOWS_PHONE_APP
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        #End If
        
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.EditPassword = CType(target,DevExpress.Xpf.WindowsUI.WinUIDialogService)
            Return
        End If
        If (connectionId = 2) Then
            Me.NewApproverGroup = CType(target,DevExpress.Xpf.WindowsUI.WinUIDialogService)
            Return
        End If
        If (connectionId = 3) Then
            Me.UserGrid1 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.UserGrid = CType(target,DevExpress.Xpf.Grid.GridControl)
            Return
        End If
        If (connectionId = 5) Then
            Me.UserTableView = CType(target,DevExpress.Xpf.Grid.TableView)
            Return
        End If
        If (connectionId = 6) Then
            Me.PortalCustomerColumn = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 7) Then
            Me.NewUserButton = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",28)
            AddHandler Me.NewUserButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.NewUserButton_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 8) Then
            Me.EditUserButton = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",30)
            AddHandler Me.EditUserButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.EditUserButton_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 9) Then
            Me.DeleteUserButton = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",31)
            AddHandler Me.DeleteUserButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.DeleteUserButton_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 10) Then
            Me.UserConfigRights = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 11) Then
            Me.lblPassword = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 12) Then
            Me.txtUserName = CType(target,DevExpress.Xpf.Editors.TextEdit)
            Return
        End If
        If (connectionId = 13) Then
            Me.txtPassword = CType(target,DevExpress.Xpf.Editors.PasswordBoxEdit)
            Return
        End If
        If (connectionId = 14) Then
            Me.lnkPassword = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 15) Then
            Me.linkPassword = CType(target,System.Windows.Documents.Hyperlink)
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",41)
            AddHandler Me.linkPassword.Click, New System.Windows.RoutedEventHandler(AddressOf Me.EditPasswordCommand_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 16) Then
            Me.lblUserEmail_customer = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 17) Then
            Me.txtUserEmail_customer = CType(target,DevExpress.Xpf.Editors.TextEdit)
            Return
        End If
        If (connectionId = 18) Then
            Me.lblUserEmail_user = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 19) Then
            Me.txtUserEmail_user = CType(target,DevExpress.Xpf.Editors.TextEdit)
            Return
        End If
        If (connectionId = 20) Then
            Me.lblUserEmail_user_why = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 21) Then
            Me.chkWorkflowUser_noportal = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 22) Then
            Me.lblInvoicePortalSettings = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 23) Then
            Me.lblAzureADAccount = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 24) Then
            Me.txtAzureADAccount = CType(target,DevExpress.Xpf.Editors.TextEdit)
            Return
        End If
        If (connectionId = 25) Then
            Me.lblSelectKingconfigPortalCustomer = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 26) Then
            Me.cmbSelectKingconfigPortalCustomer = CType(target,SELVINIA.Views.Extensions.MyComboBox)
            Return
        End If
        If (connectionId = 27) Then
            Me.chkAllowedLogin = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 28) Then
            Me.chkAdminRights = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 29) Then
            Me.chkWorkflowUser = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.chkPortalCustomer = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 31) Then
            Me.dgvUserConfigRights = CType(target,DevExpress.Xpf.Grid.GridControl)
            Return
        End If
        If (connectionId = 32) Then
            Me.UserConfigTable = CType(target,DevExpress.Xpf.Grid.TableView)
            AddHandler Me.UserConfigTable.CellValueChanging, New DevExpress.Xpf.Grid.CellValueChangedEventHandler(AddressOf Me.UserConfigTable_CellValueChanging)
            Return
        End If
        If (connectionId = 33) Then
            Me.chkAccessAdministration_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 34) Then
            Me.chkExportToKing_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 35) Then
            Me.chkDeleteInvoice_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 36) Then
            Me.chkCreateCreditor_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 37) Then
            Me.chkOwnInvoicesOnly_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 38) Then
            Me.EditInvoiceApproverListColumn = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 39) Then
            Me.chkEditInvoiceApproverList_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 40) Then
            Me.ManageworkflowColumn = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 41) Then
            Me.chkManageWorkflow_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 42) Then
            Me.DeleteApproveInvoicesColumn = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 43) Then
            Me.chkDeleteApproveInvoices_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 44) Then
            Me.WorkflowapproverColumn = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 45) Then
            Me.chkWorkflowApprover_user = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 46) Then
            Me.WorkflowapproverapprovergroupColumn_user = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 49) Then
            Me.dgvUserEditRights = CType(target,DevExpress.Xpf.Grid.GridColumn)
            Return
        End If
        If (connectionId = 50) Then
            Me.BackToUsersListButton = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",332)
            AddHandler Me.BackToUsersListButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BackToUsersListButton_Click)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 51) Then
            Me.SaveUserAccessButton = CType(target,System.Windows.Controls.Button)
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",345)
            AddHandler Me.SaveUserAccessButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.SaveUserAccessButton_Click)
            
            #End ExternalSource
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IStyleConnector.Connect
        If (connectionId = 47) Then
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",169)
            AddHandler CType(target,DevExpress.Xpf.Grid.LookUp.LookUpEdit).ProcessNewValue, New DevExpress.Xpf.Editors.ProcessNewValueEventHandler(AddressOf Me.MyComboBox_ProcessNewValue)
            
            #End ExternalSource
        End If
        If (connectionId = 48) Then
            
            #ExternalSource("..\..\View\ConfigUsers.xaml",175)
            AddHandler CType(target,System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.RemoveApproverGroup_Click)
            
            #End ExternalSource
        End If
    End Sub
End Class
