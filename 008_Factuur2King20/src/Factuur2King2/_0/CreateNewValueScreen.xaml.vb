' Window for adding a new King value: the CreateType of the CreateNewRelation singleton picks
' NewLedgerDialog for Ledger and NewCredDebDialog for every other type, and the window closes
' itself when the chosen dialog's view model sets CloseWindow. Both the constructor and the close
' handler branch on that same CreateType.
Imports System.ComponentModel
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Views


Namespace Factuur2King2._0
Public Class CreateNewValueScreen
    ''' <summary>
    ''' Shared fields; a constructor sets only the one matching the dialog it shows, and each keeps
    ''' the view model of the window built last.
    ''' </summary>
    Public Shared CredDeb_ViewModel As ViewModel.NewCredDebDialogViewModel
    Public Shared Ledger_ViewModel As ViewModel.NewLedgerDialogViewModel

    Sub New()
        InitializeComponent()
        Me.Title = SELVINIAVersion.Instance.SELVINIAName & " - Nieuwe King waarde toevoegen"
        If CreateNewRelation.Instance.CreateType <> CreateNewRelation.CreateTypeEnum.Ledger Then
            CheckInvoiceFieldsColumn.Content = New NewCredDebDialog

            CredDeb_ViewModel = CheckInvoiceFieldsColumn.Content.DataContext

            AddHandler CredDeb_ViewModel.PropertyChanged, AddressOf CloseWindow
        ElseIf CreateNewRelation.Instance.CreateType = CreateNewRelation.CreateTypeEnum.Ledger Then
            CheckInvoiceFieldsColumn.Content = New NewLedgerDialog

            Ledger_ViewModel = CheckInvoiceFieldsColumn.Content.DataContext

            AddHandler Ledger_ViewModel.PropertyChanged, AddressOf CloseWindow
        End If

    End Sub

    Private Sub CloseWindow(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' CreateType must still have the value it had at construction, because the cast of sender
        ' follows CreateType rather than the sender's own type.
        If CreateNewRelation.Instance.CreateType <> CreateNewRelation.CreateTypeEnum.Ledger Then
            If DirectCast(sender, ViewModel.NewCredDebDialogViewModel).CloseWindow = True Then
                RemoveHandler CredDeb_ViewModel.PropertyChanged, AddressOf CloseWindow
                Try
                    Me.Close()
                Catch ex As InvalidOperationException

                End Try
            End If
        Else
            If CreateNewRelation.Instance.CreateType = CreateNewRelation.CreateTypeEnum.Ledger Then
                If DirectCast(sender, ViewModel.NewLedgerDialogViewModel).CloseWindow = True Then
                    RemoveHandler Ledger_ViewModel.PropertyChanged, AddressOf CloseWindow
                    Try
                        Me.Close()
                    Catch ex As InvalidOperationException

                    End Try
                End If
            End If
        End If
    End Sub
End Class
End Namespace
