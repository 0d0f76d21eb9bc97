' Code-behind for a view that lists workflow rules and swaps to an edit panel to create, edit or
' copy one, handing every data operation to the WorkflowRulesViewModel found in DataContext.
' Button handlers call the view model first or last as needed, and LoadWorkflowEditForm and
' LoadWorkflowListForm switch the two panels. While a rule is open, approvers marked active are
' preselected in the approver grid, and per-group editors copy a minimum count or group order into
' every approver of that group. Saving applies the filter, saves the rule, then writes one record
' per approver and one per approver group before returning to the list.
Imports System.Resources
Imports System.Windows
Imports System.Windows.Threading
Imports DevExpress.Data
Imports DevExpress.Mvvm.DataAnnotations
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common.Model
Imports SELVINIA.Helpers
Imports SELVINIA.ViewModel.ViewModel

#Region " Imports "

#End Region ' Imports

Partial Public Class WorkflowRules

#Region " Fields "

    ''' <summary>
    ''' Shared across all instances of this view; set to the selected rule when editing or copying
    ''' starts.
    ''' </summary>
    Private Shared EditedRow As Object

    Private Shared NotUserChecked As Boolean = False
#End Region ' Fields

#Region " Properties "

#End Region ' Properties

#Region " Consructors "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region ' Consructors

