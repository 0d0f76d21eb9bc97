' Window showing an invoice that is awaiting approval, inside a CheckInvoice view. Once its
' content has rendered it may show the changes the approver made, and then it sets the view
' model's ContentRendered to True.
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums


Namespace Factuur2King2._0
Public Class WorkflowInvoice
    Sub New()
        InitializeComponent()
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Te fiatteren factuur"

        ' The title check reads ExportToKingConfig, whereas the rendering handler reads
        ' ProcessType.
        If ExportToKingConfig.Instance.ImportProcessType = Enums.ImportProcessType.EditWorkflowInvoice Then
            Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Te fiatteren factuur bewerken"
        End If

        CheckInvoiceFieldsColumn.Content = New CheckInvoice
    End Sub

    Private Sub WorkflowInvoice_ContentRendered(sender As Object, e As EventArgs) Handles MyBase.ContentRendered
        ' Approver changes are shown only in show mode with an enterprise license and the custom
        ' development active, and only when the current invoice has ApproverEdited set.
        If ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ShowWorkflowInvoice AndAlso
            SELVINIALicense.Instance.EnterpriseLicense AndAlso
            CustomDevSingleton.Instance.IsDalvotorCustomDevActive() Then
            Dim s As CheckInvoice = CheckInvoiceFieldsColumn.Content


            If CType(DirectCast(s.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice).ApproverEdited Then
                DirectCast(s.DataContext, ViewModel.CheckInvoiceViewModel).ShowChangesMadeByApprover(CType(DirectCast(s.DataContext, ViewModel.CheckInvoiceViewModel).InvoiceCollectionView.View.CurrentItem, Invoice))
            End If
        End If
        Dim sV As CheckInvoice = CheckInvoiceFieldsColumn.Content
        DirectCast(sV.DataContext, ViewModel.CheckInvoiceViewModel).ContentRendered = True
    End Sub
End Class
End Namespace
