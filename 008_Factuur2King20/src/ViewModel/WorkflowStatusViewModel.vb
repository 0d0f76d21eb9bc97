' Shows the invoices awaiting workflow approval for one selected administration configuration, and
' sets what the current user may do with them. Assigning SelectedConfiguration empties the lists
' and counters, then GetConfiguration points the shared ODBC singleton at that configuration's
' connection string, reopens the connection, and loads and validates the configuration. It then
' picks the approver scope and the user's rights, and calls ReloadWorkflowInvoicesCollection to
' fill InvoiceCollection and AllInvoicesCollection. Errors along this path are logged, hide the
' splash screen and show a message box instead of propagating, so the view model stays usable with
' empty lists and restrictive rights.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Helpers

Namespace ViewModel
Partial Public Class WorkflowStatusViewModel : Inherits NavigationViewModelBase

    ''' <summary>
    ''' One shared logger for every instance, named after the type's full name; each call here is
    ''' guarded by Logging.IsLoggingEnabled or Logging.IsErrorLoggingEnabled.
    ''' </summary>
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(WorkflowStatusViewModel).ToString())

#Region "Properties"

#Region "Constructor"

    ''' <summary>
    ''' Every collection is created here, before any setter can run, because the
    ''' SelectedConfiguration setter and ResetInvoiceCollectionLists call Clear on them and would
    ''' throw on Nothing.
    ''' </summary>
    Public Sub New()

        SplitInvoiceCollection = New FullyObservableCollection(Of SplitInvoiceRow)()
        WorkflowApproverCollection = New FullyObservableCollection(Of WorkflowApprover)
        WorkflowApproverFilterCollection = New FullyObservableCollection(Of WorkflowApprover)
        ApproveOrderCollection = New List(Of Integer)()
        _SplitInvoiceRow = New SplitInvoiceRow()
        ' 0 is also the value GetConfiguration uses for a user who manages all workflows, or when
        ' workflow is disabled.
        CurrentApproverID = 0
        ' With both flags False, a new SelectedConfiguration always triggers a full reload, and a
        ' FilterSelectedConfiguration change does not re-apply the configuration.
        UserIsEditing = False
        UserIsExporting = False
        KingConfigCollection = New FullyObservableCollection(Of KingConfig)()
        _Invoice = New Invoice()
        InvoiceCollection = New FullyObservableCollection(Of Invoice)()
        AllInvoicesCollection = New FullyObservableCollection(Of Invoice)()
        ApproveInvoiceCollection = New FullyObservableCollection(Of WorkflowApproveInvoice)()
        CreditorCollection = New FullyObservableCollection(Of Creditor)()
        LedgerCollection = New FullyObservableCollection(Of Ledger)()
        ApprovalStatusCollection = New Collection()

        ' Commands are built once and exposed through read-only properties, so bindings always see
        ' the same instances.
        BackToMainTileCommand = New Commands.DelegateCommand(Of Object)(AddressOf BackToMainTileCommand_Execute)
        WorkflowMainTileCommand = New Commands.DelegateCommand(Of Object)(AddressOf WorkflowMainTileCommand_Execute)
        WorkflowRulesTileCommand = New Commands.DelegateCommand(Of Object)(AddressOf WorkflowRulesTileCommand_Execute)
        WorkflowApproversTileCommand = New Commands.DelegateCommand(Of Object)(AddressOf WorkflowApproversTileCommand_Execute)
        UnblockInvoicesInKingCommand = New Commands.DelegateCommand(Of Object)(AddressOf UnblockInvoicesInKingCommand_Execute)
        RefreshInvoicesCommand = New Commands.DelegateCommand(Of Object)(AddressOf RefreshInvoicesCommand_Execute)
        ShowWorkflowInvoiceCommand = New Commands.DelegateCommand(Of Object)(AddressOf ShowWorkflowInvoiceCommand_Execute)
        RefreshOnlineStatusCommand = New Commands.DelegateCommand(Of Object)(AddressOf RefreshOnlineStatusCommand_Execute)
        _DeleteApproverRowCommand = New Commands.DelegateCommand(Of Object)(AddressOf DeleteApproverRowCommand_Execute)
        _SaveApproverRowCommand = New Commands.DelegateCommand(Of Object)(AddressOf SaveApproverRowCommand_Execute)

    End Sub

#End Region

#Region "Windows"

    ''' <summary>
    ''' Declared WithEvents rather than as properties, so handlers can attach with Handles clauses;
    ''' assigning a new instance moves those handlers to it.
    ''' </summary>
    Public WithEvents SplitInvoiceCollection As FullyObservableCollection(Of SplitInvoiceRow)
    Public Property WorkflowApproverCollection As FullyObservableCollection(Of WorkflowApprover)
    Public Property WorkflowApproverFilterCollection As FullyObservableCollection(Of WorkflowApprover)
    Public Property ApproveOrderCollection As List(Of Integer)

    Private _SplitInvoiceRow As SplitInvoiceRow

    ''' <summary>
    ''' Resolved through GetService on every access rather than cached.
    ''' </summary>
    Private ReadOnly Property SplashScreenService As ISplashScreenService
        Get
            Return GetService(Of ISplashScreenService)()
        End Get
    End Property

    Friend ReadOnly Property MessageBoxService As IMessageBoxService
        Get
            Return GetService(Of IMessageBoxService)()
        End Get
    End Property
