Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common.Singletons

Public Class CheckInvoiceFields_SalesInvoices
    Private Sub InvoiceFields_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The control can load before it sits in a window; without an owner it returns early and
        ' also skips the item number and webservice settings below.
        Dim windowOwner As Window = Window.GetWindow(Me)
        If windowOwner Is Nothing Then
            Return
        End If

        ' Only the owner type decides the DataContext: the main window keeps the inherited one,
        ' the second screen gets the shared view model, and any other owner leaves it unchanged.
        Dim win = TryCast(windowOwner, Factuur2King2._0.MainWindow)
        If win IsNot Nothing Then
            'Not needed, Bindings are explicit
        Else

            Dim win2 = TryCast(windowOwner, Factuur2King2._0.SecondScreen)
            If win2 IsNot Nothing Then
                'Dit is uiteindelijk de checkinvoicefields control op de second machine
                'DataContext of control is used in codebehind only 
                DataContext = CheckInvoice.ViewModel
            End If

        End If
        If (KingConfigSingleton.Instance.ManualItemNumberSalesInvoices) Then
            lbItemNumberTextBox.Visibility = Windows.Visibility.Visible
            txtItemNumberTextBox.Visibility = Windows.Visibility.Visible

        Else
            ' Hidden rather than Collapsed, so the fixed 30-high row keeps its space and the rows
            ' below stay in place.
            lbItemNumberTextBox.Visibility = Windows.Visibility.Hidden
            txtItemNumberTextBox.Visibility = Windows.Visibility.Hidden

        End If

        ' A blank location or a blank port is enough to hide the block message. Nothing here shows
        ' it again.
        If String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.KingWebserviceLocation) OrElse
            String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.KingWebservicePort) Then
            memoBlockInKing.Visibility = Windows.Visibility.Hidden
        End If
    End Sub


    Public Shared ReadOnly Property IsDesignMode() As Boolean
        Get
            ' This is design mode whenever the AppDomain name contains "DefaultDomain".
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property

    Private Sub creditor_CreditorTextBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles creditor_CreditorTextBox.ProcessNewValue
        Dim currentControl = CType(e.Source, SELVINIA.Views.Extensions.MyComboBox)
        If currentControl IsNot Nothing Then
            Dim newItem = currentControl.GetPopupBoxSelectedItem
            If newItem IsNot Nothing Then
                ' A popup pick is already a Debtor. Otherwise the typed text is matched on
                ' companyid; no match, or no collection, sets SelectedItem to Nothing.
                If newItem.GetType Is GetType(SELVINIA.Common.Model.Debtor) Then
                    'If Popupbox, then just select the new value in the combobox, and do not add a new value in the editbox
                    'When adding a new value in the editbox, no display or edit value is set
                    'Use Popupvalue instead.
                    currentControl.SelectedItem = newItem
                Else
                    'If value is added in the editbox, then add this value to the editvalue, and add it to the datacollection
                    currentControl.SelectedItem = CType(DataContext, ViewModel.CheckInvoiceViewModel).DebtorCollection?.Where(Function(x As SELVINIA.Common.Model.Debtor) x.companyid = currentControl.DisplayText.ToString()).FirstOrDefault()
                End If
            End If
        End If
    End Sub

    Private Sub LedgerNumberTextBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles LedgerNumberTextBox.ProcessNewValue
        Dim currentControl = CType(e.Source, SELVINIA.Views.Extensions.MyComboBox)
        If currentControl IsNot Nothing Then
            Dim newItem = currentControl.GetPopupBoxSelectedItem()
            If newItem IsNot Nothing Then
                If newItem.GetType Is GetType(SELVINIA.Common.Model.Ledger) Then
                    'If Popupbox, then just select the new value in the combobox, and do not add a new value in the editbox
                    'When adding a new value in the editbox, no display or edit value is set
                    'Use Popupvalue instead.
                    currentControl.SelectedItem = newItem

                Else
                    'If value is added in the editbox, then add this value to the editvalue, and add it to the datacollection
                    currentControl.SelectedItem = CType(DataContext, ViewModel.CheckInvoiceViewModel).LedgerCollection?.Where(Function(x As SELVINIA.Common.Model.Ledger) x.rksnummer = currentControl.DisplayText.ToString()).FirstOrDefault()
                End If
            End If
        End If
    End Sub

    Private Sub CurrencyCodeTextBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles CurrencyCodeTextBox.ProcessNewValue
        Dim currentControl = CType(e.Source, SELVINIA.Views.Extensions.MyComboBox)
        If currentControl IsNot Nothing Then
            Dim newItem = currentControl.GetPopupBoxSelectedItem
            If newItem IsNot Nothing Then
                If newItem.GetType Is GetType(SELVINIA.Common.Model.Currency) Then
                    'If Popupbox, then just select the new value in the combobox, and do not add a new value in the editbox
                    'When adding a new value in the editbox, no display or edit value is set
                    'Use Popupvalue instead.
                    currentControl.SelectedItem = newItem

                Else
                    'If value is added in the editbox, then add this value to the editvalue, and add it to the datacollection
                    currentControl.SelectedItem = CType(DataContext, ViewModel.CheckInvoiceViewModel).CurrencyCollection?.Where(Function(x As SELVINIA.Common.Model.Currency) x.currencycode = currentControl.DisplayText.ToString()).FirstOrDefault()
                End If
            End If
        End If
    End Sub

    Private Sub CreditorTextBoxAddValue_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' "DEB" is the same code the creditor refresh button passes to ImportAction.
        CType(DataContext, ViewModel.CheckInvoiceViewModel).AddNewKingValue("DEB")
    End Sub

    Private Sub LedgerTextBoxAddValue_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' "LED" is the same code the ledger refresh button passes to ImportAction.
        CType(DataContext, ViewModel.CheckInvoiceViewModel).AddNewKingValue("LED")

    End Sub

    Private Sub CheckInvoiceFields_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

        If _
            IsDesignMode Then

            'Als codeevaluator ingeschakeld is, dan wordt deze unload icm unused namespace getriggerd
            'Crash dan
            Return
        End If

        ' These flags are reset on every unload, so the view model must still be the DataContext
        ' at this point.
        CType(DataContext, ViewModel.CheckInvoiceViewModel).HideCheckInvoiceFieldsColumn = False
        CType(DataContext, ViewModel.CheckInvoiceViewModel).SecondScreenLoaded = False

    End Sub


    Private Sub OnPasteInDateFieldUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' This runs on KeyUp, so it fires after the editor has already handled the keystroke.
        If e.Key = Input.Key.V And (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then

            ' CDate parses with the current culture. Empty or non-date clipboard text throws, and
            ' the value stays unchanged.
            Try
                'This will generate a cast exception if Date is not present in clipboard
                CType(sender, DevExpress.Xpf.Editors.DateEdit).EditValue = CDate(Clipboard.GetText)

            Catch ex As Exception

            End Try

        End If
        ' Every key-up is marked handled, not only Ctrl+V.
        e.Handled = True
    End Sub

    Private Sub OnRightClickDatePaste(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim item As MenuItem
            item = CType(sender, MenuItem)

            If item IsNot Nothing Then
                ' The XAML binds CommandParameter to the enclosing ContextMenu, whose
                ' PlacementTarget is the field that was right-clicked.
                Dim view = CType(item.CommandParameter, ContextMenu)
                If view IsNot Nothing Then
                    Dim txtbox = CType(view.PlacementTarget, TextBox)

                    ' Any cast or parse failure is swallowed, so the field keeps its old text.
                    txtbox.Text = CDate(Clipboard.GetText)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
End Class
