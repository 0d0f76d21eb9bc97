' Code-behind for a WPF invoice workflow status view built on DevExpress tiles and grids. Filter
' tiles either set filter criteria on filterGrid or switch the view model to a list of processed
' invoices. The invoice selected in filterGrid decides which approver rows are bound to
' ApproversGrid, and SetGridColumnsOrder resets column visibility and order after most reloads.
' Nearly every handler casts DataContext to WorkflowStatusViewModel, so it must be set before they
' run. A one-second DispatcherTimer counts down the minutes stored in My.Settings and, at zero,
' refreshes invoices and optionally unblocks them; the allprocessedshown flag and the Timeout
' counter are Shared across instances.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.WindowsUI
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Views
Imports SELVINIA.Views.ViewModels
Imports Factuur2King20.Behaviors.SortableColumn
Imports Factuur2King20.Classes
Imports Factuur2King20.ViewModel

Public Class WorkflowStatus
    ''' <summary>
    ''' Marks one tile in FilterButtons as selected through the attached IsSelected property; the
    ''' handlers below also set that property directly on individual tiles.
    ''' </summary>
    Private SelectionHelper As TileSelectionHelper
    ''' <summary>
    ''' Set once the processed-invoices list is loaded; the next click on any other tile reloads the
    ''' regular list and clears it. Being Shared, every instance of this view reads the same value.
    ''' </summary>
    Private Shared allprocessedshown As Boolean = False
    Public Sub New()
        InitializeComponent()
        SelectionHelper = New TileSelectionHelper(Me.FilterButtons)
        ' The view starts with the all-invoices tile marked as selected.
        Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, True)
        ' The countdown label and value stay hidden until auto renew is on with a nonzero minute
        ' count.
        NextSyncLabel.Visibility = Windows.Visibility.Collapsed
        CountdownTimer.Visibility = Windows.Visibility.Collapsed
        ' Settings load before the tick handler is attached; IgnoreChanges keeps the control
        ' updates inside the load from being written back to My.Settings.
        LoadTimerSettings()
        AddHandler _mytimer.Tick, AddressOf myTickEvent
    End Sub
    ''' <summary>
    ''' Clears the selection mark on every Tile child of FilterButtons except tile_allinvoices, then
    ''' marks that one; children that are not Tile objects are skipped by the type-name check.
    ''' </summary>
    Private Sub SetTileColours()
        For Each tileitem In FilterButtons.Children
            If tileitem.GetType.ToString = "DevExpress.Xpf.LayoutControl.Tile" Then
                If Not DirectCast(tileitem, Tile).Name = "tile_allinvoices" Then
                    DirectCast(tileitem, Tile).SetValue(TileSelectionHelper.IsSelectedProperty, False)
                End If

            End If
        Next
        Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, True)
    End Sub
    ''' <summary>
    ''' Any tile other than the processed one first restores the permission-based columns and, if
    ''' processed invoices were showing, reloads the regular list. The clicked tile's name then
    ''' picks a filter, and finally the first visible row is selected.
    ''' </summary>
    Private Sub FilterButtons_TileClick(sender As Object, e As TileClickEventArgs) Handles FilterButtons.TileClick
        If Not e.Tile.Name = "tile_allprocessedinvoices" Then
            tile_allprocessedinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            filterGrid.View.HideSearchPanel()
            ' Action columns follow the view model's permission flags, which also undoes the
            ' hiding done in processed mode.
            filterGrid.Columns("DeleteRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).AllowToDeleteWorkflows
            filterGrid.Columns("EditRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditInvoiceInKing
            ApproversGrid.Columns("SaveRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditApproversInDashboard
            ApproversGrid.Columns("DeleteRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditApproversInDashboard
            SetApproversGridAllowEditingStatus()
            If allprocessedshown = True Then
                DirectCast(Me.DataContext, WorkflowStatusViewModel).ShowAllProcessedInvoices = False
                ' The grid still holds the processed list, so the regular list is reloaded with
                ' "CRED", the selected configuration and the current approver;
                ' SelectedConfiguration must be set here.
                DirectCast(Me.DataContext, WorkflowStatusViewModel).GetAllInvoicesByKingConfigID("CRED", Nothing, DirectCast(Me.DataContext, WorkflowStatusViewModel).SelectedConfiguration.ID, DirectCast(Me.DataContext, WorkflowStatusViewModel).SelectedConfiguration.ProcessUBLInvoices.Value, DirectCast(Me.DataContext, WorkflowStatusViewModel).CurrentApproverID)
                allprocessedshown = False
                SetGridColumnsOrder()
            End If
        End If
        If e.Tile.Name = "tile_allinvoices" Then
            ' An empty criteria string clears the grid filter, so every loaded row is shown.
            filterGrid.FilterCriteria = CriteriaOperator.Parse("")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, True)


        End If
        If e.Tile.Name = "tile_approvedinvoices" Then
            ' For example, tile_approvedinvoices keeps only rows whose ApprovalStatus text is
            ' exactly 'Goedgekeurd'; the other status tiles differ only in that text.
            filterGrid.FilterCriteria = CriteriaOperator.Parse("[ApprovalStatus] = 'Goedgekeurd'")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
        End If
        If e.Tile.Name = "tile_disapprovedinvoices" Then
            filterGrid.FilterCriteria = CriteriaOperator.Parse("[ApprovalStatus] = 'Afgekeurd'")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
        End If
        If e.Tile.Name = "tile_datepassedinvoices" Then
            filterGrid.FilterCriteria = CriteriaOperator.Parse("[ApprovalStatus] = 'Verlopen'")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
        End If
        If e.Tile.Name = "tile_inprocessinvoices" Then
            filterGrid.FilterCriteria = CriteriaOperator.Parse("[ApprovalStatus] = 'In proces'")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
        End If
        If e.Tile.Name = "tile_newinvoices" Then
            filterGrid.FilterCriteria = CriteriaOperator.Parse("[ApprovalStatus] = 'Nieuw'")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
        End If
        ' Processed mode loads a different list from the view model, clears the filter, marks only
        ' this tile, hides the status, action and comment columns and turns off editing on
        ' TableView. allprocessedshown records this so the next click on another tile reloads the
        ' regular list.
        If e.Tile.Name = "tile_allprocessedinvoices" Then
            DirectCast(Me.DataContext, WorkflowStatusViewModel).ShowAllProcessedInvoices = True
            DirectCast(Me.DataContext, WorkflowStatusViewModel).GetAllProcessedInvoicesByKingConfigID("CRED", DirectCast(Me.DataContext, WorkflowStatusViewModel).SelectedConfiguration.ID, DirectCast(Me.DataContext, WorkflowStatusViewModel).SelectedConfiguration.ProcessUBLInvoices.Value, DirectCast(Me.DataContext, WorkflowStatusViewModel).CurrentApproverID)
            filterGrid.FilterCriteria = CriteriaOperator.Parse("")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            tile_approvedinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            tile_disapprovedinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            tile_datepassedinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            tile_inprocessinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            tile_newinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            tile_allprocessedinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, True)
            allprocessedshown = True
            filterGrid.Columns("SendToKing").Visible = False
            filterGrid.Columns("ApprovalStatus").Visible = False
            filterGrid.Columns("ApproveBeforeDate").Visible = False
            filterGrid.Columns("DeleteRow").Visible = False
            filterGrid.Columns("EditRow").Visible = False
            filterGrid.Columns("ContainsApproverComments").Visible = False
            filterGrid.Columns("ApproverEdited").Visible = False
            TableView.AllowEditing = False
            ApproversGrid.Columns("DeleteRow").Visible = False
            ApproversGrid.Columns("SaveRow").Visible = False

        End If

        ' Clearing the selection first makes the next assignment a real change, so
        ' SelectedItemChanged fires and reloads approver rows even when the first row is the same
        ' invoice as before.
        filterGrid.SelectedItem = Nothing

        ' FirstOrDefault yields Nothing when the filter leaves no rows, which leaves nothing
        ' selected.
        filterGrid.SelectedItem = filterGrid.GetAllFilteredAndSortedRows.FirstOrDefault
        filterGrid.Focus()
        filterGrid.UpdateLayout()
        filterGrid.InvalidateVisual()
        filterGrid.View.MoveFirstRow()
    End Sub


    ''' <summary>
    ''' Approver editing is allowed only when an invoice row is selected and
    ''' EditApproversInDashboard is set; every other case turns it off.
    ''' </summary>
    Private Sub SetApproversGridAllowEditingStatus()
        If filterGrid.SelectedItem Is Nothing OrElse Not DirectCast(Me.DataContext, WorkflowStatusViewModel).EditApproversInDashboard Then
            TableView.AllowEditing = False
        Else
            TableView.AllowEditing = True
        End If
    End Sub
    
    
    ''' <summary>
    ''' After a filter change, the earlier selection is looked up by ID in InvoiceCollection rather
    ''' than by reference, so a matching invoice in a rebuilt collection is still found. Without an
    ''' earlier selection, the first visible row is chosen.
    ''' </summary>
    Private Sub filterGrid_FilterChanged(sender As Object, e As RoutedEventArgs) Handles filterGrid.FilterChanged
        Dim oldselection = filterGrid.SelectedItem
        ' Called with 0 and True before the selection is restored; the selection change that
        ' follows calls it again with the chosen invoice's ID.
        DirectCast(Me.DataContext, WorkflowStatusViewModel).GetApproveInvoiceRows(0, True)
        SetApproversGridAllowEditingStatus()
        If Not oldselection Is Nothing Then
            filterGrid.SelectedItem = Nothing
            filterGrid.SelectedItem = DirectCast(Me.DataContext, WorkflowStatusViewModel).InvoiceCollection.Where(Function(x) x.ID = DirectCast(oldselection, Invoice).ID).FirstOrDefault
        Else
            filterGrid.SelectedItem = filterGrid.GetAllFilteredAndSortedRows.FirstOrDefault
        End If
        filterGrid.Focus()
        filterGrid.UpdateLayout()
        filterGrid.InvalidateVisual()
    End Sub

    Private Sub filterGrid_Loaded(sender As Object, e As RoutedEventArgs) Handles filterGrid.Loaded
        ' The approver filter box is shown only when CurrentApproverID is 0; any nonzero ID hides
        ' it.
        If DirectCast(Me.DataContext, WorkflowStatusViewModel).CurrentApproverID = 0 Then
            FilterOnApproverCombobox.Visibility = Windows.Visibility.Visible
        Else
            FilterOnApproverCombobox.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Loads approver rows for the newly selected invoice. With no selection, the
    ''' ApproveInvoiceCollection already held is bound unchanged.
    ''' </summary>
    Private Sub filterGrid_SelectedItemChanged(sender As Object, e As SelectedItemChangedEventArgs) Handles filterGrid.SelectedItemChanged
        If Not filterGrid.SelectedItem Is Nothing Then

            DirectCast(Me.DataContext, WorkflowStatusViewModel).GetApproveInvoiceRows(DirectCast(filterGrid.SelectedItem, Invoice).ID, False)
        End If
        ' Assigning a different value first forces the grid to rebind even when
        ' ApproveInvoiceCollection is the same object as before.
        ApproversGrid.ItemsSource = ""
        ApproversGrid.ItemsSource = DirectCast(Me.DataContext, WorkflowStatusViewModel).ApproveInvoiceCollection
        SetApproversGridAllowEditingStatus()
        SetGridColumnsOrder()
    End Sub
    Private Sub WorkflowStatus_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        filterGrid.Focus()
        ' The online-status refresh button stays visible only for the MU version type with an
        ' invoice portal license; the tick handler uses the same test to choose between its two
        ' refresh commands.
        If Not Singletons.SELVINIAVersion.Instance.Type = SELVINIAType.MU OrElse Not Singletons.SELVINIALicense.Instance.InvoicePortalLicense Then
            RefreshOnlinestatusButton.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
    ''' <summary>
    ''' Commits each edit as the value changes, so the bound row is updated without leaving the
    ''' cell.
    ''' </summary>
    Private Sub TableView_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles filterGridTable.CellValueChanging
        TryCast(sender, TableView).CommitEditing()
    End Sub

    ''' <summary>
    ''' The clicked button's Tag holds the row's Invoice.
    ''' </summary>
    Private Sub RemoveInvoiceFromStatusButton_Click(sender As Object, e As RoutedEventArgs)
        DirectCast(Me.DataContext, WorkflowStatusViewModel).RemoveInvoiceFromStatus(CType(DirectCast(e.Source, Button).Tag, Invoice))
    End Sub
    Private Sub ShowWorkflowInvoiceButton_Click(sender As Object, e As RoutedEventArgs)
        ' ApproverEditing on the shared export configuration is True unless the processed tile is
        ' selected, and it is set before the command runs with the button's Tag.
        If Not CBool(tile_allprocessedinvoices.GetValue(TileSelectionHelper.IsSelectedProperty)) Then
            Singletons.ExportToKingConfig.Instance.ApproverEditing = True
        Else
            Singletons.ExportToKingConfig.Instance.ApproverEditing = False
        End If

        DirectCast(Me.DataContext, WorkflowStatusViewModel).ShowWorkflowInvoiceCommand.Execute(DirectCast(e.Source, Button).Tag)

    End Sub
    Private Sub DeleteInvoiceInKingButton_Click(sender As Object, e As RoutedEventArgs)
        ' In processed mode the call is skipped, but the column reset, focus and redraw still run.
        If Not CBool(tile_allprocessedinvoices.GetValue(TileSelectionHelper.IsSelectedProperty)) Then DirectCast(Me.DataContext, WorkflowStatusViewModel).EditApprovalInvoice(CType(DirectCast(e.Source, Button).Tag, Invoice))
        SetGridColumnsOrder()
        filterGrid.Focus()
        filterGrid.UpdateLayout()
        filterGrid.InvalidateVisual()
    End Sub
    ''' <summary>
    ''' Reloads for the approver chosen in FilterOnApproverCombobox, or 0 when none is chosen, then
    ''' restores the earlier selection by ID.
    ''' </summary>
    Private Sub RefreshWorkflowRuleButton_Click(sender As Object, e As RoutedEventArgs)
        Dim oldselection = filterGrid.SelectedItem
        If Not FilterOnApproverCombobox.SelectedItem Is Nothing Then
            Dim approverid As Long = DirectCast(FilterOnApproverCombobox.SelectedItem, WorkflowApprover).ID
            DirectCast(Me.DataContext, WorkflowStatusViewModel).ReloadWorkflowInvoicesCollection(approverid)
        Else
            DirectCast(Me.DataContext, WorkflowStatusViewModel).ReloadWorkflowInvoicesCollection(0)
        End If

        SetGridColumnsOrder()

        ' Repeats the processed-mode load and column hiding from the tile click, so a refresh
        ' keeps showing processed invoices.
        If CBool(tile_allprocessedinvoices.GetValue(TileSelectionHelper.IsSelectedProperty)) Then
            DirectCast(Me.DataContext, WorkflowStatusViewModel).ShowAllProcessedInvoices = True

            DirectCast(Me.DataContext, WorkflowStatusViewModel).GetAllProcessedInvoicesByKingConfigID("CRED", DirectCast(Me.DataContext, WorkflowStatusViewModel).SelectedConfiguration.ID, DirectCast(Me.DataContext, WorkflowStatusViewModel).SelectedConfiguration.ProcessUBLInvoices.Value, DirectCast(Me.DataContext, WorkflowStatusViewModel).CurrentApproverID)
            filterGrid.FilterCriteria = CriteriaOperator.Parse("")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, False)
            allprocessedshown = True
            filterGrid.Columns("SendToKing").Visible = False
            filterGrid.Columns("ApprovalStatus").Visible = False
            filterGrid.Columns("ApproveBeforeDate").Visible = False
            filterGrid.Columns("DeleteRow").Visible = False
            filterGrid.Columns("EditRow").Visible = False
            filterGrid.Columns("ContainsApproverComments").Visible = False
            filterGrid.Columns("ApproverEdited").Visible = False
            TableView.AllowEditing = False
            ApproversGrid.Columns("DeleteRow").Visible = False
            ApproversGrid.Columns("SaveRow").Visible = False
        End If


        If Not oldselection Is Nothing Then


            filterGrid.SelectedItem = DirectCast(Me.DataContext, WorkflowStatusViewModel).InvoiceCollection.Where(Function(x) x.ID = DirectCast(oldselection, Invoice).ID).FirstOrDefault
        Else
            filterGrid.SelectedItem = filterGrid.GetAllFilteredAndSortedRows.FirstOrDefault
        End If
        filterGrid.Focus()
        filterGrid.UpdateLayout()
        filterGrid.InvalidateVisual()
    End Sub

    ''' <summary>
    ''' Saves settings, then resets the countdown and starts or stops the timer to match the
    ''' checkbox, but only when the minute count is nonzero; with 0 minutes the timer state is left
    ''' as it was.
    ''' </summary>
    Private Sub AutoRenewCheckbox_Checked(sender As Object, e As RoutedEventArgs)
        SaveSettings()
        If Not CInt(AutoRenewTimeoutTextBox.EditValue) = 0 Then

            ' Minutes become seconds: 5 minutes gives a Timeout of 300, one tick per second.
            Timeout = CInt(AutoRenewTimeoutTextBox.EditValue) * 60

            If CType(sender, CheckBox).IsChecked Then
                _mytimer.Interval = TimeSpan.FromSeconds(1)

                _mytimer.Start()
                NextSyncLabel.Visibility = Windows.Visibility.Visible
                CountdownTimer.Visibility = Windows.Visibility.Visible
            Else
                _mytimer.Stop()
                NextSyncLabel.Visibility = Windows.Visibility.Collapsed
                CountdownTimer.Visibility = Windows.Visibility.Collapsed
            End If
        End If
    End Sub

    ''' <summary>
    ''' A nonzero minute value restarts the countdown from the new value. A value of 0 stops the
    ''' timer and hides the countdown whatever the checkbox says.
    ''' </summary>
    Private Sub AutoRenewTimeoutTextBox_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
        SaveSettings()

        If Not CInt(AutoRenewTimeoutTextBox.EditValue) = 0 Then

            Timeout = CInt(AutoRenewTimeoutTextBox.EditValue) * 60

            _mytimer.Interval = TimeSpan.FromSeconds(1)

            If AutoRenewCheckbox.IsChecked Then
                ' Stopping before starting restarts the interval, so the first tick comes a full
                ' second after the change.
                _mytimer.Stop()
                _mytimer.Start()
                NextSyncLabel.Visibility = Windows.Visibility.Visible
                CountdownTimer.Visibility = Windows.Visibility.Visible
            Else
                _mytimer.Stop()
                NextSyncLabel.Visibility = Windows.Visibility.Collapsed
                CountdownTimer.Visibility = Windows.Visibility.Collapsed
            End If
        Else
            _mytimer.Stop()
            NextSyncLabel.Visibility = Windows.Visibility.Collapsed
            CountdownTimer.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
    Private Sub AutoUnblockInvoiceCheckBox_Checked(sender As Object, e As RoutedEventArgs)
        SaveSettings()
    End Sub

