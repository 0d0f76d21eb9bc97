' Handles job-number, access-right and web-service settings on the control that configures
' administrations. Each time the grid becomes visible, a fresh view model is built and used as the
' DataContext. The handlers then cast it back and work on the KingConfig that its collection view
' marks as current. Job-number changes look up the job over the ODBC connection string from the
' singleton and fill in file paths with placeholders resolved. The keyword buttons fill the shared
' keyword setup singleton before opening a keyword screen.
Imports System.Windows
Imports System.Windows.Controls
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports Factuur2King20.ViewModel
Imports DevExpress.Xpf.Grid

Partial Public Class ConfigKingAdministrations
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Runs only while the view model reports the user is editing. It writes 0 into the
    ''' EditInvoiceApproverList column for indices 0 through VisibleRowCount minus 1, so with no
    ''' visible rows nothing is written.
    ''' </summary>
    Private Sub chkEditInvoiceApproverList_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkEditInvoiceApproverList.Unchecked
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        If viewModel.UserIsEditing Then
            For i = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(i, "EditInvoiceApproverList", 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same loop as the unchecked handlers, but it writes 1 into every DeleteApproveInvoices cell,
    ''' so checking the header box grants the right to all visible rows at once.
    ''' </summary>
    Private Sub chkDeleteApproveInvoices_Checked(sender As Object, e As RoutedEventArgs) Handles chkDeleteApproveInvoices.Checked
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        If viewModel.UserIsEditing Then
            For i = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(i, "DeleteApproveInvoices", 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears DeleteApproveInvoices to 0 for the same index range, again only while editing.
    ''' </summary>
    Private Sub chkDeleteApproveInvoices_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkDeleteApproveInvoices.Unchecked
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        If viewModel.UserIsEditing Then
            For i = 0 To dgvUserAccessRights.VisibleRowCount - 1
                dgvUserAccessRights.SetCellValue(i, "DeleteApproveInvoices", 0)
            Next
        End If
    End Sub


    ''' <summary>
    ''' A current KingConfig must exist, because every access goes through a DirectCast of
    ''' CurrentItem. If ArchiveJobNumber is Nothing, nothing changes and the earlier file names stay
    ''' as they are.
    ''' </summary>
    Private Sub ArchiveJobNumberComboBox_SelectedIndexChanged(sender As Object, e As RoutedEventArgs) Handles ArchiveJobNumberComboBox.SelectedIndexChanged
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)

        If DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ArchiveJobNumber Is Nothing Then
        Else
            ' Looks the job up by number, limited to the archive job type, through the ODBC
            ' connection string.
            Dim job = KingDatabase.GetKingJobByJobNumber(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ArchiveJobNumber, Enums.KingJobType.Archive, ODBCSingleton.Instance.ConnectionString)

            ' Example: AdministratieCode "01", job number "12", Filename "imp_<admin>.xml" and
            ' LogFilename "log_<admin>_<job_nummer>.txt" give "imp_01.xml" and "log_01_12.txt".
            If job IsNot Nothing Then
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ArchiveJobFilename = job.Filename.Replace("<admin>", DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode)
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).KingJobFoutlogDigitaalArchief = job.LogFilename.Replace("<admin>", DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode).Replace("<job_nummer>", DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ArchiveJobNumber)
            Else
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ArchiveJobFilename = ""
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).KingJobFoutlogDigitaalArchief = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the archive handler for the journal job. It writes JournalJobFilename and
    ''' KingJobFoutlogJournaal instead, and skips everything when JournalJobNumber is Nothing.
    ''' </summary>
    Private Sub JournalJobNumberComboBox_SelectedIndexChanged(sender As Object, e As RoutedEventArgs) Handles JournalJobNumberComboBox.SelectedIndexChanged
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)

        If DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).JournalJobNumber Is Nothing Then
        Else

            Dim job = KingDatabase.GetKingJobByJobNumber(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).JournalJobNumber, Enums.KingJobType.Journal, ODBCSingleton.Instance.ConnectionString)

            ' The job file name gets only the administration code substituted, while the log name
            ' also gets the job number.
            If job IsNot Nothing Then
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).JournalJobFilename = job.Filename.Replace("<admin>", DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode)
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).KingJobFoutlogJournaal = job.LogFilename.Replace("<admin>", DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode).Replace("<job_nummer>", DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).JournalJobNumber)
            Else
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).JournalJobFilename = ""
                DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).KingJobFoutlogJournaal = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hands the current config's creditor job number and the matching job type to the view model,
    ''' which shows that job's configuration. The handlers below differ only in which job-number
    ''' property and KingJobType they pair.
    ''' </summary>
    Private Sub ShowCreditorJobNumberSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        viewModel.ShowJobConfiguration(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).CreditorJobNumber, KingJobType.Creditor, ODBCSingleton.Instance.ConnectionString)
    End Sub

    Private Sub ShowDebtorJobNumberSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        viewModel.ShowJobConfiguration(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).DebtorJobNumber, KingJobType.Debtor, ODBCSingleton.Instance.ConnectionString)
    End Sub

    Private Sub ShowLedgerJobNumberSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        viewModel.ShowJobConfiguration(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).LedgerJobNumber, KingJobType.Ledger, ODBCSingleton.Instance.ConnectionString)
    End Sub

    Private Sub ShowJournalJobNumberSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        viewModel.ShowJobConfiguration(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).JournalJobNumber, KingJobType.Journal, ODBCSingleton.Instance.ConnectionString)
    End Sub

    Private Sub ShowArchiveJobNumberSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        viewModel.ShowJobConfiguration(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ArchiveJobNumber, KingJobType.Archive, ODBCSingleton.Instance.ConnectionString)
    End Sub

    Private Sub ShowProjecMutationJobNumberSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim viewModel = DirectCast(DataContext, ConfigKingAdministrationViewModel)
        viewModel.ShowJobConfiguration(DirectCast(viewModel.KingConfigCollectionView.View.CurrentItem, KingConfig).ProjectMutationJobNumber, KingJobType.ProjectMutation, ODBCSingleton.Instance.ConnectionString)
    End Sub

    ''' <summary>
    ''' True only when the version type is MU and the license has the invoice portal enabled; any
    ''' other combination gives False.
    ''' </summary>
    Private Function IsOnlinePortalEnabled() As Boolean
        Dim enabled = False

        If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
            enabled = True
        End If

        Return enabled
    End Function


    ''' <summary>
    ''' Fills the shared SetupKeyword instance with the administration code from the text box, the
    ''' "ALLCREDITORS" marker, the purchase invoice process type and the "ALL" filter. It then shows
    ''' a new keyword screen without blocking.
    ''' </summary>
    Private Sub OpenKeywordListCreditors_Click(sender As Object, e As RoutedEventArgs)
        SetupKeyword.Instance.AdministratieCode = AdministratieCodeTextBox.Text
        SetupKeyword.Instance.CreditorNumber = "ALLCREDITORS"
        SetupKeyword.Instance.CreditorName = "Alle crediteuren"
        SetupKeyword.Instance.ProcessType = ImportProcessType.ImportInvoice
        SetupKeyword.Instance.PredefinedFilter = "ALL"

        Dim createNewKeywordScreen = New Factuur2King2._0.CreateNewKeywordScreen
        createNewKeywordScreen.Show()
    End Sub

    ''' <summary>
    ''' Uses the same singleton as the creditor button, so opening one list overwrites the values
    ''' set by the other. Here the marker is "ALLDEBTORS" with the sales invoice process type.
    ''' </summary>
    Private Sub OpenKeywordListDebtors_Click(sender As Object, e As RoutedEventArgs)
        SetupKeyword.Instance.AdministratieCode = AdministratieCodeTextBox.Text
        SetupKeyword.Instance.CreditorNumber = "ALLDEBTORS"
        SetupKeyword.Instance.CreditorName = "Alle debiteuren"
        SetupKeyword.Instance.ProcessType = ImportProcessType.ImportSalesInvoice
        SetupKeyword.Instance.PredefinedFilter = "ALL"

        Dim createNewKeywordScreen = New Factuur2King2._0.CreateNewKeywordScreen
        createNewKeywordScreen.Show()
    End Sub

    ''' <summary>
    ''' Replaces the grid's group caption. The group value "Bound" gets the Dutch text for active
    ''' external access on this PC. Any other value gets the text saying no such access was found,
    ''' and a Nothing value keeps the grid's default caption.
    ''' </summary>
    Private Sub KingConfigGrid_CustomGroupDisplayText(sender As Object, e As CustomGroupDisplayTextEventArgs) Handles KingConfigGrid.CustomGroupDisplayText
        If e.Value IsNot Nothing Then
            If e.Value.ToString() = "Bound" Then
                e.DisplayText = "Actieve externe toegang voor King-administratie op deze PC"
            Else
                e.DisplayText = "Geen actieve externe toegang voor King-administratie gevonden op deze PC"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The selected item must be a ComboBoxItem for the cast to succeed. Only content "V2" shows
    ''' the six password controls. With no selection the null-conditional chain yields Nothing,
    ''' which does not equal "V2", so the controls collapse.
    ''' </summary>
    Private Sub WebserviceVersionComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim selectedItem = DirectCast(DirectCast(sender, ComboBox).SelectedItem, ComboBoxItem)
        If selectedItem?.Content?.ToString() = "V2" Then
            Me.PasswordOspCheckBoxCheckBox.Visibility = Visibility.Visible
            Me.PasswordOspTextBoxCheckBox.Visibility = Visibility.Visible
            Me.PasswordRemoveInvoiceCheckBoxCheckBox.Visibility = Visibility.Visible
            Me.PasswordRemoveInvoiceTextBoxCheckBox.Visibility = Visibility.Visible
            Me.PasswordTestCheckBoxCheckBox.Visibility = Visibility.Visible
            Me.PasswordTestTextBoxCheckBox.Visibility = Visibility.Visible
        Else
            Me.PasswordOspCheckBoxCheckBox.Visibility = Visibility.Collapsed
            Me.PasswordOspTextBoxCheckBox.Visibility = Visibility.Collapsed
            Me.PasswordRemoveInvoiceCheckBoxCheckBox.Visibility = Visibility.Collapsed
            Me.PasswordRemoveInvoiceTextBoxCheckBox.Visibility = Visibility.Collapsed
            Me.PasswordTestCheckBoxCheckBox.Visibility = Visibility.Collapsed
            Me.PasswordTestTextBoxCheckBox.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' On each change to visible, a new view model replaces the DataContext, so edits held by the
    ''' previous instance are dropped. The first config is then selected, or Nothing when the
    ''' collection is empty. Becoming hidden changes nothing.
    ''' </summary>
    Private Sub Grid1_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Grid1.IsVisibleChanged
        If Grid1.IsVisible Then
            DataContext = New ConfigKingAdministrationViewModel
            KingConfigGrid.SelectedItem = DirectCast(DataContext, ConfigKingAdministrationViewModel).KingConfigCollection.FirstOrDefault
        End If
    End Sub

End Class
