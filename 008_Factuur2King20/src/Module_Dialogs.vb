' Code-behind for several WPF dialog controls whose logic mostly lives in their bound view models.
' The credit/debit dialog turns text typed into three combo boxes into items from view-model
' collections, strips a VAT number as it is typed, and sets a flag on the shared CreateNewRelation
' instance when it unloads. Most other dialogs only put keyboard focus on their first field when
' loaded. The login dialog also fills in the last user name and shows a caps lock warning while
' the password is typed.
Imports SELVINIA.Common.Model
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports SELVINIA.ViewModel

Partial Public Class NewCredDebDialog
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Sets the ScreenClosed flag on the shared CreateNewRelation instance, so other code holding
    ''' that instance can see that this dialog has been closed.
    ''' </summary>
    Private Sub NewCredDebDialog_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        CreateNewRelation.Instance.ScreenClosed = True
    End Sub
    ''' <summary>
    ''' Runs when the editor receives a new value: an item picked from the popup is used directly if
    ''' it is a Ledger. Otherwise the displayed text is matched against rksnummer in the view
    ''' model's LedgerCollection. If there is no match or no collection, the selection becomes
    ''' Nothing.
    ''' </summary>
    Private Sub LedgerNumberTextBox_ProcessNewValue(sender As DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles LedgerNumberTextBox.ProcessNewValue
        Dim ctrCombo As SELVINIA.Views.Extensions.MyComboBox = e.Source
        If ctrCombo IsNot Nothing Then
            Dim selectedItem = ctrCombo.GetPopupBoxSelectedItem
            If selectedItem IsNot Nothing Then
                If selectedItem.GetType Is GetType(SELVINIA.Common.Model.Ledger) Then
                    ctrCombo.SelectedItem = selectedItem
                Else
                    ctrCombo.SelectedItem = CType(Me.DataContext, ViewModel.NewCredDebDialogViewModel).LedgerCollection?.Where(Function(x) x.rksnummer = ctrCombo.DisplayText.ToString).FirstOrDefault
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as the ledger box, but the popup item must be a PaymentCondition, and typed
    ''' text is matched against each condition's ID.
    ''' </summary>
    Private Sub PaymentConditionTextBox_ProcessNewValue(sender As DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles PaymentConditionTextBox.ProcessNewValue
        Dim ctrCombo As SELVINIA.Views.Extensions.MyComboBox = e.Source
        If ctrCombo IsNot Nothing Then
            Dim selectedItem = ctrCombo.GetPopupBoxSelectedItem
            If selectedItem IsNot Nothing Then
                If selectedItem.GetType Is GetType(SELVINIA.Common.Model.PaymentCondition) Then
                    ctrCombo.SelectedItem = selectedItem
                Else
                    ctrCombo.SelectedItem = CType(Me.DataContext, ViewModel.NewCredDebDialogViewModel).PaymentConditionCollection?.Where(Function(x) x.ID = ctrCombo.DisplayText.ToString).FirstOrDefault
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern again, for KingVATCode items matched on vatcode.
    ''' </summary>
    Private Sub KingVATCodeTextBox_ProcessNewValue(sender As DependencyObject, e As DevExpress.Xpf.Editors.ProcessNewValueEventArgs) Handles KingVATCodeTextBox.ProcessNewValue
        Dim ctrCombo As SELVINIA.Views.Extensions.MyComboBox = e.Source
        If ctrCombo IsNot Nothing Then
            Dim selectedItem = ctrCombo.GetPopupBoxSelectedItem
            If selectedItem IsNot Nothing Then
                If selectedItem.GetType Is GetType(SELVINIA.Common.Model.KingVATCode) Then
                    ctrCombo.SelectedItem = selectedItem
                Else
                    ctrCombo.SelectedItem = CType(Me.DataContext, ViewModel.NewCredDebDialogViewModel).KingVATCodeCollection?.Where(Function(x) x.vatcode = ctrCombo.DisplayText.ToString).FirstOrDefault
                End If
            End If
        End If
    End Sub

    Private Sub txtVATNumber_EditValueChanging(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangingEventArgs) Handles txtVATNumber.EditValueChanging
        ' Removes spaces and dots, then keeps at most 15 characters: "NL 123.456.789.B01" becomes
        ' "NL123456789B01" (14 characters). Left turns a Nothing value into an empty string.
        CType(sender, DevExpress.Xpf.Editors.TextEdit).EditValue = Left(e.NewValue?.ToString?.Replace(" ", "")?.Replace(".", ""), 15)
    End Sub
End Class
Partial Public Class PasswordDialog
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Focuses the first password field on load so the user can type at once.
    ''' </summary>
    Private Sub PasswordDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.txtPassword1.Focus()
    End Sub
End Class

Partial Public Class SetLicenseServerAddressDialog
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub SetLicenseServerAddressDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.txtLicenseAddress.Focus()
    End Sub
End Class

Partial Public Class SetSQLDatabaseLocation
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub SetSQLDatabaseLocation_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.txtDatabaseServer.Focus()
    End Sub
End Class

Partial Public Class SetDatabaseLocation
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class

Partial Public Class LoginDialog
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Fills in the user name saved in application settings. If the saved name is blank, the field
    ''' is left unchanged.
    ''' </summary>
    Private Sub LoginDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Not String.IsNullOrWhiteSpace(My.Settings.LastLoggedinUserName) Then
            Me.UserNameField.Text = My.Settings.LastLoggedinUserName
        Else
        End If
    End Sub
#Region "Capslock"
    Private Sub txtPassword_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPassword.KeyDown
        ' GetKeyStates can report both Down and Toggled, so And keeps only the Toggled bit. The
        ' label is only updated on key presses in the password box.
        Dim capslock As Boolean = (Keyboard.GetKeyStates(Key.CapsLock) And KeyStates.Toggled) = KeyStates.Toggled
        If capslock Then
            Me.lblCapslock.Visibility = Visibility.Visible
        Else
            Me.lblCapslock.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region
End Class
