Imports System.ComponentModel
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Views
Imports Factuur2King20.Extensions


Namespace Factuur2King2._0
Public Class SecondScreen

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.ImportInvoice OrElse ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.ImportUBLInvoice OrElse ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.EditWorkflowInvoice Then
            ' The field panel the check screen shows for the process type (CheckInvoice.xaml.vb); a shown
            ' workflow invoice's panel (CheckInvoiceFields_ShowInvoice) has none here, so its column stays empty.
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields
        ElseIf ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.ImportSalesInvoice OrElse ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.ImportUBLSalesInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_SalesInvoices
        ElseIf ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.ApproveInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_Approval
        ElseIf ProcessType.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.ValidateZENNEDEXInvoice Then
            CheckInvoiceFieldsColumn.Content = New CheckInvoiceFields_ValidateZENNEDEXInvoices
        End If
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & "- Verwerken factuur"
    End Sub

    Private Sub SecondScreen_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' A failure while saving is not caught here and propagates out of the Closing handler.
        My.Settings.SecondScreenPlacement = Me.GetPlacement()
        My.Settings.Save()
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' Restored when the window handle is created, so the window first appears at the saved
        ' position.
        Me.SetPlacement(My.Settings.SecondScreenPlacement)
    End Sub
End Class
End Namespace