#Region " Control Events "

    ''' <summary>
    ''' Posting the editor commits the value being typed to the bound row straight away instead of
    ''' waiting for the cell to lose focus.
    ''' </summary>
    Private Sub TableView_CellValueChanging(sender As Object, e As CellValueChangedEventArgs)
        TryCast(sender, TableView).PostEditor()
    End Sub

    ''' <summary>
    ''' Group header text comes from the view model, built from the group value as a string; a null
    ''' group value keeps the grid's default text.
    ''' </summary>
    Private Sub ApproverSelectionGrid_CustomGroupDisplayText(sender As Object, e As CustomGroupDisplayTextEventArgs) Handles ApproverSelectionGrid.CustomGroupDisplayText
        If e.Value IsNot Nothing Then
            e.DisplayText = CType(DataContext, ViewModel.WorkflowRulesViewModel).GenerateWarehouseReceiptHeader(e.Value.ToString)
        End If
    End Sub

    Private Sub NewWorkflowRuleButton_Click(sender As Object, e As RoutedEventArgs)
        ' The view model prepares the new rule before the edit panel is shown.
        CType(DataContext, ViewModel.WorkflowRulesViewModel).NewWorkflowRule()
        LoadWorkflowEditForm()
    End Sub

    Private Sub EditWorkflowRuleButton_Click(sender As Object, e As RoutedEventArgs)
        If WorkflowRulesList.SelectedItem IsNot Nothing Then
            ' Selection is read from ActiveForThisWorkflow only after EditWorkflowRule runs, so
            ' the grid shows the flags that call leaves in WorkflowApproverCollection.
            LoadWorkflowEditForm()
            EditedRow = WorkflowRulesList.SelectedItem
            CType(DataContext, ViewModel.WorkflowRulesViewModel).EditWorkflowRule(CType(WorkflowRulesList.SelectedItem, WorkflowRule))
            ApproverSelectionGrid.SelectedItems = CType(DataContext, ViewModel.WorkflowRulesViewModel).WorkflowApproverCollection.Where(Function(x) x.ActiveForThisWorkflow = True).ToList
        End If
    End Sub

    Private Sub CopyWorkflowRuleButton_Click(sender As Object, e As RoutedEventArgs)
        If WorkflowRulesList.SelectedItem IsNot Nothing Then
            ' Copy follows the same sequence as edit, with CopyWorkflowRule instead of
            ' EditWorkflowRule.
            LoadWorkflowEditForm()
            EditedRow = WorkflowRulesList.SelectedItem
            CType(DataContext, ViewModel.WorkflowRulesViewModel).CopyWorkflowRule(CType(WorkflowRulesList.SelectedItem, WorkflowRule))
            ApproverSelectionGrid.SelectedItems = CType(DataContext, ViewModel.WorkflowRulesViewModel).WorkflowApproverCollection.Where(Function(x) x.ActiveForThisWorkflow = True).ToList

        End If
    End Sub

    ''' <summary>
    ''' The config selector is disabled while a rule is open; LoadWorkflowListForm reverses all
    ''' three settings.
    ''' </summary>
    Public Sub LoadWorkflowEditForm()
        cmbSelectKingconfig.IsEnabled = False
        WorkflowListGrid.Visibility = Visibility.Hidden
        EditWorkflowGrid.Visibility = Visibility.Visible
    End Sub

    Public Sub LoadWorkflowListForm()
        cmbSelectKingconfig.IsEnabled = True
        WorkflowListGrid.Visibility = Visibility.Visible
        EditWorkflowGrid.Visibility = Visibility.Hidden
    End Sub

    Private Sub DeleteWorkflowRuleButton_Click(sender As Object, e As RoutedEventArgs)
        If WorkflowRulesList.SelectedItem IsNot Nothing Then
            ' Nothing is deleted when no rule is selected; the ID and name of the selected rule
            ' are passed.
            CType(DataContext, ViewModel.WorkflowRulesViewModel).DeleteWorkflowRule(CType(Me.WorkflowRulesList.SelectedItem, WorkflowRule).ID, CType(Me.WorkflowRulesList.SelectedItem, WorkflowRule).Name)
        End If
    End Sub

    Private Sub RefreshWorkflowRuleButton_Click(sender As Object, e As RoutedEventArgs)
        CType(DataContext, ViewModel.WorkflowRulesViewModel).ReloadWorkflowRules()
    End Sub

    Private Sub SetMinimumApprovers_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        If Not String.IsNullOrWhiteSpace(CType(sender, DevExpress.Xpf.Editors.TextEdit).Text) Then
            ' The Tag holds the group header text; removing the prefix leaves the group name, e.g.
            ' "Fiatteurs met kenmerk: Sales" becomes "Sales", which is matched against
            ' ApproverGroupName.
            Dim approverGroupName As String = CType(CType(sender, DevExpress.Xpf.Editors.TextEdit).Tag, String).Replace("Fiatteurs met kenmerk: ", "")
            ' Non-numeric text, such as a lone minus sign, is ignored here. Blank or
            ' whitespace-only text is skipped by the check above.
            Dim minApprovers As Integer
            If Not Integer.TryParse(CType(sender, DevExpress.Xpf.Editors.TextEdit).Text, minApprovers) Then Return
            For Each WorkflowApprover As WorkflowApprover In CType(DataContext, ViewModel.WorkflowRulesViewModel).WorkflowApproverCollection.Where(Function(x) x.ApproverGroupName = approverGroupName)
                ' Negative input is stored as its positive value, so "-3" sets 3 on each approver
                ' in the group.
                If minApprovers < 0 Then minApprovers = minApprovers * -1
                WorkflowApprover.MinimumApprovers = minApprovers
            Next
        End If
    End Sub

    Private Sub SetApproverGroupOrder_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        If Not String.IsNullOrWhiteSpace(CType(sender, DevExpress.Xpf.Editors.ComboBoxEdit).Text) Then
            Dim approverGroupName As String = CType(CType(sender, DevExpress.Xpf.Editors.ComboBoxEdit).Tag, String).Replace("Fiatteurs met kenmerk: ", "")
            ' Typed text that is not a whole number is ignored.
            Dim approverGroupOrder As Integer
            ' Unlike the minimum approvers, a negative order is stored unchanged.
            If Not Integer.TryParse(CType(sender, DevExpress.Xpf.Editors.ComboBoxEdit).Text, approverGroupOrder) Then Return
            For Each WorkflowApprover As WorkflowApprover In CType(DataContext, ViewModel.WorkflowRulesViewModel).WorkflowApproverCollection.Where(Function(x) x.ApproverGroupName = approverGroupName)
                WorkflowApprover.ApproverGroupOrder = approverGroupOrder
            Next
        End If
    End Sub

    Private Sub SaveCriteriaButton_Click(sender As Object, e As RoutedEventArgs)
        ' The filter editor's pending filter is applied before the view model is validated and its
        ' FilterCriteria checked.
        filterEditor.ApplyFilter()
        Dim vm As ViewModel.WorkflowRulesViewModel = CType(DataContext, ViewModel.WorkflowRulesViewModel)
        If vm.IsValid Then
            If vm.FilterCriteria IsNot Nothing Then
                ' The returned ID links every approver and group record written below to this
                ' rule.
                Dim workflowRuleID As Long = vm.SaveWorkflowRule()
                ' Active flags are rebuilt from the grid selection, and each approver is written
                ' as an "Approver" record with group name and minimum left Nothing and group order
                ' 0.
                For Each approver As WorkflowApprover In vm.WorkflowApproverCollection
                    If ApproverSelectionGrid.SelectedItems.Contains(approver) Then
                        approver.ActiveForThisWorkflow = True
                    Else
                        approver.ActiveForThisWorkflow = False
                    End If
                    vm.CreateUpdateApprover(approver.ActiveForThisWorkflow, workflowRuleID, approver.ID, "Approver", Nothing, Nothing, CStr(approver.ApproveOrder), approver.DoNotBlockInvoice, 0, approver.MaxApprovalValue)
                Next
                ' One "ApproverGroup" record per distinct group name; its minimum and order come
                ' from the first approver of the group, which the per-group editors keep equal
                ' across members.
                For Each approverGroup In vm.WorkflowApproverCollection.Select(Function(x) x.ApproverGroupName).Distinct
                    Dim minimumApprovers As String = vm.WorkflowApproverCollection.First(Function(x) x.ApproverGroupName = approverGroup).MinimumApprovers.ToString
                    Dim approverGroupOrder As Integer = vm.WorkflowApproverCollection.First(Function(x) x.ApproverGroupName = approverGroup).ApproverGroupOrder
                    Dim isActive As Boolean = True
                    ' A group is active only when no member is inactive: three approvers with two
                    ' selected leaves one inactive, so isActive is False.
                    If Not (vm.WorkflowApproverCollection.Where(Function(x) Not x.ActiveForThisWorkflow And x.ApproverGroupName = approverGroup).Count < 1) Then
                        isActive = False
                    End If
                    vm.CreateUpdateApprover(isActive, workflowRuleID, 0, "ApproverGroup", approverGroup, minimumApprovers, Nothing, Nothing, approverGroupOrder, 0)
                Next
                ' The list returns only after a valid save with criteria; otherwise the edit panel
                ' stays open.
                LoadWorkflowListForm()
            End If
        End If
    End Sub
#End Region ' Control Events

End Class
