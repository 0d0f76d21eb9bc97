' Code-behind for a WPF invoice-checking form whose bindings come from a CheckInvoiceViewModel,
' either inherited or taken from CheckInvoice.ViewModel when the form sits in a SecondScreen
' window. On load it shows or hides fields according to the product type, the King configuration
' singleton and the import process type. Edit and lost-focus handlers share the valuechanged flag:
' a user edit to the total, creditor or ledger sets it, and a later lost-focus or selection event
' consumes it and calls ValueOfInterestToWorkflowChanged. Other handlers resolve typed combo
' values to model items, paste clipboard dates and keep the BlockInKing state in line with the
' approver list.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Views.Extensions
Imports Factuur2King20.ViewModel
Imports Factuur2King20.Factuur2King2._0

''' <summary>
''' Interaction logic for CheckInvoiceFields.xaml
''' </summary>
Public Partial Class CheckInvoiceFields
    Inherits UserControl

    ''' <summary>
    ''' Set by the EditValueChanged handlers and cleared by the LostFocus and SelectedIndexChanged
    ''' handlers, so it only spans one edit of one field.
    ''' </summary>
    Private valuechanged As Boolean = False
    ''' <summary>
    ''' Shared by every instance of this control, so a new instance being constructed also turns
    ''' tracking off for instances already loaded.
    ''' </summary>
    Private Shared allowtrackchanges As Boolean = False
    Private Shared Cancelunload As Boolean = False

    Public Sub New()

        InitializeComponent()

        ' Tracking stays off until Loaded has finished, so values written by data binding while
        ' the form is built do not count as user edits.
        allowtrackchanges = False
    End Sub

#Region "Private helper methods"
    ''' <summary>
    ''' Applies configuration-driven visibility once the control is in a window, then enables change
    ''' tracking as its last step.
    ''' </summary>
    Private Sub InvoiceFields_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim parentWindow = Window.GetWindow(Me)
        If parentWindow Is Nothing Then
            Return
        End If

        ' For a MainWindow the DataContext is left as it is, so it must already hold a
        ' CheckInvoiceViewModel for the casts below to succeed.
        If TypeOf parentWindow Is MainWindow Then
        ElseIf TypeOf parentWindow Is SecondScreen Then
            Me.DataContext = CheckInvoice.ViewModel
        End If

        ' Only the MU product type can show the workflow approver controls and the processor
        ' question. Even then they are shown only when workflow is enabled in the King
        ' configuration, and the approver list is editable only with the EditInvoiceApproverList
        ' user right.
        If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
            If(CType(Me.DataContext, CheckInvoiceViewModel).KingConfiguration.EnableWorkflow = True) Then
                lblWorkflowApprovers.Visibility = Visibility.Visible
                lbWorkflowApprovers.Visibility = Visibility.Visible
                memoProcessorQuestion.Visibility = Visibility.Visible
            Else
                lblWorkflowApprovers.Visibility = Visibility.Collapsed
                lbWorkflowApprovers.Visibility = Visibility.Collapsed
                memoProcessorQuestion.Visibility = Visibility.Collapsed
            End If
            lbWorkflowApprovers.IsEnabled = CType(Me.DataContext, CheckInvoiceViewModel).KingConfigUserRight.EditInvoiceApproverList
        Else
            lblWorkflowApprovers.Visibility = Visibility.Collapsed
            lbWorkflowApprovers.Visibility = Visibility.Collapsed
            memoProcessorQuestion.Visibility = Visibility.Collapsed
        End If

        If (KingConfigSingleton.Instance.ManualItemNumber = True) Then
            lbItemNumberTextBox.Visibility = Visibility.Visible
            txtItemNumberTextBox.Visibility = Visibility.Visible
        Else
            lbItemNumberTextBox.Visibility = Visibility.Collapsed
            txtItemNumberTextBox.Visibility = Visibility.Collapsed
        End If

        ' The block-in-King memo is hidden if either the webservice location or the port is blank
        ' or whitespace. It is never made visible again here.
        If (String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.KingWebserviceLocation) OrElse (String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.KingWebservicePort))) Then
            memoBlockInKing.Visibility = Visibility.Collapsed
        End If

        ' Invoices opened to edit a workflow cannot be deleted from this form.
        If(ProcessType.Instance.ImportProcessType = ImportProcessType.EditWorkflowInvoice) Then
            CType(DataContext, CheckInvoiceViewModel).DeleteButtonEnabled = False
        End If

        allowtrackchanges = True
    End Sub


    ''' <summary>
    ''' True when the current application domain's friendly name contains "DefaultDomain". Unloaded
    ''' uses it to skip view-model work in that case.
    ''' </summary>
    Public Shared ReadOnly Property IsDesignMode() As Boolean
        Get
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property

    ''' <summary>
    ''' Unless Cancelunload is set, unloading tells the view model to clear
    ''' HideCheckInvoiceFieldsColumn and SecondScreenLoaded. Any exception, such as a DataContext
    ''' that is not a CheckInvoiceViewModel, is swallowed.
    ''' </summary>
    Private Sub CheckInvoiceFields_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If (IsDesignMode) Then
            Return
        End If

        If Not Cancelunload Then
            Try
                CType(DataContext, CheckInvoiceViewModel).HideCheckInvoiceFieldsColumn = False
                CType(DataContext, CheckInvoiceViewModel).SecondScreenLoaded = False

            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region