#End Region

#Region "Show/Hide ManageWorkflowControl"

    Private _manageWorkflowControlVisibility As Visibility
    Public Property ManageWorkflowControlVisibility() As Visibility
        Get
            Return _manageWorkflowControlVisibility
        End Get
        Set(ByVal value As Visibility)
            SetProperty(_manageWorkflowControlVisibility, value, Function() Me.ManageWorkflowControlVisibility)
            ' SetProperty only notifies when the value changes; this extra call notifies even when
            ' it is unchanged.
            RaisePropertyChanged("ManageWorkflowControlVisibility")
        End Set
    End Property

#End Region

    Private _firstLoad As Boolean
    ''' <summary>
    ''' True only while LoadedCommand_Execute runs LoadWorkflowInvoices.
    ''' </summary>
    Public Property FirstLoad As Boolean
        Get
            Return _firstLoad
        End Get
        Set(ByVal value As Boolean)
            _firstLoad = value
            RaisePropertyChanged("FirstLoad")
        End Set
    End Property

#Region "Configuartion"

    Private _selectedConfiguration As KingConfig

    Public Property SelectedConfiguration() As KingConfig
        Get
            Return _selectedConfiguration
        End Get
        Set(ByVal value As KingConfig)
            ' Even assigning the same configuration again reaches the reload below;
            ' FilterSelectedConfiguration relies on this to force a refresh.
            SetProperty(_selectedConfiguration, value, Function() Me.SelectedConfiguration)

            ' During an export the new configuration is stored but nothing is cleared or reloaded.
            If Not UserIsExporting Then
                If Logging.IsLoggingEnabled Then _logger.Info("REFRESH APPROVAL INVOICES LIST")

                ResetInvoiceCollectionLists()

                GetConfiguration()

                If Logging.IsLoggingEnabled Then _logger.Info("REFRESH APPROVAL INVOICES LIST FINISHED")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rights and visibility are set to their most restrictive values first, so any early failure
    ''' leaves the user unable to manage, edit or delete.
    ''' </summary>
    Private Sub GetConfiguration()
        If Logging.IsLoggingEnabled Then _logger.Info("    Reload configuration and approval invoices")
        'reset ManageWorkflowControlVisibility
        ManageWorkflowControlVisibility = Visibility.Collapsed
        EditInvoiceInKing = False
        ApprovalStatusReadOnly = True
        EditApproversInDashboard = False
        AllowToDeleteWorkflows = False

        Dim CurrentConfiguration As KingConfig = Nothing


        If Logging.IsLoggingEnabled Then _logger.Info("             Set database connection")
        ' The singleton's connection string is shared application-wide, so every later query uses
        ' the selected administration.
        ODBCSingleton.Instance.ConnectionString = SelectedConfiguration.ODBCConnectionString
        'Try to open the connection
        Try
            ' An open OdbcConnection rejects a ConnectionString change with
            ' InvalidOperationException, so it is closed first.
            If ODBCSingleton.Instance.KingODBCConnection IsNot Nothing Then
                If ODBCSingleton.Instance.KingODBCConnection.State = ConnectionState.Open Then
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                End If
            End If

            If ODBCSingleton.Instance.KingODBCConnection Is Nothing Then
                ' The appended autostop key assumes the stored connection string ends with a
                ' separator.
                ODBCSingleton.Instance.KingODBCConnection = New System.Data.Odbc.OdbcConnection(ODBCSingleton.Instance.ConnectionString & "autostop=YES;")
            Else
                Try
                    ODBCSingleton.Instance.KingODBCConnection.ConnectionString = ODBCSingleton.Instance.ConnectionString + "autostop=YES;"
                Catch ex As InvalidOperationException
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                    ODBCSingleton.Instance.KingODBCConnection.ConnectionString = ODBCSingleton.Instance.ConnectionString + "autostop=YES;"
                End Try
            End If


            ODBCSingleton.Instance.KingODBCConnection.Open()
        Catch ex As Exception
            SplashScreenService.HideSplashScreen()
            Me.MessageBoxService.Show($"Er was een probleem bij het maken van verbinding met de ""{SelectedConfiguration.AdministratieCode}"" administratie: {Environment.NewLine}{Environment.NewLine}{ex.Message}{Environment.NewLine}{Environment.NewLine}Controleer de externe toegang instellingen en dat de King server actief is.", "Probleem met ODBC verbinding",
                          MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        'Load configuration
        Try
            If Logging.IsLoggingEnabled Then _logger.Info("             Load King configuration")

            ' Errors while loading are logged and shown to the user. CurrentConfiguration then stays
            ' Nothing, and the method ends with emptied lists and restrictive rights.
            Dim loadConfiguration As New LoadKingConfiguration(MessageBoxService, SplashScreenService)
            CurrentConfiguration = loadConfiguration.loadConfiguration(_selectedConfiguration, Enums.ImportProcessType.ApproveInvoice, True, False, True, ODBCSingleton.Instance.ConnectionString)
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("             Load King configuration failed", ex)
            SplashScreenService.HideSplashScreen()
            Me.MessageBoxService.Show($"Er was een probleem bij het laden van de configuratie van de ""{SelectedConfiguration.AdministratieCode}"" administratie: {Environment.NewLine}{Environment.NewLine}{ex.Message}", "Probleem met configuratie",
                          MessageBoxButton.OK, MessageBoxImage.Error)
        End Try


        ' When loading failed, nothing further runs: the lists stay empty from the setter and the
        ' rights stay restrictive.
        If CurrentConfiguration IsNot Nothing Then
            'CONTROLE OF DE CONFIGURATIE VOLLEDIG IS IN GVERBAND MET HET VRIJGEVEN VAN ARTIKELEN UIT KING
            If CurrentConfiguration.isConfigurationValidatingInvoicesValid.isConfigurationValid Then
                If Logging.IsLoggingEnabled Then
                    _logger.Info("             Configuration is valid")
                    ' CInt throws OverflowException for an ID outside the Int32 range, which no
                    ' handler here catches.
                    _logger.Info("             Get invoices by KingConfig ID " & CInt(SelectedConfiguration.ID))
                End If


                'check if workflow is enabled for user
                If SelectedConfiguration.EnableWorkflow Then
                    'check if the user has manage workflow settings usertype
                    If GetUserConfigRights().ManageWorkflow Then
                        'User can manage all workflows
                        CurrentApproverID = 0
                    Else
                        'User can only manage his or her workflows
                        CurrentApproverID = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(LoggedInUser.Instance.UserID, SelectedConfiguration.ID).ID
                    End If
                Else
                    ' With workflow disabled, approver 0 is used, the same scope as a user who
                    ' manages all workflows.
                    CurrentApproverID = 0
                End If

                ' Fills the invoice lists using the approver scope chosen just above.
                ReloadWorkflowInvoicesCollection(CurrentApproverID)


                'Enable the manage workflow button
                Dim configUserRight As New KingConfigUserRight()
                ' Rights are read again here for the user and CurrentConfiguration.ID, separately
                ' from the GetUserConfigRights call used for the approver scope.
                configUserRight = configUserRight.GetConfigUserRightsByID(LoggedInUser.Instance.UserID, CInt(CurrentConfiguration.ID))
                ' Configuration switches only take effect for users with the manage right; others
                ' keep the restrictive defaults below.
                If configUserRight.ManageWorkflow Then
                    'Show ManageWorkflowControlVisibility
                    ManageWorkflowControlVisibility = Visibility.Visible


                    'If allowed enable edit screen
                    EditInvoiceInKing = CurrentConfiguration.EditInvoiceInKing
                    If Logging.IsLoggingEnabled Then _logger.Info("             User allowed to edit invoice: " & EditInvoiceInKing.ToString())

                    'If allowed enable ApprovalStatusReadOnly
                    ApprovalStatusReadOnly = Not CurrentConfiguration.WorkflowOverruleStatus
                    If Logging.IsLoggingEnabled Then _logger.Info("             User allowed to overwrite approval status: " & ApprovalStatusReadOnly.ToString())

                    'If allowed enable EditApproversInDashboard
                    EditApproversInDashboard = CurrentConfiguration.EditApproversInDashboard
                    If Logging.IsLoggingEnabled Then _logger.Info("             User allowed to change approvers in dashboard: " & EditApproversInDashboard.ToString())

                    'If allowed enable AllowToDeleteWorkflows
                    AllowToDeleteWorkflows = configUserRight.DeleteApproveInvoices
                    If Logging.IsLoggingEnabled Then _logger.Info("             User allowed to delete approvals: " & AllowToDeleteWorkflows.ToString())
                Else
                    'Hide ManageWorkflowControlVisibility
                    ManageWorkflowControlVisibility = Visibility.Collapsed

                    ' Same restrictive values as at the start of the method, restated for users
                    ' without the manage right.
                    EditInvoiceInKing = False
                    ApprovalStatusReadOnly = True
                    EditApproversInDashboard = False
                    AllowToDeleteWorkflows = False
                End If


            Else
                ' An incomplete configuration shows no invoices at all; the message lists the
                ' configuration errors found during validation.
                If Logging.IsLoggingEnabled Then _logger.Info("             Configuration is not valid")

                ResetInvoiceCollectionLists()

                ' Hidden first, as on every error path in this view model, before the modal
                ' message box appears.
                SplashScreenService.HideSplashScreen()
                Me.MessageBoxService.Show($"Voor de administratie ""{CurrentConfiguration.AdministratieCode}"" zijn niet alle verplichte velden ingevuld:{Environment.NewLine}{Environment.NewLine}{CurrentConfiguration.isConfigurationValidatingInvoicesValid.ConfigurationErrors}.{Environment.NewLine}{Environment.NewLine}Hierdoor is het niet mogelijk de factuurgegevens te tonen. Controleer de configuratie.", "Configuratie niet compleet",
                                    MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
            End If
        End If
    End Sub

    ' Use it to update the lists
    Public Sub ReloadWorkflowInvoicesCollection(CurrentApproverID As Long)


        'Invoices waitng on my approval, return InvoiceCollection
        If FilterSelectedConfiguration Then
            ' With the filter on, only invoices of the selected configuration are fetched;
            ' otherwise all invoices, and the configuration ID is passed as the third argument
            ' instead of the first.
            GetInvoicesByKingConfigID(SelectedConfiguration.ID, "CRED", Nothing,
                                      SelectedConfiguration.ProcessUBLInvoices, CurrentApproverID)
        Else
            GetAllInvoicesByKingConfigID("CRED", Nothing,
                                         SelectedConfiguration.ID, SelectedConfiguration.ProcessUBLInvoices, CurrentApproverID)
        End If

        Try
            ' Cleared before the fetch, so a failed fetch leaves it empty and CountAllProcessed
            ' becomes 0.
            AllInvoicesCollection.Clear()

            ' Get all invoices that are either converted or has a matchdiff
            If Logging.IsLoggingEnabled Then _logger.Info("             Get all processed invoices")
            ' Passes the approver scope through; for example, approver 0 from GetConfiguration
            ' fetches the processed invoices of every approver in this configuration.
            Dim processedInvoices As List(Of Invoice) = WorkflowApproveInvoice.GetAllProcessedInvoicesByKingConfigID("CRED", CInt(SelectedConfiguration.ID), CurrentApproverID)

            If Logging.IsLoggingEnabled Then _logger.Info("             Count all processed invoices")
            If processedInvoices.Count > 0 Then
                ' Added in ascending ID order; for example, fetched IDs 12, 5 and 9 are added as
                ' 5, 9, 12.
                For Each inv In processedInvoices.OrderBy(Function(x) x.ID)
                    AllInvoicesCollection.Add(inv)
                Next

            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            If Logging.IsErrorLoggingEnabled Then _logger.Error("             Get all processed invoices failed", ex)
            SplashScreenService.HideSplashScreen()
            Me.MessageBoxService.Show($"Er was een probleem bij het ophalen van de verwerkte facturen: {Environment.NewLine}{Environment.NewLine}{ex.Message}", "Probleem met verwerkte facturen",
                          MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        ' Runs after the catch too, so the count always matches whatever the collection holds.
        CountAllProcessed = AllInvoicesCollection.Count
    End Sub

    ''' <summary>
    ''' Empties the three invoice collections and zeroes all seven counters; rights and visibility
    ''' are left for GetConfiguration to reset.
    ''' </summary>
    Private Sub ResetInvoiceCollectionLists()
        If Logging.IsLoggingEnabled Then _logger.Info("    Reset lists and filters")

        InvoiceCollection.Clear()
        AllInvoicesCollection.Clear()
        ApproveInvoiceCollection.Clear()

        CountAllInvoices = 0
        CountNotStarted = 0
        CountApproved = 0
        CountDisapproved = 0
        CountInProgress = 0
        CountDatePassed = 0
        CountAllProcessed = 0
    End Sub

#End Region




#Region "FilterSelectedConfiguration"

    Private _filterselectedconfiguration As Boolean
    Public Property FilterSelectedConfiguration() As Boolean
        Get
            Return _filterselectedconfiguration
        End Get
        Set(ByVal value As Boolean)
            ' While the user is editing, a filter change reassigns the current configuration to
            ' itself, which re-runs the full reload in the SelectedConfiguration setter.
            SetProperty(_filterselectedconfiguration, value, Function() Me.FilterSelectedConfiguration)

            If UserIsEditing Then

                SelectedConfiguration = SelectedConfiguration
            End If
        End Set
    End Property
#End Region

#Region "ShowAllProcessedInvoices"

    Private _showAllProcessedInvoices As Boolean
    Public Property ShowAllProcessedInvoices() As Boolean
        Get
            Return _showAllProcessedInvoices
        End Get
        Set(ByVal value As Boolean)
            SetProperty(_showAllProcessedInvoices, value, Function() Me.ShowAllProcessedInvoices)
        End Set
    End Property


#End Region

#Region "FilterCriteria"
    Private _FilterCriteria As DevExpress.Data.Filtering.CriteriaOperator
    Public Property FilterCriteria() As DevExpress.Data.Filtering.CriteriaOperator
        Get
            Return _FilterCriteria
        End Get
        Set(ByVal value As DevExpress.Data.Filtering.CriteriaOperator)
            SetProperty(_FilterCriteria, value, Function() Me.FilterCriteria)
        End Set
    End Property

#End Region

#Region "Properties"
    ' ReSharper disable once InconsistentNaming
    Private _KingAdministratieCode As String

    Public Property KingAdministratieCode As String
        Get
            Return _KingAdministratieCode
        End Get
        Set(value As String)
            SetProperty(_KingAdministratieCode, value, Function() Me.KingAdministratieCode)
        End Set
    End Property
#End Region

#Region "Workflow settings"
    ''' <summary>
    ''' Inverted flag: True locks the approval status; only users with the manage right get the
    ''' negation of the configuration's WorkflowOverruleStatus.
    ''' </summary>
    Private _ApprovalStatusReadOnly As Boolean
    Public Property ApprovalStatusReadOnly() As Boolean
        Get
            Return _ApprovalStatusReadOnly
        End Get
        Set(ByVal value As Boolean)
            SetProperty(_ApprovalStatusReadOnly, value, Function() Me.ApprovalStatusReadOnly)
            RaisePropertyChanged("ApprovalStatusReadOnly")
        End Set
    End Property
    ''' <summary>
    ''' Comes from the user's DeleteApproveInvoices right, not from the configuration, and only for
    ''' users with the manage right.
    ''' </summary>
    Private _AllowToDeleteWorkflows As Boolean
    Public Property AllowToDeleteWorkflows() As Boolean
        Get
            Return _AllowToDeleteWorkflows
        End Get
        Set(ByVal value As Boolean)
            SetProperty(_AllowToDeleteWorkflows, value, Function() Me.AllowToDeleteWorkflows)
            RaisePropertyChanged("AllowToDeleteWorkflows")
        End Set
    End Property
    ''' <summary>
    ''' Copied from the configuration only for users with the manage right; otherwise False.
    ''' </summary>
    Private _EditInvoiceInKing As Boolean
    Public Property EditInvoiceInKing() As Boolean
        Get
            Return _EditInvoiceInKing
        End Get
        Set(ByVal value As Boolean)
            SetProperty(_EditInvoiceInKing, value, Function() Me.EditInvoiceInKing)
            RaisePropertyChanged("EditInvoiceInKing")
        End Set
    End Property
    ''' <summary>
    ''' Copied from the configuration only for users with the manage right; otherwise False.
    ''' </summary>
    Private _EditApproversInDashboard As Boolean
    Public Property EditApproversInDashboard() As Boolean
        Get
            Return _EditApproversInDashboard
        End Get
        Set(ByVal value As Boolean)
            SetProperty(_EditApproversInDashboard, value, Function() Me.EditApproversInDashboard)
            RaisePropertyChanged("EditApproversInDashboard")
        End Set
    End Property
#End Region

#End Region

#Region "Methods"

#Region "Configurations"
#Region "Kingconfiguration"

    ''' <summary>
    ''' WithEvents, so handlers can react to changes in the configuration list.
    ''' </summary>
    Public WithEvents KingConfigCollection As FullyObservableCollection(Of KingConfig)
    Public Property KingConfigCollectionView As CollectionViewSource

