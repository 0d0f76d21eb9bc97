' Runs a user administration screen that swaps between a user list panel (UserGrid1) and an edit
' panel (UserConfigRights) bound to the current item of the view model's EditUserCollectionView.
' The New and Edit handlers first hide every workflow and portal control, then reveal them again
' from IsWorkflowEnabled, IsOnlinePortalEnabled, the license and the selected user's workflow
' flag. The Back and Save handlers call SaveUserConfig and return to the list only when it reports
' success. The rights grid dgvUserConfigRights has one header checkbox per rights column: checking
' one writes 1 or 0 into every visible row while the view model's UserIsEditing flag is set, and
' RefreshUserConfigRightsHeaders recomputes the headers after each cell edit. Every handler casts
' DataContext to ConfigUsersViewModel, so the control only works with that view model attached.
Imports System.Linq
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports SELVINIA.ViewModel
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers
Imports SELVINIA.Enums
Imports Factuur2King20.ViewModel


Partial Public Class ConfigUsers
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Saves the user being edited and returns to the list. The force flag passed to SaveUserConfig
    ''' is True when the edit item is dirty or has ID 0, so a brand-new user is saved even if
    ''' nothing was typed. If the save reports False, the edit panel stays open.
    ''' </summary>
    Private Sub BackToUsersListButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Dim makeitdirty As Boolean = False

        ' The edit view's current item must be a User, because DirectCast fails on any other type.
        ' Or evaluates both operands, so the item is read twice.
        If DirectCast(DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserCollectionView.View.CurrentItem, User).isDirty Or DirectCast(DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserCollectionView.View.CurrentItem, User).ID = 0 Then
            makeitdirty = True
        End If

        If DirectCast(Me.DataContext, ConfigUsersViewModel).SaveUserConfig(makeitdirty) = True Then

            Me.UserConfigRights.Visibility = Visibility.Hidden
            Me.UserGrid1.Visibility = Visibility.Visible

            ' After a successful save, the list is reloaded and UserGrid is bound again, so the
            ' grid shows whatever collection UserCollection holds after the reload. The first user
            ' is selected only if the grid has no selection; for an empty collection
            ' FirstOrDefault gives Nothing and the selection stays empty.
            DirectCast(Me.DataContext, ConfigUsersViewModel).ReloadUsersList()

            Me.UserGrid.ItemsSource = DirectCast(Me.DataContext, ConfigUsersViewModel).UserCollection
            If Me.UserGrid.SelectedItem Is Nothing Then
                Me.UserGrid.SelectedItem = DirectCast(Me.DataContext, ConfigUsersViewModel).UserCollection.FirstOrDefault
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checking the workflow-user box shows the approver columns only when some configuration has
    ''' workflow enabled. The edit-rights grid also needs the enterprise license and the custom-dev
    ''' check. The email hint label is shown even when workflow is off.
    ''' </summary>
    Private Sub chkWorkflowUser_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkWorkflowUser.Checked

        If IsWorkflowEnabled() = True Then
            Me.WorkflowapproverColumn.Visible = True
            Me.WorkflowapproverapprovergroupColumn_user.Visible = True

            If SELVINIALicense.Instance.EnterpriseLicense Then
                If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                    Me.dgvUserEditRights.Visible = True
                End If
            End If

        End If

        lblUserEmail_user_why.Visibility = Visibility.Visible

    End Sub

    ''' <summary>
    ''' Hides the approver columns and the email hint without consulting IsWorkflowEnabled, so
    ''' unchecking always collapses them. The edit-rights grid is touched only under the same
    ''' license and custom-dev condition that could have shown it.
    ''' </summary>
    Private Sub chkWorkflowUser_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkWorkflowUser.Unchecked

        Me.WorkflowapproverColumn.Visible = False
        Me.WorkflowapproverapprovergroupColumn_user.Visible = False


        lblUserEmail_user_why.Visibility = Visibility.Collapsed

        If SELVINIALicense.Instance.EnterpriseLicense Then
            If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                Me.dgvUserEditRights.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as chkWorkflowUser_Checked, but for the checkbox shown when workflow is on without the
    ''' online portal. It leaves lblUserEmail_user_why alone.
    ''' </summary>
    Private Sub chkWorkflowUser_noportal_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkWorkflowUser_noportal.Checked

        If IsWorkflowEnabled() = True Then
            Me.WorkflowapproverColumn.Visible = True
            Me.WorkflowapproverapprovergroupColumn_user.Visible = True

            If SELVINIALicense.Instance.EnterpriseLicense Then
                If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                    Me.dgvUserEditRights.Visible = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirror of chkWorkflowUser_Unchecked for the no-portal checkbox. Here too the email hint
    ''' label is not touched.
    ''' </summary>
    Private Sub chkWorkflowUser_noportal_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkWorkflowUser_noportal.Unchecked

        Me.WorkflowapproverColumn.Visible = False
        Me.WorkflowapproverapprovergroupColumn_user.Visible = False

        If SELVINIALicense.Instance.EnterpriseLicense Then
            If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                Me.dgvUserEditRights.Visible = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Opens the edit panel for a new user. SelectedUserItem is given a placeholder User when
    ''' empty, before CreateNewUser runs. A new user gets the password textbox instead of the
    ''' change-password link.
    ''' </summary>
    Private Sub NewUserButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If DirectCast(Me.DataContext, ConfigUsersViewModel).SelectedUserItem Is Nothing Then
            DirectCast(Me.DataContext, ConfigUsersViewModel).SelectedUserItem = New User
        End If
        DirectCast(Me.DataContext, ConfigUsersViewModel).CreateNewUser()

        lnkPassword.Visibility = Visibility.Hidden
        txtPassword.Visibility = Visibility.Visible
        ' Everything workflow- or portal-related is reset to hidden first, so the later branches
        ' only need to switch on what applies. This way nothing left over from a previously edited
        ' user stays visible.
        chkWorkflowUser.Visibility = Visibility.Collapsed
        chkWorkflowUser_noportal.Visibility = Visibility.Collapsed

        WorkflowapproverColumn.Visible = False
        WorkflowapproverapprovergroupColumn_user.Visible = False
        EditInvoiceApproverListColumn.Visible = False
        ManageworkflowColumn.Visible = False
        DeleteApproveInvoicesColumn.Visible = False

        lblAzureADAccount.Visibility = Visibility.Collapsed
        txtAzureADAccount.Visibility = Visibility.Collapsed
        chkPortalCustomer.Visibility = Visibility.Collapsed
        lblSelectKingconfigPortalCustomer.Visibility = Visibility.Collapsed
        cmbSelectKingconfigPortalCustomer.Visibility = Visibility.Collapsed
        lblInvoicePortalSettings.Visibility = Visibility.Collapsed

        ' Decision table. With workflow off, no workflow checkbox and no portal fields are shown.
        ' With workflow on and portal off, chkWorkflowUser_noportal plus the workflow management
        ' columns appear. With both on, chkWorkflowUser replaces it and the Azure AD and portal
        ' fields appear. The approver columns stay hidden until a workflow checkbox is checked.
        If IsWorkflowEnabled() = True Then
            chkWorkflowUser_noportal.Visibility = Visibility.Visible
            chkWorkflowUser.Visibility = Visibility.Collapsed

            ManageworkflowColumn.Visible = True
            DeleteApproveInvoicesColumn.Visible = True
            EditInvoiceApproverListColumn.Visible = True

            WorkflowapproverColumn.Visible = False
            WorkflowapproverapprovergroupColumn_user.Visible = False

            If IsOnlinePortalEnabled() Then
                lblAzureADAccount.Visibility = Visibility.Visible
                txtAzureADAccount.Visibility = Visibility.Visible
                chkPortalCustomer.Visibility = Visibility.Visible
                lblInvoicePortalSettings.Visibility = Visibility.Visible

                chkWorkflowUser.Visibility = Visibility.Visible
                chkWorkflowUser_noportal.Visibility = Visibility.Collapsed

            End If

            If SELVINIALicense.Instance.EnterpriseLicense Then
                If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                    Me.dgvUserEditRights.Visible = True
                End If
            End If

        End If

        ' The panel binds to whatever the edit view's current item is once CreateNewUser has run.
        ' Then the list panel is hidden.
        Me.UserConfigRights.DataContext = DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserCollectionView.View.CurrentItem
        Me.UserConfigRights.Visibility = Visibility.Visible

        Me.UserGrid1.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Does nothing when no user is selected. The edit command runs only if CanExecute allows it,
    ''' but the panel opens either way.
    ''' </summary>
    Private Sub EditUserButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If Not DirectCast(Me.DataContext, ConfigUsersViewModel).SelectedUserItem Is Nothing Then

            If DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserAccessCommand.CanExecute(Nothing) Then
                DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserAccessCommand.Execute(Nothing)
            End If

            lnkPassword.Visibility = Visibility.Visible
            txtPassword.Visibility = Visibility.Hidden
            chkWorkflowUser.Visibility = Visibility.Collapsed
            chkWorkflowUser_noportal.Visibility = Visibility.Collapsed

            WorkflowapproverColumn.Visible = False
            WorkflowapproverapprovergroupColumn_user.Visible = False
            ManageworkflowColumn.Visible = False
            DeleteApproveInvoicesColumn.Visible = False
            EditInvoiceApproverListColumn.Visible = False

            lblAzureADAccount.Visibility = Visibility.Collapsed
            txtAzureADAccount.Visibility = Visibility.Collapsed
            chkPortalCustomer.Visibility = Visibility.Collapsed
            lblSelectKingconfigPortalCustomer.Visibility = Visibility.Collapsed
            cmbSelectKingconfigPortalCustomer.Visibility = Visibility.Collapsed
            lblInvoicePortalSettings.Visibility = Visibility.Collapsed

            ' Follows the same reset-then-reveal table as NewUserButton_Click. The difference is
            ' that the approver columns and the edit-rights grid follow the selected user's stored
            ' WorkflowUser flag, because an existing user may already be a workflow user.
            If IsWorkflowEnabled() = True Then
                chkWorkflowUser_noportal.Visibility = Visibility.Visible
                chkWorkflowUser.Visibility = Visibility.Collapsed

                ManageworkflowColumn.Visible = True
                DeleteApproveInvoicesColumn.Visible = True
                EditInvoiceApproverListColumn.Visible = True

                If IsOnlinePortalEnabled() Then
                    lblAzureADAccount.Visibility = Visibility.Visible
                    txtAzureADAccount.Visibility = Visibility.Visible
                    chkPortalCustomer.Visibility = Visibility.Visible
                    lblInvoicePortalSettings.Visibility = Visibility.Visible

                    chkWorkflowUser_noportal.Visibility = Visibility.Collapsed
                    chkWorkflowUser.Visibility = Visibility.Visible
                End If

                ' Reads the flag from SelectedUserItem, not from the edit view's current item
                ' bound to the panel.
                If DirectCast(Me.DataContext, ConfigUsersViewModel).SelectedUserItem.WorkflowUser = True Then
                    WorkflowapproverColumn.Visible = True
                    WorkflowapproverapprovergroupColumn_user.Visible = True

                    If SELVINIALicense.Instance.EnterpriseLicense Then
                        If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                            Me.dgvUserEditRights.Visible = True
                        End If
                    End If

                Else
                    WorkflowapproverColumn.Visible = False
                    WorkflowapproverapprovergroupColumn_user.Visible = False

                    If SELVINIALicense.Instance.EnterpriseLicense Then
                        If CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                            Me.dgvUserEditRights.Visible = False
                        End If
                    End If

                End If

            End If

            ' Binds the rights panel to the edit view's current item and swaps the list panel out,
            ' as in NewUserButton_Click.
            Me.UserConfigRights.DataContext = DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserCollectionView.View.CurrentItem
            Me.UserConfigRights.Visibility = Visibility.Visible

            Me.UserGrid1.Visibility = Visibility.Hidden

        End If

    End Sub

    ''' <summary>
    ''' Workflow counts as enabled if the default administration configuration has EnableWorkflow
    ''' set to True, or if any configuration in KingConfigCollection does. For example, a default
    ''' config with EnableWorkflow unset and one active config with True gives True. The
    ''' configurations are fetched again on every call.
    ''' </summary>
    Private Function IsWorkflowEnabled() As Boolean

        Dim vWorkflowEnbled = False
        Dim f2kconfig As New KingConfig
        Dim AdministrationConfig As New KingConfig
        ' The default configuration ID comes from CreateOrGetDefaultConfigurationID, and that
        ' record is then loaded with GetAdminKingConfigByID.
        AdministrationConfig = f2kconfig.GetAdminKingConfigByID(AdministrationConfig.CreateOrGetDefaultConfigurationID())

        ' EnableWorkflow is nullable, and an unset value leaves the result False at this stage.
        If AdministrationConfig.EnableWorkflow.HasValue Then

            If AdministrationConfig.EnableWorkflow = True Then
                vWorkflowEnbled = True
            End If

        End If

        ' Refreshes KingConfigCollection on the view model before it is scanned. A Nothing
        ' collection simply keeps the result from the default config.
        DirectCast(Me.DataContext, ConfigUsersViewModel).GetActiveAdminKingConfigs()

        If DirectCast(Me.DataContext, ConfigUsersViewModel).KingConfigCollection IsNot Nothing Then
            If DirectCast(Me.DataContext, ConfigUsersViewModel).KingConfigCollection.Where(Function(x) x.EnableWorkflow = True).Count > 0 Then
                vWorkflowEnbled = True
            End If
        End If

        Return vWorkflowEnbled


    End Function

    ''' <summary>
    ''' The portal counts as enabled only when both the version type is MU and the invoice portal
    ''' license is present. Either one alone gives False.
    ''' </summary>
    Private Function IsOnlinePortalEnabled() As Boolean

        Dim vOnlinePortalEnbled = False

        If SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
            vOnlinePortalEnbled = True
        End If

        Return vOnlinePortalEnbled

    End Function

    ''' <summary>
    ''' The clicked button's Tag carries the approver group ID as text. A missing or empty Tag is
    ''' ignored, and text that is not numeric makes CInt throw. An ID with no matching group in
    ''' ApproverGroupCollection also does nothing.
    ''' </summary>
    Private Sub RemoveApproverGroup_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If Not CType(e.Source, System.Windows.Controls.Button).Tag Is Nothing Then

            If CType(e.Source, System.Windows.Controls.Button).Tag.ToString <> "" Then
                Dim removeApproverGroup As WorkflowApproverGroup = DirectCast(Me.DataContext, ConfigUsersViewModel).ApproverGroupCollection.FirstOrDefault(Function(x) x.ID = CInt(CType(e.Source, System.Windows.Controls.Button).Tag.ToString))
                If Not removeApproverGroup Is Nothing Then
                    DirectCast(Me.DataContext, ConfigUsersViewModel).DeleteWorkfowApproverGroup(removeApproverGroup)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Deletes only when a user is selected. Afterwards the first user is selected if the grid's
    ''' selection is empty; with no users left, it stays Nothing.
    ''' </summary>
    Private Sub DeleteUserButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Not DirectCast(Me.DataContext, ConfigUsersViewModel).SelectedUserItem Is Nothing Then
            DirectCast(Me.DataContext, ConfigUsersViewModel).DeleteUser()
        End If

        If Me.UserGrid.SelectedItem Is Nothing Then
            Me.UserGrid.SelectedItem = DirectCast(Me.DataContext, ConfigUsersViewModel).UserCollection.FirstOrDefault
        End If
    End Sub

    ''' <summary>
    ''' Unlike the Back button, this passes False, so an unchanged edit is not forced through. On
    ''' success it does not reload the list; it only swaps panels and selects the first user in
    ''' UserCollection.
    ''' </summary>
    Private Sub SaveUserAccessButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If DirectCast(Me.DataContext, ConfigUsersViewModel).SaveUserConfig(False) = True Then
            Me.UserConfigRights.Visibility = Visibility.Hidden
            Me.UserGrid1.Visibility = Visibility.Visible
            DirectCast(Me.DataContext, ConfigUsersViewModel).SelectedUserItem = DirectCast(Me.DataContext, ConfigUsersViewModel).UserCollection.FirstOrDefault
        End If

    End Sub

    ''' <summary>
    ''' PostEditor pushes the value being edited into the row right away, so the header
    ''' recomputation sees the new value rather than the old one. The sender must be a TableView.
    ''' </summary>
    Private Sub UserConfigTable_CellValueChanging(sender As System.Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs)
        TryCast(sender, DevExpress.Xpf.Grid.TableView).PostEditor()

        RefreshUserConfigRightsHeaders()

    End Sub

    ''' <summary>
    ''' Setting a header checkbox's IsChecked raises its Checked or Unchecked handler. UserIsEditing
    ''' is therefore switched off for the duration, so those handlers skip their row writes and a
    ''' header update cannot overwrite every row. The flag is restored only if it was on before.
    ''' </summary>
    Private Sub RefreshUserConfigRightsHeaders()

        Dim bIsEditing As Boolean = False

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing = False
            bIsEditing = True
        End If

        ' Each header shows checked only when every visible row holds True in that column.
        Me.chkAccessAdministration_user.IsChecked = SetUserConfigRightsHeader("AccessAdministration")
        Me.chkExportToKing_user.IsChecked = SetUserConfigRightsHeader("SendToKing")
        Me.chkDeleteInvoice_user.IsChecked = SetUserConfigRightsHeader("DeleteInvoices")
        Me.chkCreateCreditor_user.IsChecked = SetUserConfigRightsHeader("CreateNewCreditor")
        Me.chkOwnInvoicesOnly_user.IsChecked = SetUserConfigRightsHeader("OwnInvoicesOnly")
        Me.chkManageWorkflow_user.IsChecked = SetUserConfigRightsHeader("ManageWorkflow")
        Me.chkWorkflowApprover_user.IsChecked = SetUserConfigRightsHeader("Workflowapprover")
        Me.chkEditInvoiceApproverList_user.IsChecked = SetUserConfigRightsHeader("EditInvoiceApproverList")
        Me.chkDeleteApproveInvoices_user.IsChecked = SetUserConfigRightsHeader("DeleteApproveInvoices")

        If bIsEditing Then
            DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing = True
        End If

    End Sub

    ''' <summary>
    ''' Returns False at the first visible row whose cell text is not exactly "True". Rows True,
    ''' True, False give False at the third row. With zero visible rows the loop never runs and the
    ''' result is True, so every header appears checked. A Nothing cell value cannot be turned into
    ''' text here.
    ''' </summary>
    Private Function SetUserConfigRightsHeader(FieldName As String) As Boolean

        For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
            If dgvUserConfigRights.GetCellValue(i, FieldName).ToString <> "True" Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Runs the password command directly, without a CanExecute check.
    ''' </summary>
    Private Sub EditPasswordCommand_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        DirectCast(Me.DataContext, ConfigUsersViewModel).EditPasswordCommand.Execute(Nothing)
    End Sub

    Private Sub MyComboBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs)

        ' Runs when the typed approver group text is not one of the lookup items. Only when it
        ' matches no existing group name is the selected rights row given the group from
        ' AddNewApproverGroup and the editor closed; otherwise nothing changes. The selected row
        ' must be a KingConfigUserRight present in UserConfigRightsCollection.
        If (DirectCast(Me.DataContext, ConfigUsersViewModel).ApproverGroupCollection.Where(Function(x) x.Name = e.DisplayText).Count = 0) Then
            Dim existing As KingConfigUserRight = DirectCast(Me.DataContext, ConfigUsersViewModel).UserConfigRightsCollection.FirstOrDefault(Function(x) x.ID = DirectCast(dgvUserConfigRights.SelectedItem, KingConfigUserRight).ID)
            existing.WorkflowApproverApproverGroup = DirectCast(Me.DataContext, ConfigUsersViewModel).AddNewApproverGroup()
            dgvUserConfigRights.View.CloseEditor()
        End If
    End Sub

    ''' <summary>
    ''' Header checkbox pattern, used by every Checked and Unchecked handler below. Writes happen
    ''' only while UserIsEditing is set, so programmatic changes from RefreshUserConfigRightsHeaders
    ''' leave rows untouched. Checked writes 1 and Unchecked writes 0 into the named column of every
    ''' visible row; rows hidden by a filter are not changed.
    ''' </summary>
    Private Sub chkAccessAdministration_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkAccessAdministration_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "AccessAdministration", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears AccessAdministration on all visible rows, following the pattern above.
    ''' </summary>
    Private Sub chkAccessAdministration_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkAccessAdministration_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "AccessAdministration", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets the SendToKing column on all visible rows. This column backs the chkExportToKing_user
    ''' header.
    ''' </summary>
    Private Sub chkExportToKing_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkExportToKing_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "SendToKing", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears SendToKing on all visible rows while editing.
    ''' </summary>
    Private Sub chkExportToKing_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkExportToKing_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "SendToKing", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The chkDeleteInvoice_user header maps to the DeleteInvoices column. This handler sets that
    ''' column on every visible row.
    ''' </summary>
    Private Sub chkDeleteInvoice_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkDeleteInvoice_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "DeleteInvoices", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears DeleteInvoices on every visible row while editing.
    ''' </summary>
    Private Sub chkDeleteInvoice_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkDeleteInvoice_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "DeleteInvoices", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The chkCreateCreditor_user header drives the CreateNewCreditor column. This handler sets it
    ''' on every visible row.
    ''' </summary>
    Private Sub chkCreateCreditor_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkCreateCreditor_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "CreateNewCreditor", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears CreateNewCreditor on every visible row while editing.
    ''' </summary>
    Private Sub chkCreateCreditor_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkCreateCreditor_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "CreateNewCreditor", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets OwnInvoicesOnly on every visible row while editing.
    ''' </summary>
    Private Sub chkOwnInvoicesOnly_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkOwnInvoicesOnly_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "OwnInvoicesOnly", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears OwnInvoicesOnly on every visible row while editing.
    ''' </summary>
    Private Sub chkOwnInvoicesOnly_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkOwnInvoicesOnly_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "OwnInvoicesOnly", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets ManageWorkflow on every visible row. That column is only visible when workflow is
    ''' enabled, but the write does not depend on that.
    ''' </summary>
    Private Sub chkManageWorkflow_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkManageWorkflow_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "ManageWorkflow", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears ManageWorkflow on every visible row while editing.
    ''' </summary>
    Private Sub chkManageWorkflow_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkManageWorkflow_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "ManageWorkflow", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets the Workflowapprover column, spelled as in the grid field, on every visible row.
    ''' </summary>
    Private Sub chkWorkflowApprover_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkWorkflowApprover_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "Workflowapprover", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears Workflowapprover on every visible row while editing.
    ''' </summary>
    Private Sub chkWorkflowApprover_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkWorkflowApprover_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "Workflowapprover", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets EditInvoiceApproverList on every visible row while editing.
    ''' </summary>
    Private Sub chkEditInvoiceApproverList_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkEditInvoiceApproverList_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "EditInvoiceApproverList", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears EditInvoiceApproverList on every visible row while editing.
    ''' </summary>
    Private Sub chkEditInvoiceApproverList_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkEditInvoiceApproverList_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "EditInvoiceApproverList", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets DeleteApproveInvoices on every visible row while editing.
    ''' </summary>
    Private Sub chkDeleteApproveInvoices_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkDeleteApproveInvoices_user.Checked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "DeleteApproveInvoices", 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears DeleteApproveInvoices on every visible row while editing. This is the last of the
    ''' header handlers.
    ''' </summary>
    Private Sub chkDeleteApproveInvoices_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkDeleteApproveInvoices_user.Unchecked

        If DirectCast(Me.DataContext, ConfigUsersViewModel).UserIsEditing Then
            For i As Integer = 0 To dgvUserConfigRights.VisibleRowCount - 1
                dgvUserConfigRights.SetCellValue(i, "DeleteApproveInvoices", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' On load, the list panel is shown and the first user is selected if nothing is.
    ''' PortalCustomerColumn is only ever switched on here, never hidden.
    ''' </summary>
    Private Sub ConfigUsers_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Me.UserGrid1.Visibility = Visibility.Visible
        Me.UserConfigRights.Visibility = Visibility.Hidden

        If Me.UserGrid.SelectedItem Is Nothing Then
            Me.UserGrid.SelectedItem = DirectCast(Me.DataContext, ConfigUsersViewModel).UserCollection.FirstOrDefault
        End If

        If IsOnlinePortalEnabled() Then
            PortalCustomerColumn.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Turns the form into portal-customer mode, but only when the online portal is enabled.
    ''' Password, login and admin controls and the rights grid are hidden. The customer selector and
    ''' the customer email field take the place of the user email field and its hint.
    ''' </summary>
    Private Sub chkPortalCustomer_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkPortalCustomer.Checked

        If IsOnlinePortalEnabled() Then

            lblPassword.Visibility = Visibility.Collapsed
            lnkPassword.Visibility = Visibility.Collapsed
            txtPassword.Visibility = Visibility.Collapsed
            chkAllowedLogin.Visibility = Visibility.Collapsed
            chkAdminRights.Visibility = Visibility.Collapsed
            dgvUserConfigRights.Visibility = Visibility.Collapsed

            cmbSelectKingconfigPortalCustomer.Visibility = Visibility.Visible
            lblSelectKingconfigPortalCustomer.Visibility = Visibility.Visible
            lblUserEmail_customer.Visibility = Visibility.Visible
            txtUserEmail_customer.Visibility = Visibility.Visible

            lblUserEmail_user.Visibility = Visibility.Collapsed
            txtUserEmail_user.Visibility = Visibility.Collapsed

            lblUserEmail_user_why.Visibility = Visibility.Collapsed

        End If

    End Sub

    ''' <summary>
    ''' Restores the normal user form without checking whether the portal is enabled. The email hint
    ''' is shown again.
    ''' </summary>
    Private Sub chkPortalCustomer_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkPortalCustomer.Unchecked


        lblPassword.Visibility = Visibility.Visible

        ' An existing user (ID not 0) gets the change-password link and a new user gets the
        ' password textbox, matching the Edit and New handlers.
        If DirectCast(DirectCast(Me.DataContext, ConfigUsersViewModel).EditUserCollectionView.View.CurrentItem, User).ID <> 0 Then
            lnkPassword.Visibility = Visibility.Visible
        Else
            txtPassword.Visibility = Visibility.Visible
        End If

        chkAllowedLogin.Visibility = Visibility.Visible
        chkAdminRights.Visibility = Visibility.Visible
        dgvUserConfigRights.Visibility = Visibility.Visible

        cmbSelectKingconfigPortalCustomer.Visibility = Visibility.Collapsed
        lblSelectKingconfigPortalCustomer.Visibility = Visibility.Collapsed
        lblUserEmail_customer.Visibility = Visibility.Collapsed
        txtUserEmail_customer.Visibility = Visibility.Collapsed

        lblUserEmail_user.Visibility = Visibility.Visible
        txtUserEmail_user.Visibility = Visibility.Visible

        lblUserEmail_user_why.Visibility = Visibility.Visible

    End Sub


End Class
