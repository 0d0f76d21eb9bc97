' Code-behind for a grid of keyword rows. It sizes the content grid to the host window and fills
' default values into each new row. It posts editor values to the grid as they change. It also
' hides the warehouse-creditor control unless order matching is enabled and licensed. New-row
' defaults come from SetupKeyword.Instance, so its ProcessType, CreditorNumber and
' AdministratieCode must be set before a user adds a row.
Imports System.Windows
Imports DevExpress
Imports DevExpress.Data
Imports DevExpress.Docs
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.FilteringUI
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports System

Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Printing
Imports System.Windows.Controls
Imports SELVINIA.Common
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports log4net
Imports DevExpress.Xpf.WindowsUI
Imports SELVINIA.Common.Helpers
Imports SELVINIA.Common.Errors

Public Class KeywordMatching

    Private Sub KeywordMatching_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        ' Window.GetWindow must find a host window here, since the result is used without a check.
        If Window.GetWindow(Me).WindowState = WindowState.Maximized Then
            ' The margin depends on window state; for example, a maximised window with
            ' ActualHeight 900 gives a grid height of 845, and the same height unmaximised gives
            ' 862.
            contentgrid.Height = Window.GetWindow(Me).ActualHeight - 55
        Else
            contentgrid.Height = Window.GetWindow(Me).ActualHeight - 38
        End If

    End Sub

    Private Sub TableView_ShownEditor(sender As Object, e As EditorEventArgs)

        ' Only the new-item row is handled. Existing rows keep the editor's normal value flow.
        If TableView.FocusedRowHandle = DevExpress.Xpf.Grid.GridControl.NewItemRowHandle Then
            ' The event is raised with identical old and new values before the editor is loaded
            ' from the cell. This makes the editor show the defaults written by
            ' TableView_InitNewRow.
            e.Editor.RaiseEvent(New EditValueChangedEventArgs(e.Editor.EditValue, e.Editor.EditValue))
            e.Editor.EditValue = KeywordListGrid.GetCellValue(e.RowHandle, e.Column)
        End If

    End Sub

    Private Sub TableView_InitNewRow(sender As Object, e As InitNewRowEventArgs)
        ' Plain and UBL sales-invoice imports mark the row "DEB". Every other process type gets
        ' "CRED". Or evaluates both comparisons, which has no side effects here.
        If SetupKeyword.Instance.ProcessType = ImportProcessType.ImportSalesInvoice Or SetupKeyword.Instance.ProcessType = ImportProcessType.ImportUBLSalesInvoice Then
            KeywordListGrid.SetCellValue(e.RowHandle, "CreditorType", "DEB")
        Else
            KeywordListGrid.SetCellValue(e.RowHandle, "CreditorType", "CRED")
        End If
        ' Every new row starts with FilterType "EXACT", whatever the process type.
        KeywordListGrid.SetCellValue(e.RowHandle, "FilterType", "EXACT")

        KeywordListGrid.SetCellValue(e.RowHandle, "CreditorNumber", SetupKeyword.Instance.CreditorNumber)
        KeywordListGrid.SetCellValue(e.RowHandle, "AdministratieCode", SetupKeyword.Instance.AdministratieCode)
    End Sub

    Private Sub TableView_CellValueChanging(sender As Object, e As CellValueChangedEventArgs)
        ' Posting on every change commits the editor value to the grid immediately instead of
        ' waiting for the cell to lose focus. The sender must be a TableView, or TryCast yields
        ' Nothing and the call throws.
        TryCast(sender, TableView).PostEditor()
    End Sub

    Private Sub KeywordMatching_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The control is hidden if either the configuration flag or the licence is off. Nothing in
        ' this class makes it visible again.
        If Not KingConfigSingleton.Instance.EnableOrderMatching Or Not SELVINIALicense.Instance.WarehouseReceiptMatchingLicense Then
            SetWarehouseCreditor.Visible = False
        End If

    End Sub
End Class
