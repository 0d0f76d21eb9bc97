' Code-behind for the start screen. The constructor stores the window's DataContext in a shared
' view model field. Both list selection handlers then use that view model to find the King
' configuration whose administration code matches the chosen entry, and make it the selected
' configuration.
Imports System.Windows.Controls
Imports SELVINIA.ViewModel
Imports SELVINIA.Common.Model
Imports System.Windows
Imports SELVINIA.Enums

Public Class StartScreen

    ''' <summary>
    ''' Shared across instances, so each new StartScreen replaces this reference.
    ''' </summary>
    Public Shared ViewModel As Global.Factuur2King20.ViewModel.StartScreenViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = DataContext
    End Sub

    Private Sub ToProcessList_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ToProcessList.SelectionChanged
        ' Only newly added items are read, so a pure deselection leaves the selected configuration
        ' unchanged.
        Dim selected = e.AddedItems
        If selected.Count > 0 Then
            Dim selectedadmi = selected(0)
            Dim admimodel As AdmiFileCount = selectedadmi
            If (admimodel IsNot Nothing) Then
                ' FirstOrDefault sets the selection to Nothing when no configuration has that
                ' code.
                ViewModel.SelectedConfiguration = ViewModel.KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = admimodel.KingAdministratiecode)
            End If
        End If
    End Sub


    Private Sub ToApproveList_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ToApproveList.SelectionChanged
        Dim selected = e.AddedItems
        If selected.Count > 0 Then
            Dim selectedadmi = selected(0)
            Dim admimodel As AdmiFileCount = selectedadmi
            If (admimodel IsNot Nothing) Then
                ViewModel.SelectedConfiguration = ViewModel.KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = admimodel.KingAdministratiecode)
            End If
        End If
    End Sub

   
End Class