#Region "ProcessNewValue"


    ''' <summary>
    ''' Resolves a value the user typed into the creditor combo. A Creditor chosen in the popup box
    ''' is used directly. Otherwise the first creditor whose companyid equals the display text is
    ''' selected, and if none matches, or the collection is Nothing, the selection becomes Nothing.
    ''' </summary>
    Private Sub creditor_CreditorTextBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As ProcessNewValueEventArgs) Handles creditor_CreditorTextBox.ProcessNewValue
        Dim combobox = CType(e.Source, SELVINIA.Views.Extensions.MyComboBox)
        If (combobox IsNot Nothing) Then
            Dim popupresult = combobox.GetPopupBoxSelectedItem()
            If popupresult IsNot Nothing Then
                If popupresult.GetType() Is GetType(Creditor) Then
                    combobox.SelectedItem = popupresult
                Else
                    combobox.SelectedItem = CType(Me.DataContext, CheckInvoiceViewModel).CreditorCollection?.Where(Function(x) x.companyid = combobox.DisplayText.ToString())?.FirstOrDefault
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same resolution as the creditor combo, for Ledger items, matching the display text against
    ''' rksnummer.
    ''' </summary>
    Private Sub LedgerNumberTextBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As ProcessNewValueEventArgs) Handles LedgerNumberTextBox.ProcessNewValue
        Dim combobox = CType(e.Source, SELVINIA.Views.Extensions.MyComboBox)
        If (combobox IsNot Nothing) Then
            Dim popupresult = combobox.GetPopupBoxSelectedItem()
            If popupresult IsNot Nothing Then
                If popupresult.GetType() Is GetType(Ledger) Then
                    combobox.SelectedItem = popupresult
                Else
                    combobox.SelectedItem = CType(Me.DataContext, CheckInvoiceViewModel).LedgerCollection?.Where(Function(x) x.rksnummer = combobox.DisplayText.ToString())?.FirstOrDefault
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same resolution for Currency items, matching the display text against currencycode.
    ''' </summary>
    Private Sub CurrencyCodeTextBox_ProcessNewValue(sender As System.Windows.DependencyObject, e As ProcessNewValueEventArgs) Handles CurrencyCodeTextBox.ProcessNewValue
        Dim combobox = CType(e.Source, SELVINIA.Views.Extensions.MyComboBox)
        If (combobox IsNot Nothing) Then
            Dim popupresult = combobox.GetPopupBoxSelectedItem()
            If popupresult IsNot Nothing Then
                If popupresult.GetType() Is GetType(SELVINIA.Common.Model.Currency) Then
                    combobox.SelectedItem = popupresult
                Else
                    combobox.SelectedItem = CType(Me.DataContext, CheckInvoiceViewModel).CurrencyCollection?.Where(Function(x) x.currencycode = combobox.DisplayText.ToString())?.FirstOrDefault
                End If
            End If
        End If
    End Sub


#End Region

