' Code-behind for the invoice-fields view. On load it binds to the shared check-invoice view model
' when hosted in the workflow window, and shows the item number field only when manual item
' numbers are enabled in the King configuration. On unload it clears two flags on that view model.
Imports System.ComponentModel
Imports SELVINIA.Common

Public Class CheckInvoiceFields_ShowInvoice
    Sub New()
        InitializeComponent()
    End Sub
    Private Sub InvoiceFields_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim w = Window.GetWindow(Me)
        If w Is Nothing Then
            Return
        End If

        ' Under MainWindow the inherited DataContext is kept; only WorkflowInvoice assigns it
        ' here.
        If TypeOf (w) Is Factuur2King2._0.MainWindow Then
        ElseIf TypeOf (w) Is Factuur2King2._0.WorkflowInvoice Then
            DataContext = CheckInvoice.ViewModel
        End If

        'deze script zorgt ervoor dat het item nummer veld alleen getoond
        'wordt als het in de instellingn is ingevuld.
        Dim v = Singletons.KingConfigSingleton.Instance.ManualItemNumber
        If v = True Then
            lbItemNumberTextBox.Visibility = Visibility.Visible
            txtItemNumberTextBox.Visibility = Visibility.Visible
        Else
            lbItemNumberTextBox.Visibility = Visibility.Collapsed
            txtItemNumberTextBox.Visibility = Visibility.Collapsed
        End If

    End Sub
    Public Shared ReadOnly Property IsDesignMode As Boolean
        Get
            ' Design mode is detected by the app domain name, so unload skips the view-model
            ' access there.
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property
    Private Sub CheckInvoiceFields_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded


        If Not IsDesignMode Then
            ' Assumes the DataContext is a CheckInvoiceViewModel by unload time; any other type
            ' makes the cast throw.
            Dim vmm = CType(DataContext, ViewModel.CheckInvoiceViewModel)
            vmm.HideCheckInvoiceFieldsColumn = False
            vmm.SecondScreenLoaded = False
        End If
    End Sub


    Private Sub ProcessorQuestionGrid_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles ProcessorQuestionGrid.IsVisibleChanged

        ' Hidden question grid gives the invoice group a top margin of 40; visible pushes it to 95
        ' to clear the grid.
        If CType(e.NewValue, Boolean) = False Then
            Dim Marge As New Thickness()
            Marge.Left = 0
            Marge.Top = 40
            Marge.Right = 0
            Marge.Bottom = 10
            grpFactuurgegevens.Margin = Marge
        Else
            Dim Marge As New Thickness()
            Marge.Left = 0
            Marge.Top = 95
            Marge.Right = 0
            Marge.Bottom = 10
            grpFactuurgegevens.Margin = Marge
        End If
    End Sub
End Class