#Region "Timer"
    ''' <summary>
    ''' A DispatcherTimer ticks on the UI dispatcher, so the tick handler can update controls
    ''' directly.
    ''' </summary>
    Private _mytimer As DispatcherTimer = New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Seconds left until the next refresh; being Shared, every instance of the view counts down
    ''' the same value.
    ''' </summary>
    Private Shared Timeout As Integer = 0
    ''' <summary>
    ''' Backing field for IgnoreChanges, which is True only while LoadTimerSettings copies settings
    ''' into the controls.
    ''' </summary>
    Private _IgnoreChanges As Boolean = False
    ''' <summary>
    ''' These tile clicks stop the countdown; it resumes only when the checkbox or minute box
    ''' handlers start the timer again.
    ''' </summary>
    Private Sub WorkflowRulesTile_Click(sender As Object, e As EventArgs)
        _mytimer.Stop()
    End Sub

    Private Sub WorkflowHomeTile_Click(sender As Object, e As EventArgs)
        _mytimer.Stop()
    End Sub

    Public Property IgnoreChanges() As Boolean
        Get
            Return _IgnoreChanges
        End Get
        Set(ByVal value As Boolean)
            _IgnoreChanges = value
        End Set
    End Property

    ''' <summary>
    ''' Persists minutes, auto renew and auto unblock to My.Settings unless IgnoreChanges is set.
    ''' IsChecked.Value needs both checkboxes to hold True or False, not Nothing.
    ''' </summary>
    Private Sub SaveSettings()
        If IgnoreChanges = False Then
            My.Settings.AutoRenewMinutes = CInt(AutoRenewTimeoutTextBox.EditValue)
            My.Settings.AutoRenewWorkflow = AutoRenewCheckbox.IsChecked.Value
            My.Settings.AutoUnblockInvoice = AutoUnblockInvoiceCheckBox.IsChecked.Value
            My.Settings.Save()
        End If
    End Sub
    ''' <summary>
    ''' The IgnoreChanges bracket means any handler raised by these assignments does not save the
    ''' values being loaded.
    ''' </summary>
    Private Sub LoadTimerSettings()
        IgnoreChanges = True
        AutoRenewTimeoutTextBox.EditValue = My.Settings.AutoRenewMinutes
        AutoRenewCheckbox.IsChecked = My.Settings.AutoRenewWorkflow
        AutoUnblockInvoiceCheckBox.IsChecked = My.Settings.AutoUnblockInvoice
        IgnoreChanges = False

    End Sub

    ''' <summary>
    ''' Each tick lowers Timeout by one and shows it, for example "299s". At 0 the timer stops so no
    ''' tick runs during the awaited work, then the refresh command is chosen by version type and
    ''' portal license. Invoices are unblocked if that box is checked, and the countdown restarts.
    ''' </summary>
    Private Async Sub myTickEvent(sender As Object, e As EventArgs)
        Dim result As Object
        If Timeout = 0 Then
            _mytimer.Stop()
            If Not Singletons.SELVINIAVersion.Instance.Type = SELVINIAType.MU Or Not Singletons.SELVINIALicense.Instance.InvoicePortalLicense Then
                result = Await DirectCast(Me.DataContext, WorkflowStatusViewModel).RefreshInvoicesCommand_Execute("")
            Else
                result = Await DirectCast(Me.DataContext, WorkflowStatusViewModel).RefreshOnlineStatusCommand_Execute("")
            End If
            If AutoUnblockInvoiceCheckBox.IsChecked Then
                result = Await DirectCast(Me.DataContext, WorkflowStatusViewModel).UnblockInvoicesInKingCommand_Execute(False)
            End If
            ' The minute box is read again here, so a changed value applies from the next
            ' countdown.
            Timeout = CInt(AutoRenewTimeoutTextBox.EditValue) * 60
            _mytimer.Start()
        Else
            Timeout = Timeout - 1
            CountdownTimer.Content = CStr(Timeout) & "s"
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Nothing happens when no invoice is selected or in the DeleteRow column. For the row handle
    ''' tested here with no row object, a new row is added and focus moves back through the
    ''' previous, last and previous rows.
    ''' </summary>
    Private Sub TableView_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles TableView.ShowingEditor
        If filterGrid.SelectedItem Is Nothing Then Exit Sub
        Dim view As TableView = CType(sender, TableView)

        If view.DataControl.CurrentColumn.FieldName = "DeleteRow" Then Exit Sub

        If e.RowHandle = -2147483647 AndAlso e.Row Is Nothing Then
            view.AddNewRow()
            view.MovePrevRow()
            view.MoveLastRow()
            view.MovePrevRow()
        End If
    End Sub
    ''' <summary>
    ''' After the first load, changing the configuration resets the tiles to all invoices, clears
    ''' the filter, reapplies permission-based columns and selects the first row. The approver
    ''' filter box follows CurrentApproverID on every change, including the first load.
    ''' </summary>
    Private Sub cmbSelectKingconfig_SelectedIndexChanged(sender As Object, e As RoutedEventArgs) Handles cmbSelectKingconfig.SelectedIndexChanged
        If Not DirectCast(Me.DataContext, WorkflowStatusViewModel).FirstLoad Then
            SetTileColours()
            filterGrid.FilterCriteria = CriteriaOperator.Parse("")
            Me.tile_allinvoices.SetValue(TileSelectionHelper.IsSelectedProperty, True)


            filterGrid.Columns("DeleteRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).AllowToDeleteWorkflows
            filterGrid.Columns("EditRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditInvoiceInKing
            ApproversGrid.Columns("SaveRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditApproversInDashboard
            ApproversGrid.Columns("DeleteRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditApproversInDashboard
            filterGrid.SelectedItem = Nothing
            filterGrid.SelectedItem = filterGrid.GetAllFilteredAndSortedRows.FirstOrDefault
            filterGrid.Focus()
            filterGrid.UpdateLayout()
            filterGrid.InvalidateVisual()
            filterGrid.View.MoveFirstRow()
            Me.SetGridColumnsOrder()
        End If
        If DirectCast(Me.DataContext, WorkflowStatusViewModel).CurrentApproverID = 0 Then
            FilterOnApproverCombobox.Visibility = Windows.Visibility.Visible
        Else
            FilterOnApproverCombobox.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Puts invoice columns in a fixed visible order from DeleteRow at 0 to
    ''' ContainsApproverComments at 12. When the processed tile is selected, the action and status
    ''' columns are hidden again afterwards, so any refresh that calls this keeps processed mode
    ''' intact.
    ''' </summary>
    Private Sub SetGridColumnsOrder()
        filterGrid.Columns("DeleteRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).AllowToDeleteWorkflows
        filterGrid.Columns("DeleteRow").VisibleIndex = 0
        filterGrid.Columns("OpenInNewWindowRow").VisibleIndex = 1
        filterGrid.Columns("EditRow").Visible = DirectCast(Me.DataContext, WorkflowStatusViewModel).EditInvoiceInKing
        filterGrid.Columns("EditRow").VisibleIndex = 2
        filterGrid.Columns("SendToKing").Visible = True
        filterGrid.Columns("SendToKing").VisibleIndex = 3
        filterGrid.Columns("ApprovalStatus").Visible = True
        filterGrid.Columns("ApprovalStatus").VisibleIndex = 4
        filterGrid.Columns("ApproveBeforeDate").Visible = True
        filterGrid.Columns("ApproveBeforeDate").VisibleIndex = 5
        filterGrid.Columns("CreditorNumber").Visible = True
        filterGrid.Columns("CreditorNumber").VisibleIndex = 6
        filterGrid.Columns("ExternalInvoiceID").Visible = True
        filterGrid.Columns("ExternalInvoiceID").VisibleIndex = 7
        filterGrid.Columns("InvoiceDate").Visible = True
        filterGrid.Columns("InvoiceDate").VisibleIndex = 8
        filterGrid.Columns("InvoiceDueDate").Visible = True
        filterGrid.Columns("InvoiceDueDate").VisibleIndex = 9
        filterGrid.Columns("InvoiceTotal").Visible = True
        filterGrid.Columns("InvoiceTotal").VisibleIndex = 10
        filterGrid.Columns("InvoiceDescription").Visible = True
        filterGrid.Columns("InvoiceDescription").VisibleIndex = 11

        filterGrid.Columns("ContainsApproverComments").Visible = True
        filterGrid.Columns("ContainsApproverComments").VisibleIndex = 12
        ' ApproverEdited is placed at 13 only under this condition; otherwise it keeps whatever
        ' visibility it already had.
        If Singletons.SELVINIALicense.Instance.EnterpriseLicense AndAlso Singletons.CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
            filterGrid.Columns("ApproverEdited").Visible = True
            filterGrid.Columns("ApproverEdited").VisibleIndex = 13
        End If

        If CBool(tile_allprocessedinvoices.GetValue(TileSelectionHelper.IsSelectedProperty)) Then
            filterGrid.Columns("DeleteRow").Visible = False
            filterGrid.Columns("EditRow").Visible = False
            filterGrid.Columns("SendToKing").Visible = False
            filterGrid.Columns("ApprovalStatus").Visible = False
            filterGrid.Columns("ApproveBeforeDate").Visible = False
            filterGrid.Columns("DeleteRow").Visible = False
            filterGrid.Columns("EditRow").Visible = False
            filterGrid.Columns("ContainsApproverComments").Visible = False
            filterGrid.Columns("ApproverEdited").Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Same approver reload as the refresh button, but it selects the first visible row instead of
    ''' restoring the old selection.
    ''' </summary>
    Private Sub FilterOnApproverCombobox_SelectedIndexChanged(sender As Object, e As RoutedEventArgs) Handles FilterOnApproverCombobox.SelectedIndexChanged
        If Not FilterOnApproverCombobox.SelectedItem Is Nothing Then
            Dim approverid As Long = DirectCast(FilterOnApproverCombobox.SelectedItem, WorkflowApprover).ID
            DirectCast(Me.DataContext, WorkflowStatusViewModel).ReloadWorkflowInvoicesCollection(approverid)
        Else
            DirectCast(Me.DataContext, WorkflowStatusViewModel).ReloadWorkflowInvoicesCollection(0)
        End If
        filterGrid.SelectedItem = filterGrid.GetAllFilteredAndSortedRows.FirstOrDefault
        filterGrid.Focus()
        filterGrid.UpdateLayout()
        filterGrid.InvalidateVisual()
    End Sub

    ''' <summary>
    ''' Awaits the online-status refresh, then restores column order and either the earlier
    ''' selection by ID or the first visible row.
    ''' </summary>
    Private Async Sub RefreshOnlinestatusButton_Click(sender As Object, e As RoutedEventArgs)
        Dim oldselection = filterGrid.SelectedItem
        Await DirectCast(Me.DataContext, WorkflowStatusViewModel).RefreshOnlineStatusCommand_Execute("")
        SetGridColumnsOrder()
        If Not oldselection Is Nothing Then
            filterGrid.SelectedItem = DirectCast(Me.DataContext, WorkflowStatusViewModel).InvoiceCollection.Where(Function(x) x.ID = DirectCast(oldselection, Invoice).ID).FirstOrDefault
        Else
            filterGrid.SelectedItem = filterGrid.GetAllFilteredAndSortedRows.FirstOrDefault
        End If
        filterGrid.Focus()
        filterGrid.UpdateLayout()
        filterGrid.InvalidateVisual()
    End Sub

    ''' <summary>
    ''' The button passes True to the unblock command, while the timer tick passes False.
    ''' </summary>
    Private Async Sub UpdateKingButton_Click(sender As Object, e As RoutedEventArgs)
        Await DirectCast(Me.DataContext, WorkflowStatusViewModel).UnblockInvoicesInKingCommand_Execute(True)
        SetGridColumnsOrder()
    End Sub
End Class
