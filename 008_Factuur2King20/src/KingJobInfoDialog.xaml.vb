Imports System.Windows

Public Class KingJobInfoDialog

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub NewLedgerDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Job number is the first field, so it gets focus when loaded.
        txtJobNumber.Focus()
    End Sub

End Class
