' Window that hosts the warehouse receipt matching view and closes itself when its view model sets
' CloseWindow. Its screen placement is restored in OnSourceInitialized, once the window handle
' exists, and on every close the match is handed back and the placement stored in user settings.
Imports System.ComponentModel
Imports SELVINIA.Common.Singletons
Imports SELVINIA.ViewModel
Imports SELVINIA.Views
Imports Factuur2King20.Extensions


Namespace Factuur2King2._0
Public Class CreateNewMatchingScreen
    Public Shared WarehouseReceipt_ViewModel As WarehouseReceiptMatchingViewModel

    Sub New()
        InitializeComponent()
        ' The shared delegate is assigned before the view is created, so it is already in place
        ' when the view model is built.
        WarehouseReceiptMatchingViewModel.FindBestMatchingWarehouseReceipt = AddressOf MatchWarehouseReceipt.FindBestMatchingWarehouseReceipt
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Ontvangsten/leveringen matchen aan factuur"
        ReceiptMatchingColumn.Content = New SELVINIA.Views.WarehouseReceiptMatching

        WarehouseReceipt_ViewModel = ReceiptMatchingColumn.Content.DataContext

        AddHandler WarehouseReceipt_ViewModel.PropertyChanged, AddressOf CloseWindow
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        Me.SetPlacement(My.Settings.MatchingScreenPlacement)
    End Sub

    Private Sub CloseWindow(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        If DirectCast(sender, WarehouseReceiptMatchingViewModel).CloseWindow = True Then
            ' Unsubscribing first stops later change notifications from reaching a window that is
            ' going away.
            RemoveHandler DirectCast(sender, WarehouseReceiptMatchingViewModel).PropertyChanged, AddressOf CloseWindow
            Try
                Me.Close()
            Catch ex As InvalidOperationException

            End Try
        End If
    End Sub

    Private Sub CreateNewMatchingScreen_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' The match goes back to the invoice screen, which reads it when the window has closed.
        WarehouseReceipt_ViewModel.HandBackMatch()
        ' Any failure while saving the placement is swallowed, so it cannot stop the window from
        ' closing.
        Try
            My.Settings.MatchingScreenPlacement = Me.GetPlacement()
            My.Settings.Save()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
