Imports SELVINIA.Common.Singletons

Public Class KingFeedback
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If ExportToKingConfig.Instance.ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType.EditWorkflowInvoice Then
            ' Editing a workflow invoice closes this screen rather than returning to start.
            StartScreenButton.Content = "SLUIT SCHERM"
        End If

    End Sub

End Class
