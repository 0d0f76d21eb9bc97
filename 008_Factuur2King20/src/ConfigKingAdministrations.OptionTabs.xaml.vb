' Drives the edit view for per-administration configuration: a double click on the grid opens the
' editor, version and license flags decide which option check boxes are visible, and each option
' check box shows or hides its matching tab in ConfigTabs. When ConfigTabs becomes visible, the
' whole tab set is rebuilt from the version, the custom-development switches, the license and the
' current check box states, and then the first tab is selected. The shared cancelselectionchange
' flag is raised around most tab show and hide calls, so ConfigTabs_SelectionChanging cancels any
' selection change those calls cause. Context menu handlers insert fixed placeholders such as
' <zoekcode> at the caret of the text field the menu was opened on. The back button saves when
' needed and returns to a reloaded grid.
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Controls
Imports SELVINIA.Common
Imports SELVINIA

Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' While True, ConfigTabs_SelectionChanging cancels every tab selection change. Callers set it
    ''' just before ShowTabItem or HideTabItem and clear it right after; if it stayed True, the tab
    ''' control would stay locked on its current tab.
    ''' </summary>
    Private cancelselectionchange As Boolean = False
    Private unloadedHandled As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows both MU-only option rows, new relations and workflow, each as a check box together
    ''' with its ...CheckBoxCheckBox element, so the two parts of a row always change together.
    ''' </summary>
    Private Sub EnableDefaultMUOptions()
        AllowNewRelationsCheckBoxCheckBox.Visibility = Visibility.Visible
        AllowNewRelationsCheckBox.Visibility = Visibility.Visible

        EnableWorkflowCheckBoxCheckBox.Visibility = Visibility.Visible
        EnableWorkflowCheckBox.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Uses Collapsed rather than Hidden, so in the SU version these rows take up no layout space.
    ''' </summary>
    Private Sub DisableDefaultMUOptions()
        AllowNewRelationsCheckBoxCheckBox.Visibility = Visibility.Collapsed
        AllowNewRelationsCheckBox.Visibility = Visibility.Collapsed

        EnableWorkflowCheckBoxCheckBox.Visibility = Visibility.Collapsed
        EnableWorkflowCheckBox.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Sets the visibility of every option row from the version and license singletons, one license
    ''' flag per feature row. Only visibility changes, never IsChecked, so a checked box whose
    ''' license is missing stays checked but collapsed; ConfigTabs_IsVisibleChanged still tests the
    ''' license before showing that row's tab.
    ''' </summary>
    Private Sub EnableOptionsBasedOnlicense()
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
            EnableDefaultMUOptions()
        Else
            'su version
            DisableDefaultMUOptions()
        End If

        If Singletons.SELVINIALicense.Instance.SalesInvoicesLicense Then
            ProcessSalesInvoicesCheckBoxCheckBox.Visibility = Visibility.Visible
            ProcessSalesInvoicesCheckBox.Visibility = Visibility.Visible
        Else
            ProcessSalesInvoicesCheckBoxCheckBox.Visibility = Visibility.Collapsed
            ProcessSalesInvoicesCheckBox.Visibility = Visibility.Collapsed
        End If

        If Singletons.SELVINIALicense.Instance.PaymentDiscountLicense Then
            ProcessPaymentDiscountsCheckBoxCheckBox.Visibility = Visibility.Visible
            ProcessPaymentDiscountsCheckBox.Visibility = Visibility.Visible
        Else
            ProcessPaymentDiscountsCheckBoxCheckBox.Visibility = Visibility.Collapsed
            ProcessPaymentDiscountsCheckBox.Visibility = Visibility.Collapsed
        End If


        If Singletons.SELVINIALicense.Instance.GAccountLicense Then
            ProcessGAccountsCheckBoxCheckBox.Visibility = Visibility.Visible
            ProcessGAccountsCheckBox.Visibility = Visibility.Visible
        Else
            ProcessGAccountsCheckBoxCheckBox.Visibility = Visibility.Collapsed
            ProcessGAccountsCheckBox.Visibility = Visibility.Collapsed
        End If


        If Singletons.SELVINIALicense.Instance.UBLInvoiceLicense Then
            ProcessUBLInvoicesCheckBoxCheckBox.Visibility = Visibility.Visible
            ProcessUBLInvoicesCheckBox.Visibility = Visibility.Visible
        Else
            ProcessUBLInvoicesCheckBoxCheckBox.Visibility = Visibility.Collapsed
            ProcessUBLInvoicesCheckBox.Visibility = Visibility.Collapsed
        End If


        If Singletons.SELVINIALicense.Instance.WarehouseReceiptMatchingLicense Then
            EnableOrderMatchingCheckBoxCheckBox.Visibility = Visibility.Visible
            EnableOrderMatchingCheckBox.Visibility = Visibility.Visible
        Else
            EnableOrderMatchingCheckBoxCheckBox.Visibility = Visibility.Collapsed
            EnableOrderMatchingCheckBox.Visibility = Visibility.Collapsed
        End If


        If Singletons.SELVINIALicense.Instance.LedgermatchingLicense Then
            EnableLedgerMatchingCheckBoxCheckBox.Visibility = Visibility.Visible
            EnableLedgerMatchingCheckBox.Visibility = Visibility.Visible
        Else
            EnableLedgerMatchingCheckBoxCheckBox.Visibility = Visibility.Collapsed
            EnableLedgerMatchingCheckBox.Visibility = Visibility.Collapsed
        End If


        If Singletons.SELVINIALicense.Instance.ProjectMutationsLicense Then
            EnableProjectMutationsCheckBoxCheckBox.Visibility = Visibility.Visible
            EnableProjectMutationsCheckBox.Visibility = Visibility.Visible
        Else
            EnableProjectMutationsCheckBoxCheckBox.Visibility = Visibility.Collapsed
            EnableProjectMutationsCheckBox.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Marking the double click as handled stops it from routing any further, so handlers later on
    ''' the route do not receive it.
    ''' </summary>
    Private Sub GroupRow_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Opens the editor. The view model's edit command runs only when CanExecute allows it, but the
    ''' panel switch below happens either way.
    ''' </summary>
    Private Sub KingConfigGrid_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles KingConfigGrid.MouseDoubleClick
        'when double clicking on the grid, the edit panel must be displayed
        If CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).EditConfigurationCommand.CanExecute(Nothing) Then CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).EditConfigurationCommand.Execute(Nothing)

        ' These detail panels are collapsed on every open, so panels expanded in an earlier edit
        ' session start closed again.
        DiversenVelden.Visibility = Visibility.Collapsed
        DiversenVelden2.Visibility = Visibility.Collapsed
        DiversenVeldenProjects.Visibility = Visibility.Collapsed
        InvoiceSharingVelden.Visibility = Visibility.Collapsed
        go2UBLVelden.Visibility = Visibility.Collapsed

        ' Option rows are refreshed from the license on each open, so a license change shows up
        ' the next time a row is edited.
        EnableOptionsBasedOnlicense()
        ' Hidden, not Collapsed, keeps the grid's layout space reserved while the editor is shown.
        Grid1.Visibility = Visibility.Hidden
        EditConfiguration.Visibility = Visibility.Visible

        ' Puts the editor on its first tab, whichever tab was open last time.
        ConfigTabs.SelectFirst()
    End Sub

    Private Sub ProcessSalesInvoicesCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessSalesInvoicesCheckBox.Checked

        ' No license test here; without SalesInvoicesLicense the box is collapsed by
        ' EnableOptionsBasedOnlicense, so the user cannot check it.
        cancelselectionchange = True
        ConfigTabs.ShowTabItem(VerkoopfacturenTab, True)
        cancelselectionchange = False

    End Sub

    ''' <summary>
    ''' This is the only Unchecked handler here that hides its tab without raising
    ''' cancelselectionchange, so a selection change caused by hiding VerkoopfacturenTab is allowed
    ''' to go through.
    ''' </summary>
    Private Sub ProcessSalesInvoicesCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessSalesInvoicesCheckBox.Unchecked
        ConfigTabs.HideTabItem(VerkoopfacturenTab, True)
    End Sub

    Private Sub ProcessPaymentDiscountsCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessPaymentDiscountsCheckBox.Checked
        ' The tab appears only with PaymentDiscountLicense; without it, checking the box changes
        ' no tabs.
        If Singletons.SELVINIALicense.Instance.PaymentDiscountLicense Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(PaymentDiscountTab, True)
            cancelselectionchange = False
        End If
    End Sub


    Private Sub ProcessPaymentDiscountsCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessPaymentDiscountsCheckBox.Unchecked
        ' Hiding needs no license test, so the tab goes away whether or not the feature is
        ' licensed.
        cancelselectionchange = True
        ConfigTabs.HideTabItem(PaymentDiscountTab, True)
        cancelselectionchange = False
    End Sub

    Private Sub ProcessGAccountsCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessGAccountsCheckBox.Checked
        ' Same pattern as payment discounts: GAccountTab is shown only with GAccountLicense.
        If Singletons.SELVINIALicense.Instance.GAccountLicense Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(GAccountTab, True)
            cancelselectionchange = False
        End If
    End Sub

    Private Sub ProcessGAccountsCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessGAccountsCheckBox.Unchecked
        cancelselectionchange = True
        ConfigTabs.HideTabItem(GAccountTab, True)
        cancelselectionchange = False
    End Sub

    Private Sub ProcessUBLInvoicesCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessUBLInvoicesCheckBox.Checked

        ' UBLTab is shown only with UBLInvoiceLicense.
        If Singletons.SELVINIALicense.Instance.UBLInvoiceLicense Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(UBLTab, True)
            cancelselectionchange = False
        End If
    End Sub

    Private Sub ProcessUBLInvoicesCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProcessUBLInvoicesCheckBox.Unchecked

        cancelselectionchange = True
        ConfigTabs.HideTabItem(UBLTab, True)
        cancelselectionchange = False

    End Sub

    Private Sub AllowNewRelationsCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AllowNewRelationsCheckBox.Checked

        ' DebCredGrootTab is shown only in the MU version. In SU the box is collapsed by
        ' DisableDefaultMUOptions, and this handler does nothing there.
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(DebCredGrootTab, True)
            cancelselectionchange = False
        End If


    End Sub

    Private Sub AllowNewRelationsCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AllowNewRelationsCheckBox.Unchecked

        ' Hiding is also limited to MU. In SU this tab is hidden by ConfigTabs_IsVisibleChanged
        ' instead.
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
            cancelselectionchange = True
            ConfigTabs.HideTabItem(DebCredGrootTab, True)
            cancelselectionchange = False
        End If
    End Sub

    Private Sub EnableLedgerMatchingCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableLedgerMatchingCheckBox.Checked
        ' The test here is the MU version, not LedgermatchingLicense; the license only decides
        ' whether the box is visible. The matching Unchecked handler hides AccountsTab in every
        ' version.
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(AccountsTab, True)
            cancelselectionchange = False
        End If
    End Sub

    Private Sub EnableLedgerMatchingCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableLedgerMatchingCheckBox.Unchecked

        cancelselectionchange = True
        ConfigTabs.HideTabItem(AccountsTab, True)
        cancelselectionchange = False
    End Sub

    Private Sub EnableProjectMutationsCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableProjectMutationsCheckBox.Checked
        ' As with ledger matching, the MU version decides here, and ProjectMutationsLicense only
        ' decides whether the box is visible.
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(ProjectsTab, True)
            cancelselectionchange = False
        End If
    End Sub

    Private Sub EnableProjectMutationsCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableProjectMutationsCheckBox.Unchecked
        cancelselectionchange = True
        ConfigTabs.HideTabItem(ProjectsTab, True)
        cancelselectionchange = False
    End Sub

    Private Sub EnableOrderMatchingCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableOrderMatchingCheckBox.Unchecked
        ' Hides WarehouseTab with no version or license test.
        cancelselectionchange = True
        ConfigTabs.HideTabItem(WarehouseTab, True)
        cancelselectionchange = False
    End Sub

    Private Sub EnableOrderMatchingCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableOrderMatchingCheckBox.Checked
        ' Showing WarehouseTab needs the MU version; WarehouseReceiptMatchingLicense only controls
        ' the box's visibility.
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
            cancelselectionchange = True
            ConfigTabs.ShowTabItem(WarehouseTab, True)
            cancelselectionchange = False
        End If
    End Sub

    Private Sub EnableWorkflowCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableWorkflowCheckBox.Checked
        ' Shows WorkflowTab and, depending on the portal setting, PortalTab, and reveals the five
        ' workflow columns. In the SU version nothing changes.
        Try
            If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
                cancelselectionchange = True
                ConfigTabs.ShowTabItem(WorkflowTab, True)

                ' PortalTab follows IsOnlinePortalEnabled each time workflow is switched on: shown
                ' when it returns True, hidden otherwise.
                If IsOnlinePortalEnabled() Then
                    ConfigTabs.ShowTabItem(PortalTab, True)
                Else
                    ConfigTabs.HideTabItem(PortalTab, True)
                End If
                WorkflowapproverColumn_db.Visible = True
                WorkflowapproverapprovergroupColumn_db.Visible = True
                ManageWorkflowColumn_db.Visible = True
                DeleteApproveInvoicesColumn_db.Visible = True
                EditInvoiceApproverListColumn_db.Visible = True

                cancelselectionchange = False
            End If
        Catch ex As Exception

        Finally
            ' The Finally clears the flag even when a call above throws, because the empty Catch
            ' swallows the exception and a flag left True would cancel every later tab selection.
            cancelselectionchange = False
        End Try

    End Sub

    Private Sub EnableWorkflowCheckBox_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableWorkflowCheckBox.Unchecked
        ' Hides the workflow tab and the five workflow columns, but leaves PortalTab available
        ' when the portal is enabled. No cancel flag is raised here.
        If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then

            ConfigTabs.HideTabItem(WorkflowTab, True)

            If IsOnlinePortalEnabled() Then
                ' Shows PortalTab only if it is not already visible, so an open portal tab is left
                ' as it is when workflow is switched off.
                If Not PortalTab.IsVisible Then ConfigTabs.ShowTabItem(PortalTab, True)
            Else
                ConfigTabs.HideTabItem(PortalTab, True)
            End If

            WorkflowapproverColumn_db.Visible = False
            WorkflowapproverapprovergroupColumn_db.Visible = False
            ManageWorkflowColumn_db.Visible = False
            DeleteApproveInvoicesColumn_db.Visible = False
            EditInvoiceApproverListColumn_db.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Does work only when ConfigTabs becomes visible (NewValue True); becoming hidden does
    ''' nothing. The steps run in order: version defaults, version-specific tabs, reset of the
    ''' feature tabs, re-showing per check box and license, the DEFAULT rule, then selecting the
    ''' first tab. Later steps can undo earlier ones. For example, SU hides AccountsTab first, yet
    ''' the ledger matching step below shows it again when that box is checked and
    ''' LedgermatchingLicense is set.
    ''' </summary>
    Private Sub ConfigTabs_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles ConfigTabs.IsVisibleChanged

        If CBool(e.NewValue) Then
            Try
                'default options
                If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
                    EnableDefaultMUOptions()
                Else
                    'su version
                    'niet beschikbare opties verbergen
                    DisableDefaultMUOptions()
                End If

                'eerst voor de versie en of pakket tabs verbergen die niet aktief zijn
                If Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.SU Then
                    ' SU hides every MU-only tab, including RechtenTab and both custom-development
                    ' tabs; the workflow and portal tabs stay hidden because their SU check box is
                    ' collapsed.
                    ConfigTabs.HideTabItem(WorkflowTab, True)
                    ConfigTabs.HideTabItem(PortalTab, True)
                    ConfigTabs.HideTabItem(DebCredGrootTab, True)
                    ConfigTabs.HideTabItem(RechtenTab, True)
                    ConfigTabs.HideTabItem(ZENNEDEXTab, True)
                    ConfigTabs.HideTabItem(PridevikTab, True)
                    ConfigTabs.HideTabItem(AccountsTab, True)
                    ConfigTabs.HideTabItem(ProjectsTab, True)
                    ConfigTabs.HideTabItem(WarehouseTab, True)
                ElseIf Singletons.SELVINIAVersion.Instance.Type = Enums.Enums.SELVINIAType.MU Then
                    ' RechtenTab shown here can be hidden again by the DEFAULT check near the end,
                    ' which runs later and so takes precedence.
                    ConfigTabs.ShowTabItem(RechtenTab, True)

                    ' The workflow and portal tabs follow the check box state at the moment the
                    ' tabs appear, not only its Checked events. GetValueOrDefault treats an
                    ' indeterminate (Nothing) state as unchecked.
                    If EnableWorkflowCheckBox.IsChecked.GetValueOrDefault() Then
                        cancelselectionchange = True 'disable selection of tabs
                        ConfigTabs.ShowTabItem(WorkflowTab, True)
                        If IsOnlinePortalEnabled() Then
                            ConfigTabs.ShowTabItem(PortalTab, True)
                        Else
                            ConfigTabs.HideTabItem(PortalTab, True)
                        End If
                        cancelselectionchange = False
                    End If

                    ' Each custom-development tab follows its own switch on CustomDevSingleton and
                    ' is explicitly hidden when the switch is off, so a tab left over from an
                    ' earlier display cannot remain.
                    If Singletons.CustomDevSingleton.Instance.IsJaguarCustomDevActive() Then
                        ConfigTabs.ShowTabItem(ZENNEDEXTab, True)
                    Else
                        ConfigTabs.HideTabItem(ZENNEDEXTab, True)
                    End If

                    If Singletons.CustomDevSingleton.Instance.IsPrideVikCustomDevActive() Then
                        ConfigTabs.ShowTabItem(PridevikTab, True)
                    Else
                        ConfigTabs.HideTabItem(PridevikTab, True)
                    End If
                End If

                'default everything is not visible
                cancelselectionchange = True
                ' All seven feature tabs are hidden first, so the checks below only need to show
                ' tabs, and none stays visible from a previous configuration.
                ConfigTabs.HideTabItem(VerkoopfacturenTab, True)
                ConfigTabs.HideTabItem(PaymentDiscountTab, True)
                ConfigTabs.HideTabItem(GAccountTab, True)
                ConfigTabs.HideTabItem(UBLTab, True)

                ConfigTabs.HideTabItem(AccountsTab, True)
                ConfigTabs.HideTabItem(ProjectsTab, True)
                ConfigTabs.HideTabItem(WarehouseTab, True)
                cancelselectionchange = False

                'sales
                If ProcessSalesInvoicesCheckBox.IsChecked.GetValueOrDefault() OrElse ProcessSalesInvoicesCheckBox.IsChecked Is Nothing Then
                    ' The outer test passes for True or Nothing, and this inner test rejects
                    ' Nothing, so the tab is shown only when IsChecked is True and the license is
                    ' set. Worked cases: Nothing gives outer True and inner False, so the tab
                    ' stays hidden; False fails the outer test and the tab stays hidden; True with
                    ' SalesInvoicesLicense shows it.
                    If Singletons.SELVINIALicense.Instance.SalesInvoicesLicense AndAlso ProcessSalesInvoicesCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(VerkoopfacturenTab, True)
                        cancelselectionchange = False
                    End If
                End If


                'payment discount
                If ProcessPaymentDiscountsCheckBox.IsChecked.GetValueOrDefault() OrElse ProcessPaymentDiscountsCheckBox.IsChecked Is Nothing Then
                    ' Same True-only rule as for sales, here with PaymentDiscountLicense.
                    If Singletons.SELVINIALicense.Instance.PaymentDiscountLicense AndAlso ProcessPaymentDiscountsCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(PaymentDiscountTab, True)
                        cancelselectionchange = False
                    End If
                End If

                'gaccount
                If ProcessGAccountsCheckBox.IsChecked.GetValueOrDefault() OrElse ProcessGAccountsCheckBox.IsChecked Is Nothing Then
                    ' Same True-only rule, here with GAccountLicense.
                    If Singletons.SELVINIALicense.Instance.GAccountLicense AndAlso ProcessGAccountsCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(GAccountTab, True)
                        cancelselectionchange = False
                    End If
                End If


                'UBL
                If ProcessUBLInvoicesCheckBox.IsChecked.GetValueOrDefault() OrElse ProcessUBLInvoicesCheckBox.IsChecked Is Nothing Then
                    ' Same True-only rule, here with UBLInvoiceLicense.
                    If Singletons.SELVINIALicense.Instance.UBLInvoiceLicense AndAlso ProcessUBLInvoicesCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(UBLTab, True)
                        cancelselectionchange = False
                    End If
                End If

                'warehouse
                If EnableOrderMatchingCheckBox.IsChecked.GetValueOrDefault() OrElse EnableOrderMatchingCheckBox.IsChecked Is Nothing Then
                    ' Here WarehouseTab depends on WarehouseReceiptMatchingLicense and not on the
                    ' MU version, while EnableOrderMatchingCheckBox_Checked requires MU.
                    If Singletons.SELVINIALicense.Instance.WarehouseReceiptMatchingLicense AndAlso EnableOrderMatchingCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(WarehouseTab, True)
                        cancelselectionchange = False
                    End If
                End If

                'ledgermatching
                If EnableLedgerMatchingCheckBox.IsChecked.GetValueOrDefault() OrElse EnableLedgerMatchingCheckBox.IsChecked Is Nothing Then
                    ' AccountsTab depends on LedgermatchingLicense here, while
                    ' EnableLedgerMatchingCheckBox_Checked tests the MU version instead.
                    If Singletons.SELVINIALicense.Instance.LedgermatchingLicense AndAlso EnableLedgerMatchingCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(AccountsTab, True)
                        cancelselectionchange = False
                    End If
                End If

                'ProjectMutations
                If EnableProjectMutationsCheckBox.IsChecked.GetValueOrDefault() OrElse EnableProjectMutationsCheckBox.IsChecked Is Nothing Then
                    ' ProjectsTab depends on ProjectMutationsLicense here, while
                    ' EnableProjectMutationsCheckBox_Checked tests the MU version.
                    If Singletons.SELVINIALicense.Instance.ProjectMutationsLicense AndAlso EnableProjectMutationsCheckBox.IsChecked IsNot Nothing Then
                        cancelselectionchange = True
                        ConfigTabs.ShowTabItem(ProjectsTab, True)
                        cancelselectionchange = False
                    End If
                End If

                'if default is selected, we should never show rechten tab
                If CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem IsNot Nothing Then
                    ' The rule applies only when the collection view has a current item. If that
                    ' item is not a Model.KingConfig, CType throws and the Catch ends the method
                    ' before SelectFirst.
                    Dim selectedConfig = CType(CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, Model.KingConfig)
                    ' Runs after the MU branch has shown RechtenTab, so for the "DEFAULT"
                    ' administration the hide wins.
                    If selectedConfig.AdministratieCode = "DEFAULT" Then
                        ConfigTabs.HideTabItem(RechtenTab, True)
                    End If
                End If

                ' At this point every block has already reset cancelselectionchange to False, so
                ' this selection is not cancelled.
                ConfigTabs.SelectFirst()
            Catch ex As Exception

            Finally
                ' Clears the flag whichever step threw, so the tab control never stays locked.
                cancelselectionchange = False
            End Try
        End If
    End Sub

    Private Sub ConfigTabs_SelectionChanging(ByVal sender As Object, ByVal e As DevExpress.Xpf.Core.TabControlSelectionChangingEventArgs) Handles ConfigTabs.SelectionChanging
        ' Only cancels; while the flag is False every selection change goes through unchanged.
        If cancelselectionchange = True Then
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' CommandParameter is expected to carry the ContextMenu, and its PlacementTarget is the field
    ''' the menu was opened on. A standard TextBox and a DevExpress TextEdit are handled the same
    ''' way; any other target is left unchanged.
    ''' </summary>
    Private Sub AdministratiecodeMenuItemClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        If mi IsNot Nothing Then
            Dim menu As ContextMenu = CType(mi.CommandParameter, ContextMenu)
            If menu IsNot Nothing Then
                Try
                    'be able to add administratiecode in bookmark field or finame
                    If TypeOf (menu.PlacementTarget) Is TextBox Then
                        Dim tb As TextBox = CType(menu.PlacementTarget, TextBox)
                        Dim tempText = "<administratiecode>"
                        ' Inserts at SelectionStart without replacing any selected text. Example:
                        ' Text "ab" with the caret at 1 becomes "a<administratiecode>b", and the
                        ' caret moves to 1 + 19 = 20, just after the placeholder.
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        ' Assigning Text resets the caret, so it is put back after the inserted
                        ' placeholder.
                        tb.SelectionStart = idx + tempText.Length
                    ElseIf TypeOf (menu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim tb As DevExpress.Xpf.Editors.TextEdit = CType(menu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim tempText = "<administratiecode>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves only when HasConfigBeenEdited reports changes, but MatchKingConfigsToODBC runs on
    ''' every return to the grid, before the grid is reloaded.
    ''' </summary>
    Private Sub BackToConfigurationButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        'if current displayed config has been modified, ask wether or not to save it is saved, ask wether to save
        If CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).HasConfigBeenEdited() Then CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).SaveConfig(True)
        CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).MatchKingConfigsToODBC()
        Grid1.Visibility = Visibility.Visible
        EditConfiguration.Visibility = Visibility.Hidden

        ReloadKingConfigGrid()
    End Sub

    ''' <summary>
    ''' ItemsSource is cleared first because assigning the same collection instance again is not a
    ''' property change and would not refresh the grid. The first item is then selected, or Nothing
    ''' if the collection is empty.
    ''' </summary>
    Private Sub ReloadKingConfigGrid()
        KingConfigGrid.ItemsSource = Nothing
        KingConfigGrid.ItemsSource = CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).KingConfigCollection
        KingConfigGrid.SelectedItem = CType(DataContext, Factuur2King20.ViewModel.ConfigKingAdministrationViewModel).KingConfigCollection.FirstOrDefault()
    End Sub

    ''' <summary>
    ''' Same caret insert as AdministratiecodeMenuItemClick, with "&lt;bedrijfsnaam&gt;". Example:
    ''' empty text with the caret at 0 becomes "&lt;bedrijfsnaam&gt;", with the caret at 14.
    ''' </summary>
    Private Sub BedrijfsnaamMenuItemClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        If mi IsNot Nothing Then
            Dim menu As ContextMenu = CType(mi.CommandParameter, ContextMenu)
            If menu IsNot Nothing Then
                Try
                    If TypeOf (menu.PlacementTarget) Is TextBox Then
                        Dim tb As TextBox = CType(menu.PlacementTarget, TextBox)
                        Dim tempText = "<bedrijfsnaam>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length

                    ElseIf TypeOf (menu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim tb As DevExpress.Xpf.Editors.TextEdit = CType(menu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim tempText = "<bedrijfsnaam>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same caret insert with "&lt;zoekcode&gt;". Example: "x" with the caret at 1 becomes
    ''' "x&lt;zoekcode&gt;", with the caret at 1 + 10 = 11.
    ''' </summary>
    Private Sub ZoekcodeMenuItemClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        If mi IsNot Nothing Then
            Dim menu As ContextMenu = CType(mi.CommandParameter, ContextMenu)
            If menu IsNot Nothing Then
                Try
                    If TypeOf (menu.PlacementTarget) Is TextBox Then
                        Dim tb As TextBox = CType(menu.PlacementTarget, TextBox)
                        Dim tempText = "<zoekcode>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length

                    ElseIf TypeOf (menu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim tb As DevExpress.Xpf.Editors.TextEdit = CType(menu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim tempText = "<zoekcode>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same caret insert with "&lt;boekstukomschrijving&gt;", which moves the caret 22 characters
    ''' forward. Example: caret 3 ends at 25.
    ''' </summary>
    Private Sub BoekstukomschrijvingMenuItemClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        If mi IsNot Nothing Then
            Dim menu As ContextMenu = CType(mi.CommandParameter, ContextMenu)
            If menu IsNot Nothing Then
                If TypeOf (menu.PlacementTarget) Is TextBox Then
                    Dim tb As TextBox = CType(menu.PlacementTarget, TextBox)
                    Dim tempText = "<boekstukomschrijving>"
                    Dim idx = tb.SelectionStart
                    tb.Text = tb.Text.Insert(idx, tempText)
                    tb.SelectionStart = idx + tempText.Length

                ElseIf TypeOf (menu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                    Dim tb As DevExpress.Xpf.Editors.TextEdit = CType(menu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                    Dim tempText = "<boekstukomschrijving>"
                    Dim idx = tb.SelectionStart
                    tb.Text = tb.Text.Insert(idx, tempText)
                    tb.SelectionStart = idx + tempText.Length
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same caret insert with "&lt;crediteurnummer&gt;". Example: "ab" with the caret at 0 becomes
    ''' "&lt;crediteurnummer&gt;ab", with the caret at 17, before "ab".
    ''' </summary>
    Private Sub CrediteurnummerMenuItemClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        If mi IsNot Nothing Then
            Dim menu As ContextMenu = CType(mi.CommandParameter, ContextMenu)
            If menu IsNot Nothing Then
                Try
                    If TypeOf (menu.PlacementTarget) Is TextBox Then
                        Dim tb As TextBox = CType(menu.PlacementTarget, TextBox)
                        Dim tempText = "<crediteurnummer>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length

                    ElseIf TypeOf (menu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim tb As DevExpress.Xpf.Editors.TextEdit = CType(menu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim tempText = "<crediteurnummer>"
                        Dim idx = tb.SelectionStart
                        tb.Text = tb.Text.Insert(idx, tempText)
                        tb.SelectionStart = idx + tempText.Length
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

End Class
