' The constructor builds the window's XAML content and carries on even if that throws.
Imports System.Windows
Public Class LoadingInvoices
    Public Sub New()
        Try
            InitializeComponent()
        Catch ex As Exception

        End Try

    End Sub
End Class
