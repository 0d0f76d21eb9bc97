' Code-behind for a WPF control that edits configurations and per-user access rights, and reaches
' its view model by casting DataContext on each use. Context-menu handlers insert a placeholder
' token at the caret of the text control the menu was opened on. Button handlers run view-model
' commands, then switch between the overview panel (Grid1) and the edit panel (EditConfiguration).
' Folder-browse handlers write the chosen path into the configuration being edited and revalidate
' it. Header checkboxes over the rights grid show whether every visible row has a right set, and
' when toggled they write that right to all visible rows, but only while UserIsEditing is true.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports DevExpress.Mvvm.UI.Interactivity
Imports DevExpress.Xpf.Core
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Services
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports System.Windows
Imports SELVINIA.ApplicationObjects

Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Expects the sender to be a MenuItem whose CommandParameter is its own ContextMenu.
    ''' PlacementTarget is the text control the menu was opened on, and the token is inserted there.
    ''' If either reference is Nothing, nothing happens.
    ''' </summary>
    Private Sub FactuurnummerMenuItemClick(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = DirectCast(sender, MenuItem)
        If mnuItem IsNot Nothing Then

            Dim mnu As ContextMenu = DirectCast(mnuItem.CommandParameter, ContextMenu)
            If mnu IsNot Nothing Then

                ' Any exception raised while inserting is caught and ignored, so the user gets no
                ' message.
                Try

                    ' TextBox and the DevExpress TextEdit each need their own branch and cast,
                    ' although the steps inside are the same. A placement target of any other type
                    ' is left alone.
                    If TypeOf (mnu.PlacementTarget) Is System.Windows.Controls.TextBox Then
                        Dim txtAdres As System.Windows.Controls.TextBox = CType(mnu.PlacementTarget, System.Windows.Controls.TextBox)
                        Dim varInsert As String = "<factuurnummer>"
                        ' The token goes in at SelectionStart, so selected text is kept and the
                        ' token lands before it rather than replacing it.
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        ' Places the caret right after the token so that typing or another insert
                        ' continues behind it. For example, with "Ref " and the caret at 4, the
                        ' text becomes "Ref <factuurnummer>" and the caret moves to 4 + 15 = 19.
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    ElseIf TypeOf (mnu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim txtAdres As DevExpress.Xpf.Editors.TextEdit = CType(mnu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim varInsert As String = "<factuurnummer>"
                        ' Uses the same position arithmetic as the TextBox branch, applied to the
                        ' editor's SelectionStart.
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    End If

                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the invoice-number handler, but inserts "&lt;leeg&gt;". For
    ''' example, "abc" with the caret at 0 becomes "&lt;leeg&gt;abc" and the caret moves to 6.
    ''' </summary>
    Private Sub LeegMenuItemClick(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = DirectCast(sender, MenuItem)
        If mnuItem IsNot Nothing Then

            Dim mnu As ContextMenu = DirectCast(mnuItem.CommandParameter, ContextMenu)
            If mnu IsNot Nothing Then


                Try


                    ' Tests the target type before casting, so a menu opened on any other control
                    ' inserts nothing.
                    If TypeOf (mnu.PlacementTarget) Is System.Windows.Controls.TextBox Then
                        Dim txtAdres As System.Windows.Controls.TextBox = CType(mnu.PlacementTarget, System.Windows.Controls.TextBox)
                        Dim varInsert As String = "<leeg>"
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    ElseIf TypeOf (mnu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim txtAdres As DevExpress.Xpf.Editors.TextEdit = CType(mnu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim varInsert As String = "<leeg>"
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    End If


                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the handlers above, but inserts "&lt;gebruikersnaam&gt;", which is
    ''' 16 characters long. The caret therefore ends 16 positions past where it was.
    ''' </summary>
    Private Sub GebruikersnaamMenuItemClick(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = DirectCast(sender, MenuItem)
        If mnuItem IsNot Nothing Then

            Dim mnu As ContextMenu = DirectCast(mnuItem.CommandParameter, ContextMenu)
            If mnu IsNot Nothing Then


                Try


                    If TypeOf (mnu.PlacementTarget) Is System.Windows.Controls.TextBox Then
                        Dim txtAdres As System.Windows.Controls.TextBox = CType(mnu.PlacementTarget, System.Windows.Controls.TextBox)
                        Dim varInsert As String = "<gebruikersnaam>"
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    ElseIf TypeOf (mnu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim txtAdres As DevExpress.Xpf.Editors.TextEdit = CType(mnu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim varInsert As String = "<gebruikersnaam>"
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    End If

                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow again with "&lt;klantnummer&gt;", which is 13 characters long. For
    ''' example, a caret at 5 ends at 18.
    ''' </summary>
    Private Sub KlantnummerMenuItemClick(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = DirectCast(sender, MenuItem)
        If mnuItem IsNot Nothing Then

            Dim mnu As ContextMenu = DirectCast(mnuItem.CommandParameter, ContextMenu)
            If mnu IsNot Nothing Then


                Try


                    If TypeOf (mnu.PlacementTarget) Is System.Windows.Controls.TextBox Then
                        Dim txtAdres As System.Windows.Controls.TextBox = CType(mnu.PlacementTarget, System.Windows.Controls.TextBox)
                        Dim varInsert As String = "<klantnummer>"
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    ElseIf TypeOf (mnu.PlacementTarget) Is DevExpress.Xpf.Editors.TextEdit Then
                        Dim txtAdres As DevExpress.Xpf.Editors.TextEdit = CType(mnu.PlacementTarget, DevExpress.Xpf.Editors.TextEdit)
                        Dim varInsert As String = "<klantnummer>"
                        Dim varPosition = txtAdres.SelectionStart
                        txtAdres.Text = txtAdres.Text.Insert(varPosition, varInsert)
                        txtAdres.SelectionStart = varPosition + varInsert.Length
                    End If

                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The clicked button's Tag carries the name of the approver group to remove. A missing or
    ''' empty Tag does nothing.
    ''' </summary>
    Private Sub RemoveApproverGroup_Click(sender As Object, e As RoutedEventArgs)

        If DirectCast(e.Source, Button).Tag IsNot Nothing Then
            If DirectCast(e.Source, Button).Tag.ToString <> "" Then
                ' Matches on Name and takes the first hit, so if several groups share a name only
                ' that first one is deleted. If no group matches, nothing is deleted.
                Dim ApproverGroup As WorkflowApproverGroup = CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).ApproverGroupCollection.FirstOrDefault(Function(x) x.Name = DirectCast(e.Source, Button).Tag.ToString)
                If ApproverGroup IsNot Nothing Then
                    CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).DeleteWorkfowApproverGroup(ApproverGroup)
                End If
            End If
        End If


    End Sub

    Private Sub ResetConfigurationButton_Click(sender As Object, e As RoutedEventArgs)

        ' The command runs only when CanExecute allows it.
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).ResetConfigurationCommand.CanExecute(Nothing) Then
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).ResetConfigurationCommand.Execute(Nothing)
        End If

        ' The grid is reloaded even when the reset command could not run.
        ReloadKingConfigGrid()
    End Sub

    Private Sub DeleteConfigurationButton_Click(sender As Object, e As RoutedEventArgs)
        ' Unlike reset and save, this handler does not reload the grid itself.
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).DeleteConfigurationCommand.CanExecute(Nothing) Then
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).DeleteConfigurationCommand.Execute(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens a normal configuration for editing. The five field groups that the
    ''' default-configuration editor shows are collapsed here.
    ''' </summary>
    Private Sub EditConfigurationButton_Click(sender As Object, e As RoutedEventArgs)
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).EditConfigurationCommand.CanExecute(Nothing) Then
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).EditConfigurationCommand.Execute(Nothing)
        End If

        DiversenVelden.Visibility = Windows.Visibility.Collapsed
        DiversenVelden2.Visibility = Windows.Visibility.Collapsed
        DiversenVeldenProjects.Visibility = Windows.Visibility.Collapsed
        InvoiceSharingVelden.Visibility = Windows.Visibility.Collapsed
        go2UBLVelden.Visibility = Windows.Visibility.Collapsed

        ' This call comes after the field groups' visibility is set, so any visibility it changes
        ' takes precedence over the values above.
        EnableOptionsBasedOnlicense()

        ' Hidden rather than Collapsed keeps the overview grid's layout space while the edit panel
        ' is visible.
        Grid1.Visibility = Windows.Visibility.Hidden
        EditConfiguration.Visibility = Windows.Visibility.Visible
        ' Each time the editor opens, it starts on the first tab.
        ConfigTabs.SelectFirst()
    End Sub

    ''' <summary>
    ''' Opens the default configuration. It is the mirror of the edit handler, except that the five
    ''' extra field groups are made visible.
    ''' </summary>
    Private Sub EditDefaultConfigurationButton_Click(sender As Object, e As RoutedEventArgs)
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).EditDefaultConfigurationCommand.CanExecute(Nothing) Then
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).EditDefaultConfigurationCommand.Execute(Nothing)
        End If

        DiversenVelden.Visibility = Windows.Visibility.Visible
        DiversenVelden2.Visibility = Windows.Visibility.Visible
        DiversenVeldenProjects.Visibility = Windows.Visibility.Visible
        InvoiceSharingVelden.Visibility = Windows.Visibility.Visible
        go2UBLVelden.Visibility = Windows.Visibility.Visible

        EnableOptionsBasedOnlicense()

        Grid1.Visibility = Windows.Visibility.Hidden
        EditConfiguration.Visibility = Windows.Visibility.Visible
        ConfigTabs.SelectFirst()
    End Sub

    Private Sub SaveConfigurationButton_Click(sender As Object, e As RoutedEventArgs)
        ' The view only switches back to the overview when SaveConfig(False) reports success. On
        ' failure the edit panel stays open with the user's input.
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).SaveConfig(False) Then
            ' The editing flag is cleared before MatchKingConfigsToODBC runs, so that call always
            ' sees the editing-finished state.
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing = False
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).MatchKingConfigsToODBC()
            Grid1.Visibility = Windows.Visibility.Visible
            EditConfiguration.Visibility = Windows.Visibility.Hidden

        End If

        'Refresh the dropdowns in the king config user grid
        ReloadKingConfigGrid()
    End Sub

    ''' <summary>
    ''' Acts only when the typed text equals the Name of no existing approver group; text that
    ''' matches one is left to the combo box's default handling. The selected grid row is matched to its
    ''' KingConfigUserRight by ID, and that entry gets the group returned by AddNewApproverGroup.
    ''' CloseEditor then ends the edit so the cell shows the assigned group.
    ''' </summary>
    Private Sub MyComboBox_ProcessNewValue(sender As DependencyObject, e As ProcessNewValueEventArgs)

        If (From x In CType(Me.DataContext, ViewModel.ConfigKingAdministrationViewModel).ApproverGroupCollection
            Where x.Name = CType(e.NewValue, String)).Count() = 0 Then

            ' Relies on the selected grid item being a KingConfigUserRight whose ID also exists in
            ' KingConfigUserRightCollection. The new group is assigned to that collection entry.
            CType(Me.DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigUserRightCollection.FirstOrDefault(Function(x) x.ID = DirectCast(dgvUserAccessRights.SelectedItem, KingConfigUserRight).ID).WorkflowApproverApproverGroup = CType(Me.DataContext, ViewModel.ConfigKingAdministrationViewModel).AddNewApproverGroup()
            dgvUserAccessRights.View.CloseEditor()
        End If
    End Sub

    ''' <summary>
    ''' PostEditor commits the value still in the cell editor into the row first. Without it, the
    ''' header recalculation that follows would read the old cell value.
    ''' </summary>
    Private Sub UserAccessTable_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs)
        TryCast(sender, DevExpress.Xpf.Grid.TableView).PostEditor()
        RefreshdgvUserAccessRightsHeaders()
    End Sub

    ''' <summary>
    ''' Recomputes each header checkbox from the grid. Setting IsChecked fires the Checked and
    ''' Unchecked handlers, which write to every row while UserIsEditing is true. The flag is
    ''' therefore cleared for the duration and restored afterwards. For example, if one of three
    ''' rows loses SendToKing, the header unchecks, and without this guard the handler would clear
    ''' SendToKing on all three rows.
    ''' </summary>
    Private Sub RefreshdgvUserAccessRightsHeaders()
        Dim UserAllreadyEditing As Boolean = False
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing = False
            UserAllreadyEditing = True
        End If

        ' Each field name here must match the one the corresponding Checked and Unchecked handlers
        ' write, or the header and the rows fall out of step.
        chkAccessAdministration.IsChecked = SetdgvUserAccessRightsHeader("AccessAdministration")
        chkExportToKing.IsChecked = SetdgvUserAccessRightsHeader("SendToKing")
        chkDeleteInvoice.IsChecked = SetdgvUserAccessRightsHeader("DeleteInvoices")
        chkCreateCreditor.IsChecked = SetdgvUserAccessRightsHeader("CreateNewCreditor")
        chkOwnInvoicesOnly.IsChecked = SetdgvUserAccessRightsHeader("OwnInvoicesOnly")
        chkManageWorkflow.IsChecked = SetdgvUserAccessRightsHeader("ManageWorkflow")
        chkWorkflowApprover.IsChecked = SetdgvUserAccessRightsHeader("Workflowapprover")
        chkEditInvoiceApproverList.IsChecked = SetdgvUserAccessRightsHeader("EditInvoiceApproverList")
        chkDeleteApproveInvoices.IsChecked = SetdgvUserAccessRightsHeader("DeleteApproveInvoices")

        If UserAllreadyEditing Then CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing = True

    End Sub

    ''' <summary>
    ''' Returns False at the first visible row whose value, as a string, is not "True", so Boolean
    ''' True passes and any other value fails. For example, rows with True, True and False return
    ''' False at the third row. With zero visible rows, the loop never runs and the result is True.
    ''' </summary>
    Private Function SetdgvUserAccessRightsHeader(FieldName As String) As Boolean
        ' VisibleRowCount only covers rows currently shown, so rows that are filtered out or
        ' collapsed never affect the header.
        For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
            If dgvUserAccessRights.GetCellValue(index, FieldName).ToString <> "True" Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' On every load the control returns to the overview panel, whatever state it was left in.
    ''' </summary>
    Private Sub ConfigKingAdministrations_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Grid1.Visibility = Windows.Visibility.Visible
        EditConfiguration.Visibility = Windows.Visibility.Hidden
        ' Preselects the first ODBC entry only when nothing is selected yet, so a selection that
        ' survives a reload is kept.
        If KingConfigGrid.SelectedItem Is Nothing Then KingConfigGrid.SelectedItem = CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingODBCCollection.FirstOrDefault
        ' Cleared on every load, because WPF can raise Loaded again when the control is re-added
        ' to the visual tree.
        unloadedHandled = False
    End Sub

    ''' <summary>
    ''' Browses for a folder with the Windows Forms dialog. The Using block disposes of the dialog
    ''' on both the cancel path and the normal path. The chosen path is written to the current item
    ''' of the configuration collection view, which is the configuration being edited. The item is
    ''' then revalidated.
    ''' </summary>
    Private Sub SelectLocatiePDFScanBestanden_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            ' Cancelling returns without touching the configuration.
            If result <> Windows.Forms.DialogResult.OK Then Return

            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).LocatiePDFScanBestanden = fbd.SelectedPath
            ' AreFieldsValid runs after the assignment, so validation sees the new folder path.
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow as the purchase-scan folder, but the path goes to
    ''' LocatiePDFScanBestandenVerkoopfacturen.
    ''' </summary>
    Private Sub SelectLocatiePDFScanBestandenVerkoopFacturen_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return

            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).LocatiePDFScanBestandenVerkoopfacturen = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same browse-and-validate flow for WorkflowTemporaryPDFLocation.
    ''' </summary>
    Private Sub SelectLocatieWorkflowTemporaryPDFLocation_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return

            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).WorkflowTemporaryPDFLocation = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow for UBLInvoiceLocation. It assumes CurrentItem is a KingConfig, as
    ''' every handler here does.
    ''' </summary>
    Private Sub SelectUBLInvoiceLocation_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).UBLInvoiceLocation = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow for UBLSalesInvoiceLocation.
    ''' </summary>
    Private Sub SelectUBLSalesInvoiceLocation_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).UBLSalesInvoiceLocation = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow for PortalInvoiceHotFolderLocation.
    ''' </summary>
    Private Sub SelectPortalInvoiceHotFolderLocation_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).PortalInvoiceHotFolderLocation = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow for PortalSalesInvoiceHotFolderLocation.
    ''' </summary>
    Private Sub SelectPortalSalesInvoiceHotFolderLocation_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).PortalSalesInvoiceHotFolderLocation = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow for PortalInternetbankingLocation.
    ''' </summary>
    Private Sub SelectPortalInternetbankingLocation_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then Return
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).PortalInternetbankingLocation = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same flow for TempPDFLocationSELVINIAServer.
    ''' </summary>
    Private Sub SelectTempPDFLocationSELVINIAServer_Click(sender As Object, e As RoutedEventArgs)
        Using fbd = New System.Windows.Forms.FolderBrowserDialog
            Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog

            If result <> Windows.Forms.DialogResult.OK Then Return
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).TempPDFLocationSELVINIAServer = fbd.SelectedPath
            CType(CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).KingConfigCollectionView.View.CurrentItem, KingConfig).AreFieldsValid()
        End Using
    End Sub

    ''' <summary>
    ''' Checking the header sets AccessAdministration to 1 on every visible row, but only while the
    ''' user is editing. While RefreshdgvUserAccessRightsHeaders holds UserIsEditing at False, this
    ''' handler does nothing, so a recalculated header never overwrites the rows.
    ''' </summary>
    Private Sub chkAccessAdministration_Checked(sender As Object, e As RoutedEventArgs) Handles chkAccessAdministration.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                ' Only rows within VisibleRowCount are written, so rows hidden by a filter keep
                ' their own values.
                dgvUserAccessRights.SetCellValue(index, "AccessAdministration", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unchecking writes 0 to the same visible rows, under the same editing guard.
    ''' </summary>
    Private Sub chkAccessAdministration_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkAccessAdministration.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "AccessAdministration", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the header toggle to the SendToKing field, with the same guard and visible-row
    ''' scope.
    ''' </summary>
    Private Sub chkExportToKing_Checked(sender As Object, e As RoutedEventArgs) Handles chkExportToKing.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "SendToKing", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears SendToKing on every visible row while editing.
    ''' </summary>
    Private Sub chkExportToKing_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkExportToKing.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "SendToKing", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes 1 to the DeleteInvoices field for each visible row.
    ''' </summary>
    Private Sub chkDeleteInvoice_Checked(sender As Object, e As RoutedEventArgs) Handles chkDeleteInvoice.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "DeleteInvoices", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes 0 to DeleteInvoices for each visible row.
    ''' </summary>
    Private Sub chkDeleteInvoice_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkDeleteInvoice.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "DeleteInvoices", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Grants CreateNewCreditor to every visible row while editing.
    ''' </summary>
    Private Sub chkCreateCreditor_Checked(sender As Object, e As RoutedEventArgs) Handles chkCreateCreditor.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "CreateNewCreditor", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes CreateNewCreditor from every visible row while editing.
    ''' </summary>
    Private Sub chkCreateCreditor_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkCreateCreditor.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "CreateNewCreditor", 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets OwnInvoicesOnly on every visible row.
    ''' </summary>
    Private Sub chkOwnInvoicesOnly_Checked(sender As Object, e As RoutedEventArgs) Handles chkOwnInvoicesOnly.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "OwnInvoicesOnly", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears OwnInvoicesOnly on every visible row.
    ''' </summary>
    Private Sub chkOwnInvoicesOnly_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkOwnInvoicesOnly.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "OwnInvoicesOnly", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets ManageWorkflow on every visible row while editing.
    ''' </summary>
    Private Sub chkManageWorkflow_Checked(sender As Object, e As RoutedEventArgs) Handles chkManageWorkflow.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "ManageWorkflow", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears ManageWorkflow on every visible row while editing.
    ''' </summary>
    Private Sub chkManageWorkflow_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkManageWorkflow.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "ManageWorkflow", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes "Workflowapprover" with exactly this casing, the same name the header recalculation
    ''' reads.
    ''' </summary>
    Private Sub chkWorkflowApprover_Checked(sender As Object, e As RoutedEventArgs) Handles chkWorkflowApprover.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "Workflowapprover", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes 0 to Workflowapprover for each visible row.
    ''' </summary>
    Private Sub chkWorkflowApprover_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkWorkflowApprover.Unchecked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "Workflowapprover", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets EditInvoiceApproverList on every visible row, under the same editing guard as the other
    ''' header handlers.
    ''' </summary>
    Private Sub chkEditInvoiceApproverList_Checked(sender As Object, e As RoutedEventArgs) Handles chkEditInvoiceApproverList.Checked
        If CType(DataContext, ViewModel.ConfigKingAdministrationViewModel).UserIsEditing Then
            For index = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(index, "EditInvoiceApproverList", 1)
            Next
        End If

    End Sub

End Class
