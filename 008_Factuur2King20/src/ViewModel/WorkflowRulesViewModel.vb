' Backs a WPF screen for maintaining approval workflow rules of one King administration, chosen
' from a list handed over through the LoadWorkflow singleton. Selecting an administration points
' the shared ODBCSingleton at that administration's connection string, reopens the connection and
' reloads the rule list. Loading a new, edited or copied rule fills the editor fields and the
' approver, creditor and ledger lists. SaveWorkflowRule validates through IDataErrorInfo, rewrites
' the filter text and inserts or updates the rule. LoadedCommand must run first, because the other
' members read SelectedConfiguration, and SaveWorkflowRule needs a preceding LoadWorkflowRule,
' which sets WorkflowRuleCollectionView.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Net.Mail
Imports System.Text
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm
Imports Factuur2King20.Factuur2King2._0
Imports SELVINIA.Common
Imports SELVINIA.Common.IntegratedSecurity
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Helpers
Imports log4net
Imports Newtonsoft.Json
Imports System.ServiceModel
Imports System.IO

Namespace ViewModel
Public Class WorkflowRulesViewModel
    Inherits NavigationViewModelBase
    Implements IDataErrorInfo

    ''' <summary>
    ''' LoadWorkflowRule refills these from KingDatabase every time a rule is loaded into the
    ''' editor.
    ''' </summary>
    Public Property CreditorCollection As FullyObservableCollection(Of Creditor) = New FullyObservableCollection(Of Creditor)
    Public Property LedgerCollection As FullyObservableCollection(Of Ledger) = New FullyObservableCollection(Of Ledger)
    ''' <summary>
    ''' ApproveOrderCollection holds 0 to n, where n is the number of approvers loaded for the rule,
    ''' so three approvers give 0, 1, 2, 3. ApproverGroupOrderCollection holds 0 to the number of
    ''' distinct approver groups.
    ''' </summary>
    Public Property ApproveOrderCollection As List(Of Integer) = New List(Of Integer)
    Public Property ApproverGroupOrderCollection As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' WorkflowApproverCollection holds the approvers found for the loaded rule and administration.
    ''' WorkflowRuleCollection holds only the rule being edited after LoadWorkflowRule, but holds
    ''' every rule of the administration after a save, delete or reload.
    ''' </summary>
    Public WithEvents WorkflowApproverCollection As FullyObservableCollection(Of WorkflowApprover) = New FullyObservableCollection(Of WorkflowApprover)
    Public WithEvents WorkflowRuleCollection As FullyObservableCollection(Of WorkflowRule) = New FullyObservableCollection(Of WorkflowRule)
    ''' <summary>
    ''' Gets or sets the KingConfigCollection.
    ''' </summary>
    ''' <value>The _KingConfigCollection.</value>
    Public WithEvents KingConfigCollection As FullyObservableCollection(Of KingConfig) = New FullyObservableCollection(Of KingConfig)
    ''' <summary>
    ''' These two fields gate the "no rules yet" notice in ReloadWorkflowRules. shownotice counts
    ''' every assignment of SelectedConfiguration, and the notice needs it above 1, so the first
    ''' selection made by LoadWorkflowRules never shows it. shownonce stops the notice from
    ''' repeating until the next selection resets the flag.
    ''' </summary>
    Public shownonce As Boolean = False
    Private shownotice As Integer = 0
    ''' <summary>
    ''' Every use of this shared logger is guarded by Logging.IsLoggingEnabled.
    ''' </summary>
    Dim Shared _logger As log4net.ILog = LogManager.GetLogger(GetType(Factuur2King20.ViewModel.WorkflowRulesViewModel).ToString())
    ''' <summary>
    ''' Gets the DialogService.
    ''' </summary>
    ''' <value>The DialogService.</value>
    Private ReadOnly Property DialogService As IDialogService
        Get
            ' These service properties resolve the service on every access instead of caching it.
            Return Me.GetService(Of IDialogService)()
        End Get
    End Property

    Private ReadOnly Property SplashScreenService As ISplashScreenService
        Get
            Return Me.GetService(Of ISplashScreenService)()
        End Get
    End Property

    Friend ReadOnly Property MessageBoxService As IMessageBoxService
        Get
            Return Me.GetService(Of IMessageBoxService)()
        End Get
    End Property

    ''' <summary>
    ''' SaveWorkflowRule saves only when validating all columns at once yields no message.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return String.IsNullOrWhiteSpace([Error])
        End Get
    End Property

    ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            ' Passing Nothing as the column name makes the indexer run every check.
            Return Me.Item(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Runs each check when columnName is blank or names that property, so a binding on one field
    ''' sees only its own messages. RuleName must be non-blank and at most 200 characters.
    ''' FilterCriteria must be set, and its string form must be at most 4000 characters.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Dim sb = New StringBuilder()

            ' VB string comparison treats Nothing as an empty string, so evaluating both sides of
            ' Or with a null columnName does not throw.
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "RuleName" Then
                If String.IsNullOrWhiteSpace(RuleName) Then
                    sb.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If

                If Not String.IsNullOrWhiteSpace(RuleName) Then
                    If RuleName.Length > 200 Then
                        sb.Append("De waarde mag niet langer dan 200 tekens zijn" & vbCrLf)
                    End If
                End If
            End If
            If String.IsNullOrWhiteSpace(columnName) Or columnName = "FilterCriteria" Then
                If FilterCriteria Is Nothing Then
                    sb.Append("Verplicht veld mag niet leeg zijn" & vbCrLf)
                End If

                If Not FilterCriteria Is Nothing Then
                    If FilterCriteria.ToString().Length > 4000 Then
                        sb.Append("De waarde mag niet langer dan 4000 tekens zijn" & vbCrLf)
                    End If
                End If
            End If

            ' Returns Nothing when no message was added. Otherwise it removes only the last
            ' character of the trailing vbCrLf. For example, an empty name and a missing filter
            ' give two messages separated by a line break.
            Return If(sb.Length = 0, Nothing, sb.Remove(sb.Length - 1, 1).ToString())
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The executable commands are created at field initialisation and bound to their Execute
    ''' handlers.
    ''' </summary>
    Private _BackToMainTileCommand As Factuur2King20.Commands.DelegateCommand(Of Object) = New Factuur2King20.Commands.DelegateCommand(Of Object)(AddressOf BackToMainTileCommand_Execute)
    Private _WorkflowMainTileCommand As Factuur2King20.Commands.DelegateCommand(Of Object) = New Factuur2King20.Commands.DelegateCommand(Of Object)(AddressOf WorkflowMainTileCommand_Execute)
    Private _WorkflowRulesTileCommand As Factuur2King20.Commands.DelegateCommand(Of Object) = New Factuur2King20.Commands.DelegateCommand(Of Object)(AddressOf WorkflowRulesTileCommand_Execute)
    Private _WorkflowApproversTileCommand As Factuur2King20.Commands.DelegateCommand(Of Object)

    Public ReadOnly Property BackToMainTileCommand As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _BackToMainTileCommand
        End Get
    End Property

    Public ReadOnly Property WorkflowMainTileCommand() As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _WorkflowMainTileCommand
        End Get
    End Property

    Public ReadOnly Property WorkflowRulesTileCommand() As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _WorkflowRulesTileCommand
        End Get
    End Property

    Public ReadOnly Property WorkflowApproversTileCommand() As Factuur2King20.Commands.DelegateCommand(Of Object)
        Get
            Return _WorkflowApproversTileCommand
        End Get
    End Property

    ''' <summary>
    ''' The connection lives in the shared ODBCSingleton, not in this view model, so it is closed
    ''' before the main window's navigation content is replaced.
    ''' </summary>
    Public Sub BackToMainTileCommand_Execute(arg As Object)

        If ODBCSingleton.Instance.KingODBCConnection IsNot Nothing Then
            If ODBCSingleton.Instance.KingODBCConnection.State = ConnectionState.Open Then
                ODBCSingleton.Instance.KingODBCConnection.Close()
            End If
        End If

        DirectCast(Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New StartScreen
    End Sub
    Public Sub WorkflowMainTileCommand_Execute(arg As Object)

        If ODBCSingleton.Instance.KingODBCConnection IsNot Nothing Then
            If ODBCSingleton.Instance.KingODBCConnection.State = ConnectionState.Open Then
                ODBCSingleton.Instance.KingODBCConnection.Close()
            End If
        End If

        ' The administration list and the current selection are handed to LoadWorkflow. This is
        ' the same hand-off that LoadWorkflowRules reads back when a screen of this class loads.
        LoadWorkflow.Instance.admincollection = KingConfigCollection
        LoadWorkflow.Instance.selectedadmin = SelectedConfiguration

        DirectCast(Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New WorkflowStatus
    End Sub

    ''' <summary>
    ''' Builds a fresh WorkflowRules view. The selection survives only through the LoadWorkflow
    ''' hand-off.
    ''' </summary>
    Public Sub WorkflowRulesTileCommand_Execute(arg As Object)

        If ODBCSingleton.Instance.KingODBCConnection IsNot Nothing Then
            If ODBCSingleton.Instance.KingODBCConnection.State = ConnectionState.Open Then
                ODBCSingleton.Instance.KingODBCConnection.Close()
            End If
        End If

        LoadWorkflow.Instance.admincollection = KingConfigCollection
        LoadWorkflow.Instance.selectedadmin = SelectedConfiguration

        DirectCast(Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New WorkflowRules
    End Sub

#Region "Algemeen gedeelte"

    ''' <summary>
    ''' The steps after SetProperty run on every assignment, even when the same administration is
    ''' set again. Each assignment counts a notice, resets shownonce, reconnects and reloads the
    ''' rules. The value must not be Nothing, because GetConfiguration reads its
    ''' ODBCConnectionString.
    ''' </summary>
    Public Property SelectedConfiguration As KingConfig
        Get
            Return m_selectedConfiguration
        End Get
        Set(value As KingConfig)
            SetProperty(m_selectedConfiguration, value, Function() SelectedConfiguration)
            shownotice = shownotice + 1
            shownonce = False
            GetConfiguration()
            ReloadWorkflowRules()
        End Set
    End Property
    Private m_selectedConfiguration As KingConfig
    ''' <summary>
    ''' Stores the administration's connection string on the singleton, closes any open connection,
    ''' then either creates an OdbcConnection or reuses the existing one, and opens it. A failure
    ''' hides the splash screen and reports the administration code. The exception is not rethrown,
    ''' so the setter still goes on to ReloadWorkflowRules.
    ''' </summary>
    Private Sub GetConfiguration()
        If Logging.IsLoggingEnabled() Then
            _logger.Info("             Set database connection")
        End If
        ODBCSingleton.Instance.ConnectionString = SelectedConfiguration.ODBCConnectionString
        Try

            If ODBCSingleton.Instance.KingODBCConnection IsNot Nothing Then
                If ODBCSingleton.Instance.KingODBCConnection.State = ConnectionState.Open Then
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                End If
            End If

            If ODBCSingleton.Instance.KingODBCConnection Is Nothing Then
                ' The suffix is appended directly, so the stored string must end with a separator;
                ' for example, "DSN=x;" becomes "DSN=x;autostop=YES;".
                ODBCSingleton.Instance.KingODBCConnection = New OdbcConnection(ODBCSingleton.Instance.ConnectionString & "autostop=YES;")
            Else
                ' OdbcConnection throws InvalidOperationException when ConnectionString is set
                ' while the connection is not closed, so the catch closes it and sets the string
                ' again.
                Try
                    ODBCSingleton.Instance.KingODBCConnection.ConnectionString = ODBCSingleton.Instance.ConnectionString & "autostop=YES;"
                Catch ex As InvalidOperationException
                    ODBCSingleton.Instance.KingODBCConnection.Close()
                    ODBCSingleton.Instance.KingODBCConnection.ConnectionString = ODBCSingleton.Instance.ConnectionString & "autostop=YES;"
                End Try
            End If
            ODBCSingleton.Instance.KingODBCConnection.Open()
        Catch ex As Exception
            SplashScreenService.HideSplashScreen()
            ' In the format string, {0} is a line break, {1} is the exception message and {2} is
            ' the administration code.
            MessageBoxService.Show(String.Format("Er was een probleem bij het maken van verbinding met de ""{2}"" administratie: {0}{0}{1}{0}{0}Controleer de externe toegang instellingen en dat de King server actief is.", Environment.NewLine, ex.Message, SelectedConfiguration.AdministratieCode), "Probleem met ODBC verbinding", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' LoadWorkflowRule clears this flag, and LoadWorkflowRules, NewWorkflowRule and
    ''' SaveWorkflowRule set it again. After EditWorkflowRule or CopyWorkflowRule it stays False
    ''' until a save.
    ''' </summary>
    Public Property SelectedConfigurationIsEnabled As Boolean
        Get
            Return m_selectedconfigurationisenabled
        End Get
        Set(value As Boolean)
            SetProperty(m_selectedconfigurationisenabled, value, Function() SelectedConfigurationIsEnabled)
        End Set
    End Property
    Private m_selectedconfigurationisenabled As Boolean

    ''' <summary>
    ''' FilterCriteria, RuleName and RuleActive are the editor fields of the loaded rule. The
    ''' indexer validates them, and SaveWorkflowRule builds the saved WorkflowRule from them.
    ''' </summary>
    Public Property FilterCriteria As CriteriaOperator
        Get
            Return _FilterCriteria
        End Get
        Set(ByVal value As CriteriaOperator)
            SetProperty(_FilterCriteria, value, Function() FilterCriteria)
        End Set
    End Property
    Dim _FilterCriteria As CriteriaOperator

    Public Property RuleName As String
        Get
            Return _RuleName
        End Get
        Set(ByVal value As String)
            SetProperty(_RuleName, value, Function() RuleName)
        End Set
    End Property
    Dim _RuleName As String

    Public Property RuleActive As Boolean
        Get
            Return _RuleActive
        End Get
        Set(ByVal value As Boolean)
            SetProperty(_RuleActive, value, Function() RuleActive)
        End Set
    End Property
    Dim _RuleActive As Boolean

