' Window that hosts the NewProjectDialog for linking to a King project and closes itself once that
' dialog's view model raises a change while CloseWindow is True.
Imports SELVINIA.Common.Singletons
Imports SELVINIA.ViewModel
Imports SELVINIA.Views


Namespace Factuur2King2._0
Public Class CreateNewProjectScreen
    ''' <summary>
    ''' Shared, so it refers to the view model of the window built last; the close handler
    ''' unsubscribes through this field rather than through sender.
    ''' </summary>
    Public Shared Project_ViewModel As NewProjectDialogViewModel

    Sub New()
        InitializeComponent()
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Koppelen aan King Project"
        CheckInvoiceFieldsColumn.Content = New SELVINIA.Views.NewProjectDialog

        Project_ViewModel = CheckInvoiceFieldsColumn.Content.DataContext

        AddHandler Project_ViewModel.PropertyChanged, AddressOf CloseWindow
    End Sub

    Private Sub CloseWindow(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If DirectCast(sender, NewProjectDialogViewModel).CloseWindow = True Then
            RemoveHandler Project_ViewModel.PropertyChanged, AddressOf CloseWindow
            Try
                Me.Close()
            Catch ex As InvalidOperationException

            End Try
        End If
    End Sub
End Class
End Namespace
