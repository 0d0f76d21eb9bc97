' Window that hosts a KeywordMatching view and closes itself as soon as that view's
' KeywordMatchingViewModel raises a change while CloseWindow is True.
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Views


Namespace Factuur2King2._0
Public Class CreateNewKeywordScreen
    ''' <summary>
    ''' Shared, so it holds the view model of whichever window was built last.
    ''' </summary>
    Public Shared ViewModel As Factuur2King20.ViewModel.KeywordMatchingViewModel

    Sub New()
        InitializeComponent()
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Sleutelwoorden"
        CheckInvoiceFieldsColumn.Content = New KeywordMatching
        ViewModel = CheckInvoiceFieldsColumn.Content.DataContext
        AddHandler ViewModel.PropertyChanged, AddressOf CloseWindow
    End Sub

    Private Sub CloseWindow(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If DirectCast(sender, Factuur2King20.ViewModel.KeywordMatchingViewModel).CloseWindow = True Then
            RemoveHandler DirectCast(sender, Factuur2King20.ViewModel.KeywordMatchingViewModel).PropertyChanged, AddressOf CloseWindow
            ' Close can throw InvalidOperationException when the window is already closing; that
            ' case is ignored and the handler simply ends.
            Try
                Me.Close()
            Catch ex As InvalidOperationException

            End Try
        End If
    End Sub

End Class
End Namespace
