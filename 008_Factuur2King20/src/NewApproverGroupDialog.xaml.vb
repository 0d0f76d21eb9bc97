Imports System.Windows

Public Class NewApproverGroupDialog

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub NewApproverGroupDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Focus is set once the control has loaded, so typing can start immediately.
        txtKenmerk.Focus()
    End Sub
End Class
