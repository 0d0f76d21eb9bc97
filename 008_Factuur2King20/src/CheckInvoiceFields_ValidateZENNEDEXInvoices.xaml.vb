' Code-behind for an invoice-field check view: it takes the shared check-invoice view model as its
' data context when shown in the second-screen window, adds typed values through that view model
' from two combo boxes, and resets two view-model flags on unload.
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports System.Windows.Threading
Imports Factuur2King20.ViewModel

Public Class CheckInvoiceFields_ValidateZENNEDEXInvoices

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub InvoiceFields_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim w = Window.GetWindow(Me)
        If w Is Nothing Then Exit Sub

        ' In the main window no context is assigned, so the view keeps whatever it inherits.
        If TypeOf (w) Is Factuur2King2._0.MainWindow Then
        ElseIf TypeOf (w) Is Factuur2King2._0.SecondScreen Then
            DataContext = CheckInvoice.ViewModel
        End If
    End Sub

    Public Shared ReadOnly Property IsDesignMode As Boolean
        Get
            ' Design mode is judged by the app domain name, and the Unloaded handler uses it to
            ' skip its view-model casts.
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property

    Private Sub creditor_CreditorTextBox_ProcessNewValue(ByVal sender As System.Windows.DependencyObject, ByVal e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles creditor_CreditorTextBox.ProcessNewValue
        ' A new value is added only while the popup is open, and the code string tells
        ' AddNewKingValue which list to extend.
        If (CType(sender, SELVINIA.Views.Extensions.MyComboBox).IsPopupOpen) Then
            CType(Me.DataContext, CheckInvoiceViewModel).AddNewKingValue("CRED")
        End If
    End Sub

    Private Sub LedgerNumberTextBox_ProcessNewValue(ByVal sender As System.Windows.DependencyObject, ByVal e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles LedgerNumberTextBox.ProcessNewValue
        If (CType(sender, SELVINIA.Views.Extensions.MyComboBox).IsPopupOpen) Then
            CType(Me.DataContext, CheckInvoiceViewModel).AddNewKingValue("LED")
        End If
    End Sub

    Private Sub CheckInvoiceFields_Unloaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Unloaded
        If Not IsDesignMode Then
            ' Both casts require a CheckInvoiceViewModel context.
            CType(Me.DataContext, CheckInvoiceViewModel).HideCheckInvoiceFieldsColumn = False
            CType(Me.DataContext, CheckInvoiceViewModel).SecondScreenLoaded = False
        End If
    End Sub

End Class
