' Window for approving an invoice: it hosts a CheckInvoice view, and on closing passes that view's
' CheckInvoiceViewModel through CleanUp(True, False).
Imports System.ComponentModel
Imports SELVINIA.Common.Singletons


Namespace Factuur2King2._0
Public Class ApproveInvoice
    Sub New()
        InitializeComponent()
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Factuur fiatteren"
        CheckInvoiceFieldsColumn.Content = New CheckInvoice
    End Sub

    Private Sub ApproveInvoice_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Dim s As CheckInvoice = CheckInvoiceFieldsColumn.Content
        DirectCast(s.DataContext, ViewModel.CheckInvoiceViewModel).CleanUp(True, False)
    End Sub
End Class
End Namespace
