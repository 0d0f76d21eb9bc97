' Code-behind for the approver dialog. When the user types an approver group name that is not yet
' in the combo box list, it asks in Dutch whether to add it. On Yes, it creates a group tied to
' the current King config ID, stores it through the view model and selects it. When the dialog
' loads, focus goes to the name box.
Imports System.Windows

Public Class EditApproverDialog

    Private Sub cmbApproveGroup_ProcessNewValue(sender As DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles cmbApproveGroup.ProcessNewValue

        If Not String.IsNullOrWhiteSpace(e.DisplayText) Then
            ' ItemsSource must be this collection type, or the cast throws; names match only on
            ' exact, case-sensitive equality.
            If CType(cmbApproveGroup.ItemsSource, SELVINIA.Helpers.FullyObservableCollection(Of SELVINIA.Common.Model.WorkflowApproverGroup)).FirstOrDefault(Function(x) x.Name = e.DisplayText) Is Nothing Then
                Dim messageBoxResult = MessageBox.Show(String.Format("Wilt u de waarde ""{0}"" toevoegen aan de lijst van kenmerken?", e.DisplayText), "Kenmerk toevoegen?", MessageBoxButton.YesNo, MessageBoxImage.Question)
                If messageBoxResult = MessageBoxResult.Yes Then
                    Dim x As New SELVINIA.Common.Model.WorkflowApproverGroup
                    x.Name = e.DisplayText
                    x.KingConfigID = CInt(SELVINIA.Common.Singletons.KingConfigSingleton.Instance.ID)

                    Dim wdRef = ViewModel.EditApproverDialogViewModel.AddWorkflowApproverGroupForKingConfigID(x)
                    ' The object returned by the view model, not x itself, becomes the selected
                    ' item.
                    cmbApproveGroup.SelectedItem = wdRef
                End If
            End If
        End If


    End Sub

    Private Sub EditApproverDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        txtName.Focus()
    End Sub
End Class
