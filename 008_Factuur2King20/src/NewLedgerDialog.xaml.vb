' Code-behind for a dialog that creates a ledger. It focuses the ledger number box on load and
' sets ScreenClosed on the shared CreateNewRelation instance on unload. Three combo boxes accept
' typed input through ProcessNewValue handlers. Each handler keeps a popup item of the expected
' type, or else looks up the item by its number in the matching collection of the view model.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Editors
Imports SELVINIA.Common.Model
Imports SELVINIA.Helpers
Imports SELVINIA.Views.Extensions
Imports Factuur2King20.ViewModel

Public Class NewLedgerDialog
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub NewLedgerDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtLedgerNumber.Focus()
    End Sub

    Private Sub NewLedgerDialog_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' This runs on every unload, however the dialog was closed, so the shared instance can
        ' tell the screen is gone.
        CreateNewRelation.Instance.ScreenClosed = True
    End Sub

    Private Sub LedgerCombobox_ProcessNewValue(sender As DependencyObject, e As ProcessNewValueEventArgs) Handles LedgerCombobox.ProcessNewValue
        Dim x As MyComboBox = CType(e.Source, MyComboBox)
        If x IsNot Nothing Then
            Dim newItem = x.GetPopupBoxSelectedItem()
            If newItem IsNot Nothing Then
                ' If the popup item is not a Ledger, the typed display text is matched against
                ' rksnummer. The first match wins, and no match or a null collection sets
                ' SelectedItem to Nothing.
                If newItem.GetType() Is GetType(Ledger) Then
                    x.SelectedItem = newItem
                Else
                    x.SelectedItem = CType(DataContext, NewLedgerDialogViewModel).LedgerCollection?.Where(Function(f) f.rksnummer = x.DisplayText.ToString()).FirstOrDefault()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the ledger handler, matching typed text against KPNumber.
    ''' </summary>
    Private Sub CostPlaceComboBox_ProcessNewValue(sender As DependencyObject, e As ProcessNewValueEventArgs) Handles CostPlaceComboBox.ProcessNewValue
        Dim x As MyComboBox = CType(e.Source, MyComboBox)
        If x IsNot Nothing Then
            Dim newItem = x.GetPopupBoxSelectedItem()
            If newItem IsNot Nothing Then
                If newItem.GetType() Is GetType(CostPlace) Then
                    x.SelectedItem = newItem
                Else
                    x.SelectedItem = CType(DataContext, NewLedgerDialogViewModel).CostPlaceCollection?.Where(Function(f) f.KPNumber = x.DisplayText.ToString()).FirstOrDefault()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow again, matching typed text against KDNumber.
    ''' </summary>
    Private Sub CostCarrierComboBox_ProcessNewValue(sender As DependencyObject, e As ProcessNewValueEventArgs) Handles CostCarrierComboBox.ProcessNewValue
        Dim x As MyComboBox = CType(e.Source, MyComboBox)
        If x IsNot Nothing Then
            Dim newItem = x.GetPopupBoxSelectedItem()
            If newItem IsNot Nothing Then
                If newItem.GetType() Is GetType(CostCarrier) Then
                    x.SelectedItem = newItem
                Else
                    x.SelectedItem = CType(DataContext, NewLedgerDialogViewModel).CostCarrierCollection?.Where(Function(f) f.KDNumber = x.DisplayText.ToString()).FirstOrDefault()
                End If
            End If
        End If
    End Sub
End Class
