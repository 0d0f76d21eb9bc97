''' <summary>
''' The dates of the invoice being checked, shared by every view that binds them through
''' SingletonBinding.Instance (e.g. CheckInvoiceFields_SalesInvoices.xaml).
''' </summary>
Public Class SingletonBinding

    Public Shared ReadOnly Property Instance As New SingletonBinding

    Public Property invoicedate As Date?
    Public Property InvoiceBookingDate As Date?
    Public Property InvoiceCostBookingDate As Date?
    Public Property duedate As Date?

End Class