#End Region

#Region "Configuratie buttons en lijsten behandelen"

    ''' <summary>
    ''' Remembers the administration handed over by LoadWorkflow, so RefreshKingAdminList can select
    ''' it again after the list is rebuilt.
    ''' </summary>
    Private Property KingConfiguration As KingConfig

    ''' <summary>
    ''' Gets or sets the KingConfigs.
    ''' </summary>
    ''' <value>The _KingConfigCollectionView.</value>
    Public Property KingConfigCollectionView As CollectionViewSource

    Public ReadOnly Property LoadedCommand As ICommand
        Get
            If _LoadedRowCommand Is Nothing Then
                _LoadedRowCommand = New DelegateCommand(AddressOf LoadedCommand_Execute)
            End If
            Return _LoadedRowCommand
        End Get
    End Property
    Private _LoadedRowCommand As ICommand

    Private Sub LoadedCommand_Execute()
        LoadWorkflowRules()
    End Sub

    ''' <summary>
    ''' Does nothing in the designer. Clearing first means repeated loads do not duplicate entries.
    ''' The final assignment to SelectedConfiguration triggers the connection and the rule reload
    ''' through its setter.
    ''' </summary>
    Private Sub LoadWorkflowRules()
        If Not ViewModelBase.IsInDesignMode Then
            KingConfiguration = LoadWorkflow.Instance.selectedadmin
            KingConfigCollection.Clear()

            For Each workadministration In LoadWorkflow.Instance.admincollection
                KingConfigCollection.Add(workadministration)
            Next

            If KingConfigCollectionView Is Nothing Then
                KingConfigCollectionView = New CollectionViewSource
                KingConfigCollectionView.Source = KingConfigCollection
            Else
                KingConfigCollectionView.Source = KingConfigCollection
            End If

            SelectedConfiguration = KingConfiguration
            SelectedConfigurationIsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the administration list behind a splash screen, then assigns the remembered
    ''' administration again, which reconnects and reloads the rules.
    ''' </summary>
    Private Sub RefreshKingAdminList()
        KingConfigCollection.Clear() 'Clear collection and reload
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Ophalen King Administraties...")

        GetConfigurations()

        SplashScreenService.SetSplashScreenState("Ophalen King Administraties... Voltooid.")
        SplashScreenService.HideSplashScreen()

        'Herselecteer de administratie
        SelectedConfiguration = KingConfiguration

    End Sub

    Private Sub GetConfigurations()
        Try
            ' The current collection is passed in, and the returned collection replaces the field.
            ' The view source is then pointed at whatever instance came back, so bindings follow
            ' it.
            KingConfigCollection = ODBCConnections.GetODBCforKingCollection(KingConfigCollection, True, True, MessageBoxService, SplashScreenService)
            If KingConfigCollectionView Is Nothing Then
                KingConfigCollectionView = New CollectionViewSource
                KingConfigCollectionView.Source = KingConfigCollection
            Else
                KingConfigCollectionView.Source = KingConfigCollection
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Packs the arguments into a WorkflowApproverRuleMatch and passes it, with the current
    ''' administration's ID, to CreateOrUpdateApproverRuleMatch. That method decides whether a row
    ''' is created or updated.
    ''' </summary>
    Public Sub CreateUpdateApprover(IsActive As Boolean,
                                    RuleID As Long,
                                    ApproverID As Long,
                                    MatchType As String,
                                    ApproverGroup As String,
                                    MinimumApprovers As String,
                                    ApproveOrder As String,
                                    DoNotBlockInvoice As Boolean,
                                    ApproverGroupOrder As Integer,
                                    MaxApprovalValue As Decimal)
        Dim approverrulematch As New WorkflowApproverRuleMatch With {.ApproverGroup = ApproverGroup, .ApproverID = ApproverID, .isActive = IsActive, .MatchType = MatchType, .RuleID = RuleID, .MinimumApprovers = MinimumApprovers, .ApproveOrder = ApproveOrder, .DoNotBlockInvoice = DoNotBlockInvoice, .ApproverGroupOrder = ApproverGroupOrder, .MaxApprovalValue = MaxApprovalValue}
        WorkflowApproverRuleMatch.CreateOrUpdateApproverRuleMatch(approverrulematch, CInt(SelectedConfiguration.ID))
    End Sub

    ''' <summary>
    ''' Loads a freshly constructed WorkflowRule with only KingConfigID set, then resets the editor
    ''' to an empty parsed filter, an empty name and an active rule.
    ''' </summary>
    Public Sub NewWorkflowRule()

        SelectedConfigurationIsEnabled = False

        Dim createdworkflowrule As WorkflowRule
        createdworkflowrule = New WorkflowRule
        createdworkflowrule.KingConfigID = CInt(SelectedConfiguration.ID)
        LoadWorkflowRule(createdworkflowrule)

        'Filter
        FilterCriteria = CriteriaOperator.Parse("")
        RuleName = ""
        RuleActive = True

        SelectedConfigurationIsEnabled = True
    End Sub

    Public Sub EditWorkflowRule(editworkflowrule As WorkflowRule)

        'Filter'en
        FilterCriteria = CriteriaOperator.Parse(editworkflowrule.FilterCriteria)
        RuleName = editworkflowrule.Name
        RuleActive = editworkflowrule.Active

        If Logging.IsLoggingEnabled() Then
            _logger.Info("EDIT WORKFLOW RULE")
            _logger.Info("  Rule ID: " & editworkflowrule.ID)
            _logger.Info("  King config ID: " & CInt(SelectedConfiguration.ID))
            _logger.Info("  Rule name: " & RuleName)
            _logger.Info("  Rule active:" & RuleActive)
            _logger.Info("  Filtercriteria: " & FilterCriteria.ToString)
        End If

        ' The editor fields are filled from the stored rule before LoadWorkflowRule runs. That
        ' call leaves SelectedConfigurationIsEnabled False until the rule is saved.
        LoadWorkflowRule(editworkflowrule)
    End Sub

    ''' <summary>
    ''' The order matters here. LoadWorkflowRule reads the approvers using the source rule's ID
    ''' before that ID is set to 0. The same object then sits in WorkflowRuleCollection with ID 0,
    ''' so SaveWorkflowRule inserts it as a new rule. The passed object is changed in place, and a
    ''' name "A" becomes "A (kopie)".
    ''' </summary>
    Public Sub CopyWorkflowRule(copyworkflowrule As WorkflowRule)

        LoadWorkflowRule(copyworkflowrule)

        copyworkflowrule.ID = 0  'Deze regel is nieuw toegevoegd
        copyworkflowrule.Name = copyworkflowrule.Name & " (kopie)"
        'Filter'en
        FilterCriteria = CriteriaOperator.Parse(copyworkflowrule.FilterCriteria)
        RuleName = copyworkflowrule.Name
        RuleActive = copyworkflowrule.Active
    End Sub

    ''' <summary>
    ''' Prepares the editor for one rule: it refills the creditor and ledger lists, loads the rule's
    ''' approvers, builds both order lists and makes the rule the current item of
    ''' WorkflowRuleCollectionView.
    ''' </summary>
    Private Sub LoadWorkflowRule(rule As WorkflowRule)
        SelectedConfigurationIsEnabled = False

        ReloadCreditorCollection()
        ReloadLedgerCollection()

        'Goed/Ongoed
        ApproveOrderCollection.Clear()
        Dim aantal = 0
        ' The list starts with 0 and gains one entry per approver found.
        ApproveOrderCollection.Add(aantal)

        WorkflowApproverCollection.Clear()

        If Logging.IsLoggingEnabled() Then
            _logger.Info("  Found approvers:")
        End If
        For Each approver In WorkflowApprover.GetWorkflowApproversByRuleIDAndKingConfigID(rule.ID, CInt(SelectedConfiguration.ID))
            If Logging.IsLoggingEnabled() Then
                _logger.Info("  Approver name: " & approver.WorkflowApproverName)
                _logger.Info("  Approver group ID: " & approver.WorkflowApproverApproverGroup)
                _logger.Info("  Active for this rule: " & approver.ActiveForThisWorkflow)
                _logger.Info("  Approver order: " & approver.ApproveOrder)
            End If
            WorkflowApproverCollection.Add(approver)

            aantal = aantal + 1
            ApproveOrderCollection.Add(aantal)

        Next

        ApproverGroupOrderCollection.Clear()
        ' Both bounds are inclusive, so two distinct group values add 0, 1 and 2, and no approvers
        ' add only 0.
        For i As Integer = 0 To WorkflowApproverCollection.Select(Function(x) x.WorkflowApproverApproverGroup).Distinct.Count
            ApproverGroupOrderCollection.Add(i)
        Next

        ' SaveWorkflowRule reads ID and KingConfigID from this current item, so a rule must be
        ' loaded here before saving.
        WorkflowRuleCollection.Clear()
        WorkflowRuleCollection.Add(rule)

        If WorkflowRuleCollectionView Is Nothing Then
            WorkflowRuleCollectionView = New CollectionViewSource
            WorkflowRuleCollectionView.Source = WorkflowRuleCollection
        Else
            WorkflowRuleCollectionView.Source = WorkflowRuleCollection
        End If

        WorkflowRuleCollectionView.View.MoveCurrentToFirst()

    End Sub

    ''' <summary>
    ''' Returns the saved rule's ID, or 0 when validation fails and nothing is saved.
    ''' </summary>
    Public Function SaveWorkflowRule() As Long

        Dim savedWorkflowRuleID As Long = 0

        If IsValid Then

            Dim completeFilterCriteria As String = ""
            ' Splitting on "[" removes the opening bracket of every property reference. Parts
            ' naming a ledger, creditor or InvoiceTotal property get the bracket back, while any
            ' other part is appended without it. For example, "[CreditorNumber] = '7' And [X] = 1"
            ' becomes "[CreditorNumber] = '7' And X] = 1".
            Dim parts = FilterCriteria.ToString.Split("["c)

            For Each part In parts
                If Not part = "" Then
                    If part.Contains("ManualLedgerNumber") Or part.Contains("LedgerNumber") Or part.Contains("CreditorNumber") Then
                        completeFilterCriteria = String.Format("{0}[{1}", completeFilterCriteria, part)
                    ElseIf part.Contains("InvoiceTotal") Then
                        ' The decimal comma of an amount (a comma between digits) becomes a dot
                        ' and quotes are dropped, so the amount is stored as a number; the commas
                        ' between values stay. For example, "InvoiceTotal] Between('1000,50',
                        ' '2000')" becomes "InvoiceTotal] Between(1000.50, 2000)".
                        completeFilterCriteria = String.Format("{0}[{1}", completeFilterCriteria, RegularExpressions.Regex.Replace(part, "(\d),(?=\d)", "$1.").Replace("'", ""))
                    Else
                        completeFilterCriteria = String.Format("{0}{1}", completeFilterCriteria, part)
                    End If
                End If
            Next
            Dim workflowrule2update As WorkflowRule
            ' A new WorkflowRule is built instead of changing the current item, and it takes
            ' KingConfigID from the loaded rule. A non-zero ID means update, keeping that ID.
            ' Otherwise SaveWorkflowRule returns the ID of the inserted row.
            workflowrule2update = New WorkflowRule With {.Active = RuleActive, .KingConfigID = CType(WorkflowRuleCollectionView.View.CurrentItem, WorkflowRule).KingConfigID, .Name = RuleName, .FilterCriteria = completeFilterCriteria}
            If CType(WorkflowRuleCollectionView.View.CurrentItem, WorkflowRule).ID <> 0 Then
                workflowrule2update.ID = CType(WorkflowRuleCollectionView.View.CurrentItem, WorkflowRule).ID
                workflowrule2update.UpdateWorkflowRule(workflowrule2update)
                savedWorkflowRuleID = workflowrule2update.ID
            Else
                savedWorkflowRuleID = workflowrule2update.SaveWorkflowRule(workflowrule2update)
            End If

            ' After saving, the collection holds every rule of the administration rather than only
            ' the edited one.
            WorkflowRuleCollection.Clear()

            For Each addworkflowrule In WorkflowRule.GetWorkflowRulesByKingConfigID(SelectedConfiguration.ID)
                WorkflowRuleCollection.Add(addworkflowrule)
            Next
            SelectedConfigurationIsEnabled = True
        End If

        Return savedWorkflowRuleID
    End Function

    ''' <summary>
    ''' An ID of 0 is a rule that was never saved, so no prompt or delete happens. The rule list is
    ''' reloaded in every case, including when the user answers No.
    ''' </summary>
    Public Sub DeleteWorkflowRule(RuleID As Long, RuleName As String)
        If Not RuleID = 0 Then
            Dim Deletehere = MessageBoxService.Show(String.Format("Weet u zeker dat u de regel ""{0}"" wilt verwijderen?", RuleName), "Regel verwijderen", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If Deletehere = MessageBoxResult.Yes Then
                Dim workflowrule2update As New WorkflowRule
                workflowrule2update.DeleteWorkflowRule(RuleID)
            End If
        End If

        WorkflowRuleCollection.Clear()

        For Each addworkflowrule In WorkflowRule.GetWorkflowRulesByKingConfigID(SelectedConfiguration.ID)
            WorkflowRuleCollection.Add(addworkflowrule)
        Next
    End Sub

    ''' <summary>
    ''' Gets or sets the WorkflowRuleCollection.
    ''' </summary>
    ''' <value>The _WorkflowRuleCollectionView.</value>
    Public Property WorkflowRuleCollectionView As CollectionViewSource

    ''' <summary>
    ''' Reloads the rules behind a splash screen, then may show the "no rules yet" notice. And
    ''' evaluates every operand. For example, the first selection sets shownotice to 1, so no notice
    ''' appears. Choosing another administration with no rules raises it to 2, which shows the
    ''' notice once and sets shownonce.
    ''' </summary>
    Public Sub ReloadWorkflowRules()
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Ophalen fiatteringsregels...")

        WorkflowRuleCollection.Clear() 'Clear collection and reload

        For Each addworkflowrule In WorkflowRule.GetWorkflowRulesByKingConfigID(SelectedConfiguration.ID)
            WorkflowRuleCollection.Add(addworkflowrule)
        Next

        SplashScreenService.SetSplashScreenState("Ophalen fiatteringsregels... Voltooid.")
        SplashScreenService.HideSplashScreen()

        If Not String.IsNullOrWhiteSpace(SelectedConfiguration.AdministratieCode) And WorkflowRuleCollection.Count = 0 And shownonce = False Then
            If shownotice > 1 Then
                MessageBoxService.Show("Druk op Nieuw onderaan het scherm om er één aan te maken.", "Er zijn nog geen fiatteringsregels voor deze administratie", MessageBoxButton.OK, MessageBoxImage.Information)
                shownonce = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both reload methods clear their collection before refilling, so repeated rule loads do not
    ''' duplicate entries.
    ''' </summary>
    Public Sub ReloadCreditorCollection()
        CreditorCollection.Clear()
        For Each loadedcreditor In KingDatabase.LoadCreditors(True)
            CreditorCollection.Add(loadedcreditor)
        Next
    End Sub

    Public Sub ReloadLedgerCollection()
        LedgerCollection.Clear()
        For Each loadedledger In KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
            LedgerCollection.Add(loadedledger)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Finds the first loaded approver whose ApproverGroupName equals the argument and builds a
    ''' header from that name. When no approver matches, it returns an empty result.
    ''' </summary>
    Public Function GenerateWarehouseReceiptHeader(WarehouseReceiptID As String) As String
        'Standaard kenmerk ophalen
        Dim standardNode = WorkflowApproverCollection.FirstOrDefault(Function(x) x.ApproverGroupName = WarehouseReceiptID)
        If standardNode IsNot Nothing Then
            Return String.Format("Fiatteurs met kenmerk: {0}", standardNode.ApproverGroupName)
        End If
        Return String.Format("")
    End Function
End Class
End Namespace