#Region "CLICK events"
    Private Sub CreditorTextBoxAddValue_Click(sender As Object, e As RoutedEventArgs)
        ' The string code tells AddNewKingValue which kind of King value to add, "CRED" here and
        ' "LED" for ledgers.
        CType(Me.DataContext, CheckInvoiceViewModel).AddNewKingValue("CRED")
    End Sub

    Private Sub LedgerTextBoxAddValue_Click(sender As Object, e As RoutedEventArgs)
        CType(Me.DataContext, CheckInvoiceViewModel).AddNewKingValue("LED")
    End Sub

    ''' <summary>
    ''' Derives BlockInKing from the current invoice's approvers. Example: with two approvers and
    ''' one ActiveForThisWorkflow, the count is 1, so the invoice is blocked and the block button
    ''' disabled. With none active it is unblocked and the button enabled. The current item must be
    ''' a non-null Invoice.
    ''' </summary>
    Private Sub CheckBox_Click(sender As Object, e As RoutedEventArgs)
        If CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection.Where(Function(x) x.ActiveForThisWorkflow = True).Count > 0 Then
            CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).BlockInKing = True
            CType(Me.DataContext, CheckInvoiceViewModel).BlockInKingButtonEnabled = False

        Else
            CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).BlockInKing = False
            CType(Me.DataContext, CheckInvoiceViewModel).BlockInKingButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Marks the total as changed only when tracking is on, an invoice is current and that invoice
    ''' is in user-editing mode. Values are compared as strings, so a change between Nothing and an
    ''' empty-looking value can still count. Unlike the creditor handler, an equal value clears the
    ''' flag.
    ''' </summary>
    Private Sub InvoiceTotalTextBox_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles InvoiceTotalTextBox.EditValueChanged
        If Not allowtrackchanges Then
            Return
        End If
        If CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem Is Nothing Then
            Return
        End If
        If Not CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
            Return
        End If
        If e.NewValue?.ToString() <> e.OldValue?.ToString() Then
            valuechanged = True
        Else
            valuechanged = False
        End If
    End Sub

    ''' <summary>
    ''' A changed total is reported to the workflow only when the field loses focus, not on each
    ''' keystroke.
    ''' </summary>
    Private Sub InvoiceTotalTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles InvoiceTotalTextBox.LostFocus
        If valuechanged Then
            CType(Me.DataContext, CheckInvoiceViewModel).ValueOfInterestToWorkflowChanged()
            valuechanged = False
        End If
    End Sub

    ''' <summary>
    ''' A pending creditor change is reported only once the combo has a non-null EditValue, meaning
    ''' a list item was chosen. Typed text that leaves EditValue Nothing keeps the flag for the
    ''' LostFocus handler to clear.
    ''' </summary>
    Private Sub creditor_CreditorTextBox_SelectedIndexChanged(sender As Object, e As RoutedEventArgs) Handles creditor_CreditorTextBox.SelectedIndexChanged
        If valuechanged Then
            '  Check if user selected something in comboitem otherwise reset valuechanged because it is typed.
            If CType(sender, SELVINIA.Views.Extensions.MyComboBox).EditValue IsNot Nothing Then
                valuechanged = False
                CType(Me.DataContext, CheckInvoiceViewModel).ValueOfInterestToWorkflowChanged()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the flag under the same conditions as the total handler but never clears it. Any
    ''' exception, including a failed cast of the current item, is ignored.
    ''' </summary>
    Private Sub creditor_CreditorTextBox_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles creditor_CreditorTextBox.EditValueChanged
        Try

            If Not allowtrackchanges Then
                Return
            End If
            If CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                Return
            End If
            If Not CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                Return
            End If
            If e.NewValue?.ToString() <> e.OldValue?.ToString() Then
                valuechanged = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Losing focus drops a creditor change that SelectedIndexChanged never reported.
    ''' </summary>
    Private Sub creditor_CreditorTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles creditor_CreditorTextBox.LostFocus
        If valuechanged Then
            valuechanged = False
        End If
    End Sub


    ''' <summary>
    ''' Clears the shared flag even though it was set by another field.
    ''' </summary>
    Private Sub VATNumberTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles VATNumberTextBox.LostFocus
        If valuechanged Then
            valuechanged = False
        End If
    End Sub

    ''' <summary>
    ''' Ledger selections that happen while keyboard focus is inside the creditor combo neither
    ''' report nor consume the flag.
    ''' </summary>
    Private Sub LedgerNumberTextBox_SelectedIndexChanged(sender As Object, e As RoutedEventArgs) Handles LedgerNumberTextBox.SelectedIndexChanged
        If (Not creditor_CreditorTextBox.IsKeyboardFocusWithin) Then
            If valuechanged Then
                '  Check if user selected something in comboitem otherwise reset valuechanged because it is typed.
                If CType(sender, SELVINIA.Views.Extensions.MyComboBox).EditValue IsNot Nothing Then
                    valuechanged = False
                    CType(Me.DataContext, CheckInvoiceViewModel).ValueOfInterestToWorkflowChanged()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like the creditor handler, but the UserIsEditing check runs only after the values differ. An
    ''' exception while comparing or reading the current item is treated as a change.
    ''' </summary>
    Private Sub LedgerNumberTextBox_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles LedgerNumberTextBox.EditValueChanged
        If (Not creditor_CreditorTextBox.IsKeyboardFocusWithin) Then
            Try
                If Not allowtrackchanges Then
                    Return
                End If
                If CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                    Return
                End If
                Try
                    If e.NewValue?.ToString() <> e.OldValue?.ToString() Then
                        If Not CType(CType(Me.DataContext, CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                            Return
                        Else
                            valuechanged = True
                        End If
                    End If
                Catch ex As Exception
                    valuechanged = True
                End Try

            Catch ex As Exception

            End Try
        End If
    End Sub
    Private Sub LedgerNumberTextBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles LedgerNumberTextBox.LostFocus
        If valuechanged Then
            valuechanged = False
        End If
    End Sub

    ''' <summary>
    ''' On Ctrl+V the clipboard text is parsed as a date with the nl-NL culture. If that fails, the
    ''' text is parsed again after removing "nd", "th" and "st", so an ordinal such as 21st becomes
    ''' 21. Text that still does not parse leaves the editor unchanged.
    ''' </summary>
    Private Sub OnPasteInDateFieldUp(sender As Object, e As KeyEventArgs)

        If e.Key = Key.V AndAlso (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
            Try
                Dim clipboardText As String = Clipboard.GetText()
                Dim parsedDate As DateTime
                If DateTime.TryParse(clipboardText, New CultureInfo("nl-NL"), DateTimeStyles.None, parsedDate) Then
                    CType(sender, DateEdit).EditValue = parsedDate
                Else
                    If DateTime.TryParse(clipboardText.Replace("nd", "").Replace("th", "").Replace("st", ""), New CultureInfo("nl-NL"), DateTimeStyles.None, parsedDate) Then
                        CType(sender, DateEdit).EditValue = parsedDate
                    End If

                End If
            Catch ex As Exception
            End Try

        End If
        ' Runs for every key-up event this handler receives, not only for Ctrl+V.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Context-menu paste with the same two-pass parsing. The MenuItem's CommandParameter must be a
    ''' non-null ContextMenu, and its DataContext must be the target DateEdit. Any failure is
    ''' swallowed.
    ''' </summary>
    Private Sub OnRightClickDatePaste(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim click = CType(sender, System.Windows.Controls.MenuItem)

            If click IsNot Nothing Then
                ' Gets the ContextMenu to access the underlying datas
                Dim contextMenu = CType(click.CommandParameter, System.Windows.Controls.ContextMenu)

                If contextMenu IsNot Nothing Then
                    Dim clipboardText As String = Clipboard.GetText()
                    Dim parsedDate As DateTime
                    If DateTime.TryParse(clipboardText, New CultureInfo("nl-NL"), DateTimeStyles.None, parsedDate) Then
                        CType(CType(sender, System.Windows.Controls.MenuItem).DataContext, DateEdit).EditValue = parsedDate
                    Else
                        If DateTime.TryParse(clipboardText.Replace("nd", "").Replace("th", "").Replace("st", ""), New CultureInfo("nl-NL"), DateTimeStyles.None, parsedDate) Then
                            CType(CType(sender, System.Windows.Controls.MenuItem).DataContext, DateEdit).EditValue = parsedDate
                        End If

                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "VisibilityChanged"
    ''' <summary>
    ''' Sizes the processor-question row to 0 when the memo is Collapsed and to 65 otherwise, so a
    ''' Hidden memo still keeps its 65-unit row.
    ''' </summary>
    Private Sub memoProcessorQuestion_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles memoProcessorQuestion.IsVisibleChanged
        Try
            If memoProcessorQuestion IsNot Nothing Then
                If memoProcessorQuestion.Visibility = Visibility.Collapsed Then
                    ProcessorQuestionRow.Height = New GridLength(0)
                Else
                    ProcessorQuestionRow.Height = New GridLength(65)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub TableView_CellValueChanging(sender As Object, e As CellValueChangedEventArgs)
        ' Posting the editor commits the cell value right away, so CellValueChanged fires while
        ' the user is still editing.
        TryCast(sender, DevExpress.Xpf.Grid.TableView).PostEditor()
    End Sub
    Private Sub TableView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        ' Each committed approver-grid change makes the view model recompute the BlockInKing
        ' values. False is passed through unchanged.
        CType(Me.DataContext, CheckInvoiceViewModel).SetBlockInKingValuesWhenApproveInvoiceCollectionChanged(False)
    End Sub
    ''' <summary>
    ''' Compiled only when UP is 0. Each visibility change of the split-costs button reapplies the
    ''' configured hiding of the booking-date and cost-booking-date fields, and these fields are
    ''' never shown again here.
    ''' </summary>
    Private Sub btnSplitCosts_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles btnSplitCosts.IsVisibleChanged
#If UP = 0 Then
        If(KingConfigSingleton.Instance.HideInvoiceBookingDateField) Then
            InvoiceBookingDateLabel.Visibility = Visibility.Collapsed
            InvoiceBookingDateTextBox.Visibility = Visibility.Collapsed
        End If

        If(KingConfigSingleton.Instance.HideInvoiceCostBookingDateField) Then
            InvoiceCostBookingDateLabel.Visibility = Visibility.Collapsed
            InvoiceCostBookingDateTextBox.Visibility = Visibility.Collapsed
        End If
#End If
    End Sub
#End Region

End Class