#End Region
#End Region

#Region "Commands"

    ''' <summary>
    ''' The commands below are set only in the constructor and never replaced.
    ''' </summary>
    Public ReadOnly Property BackToMainTileCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property WorkflowMainTileCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property WorkflowRulesTileCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property WorkflowApproversTileCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property UnblockInvoicesInKingCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property RefreshInvoicesCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property ShowWorkflowInvoiceCommand As Commands.DelegateCommand(Of Object)

    Public ReadOnly Property RefreshOnlineStatusCommand As Commands.DelegateCommand(Of Object)

#End Region

#Region "Collections"

    ''' <summary>
    ''' Created lazily on first access and cached; it is a parameterless DevExpress.Mvvm
    ''' DelegateCommand, unlike the typed commands built in the constructor.
    ''' </summary>
    Private _LoadedRowCommand As ICommand

    Public ReadOnly Property LoadedCommand As ICommand
        Get
            If _LoadedRowCommand Is Nothing Then _LoadedRowCommand = New DelegateCommand(AddressOf LoadedCommand_Execute)
            Return _LoadedRowCommand
        End Get
    End Property

    Private Sub LoadedCommand_Execute()
        ' FirstLoad is True only for the duration of the load, so code that runs during it can
        ' tell the first load from later reloads.
        FirstLoad = True
        LoadWorkflowInvoices()
        FirstLoad = False
    End Sub

    Private _selectedItem As Invoice
    Public Property SelectedItem() As Invoice
        Get
            Return _selectedItem
        End Get
        Set(ByVal value As Invoice)
            ' Notifies on every assignment, even when the same invoice is selected again.
            _selectedItem = value
            RaisePropertyChanged("SelectedItem")
        End Set
    End Property

    ''' <summary>
    ''' Holds a fresh Invoice from the constructor onward, so it is never Nothing after
    ''' construction.
    ''' </summary>
    Private _Invoice As Invoice
    Public WithEvents InvoiceCollection As FullyObservableCollection(Of Invoice)
    Public WithEvents AllInvoicesCollection As FullyObservableCollection(Of Invoice)
    Public WithEvents ApproveInvoiceCollection As FullyObservableCollection(Of WorkflowApproveInvoice)


#End Region

#End Region

    ''' <summary>
    ''' 0 when workflow is disabled or the user manages all workflows; otherwise the approver ID of
    ''' the logged-in user for the selected configuration.
    ''' </summary>
    Public CurrentApproverID As Long
    ''' <summary>
    ''' When True, a change to FilterSelectedConfiguration reloads the current configuration.
    ''' </summary>
    Private UserIsEditing As Boolean
    ''' <summary>
    ''' When True, a change of SelectedConfiguration skips the clear and reload.
    ''' </summary>
    Private UserIsExporting As Boolean

End Class
End Namespace
