' Drives an invoice check panel used during approval, where the surrounding window decides which
' view model the panel binds to. On load it adapts its captions, its visible inputs and the
' editability of each field to the process type, configuration, license and per-field approver
' rights held on that view model. The approve and disapprove buttons toggle a shared
' ApprovalStatus. Height helpers resize the top grid row whenever the question grids change
' visibility or the extra approval options group opens or closes. That group's open state is saved
' to user settings, and the saved value is read back on the next load.
Imports System.Windows
Imports SELVINIA.Common
Imports SELVINIA.Enums

Public Class CheckInvoiceFields_Approval


    Private Sub InvoiceFields_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The panel may be loaded before it sits in a window; without a parent window nothing can
        ' be configured, so the handler stops here.
        Dim parentWindow As Window = Window.GetWindow(Me)
        If parentWindow Is Nothing Then
            Return
        End If

        ' On the second screen the panel binds to the shared CheckInvoice view model, so both
        ' screens work on the same data; in any other window it keeps whatever DataContext it
        ' inherited.
        If TypeOf parentWindow Is Factuur2King2._0.MainWindow Then

        ElseIf TypeOf parentWindow Is Factuur2King2._0.SecondScreen Then
            Me.DataContext = CheckInvoice.ViewModel
        End If

        ' The stop-editing button caption is changed only when the process type is either of these
        ' two values; for any other process type it keeps its existing caption.
        If TryCast(DataContext, ViewModel.CheckInvoiceViewModel)._processType = Enums.ImportProcessType.ApproveInvoice Or TryCast(DataContext, ViewModel.CheckInvoiceViewModel)._processType = Enums.ImportProcessType.ShowWorkflowInvoice Then
            btnStopEdit.Content = "VERWERK EN SLUIT SCHERM"
        End If

        ' The item number label and textbox are shown only when manual item numbers are switched
        ' on in the configuration; otherwise they are collapsed and take no space.
        If Singletons.KingConfigSingleton.Instance.ManualItemNumber = True Then
            lbItemNumberTextBox.Visibility = Windows.Visibility.Visible
            txtItemNumberTextBox.Visibility = Windows.Visibility.Visible
        Else
            lbItemNumberTextBox.Visibility = Windows.Visibility.Collapsed
            txtItemNumberTextBox.Visibility = Windows.Visibility.Collapsed
        End If

        ' This restores the expanded state saved by LayoutGroup_Expanded and
        ' LayoutGroup_Collapsed.
        If My.Settings?.ExtraApprovalOptionsExpanded Then
            ExtraApprovalOptions.IsCollapsed = False
        End If

        ' Per-field rights apply only when the enterprise license and IsDalvotorCustomDevActive
        ' are both true; otherwise every editor keeps the read-only setting it already had.
        If Singletons.SELVINIALicense.Instance.EnterpriseLicense = True Then
            If Singletons.CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
                'reset readonly textbox properties
                For Each field In DirectCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).WorkflowApproverFieldRightsCollection
                    ' Each rights entry is matched to its editor by its FieldID string, and the
                    ' editor becomes read-only when AllowedToEdit is false. An ID with no matching
                    ' case is ignored, and if an ID appears twice, the later entry wins.
                    Select Case field.FieldID
                        Case "MatchNumberType"
                            MatchTypeBox.IsReadOnly = Not field.AllowedToEdit
                        Case "VATNumber"
                            VATNumberTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "CreditorNumber"
                            creditor_CreditorTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "ExternalCustomerID"
                            ExternalCustomerIDTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "ExternalInvoiceID"
                            ExternalInvoiceIDTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "JournalrowReferenceNumber"
                            ReferenceNumber.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceDate"
                            InvoiceDateTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceBookingDate"
                            InvoiceBookingDateTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceCostBookingDate"
                            InvoiceCostBookingDateTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceDueDate"
                            InvoiceDueDateTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceDescription"
                            InvoiceDescriptionTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "JournalRowDescription"
                            JournalRowDescriptionTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "PaymentDescription"
                            PaymentDescriptionTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "CurrencyCode"
                            CurrencyCodeTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceTotal"
                            InvoiceTotalTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "KingVATCode"
                            KingVATCodeTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "InvoiceVATTotal"
                            InvoiceVATTotalTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "LedgerNumber"
                            LedgerNumberTextBox.IsReadOnly = Not field.AllowedToEdit
                        Case "PaymentConditionType"
                            CustomPaymentConditionTypeComboBox.IsReadOnly = Not field.AllowedToEdit
                    End Select
                Next
            End If
        End If
    End Sub

    Public Shared ReadOnly Property IsDesignMode() As Boolean
        Get
            ' This returns true when the current app domain's friendly name contains
            ' "DefaultDomain"; in that case the Unloaded handler leaves the view model alone.
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property

    Private Sub CheckInvoiceFields_Unloaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        If Not IsDesignMode Then
            ' Unloading resets both view model flags to False.
            TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).HideCheckInvoiceFieldsColumn = False
            TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).SecondScreenLoaded = False
        End If
    End Sub

    Private Sub ApproveButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ApproveButton.Click
        ' Clicking the button toggles: an invoice that is already Goedgekeurd goes back to Nieuw,
        ' and any other status, Afgekeurd included, becomes Goedgekeurd.
        If TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Goedgekeurd Then
            TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Nieuw
        Else
            TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Goedgekeurd
        End If
    End Sub

    Private Sub DisApproveButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles DisapproveButton.Click
        ' This mirrors ApproveButton_Click: an invoice that is Afgekeurd goes back to Nieuw, and
        ' any other status becomes Afgekeurd.
        If TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Afgekeurd Then
            TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Nieuw
        Else
            TryCast(Me.DataContext, ViewModel.CheckInvoiceViewModel).ApprovalStatus = Enums.ApproveInvoiceStatus.Afgekeurd
        End If
    End Sub

    Private Sub ProcessorQuestionGrid_IsVisibleChanged(sender As System.Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles ProcessorQuestionGrid.IsVisibleChanged
        CalculateQuestionGridsHeight()
        CalculateExtraApprovalOptionsHeight()
    End Sub

    Private Sub PreviousApproverQuestionGrid_IsVisibleChanged(sender As System.Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles PreviousApproverQuestionGrid.IsVisibleChanged
        ' The two minimum heights differ by 78, the same amount CalculateQuestionGridsHeight adds
        ' to the top row when this grid is visible.
        If Not CBool(e.NewValue) Then
            ApproverGrid.MinHeight = 870
        Else
            ApproverGrid.MinHeight = 948
        End If
        CalculateQuestionGridsHeight()
        CalculateExtraApprovalOptionsHeight()
    End Sub

    Private Sub CalculateQuestionGridsHeight()
        ' The minimum height starts at 182 and grows by the height of each visible question grid;
        ' with both grids visible it is 182 + 55 + 78 = 315.
        ApproveInvoiceGrid.RowDefinitions(0).MinHeight = 182
        If ProcessorQuestionGrid.IsVisible Then
            ApproveInvoiceGrid.RowDefinitions(0).MinHeight += 55
        End If

        If PreviousApproverQuestionGrid.IsVisible Then
            ApproveInvoiceGrid.RowDefinitions(0).MinHeight += 78
        End If
    End Sub

    Private Sub CalculateExtraApprovalOptionsHeight()
        If ExtraApprovalOptions.IsCollapsed = True Then
            ' When collapsed, the row drops to its base height of 182. When expanded, it is 445,
            ' plus 60 for the processor question grid alone (505), 83 for the previous approver
            ' grid alone (528), or 138 for both (583).
            ApproveInvoiceGrid.RowDefinitions(0).Height = New GridLength(182)
        Else
            ApproveInvoiceGrid.RowDefinitions(0).Height = New GridLength(445)
            If ProcessorQuestionGrid.IsVisible = True AndAlso PreviousApproverQuestionGrid.IsVisible = False Then
                ApproveInvoiceGrid.RowDefinitions(0).Height = New GridLength(505)
            ElseIf PreviousApproverQuestionGrid.IsVisible = True AndAlso ProcessorQuestionGrid.IsVisible = False Then
                ApproveInvoiceGrid.RowDefinitions(0).Height = New GridLength(528)
            ElseIf PreviousApproverQuestionGrid.IsVisible = True AndAlso ProcessorQuestionGrid.IsVisible = True Then
                ApproveInvoiceGrid.RowDefinitions(0).Height = New GridLength(583)
            End If
        End If
    End Sub

    Private Sub LayoutGroup_Collapsed(sender As Object, e As EventArgs)
        CalculateExtraApprovalOptionsHeight()

        ' The choice is saved only once the control has loaded, so collapse events raised before
        ' loading cannot overwrite the stored setting that the Loaded handler reads.
        If Me.IsLoaded Then
            My.Settings.ExtraApprovalOptionsExpanded = False
            My.Settings.Save()
        End If
    End Sub

    Private Sub LayoutGroup_Expanded(sender As Object, e As EventArgs)
        CalculateExtraApprovalOptionsHeight()
        ' As with the collapsed handler, the expanded state is saved only after loading, and the
        ' stored value is then restored on the next load.
        If Me.IsLoaded Then
            My.Settings.ExtraApprovalOptionsExpanded = True
            My.Settings.Save()
        End If
    End Sub


End Class
