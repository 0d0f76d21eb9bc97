Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports System.ServiceModel
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.WindowsUI
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers


Namespace ViewModel
''' <summary>
''' Drives a settings screen for per-administration configurations: it loads the stored
''' configurations, pairs them with ODBC data sources by administration code, and lets the user
''' open, reset or delete one, or open the default. Opening one rereads it and, unless its code is
''' DEFAULT, compares its settings with the stored default to tick override boxes, points the shared
''' ODBC connection at that administration and loads lookup lists through it. It then narrows
''' KingConfigCollection to that one item, whose view current item SaveConfig, HasConfigBeenEdited
''' and ShowJobConfiguration read. Changes made while UserIsEditing is True mark it dirty through
''' ConfigFeedback; the MU edition also loads user rights and approver groups.
''' </summary>
Public Class ConfigKingAdministrationViewModel
    Inherits NavigationViewModelBase

    ''' <summary>
    ''' This connection is shared by all instances and taken from the singleton when the class is
    ''' first used. The edit commands replace it, and HasConfigBeenEdited closes it.
    ''' </summary>
    Private Shared conn As OdbcConnection = ODBCSingleton.Instance.KingODBCConnection
    ''' <summary>
    ''' A single shared KingDatabase instance. In this class it is used only for the LoadDebtors
    ''' call in ReloadDebtorCollection; the other list loaders call KingDatabase members on the type
    ''' itself.
    ''' </summary>
    Private Shared _kingdatabase As New KingDatabase

    ''' <summary>
    ''' Every confirmation and error box in this class goes through this service, so the view must
    ''' register an IMessageBoxService before any command that shows a box runs.
    ''' </summary>
    Friend ReadOnly Property MessageBoxService As IMessageBoxService
        Get
            ' Resolved from the view model's services on each access.
            Return Me.GetService(Of IMessageBoxService)()
        End Get
    End Property

    ''' <summary>
    ''' Confirmation that the current application instance is running Design Mode.
    ''' </summary>
    Public Shared ReadOnly Property IsDesignMode() As Boolean
        Get
            ' Design mode is detected by the AppDomain name containing "DefaultDomain". The edit
            ' commands do nothing while this is True.
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property

#Region "King Administration Configuration and Setup preferences"

    ''' <summary>
    ''' An empty KingConfig used only as the receiver for data-access calls such as
    ''' GetActiveAdminKingConfigs, GetAdminKingConfigByID and DeleteConfigurationByID. Its own
    ''' property values are never read in this class, so it does not stand for any administration.
    ''' </summary>
    Private _KingConfig As New KingConfig

    ''' <summary>
    ''' Holds either every active configuration, after GetActiveAdminKingConfigs, or only the one
    ''' being edited, after either edit command. The field is never reassigned; it is cleared and
    ''' refilled in place, so the WithEvents handler below stays attached and
    ''' KingConfigCollectionView keeps wrapping the same instance.
    ''' </summary>
    Public WithEvents KingConfigCollection As New FullyObservableCollection(Of KingConfig)

    ''' <summary>
    ''' Built on first use by ReloadKingConfigCollection or an edit command. Afterwards only its
    ''' Source is reassigned, always to KingConfigCollection, so the CollectionViewSource object
    ''' itself stays the same between the list and edit states.
    ''' </summary>
    Public Property KingConfigCollectionView As CollectionViewSource

    ''' <summary>
    ''' Filled through ODBCConnections.GetODBCCollection. MatchKingConfigsToODBC writes each entry's
    ''' ConfigurationID, and both edit commands find an administration's connection string by
    ''' looking up that ID here, so the matching step must have run before a configuration is
    ''' opened.
    ''' </summary>
    Public WithEvents KingODBCCollection As New FullyObservableCollection(Of ODBC)

    ''' <summary>
    ''' Replaced by a new CollectionViewSource on every call to GetActiveODBCConnections.
    ''' </summary>
    Public Property KingODBCCollectionView As CollectionViewSource

    ''' <summary>
    ''' Refilled in place by ReloadUserAccessCollection with the rights rows for the configuration
    ''' being opened, and handed to that configuration in the MU edition.
    ''' </summary>
    Public WithEvents KingConfigUserRightCollection As New FullyObservableCollection(Of KingConfigUserRight)

    ''' <summary>
    ''' Filled only by ReloadUsersList, which clears it first, so it holds exactly the entries last
    ''' returned by User.GetUsers.
    ''' </summary>
    Public WithEvents UserCollection As New FullyObservableCollection(Of User)

    ''' <summary>
    ''' Replaced with a new CollectionViewSource each time ReloadUsersList runs.
    ''' </summary>
    Public Property UserCollectionView As CollectionViewSource

    Public WithEvents UserConfigRightsCollection As New FullyObservableCollection(Of KingConfigUserRight)

    Public Property UserConfigRightsCollectionView As CollectionViewSource

    Private _selectedItem As KingConfig
    ''' <summary>
    ''' The configuration row picked in the full list. The edit, reset and delete commands read its
    ''' ID and AdministratieCode; the edit command then reloads that configuration by ID, so the
    ''' object being edited is a fresh copy, not SelectedItem itself. Reset and delete also need it
    ''' to be set.
    ''' </summary>
    Public Property SelectedItem As KingConfig
        Get
            Return _selectedItem
        End Get
        Set(value As KingConfig)
            ' SetProperty raises the change notification only when the value actually changes.
            SetProperty(_selectedItem, value, Function() SelectedItem)
        End Set
    End Property

    ''' <summary>
    ''' Read-only text for display, computed from the file on disk each time the property is read.
    ''' </summary>
    Public ReadOnly Property SELVINIAVersionNumber As String
        Get
            ' Reports the file version of the executing assembly, which can differ from its
            ' assembly version.
            Dim AppAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' Location is the path of the loaded assembly file, and FileVersionInfo reads the
            ' version resource from that file.
            Dim AppFileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppAssembly.Location)
            ' FileVersion is Nothing when the file carries no version resource.
            Return AppFileVersion.FileVersion
        End Get
    End Property

    ''' <summary>
    ''' Gate for dirty tracking. It starts False, is cleared while EditConfigurationCommand_Execute
    ''' loads a configuration and set to True once loading finishes. Nothing else in this class sets
    ''' it, so after the default configuration is opened it keeps whatever value the last
    ''' administration edit left.
    ''' </summary>
    Public Property UserIsEditing As Boolean
    ''' <summary>
    ''' Load configurations from database and Initialzes the different CollectionViewSource
    ''' </summary>
    Sub New()

        ' The shared edit state is reset before loading so a flag left by an earlier screen does
        ' not carry over.
        ConfigFeedback.Instance.HasConfigBeenEdited = False
        ' EditedConfiguration is cleared together with the flag, so ConfigFeedback points at no
        ' configuration until a change is made on this screen.
        ConfigFeedback.Instance.EditedConfiguration = Nothing

        ' These are created before any dialog can be shown. AddNewApproverGroup and
        ' ShowJobConfiguration pass them to their dialogs.
        Me.NewApproverGroupDialogViewModel = New NewApproverGroupDialogViewModel
        Me.KingJobInfoDialogViewModel = New KingJobInfoDialogViewModel

        ReloadKingConfigCollection()

        ' Users are loaded here for the screen's user list; per-configuration rights are loaded
        ' later, and only when a configuration is opened in the MU edition.
        ReloadUsersList()
    End Sub

    ''' <summary>
    ''' Rebuilds the full configuration list. After an edit command has narrowed
    ''' KingConfigCollection to one item, calling this puts every active configuration back, because
    ''' the matching step clears and refills the collection.
    ''' </summary>
    Sub ReloadKingConfigCollection()


        ' The ODBC list is built first because the matching step walks KingODBCCollection and
        ' stores configuration IDs on it.
        GetActiveODBCConnections()
        ' MatchKingConfigsToODBC itself calls GetActiveAdminKingConfigs, so this single call both
        ' reloads KingConfigCollection and marks which entries are Bound.
        MatchKingConfigsToODBC()
        ' An existing view source is kept and only its Source is swapped.
        If KingConfigCollectionView Is Nothing Then
            Dim v As New CollectionViewSource With {
                    .Source = KingConfigCollection
                }
            KingConfigCollectionView = v
        Else
            KingConfigCollectionView.Source = KingConfigCollection
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the user list. Clearing before adding means entries never pile up across calls, and
    ''' an empty result from the database leaves an empty list.
    ''' </summary>
    Sub ReloadUsersList()

        ' The user list is rebuilt from the database and gets a new view source on every call.
        UserCollection.Clear()
        For Each Item As User In User.GetUsers()
            UserCollection.Add(Item)
        Next

        ' The new source wraps the same UserCollection instance; only the CollectionViewSource
        ' object is new.
        Dim v As New CollectionViewSource With {
                   .Source = UserCollection
               }
        UserCollectionView = v

    End Sub

    ''' <summary>
    ''' Reloads the configurations, then pairs each ODBC administration with a configuration by
    ''' administration code. An ODBC administration without a configuration gets one from
    ''' CreateAdminConfiguration. Configurations with no ODBC entry stay Unbound.
    ''' </summary>
    Public Sub MatchKingConfigsToODBC()
        ' Reloading first puts every configuration back to Unbound, so a configuration whose ODBC
        ' entry has disappeared since the last run shows Unbound again.
        GetActiveAdminKingConfigs()
        ' The loop walks ODBC entries, not configurations. If two configurations share an
        ' AdministratieCode, ignoring case, only the first one found is marked Bound; if two ODBC
        ' entries share an AdminName, both get the same ConfigurationID.
        For Each item In KingODBCCollection
            ' ToLower on both sides makes "ABC" and "abc" match. An AdministratieCode or AdminName
            ' of Nothing throws here.
            Dim kingconfig = (From config In KingConfigCollection
                Where config.AdministratieCode.ToLower = item.AdminName.ToLower
                Select config).FirstOrDefault()
            ' Example: an ODBC entry named "abc" and a configuration with code "ABC" and ID 7
            ' match; the configuration becomes Bound and the ODBC entry gets ConfigurationID 7.
            If Not kingconfig Is Nothing Then
                kingconfig.ODBCFound = "Bound"
                item.ConfigurationID = kingconfig.ID
            Else
                ' The configuration returned by CreateAdminConfiguration is not added to
                ' KingConfigCollection here. Only its ID is stored on the ODBC entry.
                Dim o As New KingConfig
                ' A fresh KingConfig is used only to call CreateAdminConfiguration with 0 and the
                ' ODBC administration name. Because GetActiveAdminKingConfigs already ran, the
                ' configuration it returns can appear in KingConfigCollection only on a later
                ' reload.
                Dim defaultconfig As KingConfig = o.CreateAdminConfiguration(0, item.AdminName)
                defaultconfig.ODBCFound = "Bound"
                ' Storing the returned ID lets the edit commands find this administration's
                ' connection string even though its configuration is not in the list yet.
                item.ConfigurationID = defaultconfig.ID
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the ODBC list view. KingODBCCollection is passed to GetODBCCollection and the view is
    ''' built over whatever that call returns, while the matching step and both edit commands read
    ''' KingODBCCollection directly.
    ''' </summary>
    Public Sub GetActiveODBCConnections()

        Dim v As New CollectionViewSource With {
        .Source = ODBCConnections.GetODBCCollection(KingODBCCollection)
    }
        KingODBCCollectionView = v

    End Sub

    ''' <summary>
    ''' Every configuration starts as Unbound. MatchKingConfigsToODBC marks those with an ODBC entry
    ''' as Bound afterwards.
    ''' </summary>
    Public Sub GetActiveAdminKingConfigs()

        ' Clearing first makes the list mirror the database result; an empty result leaves the
        ' screen with no configurations at all.
        KingConfigCollection.Clear()
        Dim KingConfigCollectionList As List(Of KingConfig) = _KingConfig.GetActiveAdminKingConfigs(0)
        For Each item As KingConfig In KingConfigCollectionList
            ' Both display values are set on each item before Add, so they are already in place
            ' when the item enters the list.
            item.ODBCFound = "Unbound"
            ' IsActivated is always the opposite of UseCustomConfig.
            If item.UseCustomConfig = True Then
                item.IsActivated = False
            Else
                item.IsActivated = True
            End If
            KingConfigCollection.Add(item)
        Next
    End Sub

    Private _EditConfigurationCommand As ICommand
    ''' <summary>
    ''' Created once on first read and then reused. No CanExecute delegate is given, so the command
    ''' is always enabled; its handler makes its own checks for design mode and selection.
    ''' </summary>
    Public ReadOnly Property EditConfigurationCommand() As ICommand
        Get
            If _EditConfigurationCommand Is Nothing Then
                ' The handler is an Async Function returning Task, and the Action delegate
                ' discards that Task, so nothing awaits it. The handler contains no Await, so it
                ' runs to completion on the calling thread.
                _EditConfigurationCommand = New DelegateCommand(AddressOf EditConfigurationCommand_Execute)
            End If
            Return _EditConfigurationCommand
        End Get
    End Property

    ''' <summary>
    ''' The configuration currently shown for editing. Both edit commands replace it, and it is the
    ''' same object they put into KingConfigCollection, so changes made on screen land on it
    ''' directly.
    ''' </summary>
    Private selectconfig As New KingConfig

    ''' <summary>
    ''' Opens the selected configuration: reload it by ID, resolve overrides against the default,
    ''' connect to its administration, load lookup lists, then narrow the list to it. For a
    ''' configuration whose code is DEFAULT only the override ticking and the narrowing run.
    ''' </summary>
    Private Async Function EditConfigurationCommand_Execute() As Task
        ' The flag is cleared before any check, so even a click that ends up doing nothing, with
        ' no selection or an ID of 0, resets it.
        ConfigFeedback.Instance.HasConfigBeenEdited = False

        ' Nothing happens in design mode, when nothing is selected, or for an ID of 0.
        If Not IsDesignMode AndAlso Not SelectedItem Is Nothing Then
            If SelectedItem.ID <> 0 Then
                ' CInt throws OverflowException for an ID above Int32.MaxValue.
                Dim editconfig As KingConfig = _KingConfig.GetAdminKingConfigByID(CInt(SelectedItem.ID))
                ' selectconfig is replaced even when the lookup returns Nothing; the check below
                ' then skips everything else and the list stays as it was.
                selectconfig = editconfig

                If Not selectconfig Is Nothing Then
                    ' UserIsEditing is cleared first so that SetCheckBoxes and the collection
                    ' assignments below do not mark the configuration as dirty through
                    ' KingConfigCollection_ItemPropertyChanged. It is set back to True only after
                    ' loading has finished.
                    UserIsEditing = False

                    ' DEFAULT is matched case-sensitively. That configuration gets every override
                    ' box ticked, and no connection is opened and no lookup lists are loaded for
                    ' it.
                    If selectconfig.AdministratieCode <> "DEFAULT" Then
                        ' Passing False makes SetCheckBoxes compare each setting with the stored
                        ' default and fill in missing ones. These changes land on selectconfig
                        ' before it is added to KingConfigCollection further down.
                        SetCheckBoxes(selectconfig, False)

                        ' MatchKingConfigsToODBC stored a ConfigurationID on each ODBC entry, and
                        ' this lookup depends on it. With no matching entry, the connection string
                        ' becomes Nothing and the open below fails into the Catch.
                        ODBCSingleton.Instance.ConnectionString = KingODBCCollection.FirstOrDefault(Function(x) x.ConfigurationID = SelectedItem.ID)?.ConnectionString
                        Try
                            ' The shared connection may still be open on the previously edited
                            ' administration. It is closed before being pointed at this one.
                            If Not conn Is Nothing Then
                                ' Closing first matters because the connection string of an open
                                ' OdbcConnection cannot be changed; setting ConnectionString while
                                ' the connection is open throws.
                                If conn.State = ConnectionState.Open Then
                                    conn.Close()
                                End If
                            End If
                            ' From here conn and the singleton's KingODBCConnection refer to the
                            ' same connection, so both are updated together below.
                            conn = ODBCSingleton.Instance.KingODBCConnection
                            If conn Is Nothing Then
                                ' "autostop=YES;" is appended without a separator, so the stored
                                ' connection string must end with a semicolon or be empty.
                                ODBCSingleton.Instance.KingODBCConnection = New OdbcConnection(ODBCSingleton.Instance.ConnectionString & "autostop=YES;")
                                conn = ODBCSingleton.Instance.KingODBCConnection
                            Else
                                ' Example: a stored string "DSN=abc;" becomes
                                ' "DSN=abc;autostop=YES;" on both references.
                                ODBCSingleton.Instance.KingODBCConnection.ConnectionString = ODBCSingleton.Instance.ConnectionString & "autostop=YES;"
                                conn.ConnectionString = ODBCSingleton.Instance.ConnectionString & "autostop=YES;"
                            End If
                            ' Any failure here, whether from a Nothing connection string, the
                            ' string assignment or Open itself, jumps to the Catch.
                            conn.Open()
                        Catch ex As Exception
                            ' {0} is a line break, used twice to separate paragraphs, {1} is the
                            ' exception message and {2} is the administration code of the
                            ' configuration being opened.
                            MessageBoxServicePlatformExtensions.Show(MessageBoxService, String.Format("Er was een probleem bij het maken van verbinding met de ""{2}"" administratie: {0}{0}{1}{0}{0}Controleer de externe toegang instellingen en dat de King server actief is.", Environment.NewLine, ex.Message, selectconfig.AdministratieCode), "Probleem met ODBC verbinding", MessageBoxButton.OK, MessageBoxImage.Error)
                            ' Clearing the singleton makes the next attempt build a fresh
                            ' OdbcConnection. The lists below are still reloaded after a failed
                            ' open.
                            ODBCSingleton.Instance.KingODBCConnection = Nothing
                        End Try

                        ' These lists are read through the connection just opened. They are then
                        ' handed to the configuration as the sources for its lookup fields.
                        ReloadCreditorCollection()
                        ReloadDebtorCollection()
                        ReloadLedgerCollection()
                        ReloadKingVrijeRubriekCollection()

                        ' These are the same collection instances the loaders just filled. A
                        ' configuration opened earlier still holds them too, so it sees the new
                        ' contents as well.
                        selectconfig.CreditorCollection = CreditorCollection
                        selectconfig.DebtorCollection = DebtorCollection
                        selectconfig.LedgerCollection = LedgerCollection
                        selectconfig.KingVrijeRubriekCollection = KingVrijeRubriekCollection

                        ' Jobs are loaded after the other lookup lists; the six per-type job lists
                        ' it fills are attached to the configuration right after.
                        ReloadKingjobCollection()
                        selectconfig.ArchiveJobCollection = ArchiveJobCollection
                        selectconfig.JournalJobCollection = JournalJobCollection
                        selectconfig.CreditorJobCollection = CreditorJobCollection
                        selectconfig.DebtorJobCollection = DebtorJobCollection
                        selectconfig.LedgerJobCollection = LedgerJobCollection
                        selectconfig.ProjectMutationJobCollection = ProjectMutationJobCollection

                        ' User rights and workflow approver groups are loaded only for the MU
                        ' edition.
                        If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                            ' This runs before the approver group list is refilled. Every rights
                            ' row keeps a reference to the same ApproverGroupCollection instance,
                            ' so the rows also see the groups added below.
                            ReloadUserAccessCollection(CInt(SelectedItem.ID))

                            ApproverGroupCollection.Clear()
                            ' The entry with ID 0 and an empty name comes first so a user can be
                            ' left without a group.
                            Dim emptyapprovergroup As New WorkflowApproverGroup With {
                                .ID = 0,
                                .Name = ""
                            }
                            ApproverGroupCollection.Add(emptyapprovergroup)
                            ' GetWorkflowApproverGroups takes no configuration ID, so the group
                            ' list does not depend on which configuration is being opened.
                            For Each item As WorkflowApproverGroup In WorkflowApproverGroup.GetWorkflowApproverGroups()
                                ApproverGroupCollection.Add(item)
                            Next

                            ' Assigned after ReloadUserAccessCollection ran, so the configuration
                            ' receives the rows for its own ID.
                            selectconfig.KingConfigUserRightCollection = KingConfigUserRightCollection
                        End If
                    Else
                        ' For DEFAULT no lookup, job or user-right collections are attached and
                        ' ConfigValidation is not updated, because the True branch of
                        ' SetCheckBoxes only sets the z_ flags.
                        SetCheckBoxes(selectconfig, True)
                    End If

                    ' The list is narrowed to the one configuration being edited. SaveConfig,
                    ' HasConfigBeenEdited and ShowJobConfiguration all read the view's current
                    ' item, which is set to this single entry below.
                    KingConfigCollection.Clear()
                    ' From here on, property changes on selectconfig reach
                    ' KingConfigCollection_ItemPropertyChanged, which marks it dirty once
                    ' UserIsEditing becomes True.
                    KingConfigCollection.Add(selectconfig)

                    If KingConfigCollectionView Is Nothing Then
                        KingConfigCollectionView = New CollectionViewSource With {
                            .Source = KingConfigCollection
                        }
                    Else
                        KingConfigCollectionView.Source = KingConfigCollection
                    End If
                    KingConfigCollectionView.View.MoveCurrentToFirst()

                    UserIsEditing = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts empty and is filled only when a configuration is opened in the MU edition or a group
    ''' is added; its first entry is then the blank group with ID 0. Each user-rights row holds a
    ''' reference to this instance, and DeleteWorkfowApproverGroup removes from it directly.
    ''' </summary>
    Public WithEvents ApproverGroupCollection As New FullyObservableCollection(Of WorkflowApproverGroup)

    ''' <summary>
    ''' Populates the relevant field from the currently selected configuration
    ''' </summary>
    ''' <param name="AlwaysTrue">Sets all the checkboxes to checked if the config is changed to "Default"</param>
    Sub SetCheckBoxes(ByRef config As KingConfig, ByVal AlwaysTrue As Boolean)

        ' Every setting below follows one rule. If the configuration holds its own value and it
        ' differs from the default, its z_ override box is ticked. If it equals the default, it is
        ' replaced by the default's own value, so it no longer counts as an override. If it is
        ' missing, it is filled from the default. Boolean settings fall back to False when the
        ' default holds nothing too, except the two SplitRowsVATIncluded settings, which fall back
        ' to True.
        Dim defaultconfig As KingConfig


        ' With AlwaysTrue the default is not loaded and no setting value changes; only the z_
        ' flags are set. ConfigValidation.Instance.AllowBlockInvoices is also left as it was.
        If AlwaysTrue Then
            Dim configtype As Type = config.[GetType]
            ' GetProperties returns the public properties of the runtime type, so a new z_
            ' property on KingConfig is picked up here with no other change.
            Dim MyPropertyinfo() As PropertyInfo = configtype.GetProperties()
            ' Only properties whose names start with "z_" are set. Each must accept the value
            ' Convert.ChangeType produces from True for its property type, or the conversion
            ' throws.
            For Each Item As PropertyInfo In MyPropertyinfo.Where(Function(x) x.Name.StartsWith("z_"))
                Item.SetValue(config, Convert.ChangeType(True, Item.PropertyType), Nothing)
            Next
        Else
            ' The new instance exists only to call CreateOrGetDefaultConfigurationID; the variable
            ' is then replaced by the loaded default.
            defaultconfig = New KingConfig
            ' The default configuration is read from the database again on every call. Overrides
            ' are therefore judged against its stored state, not against anything held in memory.
            defaultconfig = _KingConfig.GetAdminKingConfigByID(CInt(defaultconfig.CreateOrGetDefaultConfigurationID))

            'determine if setting is different and display "Default" checkbox
            'also set the value of the RelativeSource DefaultConfiguration.<PropertyName>
            'to display it on the textbox which are exposed to override

            If Not config.ProcessSalesInvoices Is Nothing Then
                ' Example: the default holds Nothing and the configuration holds False.
                ' GetValueOrDefault gives False, which equals the configuration, so no override is
                ' ticked and the configuration takes the default's Nothing. With a default of True
                ' and a configuration of False the values differ, so the box is ticked and False
                ' is kept.
                If defaultconfig.ProcessSalesInvoices.GetValueOrDefault <> config.ProcessSalesInvoices Then
                    ' Override flags are only ever set to True in this method, never back to
                    ' False, so a flag that is already True on the loaded object stays ticked
                    ' whatever the comparison finds.
                    config.z_ProcessSalesInvoicesCheckBoxCheckBox = True
                Else
                    config.ProcessSalesInvoices = defaultconfig.ProcessSalesInvoices
                End If
            Else
                ' Example: configuration and default both Nothing. The default has nothing to
                ' give, so the setting becomes False and the override box is not ticked.
                If Not defaultconfig.ProcessSalesInvoices Is Nothing Then
                    config.ProcessSalesInvoices = defaultconfig.ProcessSalesInvoices
                Else
                    config.ProcessSalesInvoices = False
                End If
            End If

            If Not config.AllowNewRelations Is Nothing Then
                ' This comparison is independent of ProcessSalesInvoices; each Boolean setting has
                ' its own box, and ticking one never ticks another.
                If defaultconfig.AllowNewRelations.GetValueOrDefault <> config.AllowNewRelations Then
                    config.z_AllowNewRelationsCheckBoxCheckBox = True
                Else
                    config.AllowNewRelations = defaultconfig.AllowNewRelations
                End If
            Else
                If Not defaultconfig.AllowNewRelations Is Nothing Then
                    config.AllowNewRelations = defaultconfig.AllowNewRelations
                Else
                    config.AllowNewRelations = False
                End If
            End If

            If Not config.KingDagboekCode Is Nothing Then
                ' VB string comparison treats Nothing and "" as equal, so an empty value on either
                ' side never ticks the override box; the configuration then takes the default's
                ' value.
                If defaultconfig.KingDagboekCode <> config.KingDagboekCode Then
                    config.z_KingDagboekCodeTextBoxCheckBox = True
                Else
                    config.KingDagboekCode = defaultconfig.KingDagboekCode
                End If
            Else
                config.KingDagboekCode = defaultconfig.KingDagboekCode
            End If

            If Not config.KingDigitaalArchiefCode Is Nothing Then
                ' Example: default "DA" and configuration "DB" tick the override box and keep
                ' "DB"; default "DA" and configuration "DA" leave the box as loaded and the
                ' configuration takes the default's "DA".
                If defaultconfig.KingDigitaalArchiefCode <> config.KingDigitaalArchiefCode Then
                    config.z_KingDigitaalArchiefCodeTextBoxCheckBox = True
                Else
                    config.KingDigitaalArchiefCode = defaultconfig.KingDigitaalArchiefCode
                End If
            Else
                config.KingDigitaalArchiefCode = defaultconfig.KingDigitaalArchiefCode
            End If

            If Not config.LocatiePDFScanBestanden Is Nothing Then
                ' Example: default "C:\Scans" and configuration "C:\Scans\" differ as strings, so
                ' the override box is ticked and the configuration keeps its own path.
                If defaultconfig.LocatiePDFScanBestanden <> config.LocatiePDFScanBestanden Then
                    config.z_LocatiePDFScanBestandenTextBoxCheckBox = True
                Else
                    config.LocatiePDFScanBestanden = defaultconfig.LocatiePDFScanBestanden
                End If
            Else
                config.LocatiePDFScanBestanden = defaultconfig.LocatiePDFScanBestanden
            End If

            If Not config.SetMiscCreditor Is Nothing Then
                If defaultconfig.SetMiscCreditor <> config.SetMiscCreditor Then
                    config.z_SetMiscCreditorTextBoxCheckBox = True
                Else
                    config.SetMiscCreditor = defaultconfig.SetMiscCreditor
                End If
            Else
                config.SetMiscCreditor = defaultconfig.SetMiscCreditor
            End If

            If Not config.SetDefaultTegenrekening Is Nothing Then
                ' Example: default True and configuration True compare equal, so the configuration
                ' takes the default's True and is not counted as an override.
                If defaultconfig.SetDefaultTegenrekening.GetValueOrDefault <> config.SetDefaultTegenrekening Then
                    config.z_SetDefaultTegenrekeningCheckBoxCheckBox = True
                Else
                    config.SetDefaultTegenrekening = defaultconfig.SetDefaultTegenrekening
                End If
            Else
                If Not defaultconfig.SetDefaultTegenrekening Is Nothing Then
                    config.SetDefaultTegenrekening = defaultconfig.SetDefaultTegenrekening
                Else
                    config.SetDefaultTegenrekening = False
                End If
            End If

            If Not config.DefaultTegenrekening Is Nothing Then
                ' This text setting is judged on its own; it is compared even when
                ' SetDefaultTegenrekening is False or not overridden.
                If defaultconfig.DefaultTegenrekening <> config.DefaultTegenrekening Then
                    config.z_DefaultTegenrekeningTextBoxCheckBox = True
                Else
                    config.DefaultTegenrekening = defaultconfig.DefaultTegenrekening
                End If
            Else
                config.DefaultTegenrekening = defaultconfig.DefaultTegenrekening
            End If

            If Not config.KingDagboekCodeVerkoopfacturen Is Nothing Then
                If defaultconfig.KingDagboekCodeVerkoopfacturen <> config.KingDagboekCodeVerkoopfacturen Then
                    config.z_KingDagboekCodeVerkoopfacturenTextBoxCheckBox = True
                Else
                    config.KingDagboekCodeVerkoopfacturen = defaultconfig.KingDagboekCodeVerkoopfacturen
                End If
            Else
                config.KingDagboekCodeVerkoopfacturen = defaultconfig.KingDagboekCodeVerkoopfacturen
            End If

            If Not config.KingDigitaalArchiefsoortCodeSalesInvoice Is Nothing Then
                If defaultconfig.KingDigitaalArchiefsoortCodeSalesInvoice <> config.KingDigitaalArchiefsoortCodeSalesInvoice Then
                    config.z_KingDigitaalArchiefsoortCodeSalesInvoiceTextBoxCheckBox = True
                Else
                    config.KingDigitaalArchiefsoortCodeSalesInvoice = defaultconfig.KingDigitaalArchiefsoortCodeSalesInvoice
                End If
            Else
                config.KingDigitaalArchiefsoortCodeSalesInvoice = defaultconfig.KingDigitaalArchiefsoortCodeSalesInvoice
            End If


            If Not config.LocatiePDFScanBestandenVerkoopfacturen Is Nothing Then
                If defaultconfig.LocatiePDFScanBestandenVerkoopfacturen <> config.LocatiePDFScanBestandenVerkoopfacturen Then
                    config.z_LocatiePDFScanBestandenVerkoopfacturenTextBoxCheckBox = True
                Else
                    config.LocatiePDFScanBestandenVerkoopfacturen = defaultconfig.LocatiePDFScanBestandenVerkoopfacturen
                End If
            Else
                config.LocatiePDFScanBestandenVerkoopfacturen = defaultconfig.LocatiePDFScanBestandenVerkoopfacturen
            End If

            If Not config.DefaultMiscCreditorSalesInvoice Is Nothing Then
                If defaultconfig.DefaultMiscCreditorSalesInvoice <> config.DefaultMiscCreditorSalesInvoice Then
                    config.z_DefaultMiscCreditorSalesInvoiceTextBoxCheckBox = True
                Else
                    config.DefaultMiscCreditorSalesInvoice = defaultconfig.DefaultMiscCreditorSalesInvoice
                End If
            Else
                config.DefaultMiscCreditorSalesInvoice = defaultconfig.DefaultMiscCreditorSalesInvoice
            End If


            If Not config.SetDefaultTegenrekeningSalesInvoice Is Nothing Then
                If defaultconfig.SetDefaultTegenrekeningSalesInvoice.GetValueOrDefault <> config.SetDefaultTegenrekeningSalesInvoice And Not config.SetDefaultTegenrekeningSalesInvoice Is Nothing Then
                    config.z_SetDefaultTegenrekeningSalesInvoiceCheckBoxCheckBox = True
                Else
                    config.SetDefaultTegenrekeningSalesInvoice = defaultconfig.SetDefaultTegenrekeningSalesInvoice
                End If
            Else
                If Not defaultconfig.SetDefaultTegenrekeningSalesInvoice Is Nothing Then
                    config.SetDefaultTegenrekeningSalesInvoice = defaultconfig.SetDefaultTegenrekeningSalesInvoice
                Else
                    config.SetDefaultTegenrekeningSalesInvoice = False
                End If
            End If

            If Not config.DefaultTegenrekeningSalesInvoice Is Nothing Then
                If defaultconfig.DefaultTegenrekeningSalesInvoice <> config.DefaultTegenrekeningSalesInvoice Then
                    config.z_DefaultTegenrekeningSalesInvoiceTextBoxCheckBox = True
                Else
                    config.DefaultTegenrekeningSalesInvoice = defaultconfig.DefaultTegenrekeningSalesInvoice
                End If
            Else
                config.DefaultTegenrekeningSalesInvoice = defaultconfig.DefaultTegenrekeningSalesInvoice
            End If


            If Not config.CustomBoekingsgangDescription Is Nothing Then
                ' Description templates are compared as whole strings. Changing a single character
                ' ticks the override box, while a configuration holding exactly the default text
                ' does not tick it.
                If defaultconfig.CustomBoekingsgangDescription <> config.CustomBoekingsgangDescription Then
                    config.z_CustomBoekingsgangDescriptionTextBoxCheckBox = True
                Else
                    config.CustomBoekingsgangDescription = defaultconfig.CustomBoekingsgangDescription
                End If
            Else
                config.CustomBoekingsgangDescription = defaultconfig.CustomBoekingsgangDescription
            End If

            If Not config.CustomDescription Is Nothing Then
                If defaultconfig.CustomDescription <> config.CustomDescription Then
                    config.z_CustomDescriptionTextBoxCheckBox = True
                Else
                    config.CustomDescription = defaultconfig.CustomDescription
                End If
            Else
                config.CustomDescription = defaultconfig.CustomDescription
            End If

            If Not config.CustomJournalRowDescription Is Nothing Then
                If defaultconfig.CustomJournalRowDescription <> config.CustomJournalRowDescription Then
                    config.z_CustomJournalRowDescriptionTextBoxCheckBox = True
                Else
                    config.CustomJournalRowDescription = defaultconfig.CustomJournalRowDescription
                End If
            Else
                config.CustomJournalRowDescription = defaultconfig.CustomJournalRowDescription
            End If

            If Not config.CustomPaymentDescription Is Nothing Then
                If defaultconfig.CustomPaymentDescription <> config.CustomPaymentDescription Then
                    config.z_CustomPaymentDescriptionTextBoxCheckBox = True
                Else
                    config.CustomPaymentDescription = defaultconfig.CustomPaymentDescription
                End If
            Else
                config.CustomPaymentDescription = defaultconfig.CustomPaymentDescription
            End If

            If Not config.UseSystemDate Is Nothing Then
                If defaultconfig.UseSystemDate.GetValueOrDefault <> config.UseSystemDate And Not config.UseSystemDate Is Nothing Then
                    config.z_UseSystemDateCheckBoxCheckBox = True
                Else
                    config.UseSystemDate = defaultconfig.UseSystemDate
                End If
            Else
                If Not defaultconfig.UseSystemDate Is Nothing Then
                    config.UseSystemDate = defaultconfig.UseSystemDate
                Else
                    config.UseSystemDate = False
                End If
            End If

            If Not config.ArchiefstukOpmerkingveld Is Nothing Then
                If defaultconfig.ArchiefstukOpmerkingveld <> config.ArchiefstukOpmerkingveld Then
                    config.z_ArchiefstukOpmerkingveldTextBoxCheckBox = True
                Else
                    config.ArchiefstukOpmerkingveld = defaultconfig.ArchiefstukOpmerkingveld
                End If
            Else
                config.ArchiefstukOpmerkingveld = defaultconfig.ArchiefstukOpmerkingveld
            End If


            If Not config.KingJobNummerJournaalposten Is Nothing Then
                ' The job number and error-log settings that follow are compared as whole values
                ' too; each one ticks only its own box.
                If defaultconfig.KingJobNummerJournaalposten <> config.KingJobNummerJournaalposten Then
                    config.z_KingJobNummerJournaalpostenTextBoxCheckBox = True
                Else
                    config.KingJobNummerJournaalposten = defaultconfig.KingJobNummerJournaalposten
                End If
            Else
                config.KingJobNummerJournaalposten = defaultconfig.KingJobNummerJournaalposten
            End If

            If Not config.KingJobFoutlogJournaal Is Nothing Then
                If defaultconfig.KingJobFoutlogJournaal <> config.KingJobFoutlogJournaal Then
                    config.z_KingJobFoutlogJournaalTextBoxCheckBox = True
                Else
                    config.KingJobFoutlogJournaal = defaultconfig.KingJobFoutlogJournaal
                End If
            Else
                config.KingJobFoutlogJournaal = defaultconfig.KingJobFoutlogJournaal
            End If

            If Not config.KingJobNummerDigitaalArchief Is Nothing Then
                If defaultconfig.KingJobNummerDigitaalArchief <> config.KingJobNummerDigitaalArchief Then
                    config.z_KingJobNummerDigitaalArchiefTextBoxCheckBox = True
                Else
                    config.KingJobNummerDigitaalArchief = defaultconfig.KingJobNummerDigitaalArchief
                End If
            Else
                config.KingJobNummerDigitaalArchief = defaultconfig.KingJobNummerDigitaalArchief
            End If

            If Not config.KingJobFoutlogDigitaalArchief Is Nothing Then
                If defaultconfig.KingJobFoutlogDigitaalArchief <> config.KingJobFoutlogDigitaalArchief Then
                    config.z_KingJobFoutlogDigitaalArchiefTextBoxCheckBox = True
                Else
                    config.KingJobFoutlogDigitaalArchief = defaultconfig.KingJobFoutlogDigitaalArchief
                End If
            Else
                config.KingJobFoutlogDigitaalArchief = defaultconfig.KingJobFoutlogDigitaalArchief
            End If


            If Not config.KingJobNumberExportCreditors Is Nothing Then
                If defaultconfig.KingJobNumberExportCreditors <> config.KingJobNumberExportCreditors Then
                    config.z_KingJobNumberExportCreditorsTextBoxCheckBox = True
                Else
                    config.KingJobNumberExportCreditors = defaultconfig.KingJobNumberExportCreditors
                End If
            Else
                config.KingJobNumberExportCreditors = defaultconfig.KingJobNumberExportCreditors
            End If


            If Not config.KingJobFoutLogCreditors Is Nothing Then
                If defaultconfig.KingJobFoutLogCreditors <> config.KingJobFoutLogCreditors Then
                    config.z_KingJobFoutLogCreditorsTextBoxCheckBox = True
                Else
                    config.KingJobFoutLogCreditors = defaultconfig.KingJobFoutLogCreditors
                End If
            Else
                config.KingJobFoutLogCreditors = defaultconfig.KingJobFoutLogCreditors
            End If

            If Not config.KingJobNumberExportDebtors Is Nothing Then
                If defaultconfig.KingJobNumberExportDebtors <> config.KingJobNumberExportDebtors Then
                    config.z_KingJobNumberExportDebtorsTextBoxCheckBox = True
                Else
                    config.KingJobNumberExportDebtors = defaultconfig.KingJobNumberExportDebtors
                End If
            Else
                config.KingJobNumberExportDebtors = defaultconfig.KingJobNumberExportDebtors
            End If

            If Not config.KingJobFoutLogDebtors Is Nothing Then
                If defaultconfig.KingJobFoutLogDebtors <> config.KingJobFoutLogDebtors Then
                    config.z_KingJobFoutLogDebtorsTextBoxCheckBox = True
                Else
                    config.KingJobFoutLogDebtors = defaultconfig.KingJobFoutLogDebtors
                End If
            Else
                config.KingJobFoutLogDebtors = defaultconfig.KingJobFoutLogDebtors
            End If

            ' Example: a configuration with an XML location and a default with none count as
            ' different, so the box is ticked and the configuration keeps its location.
            If Not config.CustomDev_XMLLocation1 Is Nothing Then
                If defaultconfig.CustomDev_XMLLocation1 <> config.CustomDev_XMLLocation1 Then
                    config.z_CustomDev_XMLLocation1TextBoxCheckBox = True
                Else
                    config.CustomDev_XMLLocation1 = defaultconfig.CustomDev_XMLLocation1
                End If
            Else
                config.CustomDev_XMLLocation1 = defaultconfig.CustomDev_XMLLocation1
            End If

            If Not config.CustomDev_PDFLocation1 Is Nothing Then
                If defaultconfig.CustomDev_PDFLocation1 <> config.CustomDev_PDFLocation1 Then
                    config.z_CustomDev_PDFLocation1TextBoxCheckBox = True
                Else
                    config.CustomDev_PDFLocation1 = defaultconfig.CustomDev_PDFLocation1
                End If
            Else
                config.CustomDev_PDFLocation1 = defaultconfig.CustomDev_PDFLocation1
            End If

            ' The override flag here is z_AllowBlockInvoices, without the CheckBoxCheckBox suffix
            ' the other Boolean settings use, so code that refers to these flags by name must use
            ' this exact name.
            If Not config.AllowBlockInvoices Is Nothing Then
                If defaultconfig.AllowBlockInvoices.GetValueOrDefault <> config.AllowBlockInvoices And Not config.AllowBlockInvoices Is Nothing Then
                    config.z_AllowBlockInvoices = True
                Else
                    config.AllowBlockInvoices = defaultconfig.AllowBlockInvoices
                End If
            Else
                If Not defaultconfig.AllowBlockInvoices Is Nothing Then
                    config.AllowBlockInvoices = defaultconfig.AllowBlockInvoices
                Else
                    config.AllowBlockInvoices = False
                End If

            End If
            ' Copies the value resolved above into the ConfigValidation singleton. A value of
            ' Nothing, taken from an empty default, counts as False.
            ConfigValidation.Instance.AllowBlockInvoices = config.AllowBlockInvoices.GetValueOrDefault


            ' The flag set here is z_KingWebserviceLocation, again without a control-type suffix.
            If Not config.KingWebserviceLocation Is Nothing Then
                If defaultconfig.KingWebserviceLocation <> config.KingWebserviceLocation Then
                    config.z_KingWebserviceLocation = True
                Else
                    config.KingWebserviceLocation = defaultconfig.KingWebserviceLocation
                End If
            Else
                config.KingWebserviceLocation = defaultconfig.KingWebserviceLocation
            End If

            If Not config.KingJobNumberExportLedgers Is Nothing Then
                If defaultconfig.KingJobNumberExportLedgers <> config.KingJobNumberExportLedgers Then
                    config.z_KingJobNumberExportLedgersTextBoxCheckBox = True
                Else
                    config.KingJobNumberExportLedgers = defaultconfig.KingJobNumberExportLedgers
                End If
            Else
                config.KingJobNumberExportLedgers = defaultconfig.KingJobNumberExportLedgers
            End If

            If Not config.KingJobFoutLogLedgers Is Nothing Then
                If defaultconfig.KingJobFoutLogLedgers <> config.KingJobFoutLogLedgers Then
                    config.z_KingJobNumberExportProjectMutationTextBoxCheckBox = True
                Else
                    config.KingJobFoutLogLedgers = defaultconfig.KingJobFoutLogLedgers
                End If
            Else
                config.KingJobFoutLogLedgers = defaultconfig.KingJobFoutLogLedgers
            End If

            If Not config.KingJobFoutLogLedgers Is Nothing Then
                If defaultconfig.KingJobFoutLogLedgers <> config.KingJobFoutLogLedgers Then
                    config.z_KingJobFoutLogLedgersTextBoxCheckBox = True
                Else
                    config.KingJobFoutLogLedgers = defaultconfig.KingJobFoutLogLedgers
                End If
            Else
                config.KingJobFoutLogLedgers = defaultconfig.KingJobFoutLogLedgers
            End If


            ' Zero stands for "not set" here, as Nothing does for the other settings, and a reset
            ' writes 0. Example: a configuration with 0 and a default of 30 gets 30 and no
            ' override; a configuration with 14 and a default of 30 ticks the box and keeps 14.
            If Not config.WorkflowMaxDays = 0 Then
                If defaultconfig.WorkflowMaxDays <> config.WorkflowMaxDays Then
                    config.z_WorkflowMaxDaysTextBoxCheckBox = True
                Else
                    config.WorkflowMaxDays = defaultconfig.WorkflowMaxDays
                End If
            Else
                config.WorkflowMaxDays = defaultconfig.WorkflowMaxDays
            End If

            If Not config.WorkflowOverruleStatus Is Nothing Then
                ' Example: default False and configuration True differ, so the box is ticked and
                ' True is kept; default False and configuration False give the default's False
                ' with no tick.
                If defaultconfig.WorkflowOverruleStatus.GetValueOrDefault <> config.WorkflowOverruleStatus Then
                    config.z_WorkflowOverruleStatusCheckBoxCheckBox = True
                Else
                    config.WorkflowOverruleStatus = defaultconfig.WorkflowOverruleStatus
                End If
            Else
                If Not defaultconfig.WorkflowOverruleStatus Is Nothing Then
                    config.WorkflowOverruleStatus = defaultconfig.WorkflowOverruleStatus
                Else
                    config.WorkflowOverruleStatus = False
                End If
            End If

            If Not config.WorkflowKeepBlockWhenApproved Is Nothing Then
                If defaultconfig.WorkflowKeepBlockWhenApproved.GetValueOrDefault <> config.WorkflowKeepBlockWhenApproved Then
                    config.z_WorkflowKeepBlockWhenApprovedCheckBoxCheckBox = True
                Else
                    config.WorkflowKeepBlockWhenApproved = defaultconfig.WorkflowKeepBlockWhenApproved
                End If
            Else
                If Not defaultconfig.WorkflowKeepBlockWhenApproved Is Nothing Then
                    config.WorkflowKeepBlockWhenApproved = defaultconfig.WorkflowKeepBlockWhenApproved
                Else
                    config.WorkflowKeepBlockWhenApproved = False
                End If
            End If

            If Not config.EnableWorkflow Is Nothing Then
                ' Example: default Nothing and configuration True. GetValueOrDefault gives False,
                ' which differs from True, so the box is ticked and True is kept.
                If defaultconfig.EnableWorkflow.GetValueOrDefault <> config.EnableWorkflow Then
                    config.z_EnableWorkflowCheckBoxCheckBox = True
                Else
                    config.EnableWorkflow = defaultconfig.EnableWorkflow
                End If
            Else
                If Not defaultconfig.EnableWorkflow Is Nothing Then
                    config.EnableWorkflow = defaultconfig.EnableWorkflow
                Else
                    config.EnableWorkflow = False
                End If
            End If

            If Not config.ExportAsOneBG Is Nothing Then
                If defaultconfig.ExportAsOneBG.GetValueOrDefault <> config.ExportAsOneBG Then
                    config.z_ExportAsOneBGCheckBoxCheckBox = True
                Else
                    config.ExportAsOneBG = defaultconfig.ExportAsOneBG
                End If
            Else
                If Not defaultconfig.ExportAsOneBG Is Nothing Then
                    config.ExportAsOneBG = defaultconfig.ExportAsOneBG
                Else
                    config.ExportAsOneBG = False
                End If
            End If

            If Not config.ManualItemNumber Is Nothing Then
                If defaultconfig.ManualItemNumber.GetValueOrDefault <> config.ManualItemNumber Then
                    config.z_ManualItemNumberCheckBoxCheckBox = True
                Else
                    config.ManualItemNumber = defaultconfig.ManualItemNumber
                End If
            Else
                If Not defaultconfig.ManualItemNumber Is Nothing Then
                    config.ManualItemNumber = defaultconfig.ManualItemNumber
                Else
                    config.ManualItemNumber = False
                End If
            End If

            If Not config.ManualItemNumberISExternalInvoiceID Is Nothing Then
                If defaultconfig.ManualItemNumberISExternalInvoiceID.GetValueOrDefault <> config.ManualItemNumberISExternalInvoiceID Then
                    config.z_ManualItemNumberISExternalInvoiceIDCheckBoxCheckBox = True
                Else
                    config.ManualItemNumberISExternalInvoiceID = defaultconfig.ManualItemNumberISExternalInvoiceID
                End If
            Else
                If Not defaultconfig.ManualItemNumberISExternalInvoiceID Is Nothing Then
                    config.ManualItemNumberISExternalInvoiceID = defaultconfig.ManualItemNumberISExternalInvoiceID
                Else
                    config.ManualItemNumberISExternalInvoiceID = False
                End If
            End If

            If Not config.ManualItemNumberSalesInvoices Is Nothing Then
                If defaultconfig.ManualItemNumberSalesInvoices.GetValueOrDefault <> config.ManualItemNumberSalesInvoices Then
                    config.z_ManualItemNumberSalesInvoicesCheckBoxCheckBox = True
                Else
                    config.ManualItemNumberSalesInvoices = defaultconfig.ManualItemNumberSalesInvoices
                End If
            Else
                If Not defaultconfig.ManualItemNumberSalesInvoices Is Nothing Then
                    config.ManualItemNumberSalesInvoices = defaultconfig.ManualItemNumberSalesInvoices
                Else
                    config.ManualItemNumberSalesInvoices = False
                End If
            End If

            If Not config.SalesInvoiceStripKingNumber Is Nothing Then
                If defaultconfig.SalesInvoiceStripKingNumber.GetValueOrDefault <> config.SalesInvoiceStripKingNumber Then
                    config.z_SalesInvoiceStripKingNumberCheckBoxCheckBox = True
                Else
                    config.SalesInvoiceStripKingNumber = defaultconfig.SalesInvoiceStripKingNumber
                End If
            Else
                If Not defaultconfig.SalesInvoiceStripKingNumber Is Nothing Then
                    config.SalesInvoiceStripKingNumber = defaultconfig.SalesInvoiceStripKingNumber
                Else
                    config.SalesInvoiceStripKingNumber = False
                End If
            End If

            If Not config.NoneVATCompany Is Nothing Then
                If defaultconfig.NoneVATCompany.GetValueOrDefault <> config.NoneVATCompany Then
                    config.z_NoneVATCompanyCheckBoxCheckBox = True
                Else
                    config.NoneVATCompany = defaultconfig.NoneVATCompany
                End If
            Else
                If Not defaultconfig.NoneVATCompany Is Nothing Then
                    config.NoneVATCompany = defaultconfig.NoneVATCompany
                Else
                    config.NoneVATCompany = False
                End If
            End If

            ' A job number of "0" counts as unset. It never ticks the override box and is replaced
            ' by the default's number. The Or does not short-circuit, but comparing Nothing with
            ' "0" gives False, so a missing number still reaches the Else branch.
            If Not config.ArchiveJobNumber Is Nothing Or config.ArchiveJobNumber = "0" Then
                ' Example: default "5". A configuration with "7" ticks the box and keeps "7"; one
                ' with "5" takes the default's "5"; one with "0" also takes "5", because the
                ' AndAlso test rejects "0" before a box can be ticked.
                If defaultconfig.ArchiveJobNumber <> config.ArchiveJobNumber AndAlso config.ArchiveJobNumber <> "0" Then
                    config.z_ArchiveJobNumberComboBoxCheckBox = True
                Else
                    config.ArchiveJobNumber = defaultconfig.ArchiveJobNumber
                End If
            Else
                config.ArchiveJobNumber = defaultconfig.ArchiveJobNumber
            End If

            If Not config.JournalJobNumber Is Nothing Or config.JournalJobNumber = "0" Then
                If defaultconfig.JournalJobNumber <> config.JournalJobNumber AndAlso config.JournalJobNumber <> "0" Then
                    config.z_JournalJobNumberComboBoxCheckBox = True
                Else
                    config.JournalJobNumber = defaultconfig.JournalJobNumber
                End If
            Else
                config.JournalJobNumber = defaultconfig.JournalJobNumber
            End If


            If Not config.CreditorJobNumber Is Nothing Or config.CreditorJobNumber = "0" Then
                If defaultconfig.CreditorJobNumber <> config.CreditorJobNumber AndAlso config.CreditorJobNumber <> "0" Then
                    config.z_CreditorJobNumberComboBoxCheckBox = True
                Else
                    config.CreditorJobNumber = defaultconfig.CreditorJobNumber
                End If
            Else
                config.CreditorJobNumber = defaultconfig.CreditorJobNumber
            End If

            If Not config.DebtorJobNumber Is Nothing Or config.DebtorJobNumber = "0" Then
                If defaultconfig.DebtorJobNumber <> config.DebtorJobNumber AndAlso config.DebtorJobNumber <> "0" Then
                    config.z_DebtorJobNumberComboBoxCheckBox = True
                Else
                    config.DebtorJobNumber = defaultconfig.DebtorJobNumber
                End If
            Else
                config.DebtorJobNumber = defaultconfig.DebtorJobNumber
            End If


            If Not config.LedgerJobNumber Is Nothing Or config.LedgerJobNumber = "0" Then
                If defaultconfig.LedgerJobNumber <> config.LedgerJobNumber AndAlso config.LedgerJobNumber <> "0" Then
                    config.z_LedgerJobNumberComboBoxCheckBox = True
                Else
                    config.LedgerJobNumber = defaultconfig.LedgerJobNumber
                End If
            Else
                config.LedgerJobNumber = defaultconfig.LedgerJobNumber
            End If

            If Not config.ProjectMutationJobNumber Is Nothing Or config.ProjectMutationJobNumber = "0" Then
                If defaultconfig.ProjectMutationJobNumber <> config.ProjectMutationJobNumber AndAlso config.ProjectMutationJobNumber <> "0" Then
                    config.z_ProjectMutationJobNumberComboBoxCheckBox = True
                Else
                    config.ProjectMutationJobNumber = defaultconfig.ProjectMutationJobNumber
                End If
            Else
                config.ProjectMutationJobNumber = defaultconfig.ProjectMutationJobNumber
            End If


            If Not config.KingWebservicePort Is Nothing Then
                If defaultconfig.KingWebservicePort <> config.KingWebservicePort Then
                    config.z_KingWebserviceLocation = True
                Else
                    config.KingWebservicePort = defaultconfig.KingWebservicePort
                End If
            Else
                config.KingWebservicePort = defaultconfig.KingWebservicePort
            End If

            If Not config.ProcessPaymentDiscounts Is Nothing Then
                ' Example: default Nothing and configuration False compare equal through
                ' GetValueOrDefault, so the configuration takes Nothing; with both Nothing the
                ' setting becomes False.
                If defaultconfig.ProcessPaymentDiscounts.GetValueOrDefault <> config.ProcessPaymentDiscounts Then
                    config.z_ProcessPaymentDiscountsCheckBoxCheckBox = True
                Else
                    config.ProcessPaymentDiscounts = defaultconfig.ProcessPaymentDiscounts
                End If
            Else
                If Not defaultconfig.ProcessPaymentDiscounts Is Nothing Then
                    config.ProcessPaymentDiscounts = defaultconfig.ProcessPaymentDiscounts
                Else
                    config.ProcessPaymentDiscounts = False
                End If
            End If

            If Not config.PaymentDiscountDefaultDescription Is Nothing Then
                If defaultconfig.PaymentDiscountDefaultDescription <> config.PaymentDiscountDefaultDescription Then
                    config.z_PaymentDiscountDefaultDescriptionTextBoxCheckBox = True
                Else
                    config.PaymentDiscountDefaultDescription = defaultconfig.PaymentDiscountDefaultDescription
                End If
            Else
                config.PaymentDiscountDefaultDescription = defaultconfig.PaymentDiscountDefaultDescription
            End If

            If Not config.PaymentCreditReductionDefaultDescription Is Nothing Then
                If defaultconfig.PaymentCreditReductionDefaultDescription <> config.PaymentCreditReductionDefaultDescription Then
                    config.z_PaymentCreditReductionDefaultDescriptionTextBoxCheckBox = True
                Else
                    config.PaymentCreditReductionDefaultDescription = defaultconfig.PaymentCreditReductionDefaultDescription
                End If
            Else
                config.PaymentCreditReductionDefaultDescription = defaultconfig.PaymentCreditReductionDefaultDescription
            End If

            If Not config.ProcessGAccounts Is Nothing Then
                If defaultconfig.ProcessGAccounts.GetValueOrDefault <> config.ProcessGAccounts Then
                    config.z_ProcessGAccountsCheckBoxCheckBox = True
                Else
                    config.ProcessGAccounts = defaultconfig.ProcessGAccounts
                End If
            Else
                If Not defaultconfig.ProcessGAccounts Is Nothing Then
                    config.ProcessGAccounts = defaultconfig.ProcessGAccounts
                Else
                    config.ProcessGAccounts = False
                End If
            End If

            If Not config.ProcessUBLInvoices Is Nothing Then
                If defaultconfig.ProcessUBLInvoices.GetValueOrDefault <> config.ProcessUBLInvoices Then
                    config.z_ProcessUBLInvoicesCheckBoxCheckBox = True
                Else
                    config.ProcessUBLInvoices = defaultconfig.ProcessUBLInvoices
                End If
            Else
                If Not defaultconfig.ProcessUBLInvoices Is Nothing Then
                    config.ProcessUBLInvoices = defaultconfig.ProcessUBLInvoices
                Else
                    config.ProcessUBLInvoices = False
                End If
            End If

            If Not config.GAccountVRName Is Nothing Then
                ' The combo-box settings that follow are compared the same way as the text
                ' settings; each has its own ComboBoxCheckBox flag.
                If defaultconfig.GAccountVRName <> config.GAccountVRName Then
                    config.z_GAccountVRNameComboBoxCheckBox = True
                Else
                    config.GAccountVRName = defaultconfig.GAccountVRName
                End If
            Else
                config.GAccountVRName = defaultconfig.GAccountVRName
            End If

            If Not config.GAccountPercentageVRName Is Nothing Then
                If defaultconfig.GAccountPercentageVRName <> config.GAccountPercentageVRName Then
                    config.z_GAccountPercentageVRNameComboBoxCheckBox = True
                Else
                    config.GAccountPercentageVRName = defaultconfig.GAccountPercentageVRName
                End If
            Else
                config.GAccountPercentageVRName = defaultconfig.GAccountPercentageVRName
            End If

            If Not config.GAccountDefaultDescription Is Nothing Then
                If defaultconfig.GAccountDefaultDescription <> config.GAccountDefaultDescription Then
                    config.z_GAccountDefaultDescriptionTextBoxCheckBox = True
                Else
                    config.GAccountDefaultDescription = defaultconfig.GAccountDefaultDescription
                End If
            Else
                config.GAccountDefaultDescription = defaultconfig.GAccountDefaultDescription
            End If

            If Not config.SplitRowsVATIncluded Is Nothing Then
                ' A default holding nothing is compared as True, matching the True fallback below.
                ' Example: default Nothing and configuration True compare equal, so no override is
                ' ticked.
                If defaultconfig.SplitRowsVATIncluded.GetValueOrDefault(True) <> config.SplitRowsVATIncluded Then
                    config.z_SplitRowsVATIncludedCheckBoxCheckBox = True
                Else
                    config.SplitRowsVATIncluded = defaultconfig.SplitRowsVATIncluded
                End If
            Else
                If Not defaultconfig.SplitRowsVATIncluded Is Nothing Then
                    config.SplitRowsVATIncluded = defaultconfig.SplitRowsVATIncluded
                Else
                    config.SplitRowsVATIncluded = True
                End If
            End If

            If Not config.SplitRowsVATIncludedSalesInvoices Is Nothing Then
                ' Example: default False and configuration True differ, so the box is ticked and
                ' True is kept; with both Nothing the setting becomes True, not False.
                If defaultconfig.SplitRowsVATIncludedSalesInvoices.GetValueOrDefault(True) <> config.SplitRowsVATIncludedSalesInvoices Then
                    config.z_SplitRowsVATIncludedSalesInvoicesCheckBoxCheckBox = True
                Else
                    config.SplitRowsVATIncludedSalesInvoices = defaultconfig.SplitRowsVATIncludedSalesInvoices
                End If
            Else
                If Not defaultconfig.SplitRowsVATIncludedSalesInvoices Is Nothing Then
                    config.SplitRowsVATIncludedSalesInvoices = defaultconfig.SplitRowsVATIncludedSalesInvoices
                Else
                    config.SplitRowsVATIncludedSalesInvoices = True
                End If
            End If

            If Not config.EnableWorkflowTemporaryPDFLocation Is Nothing Then
                ' The enable flag and the location below are judged separately, so the location
                ' can count as an override while the flag follows the default.
                If defaultconfig.EnableWorkflowTemporaryPDFLocation.GetValueOrDefault <> config.EnableWorkflowTemporaryPDFLocation Then
                    config.z_EnableWorkflowTemporaryPDFLocationCheckBoxCheckBox = True
                Else
                    config.EnableWorkflowTemporaryPDFLocation = defaultconfig.EnableWorkflowTemporaryPDFLocation
                End If
            Else
                If Not defaultconfig.EnableWorkflowTemporaryPDFLocation Is Nothing Then
                    config.EnableWorkflowTemporaryPDFLocation = defaultconfig.EnableWorkflowTemporaryPDFLocation
                Else
                    config.EnableWorkflowTemporaryPDFLocation = False
                End If
            End If

            If Not config.WorkflowTemporaryPDFLocation Is Nothing Then
                ' Example: default "D:\Temp" and configuration Nothing; the Else branch copies
                ' "D:\Temp" and no box is ticked.
                If defaultconfig.WorkflowTemporaryPDFLocation <> config.WorkflowTemporaryPDFLocation Then
                    config.z_WorkflowTemporaryPDFLocationTextBoxCheckBox = True
                Else
                    config.WorkflowTemporaryPDFLocation = defaultconfig.WorkflowTemporaryPDFLocation
                End If
            Else
                config.WorkflowTemporaryPDFLocation = defaultconfig.WorkflowTemporaryPDFLocation
            End If

            If Not config.CalcPaymentDiscountOnTaxIncluded Is Nothing Then
                If defaultconfig.CalcPaymentDiscountOnTaxIncluded.GetValueOrDefault <> config.CalcPaymentDiscountOnTaxIncluded Then
                    config.z_CalcPaymentDiscountOnTaxIncludedCheckBoxCheckBox = True
                Else
                    config.CalcPaymentDiscountOnTaxIncluded = defaultconfig.CalcPaymentDiscountOnTaxIncluded
                End If
            Else
                If Not defaultconfig.CalcPaymentDiscountOnTaxIncluded Is Nothing Then
                    config.CalcPaymentDiscountOnTaxIncluded = defaultconfig.CalcPaymentDiscountOnTaxIncluded
                Else
                    config.CalcPaymentDiscountOnTaxIncluded = False
                End If
            End If

            If Not config.UBLInvoiceLocation Is Nothing Then
                ' Invoice locations below are compared as plain strings, one override box each.
                If defaultconfig.UBLInvoiceLocation <> config.UBLInvoiceLocation Then
                    config.z_UBLInvoiceLocationTextBoxCheckBox = True
                Else
                    config.UBLInvoiceLocation = defaultconfig.UBLInvoiceLocation
                End If
            Else
                config.UBLInvoiceLocation = defaultconfig.UBLInvoiceLocation
            End If


            If Not config.UBLSalesInvoiceLocation Is Nothing Then
                If defaultconfig.UBLSalesInvoiceLocation <> config.UBLSalesInvoiceLocation Then
                    config.z_UBLSalesInvoiceLocationTextBoxCheckBox = True
                Else
                    config.UBLSalesInvoiceLocation = defaultconfig.UBLSalesInvoiceLocation
                End If
            Else
                config.UBLSalesInvoiceLocation = defaultconfig.UBLSalesInvoiceLocation
            End If

            If Not config.PortalInternetbankingLocation Is Nothing Then
                ' Example: default and configuration holding the same location leave the box as
                ' loaded and the configuration takes the default's value.
                If defaultconfig.PortalInternetbankingLocation <> config.PortalInternetbankingLocation Then
                    config.z_PortalInternetbankingLocationTextBoxCheckBox = True
                Else
                    config.PortalInternetbankingLocation = defaultconfig.PortalInternetbankingLocation
                End If
            Else
                config.PortalInternetbankingLocation = defaultconfig.PortalInternetbankingLocation
            End If

            If Not config.PortalInvoiceHotFolderLocation Is Nothing Then
                If defaultconfig.PortalInvoiceHotFolderLocation <> config.PortalInvoiceHotFolderLocation Then
                    config.z_PortalInvoiceHotFolderLocationTextBoxCheckBox = True
                Else
                    config.PortalInvoiceHotFolderLocation = defaultconfig.PortalInvoiceHotFolderLocation
                End If
            Else
                config.PortalInvoiceHotFolderLocation = defaultconfig.PortalInvoiceHotFolderLocation
            End If

            If Not config.PortalSalesInvoiceHotFolderLocation Is Nothing Then
                If defaultconfig.PortalSalesInvoiceHotFolderLocation <> config.PortalSalesInvoiceHotFolderLocation Then
                    config.z_PortalSalesInvoiceHotFolderLocationTextBoxCheckBox = True
                Else
                    config.PortalSalesInvoiceHotFolderLocation = defaultconfig.PortalSalesInvoiceHotFolderLocation
                End If
            Else
                config.PortalSalesInvoiceHotFolderLocation = defaultconfig.PortalSalesInvoiceHotFolderLocation
            End If


            If Not config.EnableOrderMatching Is Nothing Then
                ' The order-matching, ledger-matching and project-mutation switches each follow
                ' the False fallback when nothing is stored on either side.
                If defaultconfig.EnableOrderMatching.GetValueOrDefault <> config.EnableOrderMatching Then
                    config.z_EnableOrderMatchingCheckBoxCheckBox = True
                Else
                    config.EnableOrderMatching = defaultconfig.EnableOrderMatching
                End If
            Else
                If Not defaultconfig.EnableOrderMatching Is Nothing Then
                    config.EnableOrderMatching = defaultconfig.EnableOrderMatching
                Else
                    config.EnableOrderMatching = False
                End If
            End If


            If Not config.EnableLedgerMatching Is Nothing Then
                If defaultconfig.EnableLedgerMatching.GetValueOrDefault <> config.EnableLedgerMatching Then
                    config.z_EnableLedgerMatchingCheckBoxCheckBox = True
                Else
                    config.EnableLedgerMatching = defaultconfig.EnableLedgerMatching
                End If
            Else
                If Not defaultconfig.EnableLedgerMatching Is Nothing Then
                    config.EnableLedgerMatching = defaultconfig.EnableLedgerMatching
                Else
                    config.EnableLedgerMatching = False
                End If
            End If


            If Not config.EnableProjectMutations Is Nothing Then
                If defaultconfig.EnableProjectMutations.GetValueOrDefault <> config.EnableProjectMutations Then
                    config.z_EnableProjectMutationsCheckBoxCheckBox = True
                Else
                    config.EnableProjectMutations = defaultconfig.EnableProjectMutations
                End If
            Else
                If Not defaultconfig.EnableProjectMutations Is Nothing Then
                    config.EnableProjectMutations = defaultconfig.EnableProjectMutations
                Else
                    config.EnableProjectMutations = False
                End If
            End If

            If Not config.WorkflowCommentRequired Is Nothing Then
                ' Here and for the settings down to the end of the comparisons, the missing-value
                ' branch copies the default's value as it is, with no False fallback, so a setting
                ' missing on both sides stays missing.
                If defaultconfig.WorkflowCommentRequired <> config.WorkflowCommentRequired Then
                    config.z_WorkflowCommentRequiredComboBoxCheckBox = True
                Else
                    config.WorkflowCommentRequired = defaultconfig.WorkflowCommentRequired
                End If
            Else
                config.WorkflowCommentRequired = defaultconfig.WorkflowCommentRequired
            End If

            If Not config.HideReferenceWhenBookingMade Is Nothing Then
                ' Compared directly, without GetValueOrDefault; whatever the comparison yields
                ' decides between ticking the box and taking the default.
                If defaultconfig.HideReferenceWhenBookingMade <> config.HideReferenceWhenBookingMade Then
                    config.z_HideReferenceWhenBookingMadeCheckBoxCheckBox = True
                Else
                    config.HideReferenceWhenBookingMade = defaultconfig.HideReferenceWhenBookingMade
                End If
            Else
                config.HideReferenceWhenBookingMade = defaultconfig.HideReferenceWhenBookingMade
            End If

            If Not config.WarehouseDifferenceNotAllowed Is Nothing Then
                If defaultconfig.WarehouseDifferenceNotAllowed <> config.WarehouseDifferenceNotAllowed Then
                    config.z_WarehouseDifferenceNotAllowedCheckBoxCheckBox = True
                Else
                    config.WarehouseDifferenceNotAllowed = defaultconfig.WarehouseDifferenceNotAllowed
                End If
            Else
                config.WarehouseDifferenceNotAllowed = defaultconfig.WarehouseDifferenceNotAllowed
            End If

            If Not config.WarehouseDifferenceLimit Is Nothing Then
                ' Unlike the other settings, a limit set on the configuration while the default
                ' has none counts as an override without any comparison.
                If Not defaultconfig.WarehouseDifferenceLimit Is Nothing Then
                    ' Example: default 10 and configuration 10 are equal, so the configuration
                    ' takes the default's 10 and the box stays as loaded; default 10 and
                    ' configuration 25 tick the box and keep 25.
                    If defaultconfig.WarehouseDifferenceLimit <> config.WarehouseDifferenceLimit Then
                        config.z_WarehouseDifferenceLimitTextBoxCheckBox = True
                    Else
                        config.WarehouseDifferenceLimit = defaultconfig.WarehouseDifferenceLimit
                    End If
                Else
                    config.z_WarehouseDifferenceLimitTextBoxCheckBox = True
                End If
            Else
                config.WarehouseDifferenceLimit = defaultconfig.WarehouseDifferenceLimit
            End If

            If Not config.WarehouseEnterQuantities Is Nothing Then
                If defaultconfig.WarehouseEnterQuantities <> config.WarehouseEnterQuantities Then
                    config.z_WarehouseEnterQuantitiesCheckBoxCheckBox = True
                Else
                    config.WarehouseEnterQuantities = defaultconfig.WarehouseEnterQuantities
                End If
            Else
                config.WarehouseEnterQuantities = defaultconfig.WarehouseEnterQuantities
            End If

            If Not config.WebserviceVersion Is Nothing Then
                ' Webservice version and protocol each get their own combo-box override flag.
                If defaultconfig.WebserviceVersion <> config.WebserviceVersion Then
                    config.z_WebserviceVersionComboBoxCheckBox = True
                Else
                    config.WebserviceVersion = defaultconfig.WebserviceVersion
                End If
            Else
                config.WebserviceVersion = defaultconfig.WebserviceVersion
            End If

            If Not config.WebserviceProtocol Is Nothing Then
                If defaultconfig.WebserviceProtocol <> config.WebserviceProtocol Then
                    config.z_WebserviceProtocolComboBoxCheckBox = True
                Else
                    config.WebserviceProtocol = defaultconfig.WebserviceProtocol
                End If
            Else
                config.WebserviceProtocol = defaultconfig.WebserviceProtocol
            End If

            If Not config.PasswordOsp Is Nothing Then
                ' Password settings are compared as ordinary strings; an identical password on
                ' both sides is replaced with the default's value and no box is ticked.
                If defaultconfig.PasswordOsp <> config.PasswordOsp Then
                    config.z_PasswordOspTextBoxCheckBox = True
                Else
                    config.PasswordOsp = defaultconfig.PasswordOsp
                End If
            Else
                config.PasswordOsp = defaultconfig.PasswordOsp
            End If

            If Not config.PasswordRemoveInvoice Is Nothing Then
                If defaultconfig.PasswordRemoveInvoice <> config.PasswordRemoveInvoice Then
                    config.z_PasswordRemoveInvoiceTextBoxCheckBox = True
                Else
                    config.PasswordRemoveInvoice = defaultconfig.PasswordRemoveInvoice
                End If
            Else
                config.PasswordRemoveInvoice = defaultconfig.PasswordRemoveInvoice
            End If

            If Not config.PasswordTest Is Nothing Then
                If defaultconfig.PasswordTest <> config.PasswordTest Then
                    config.z_PasswordTestTextBoxCheckBox = True
                Else
                    config.PasswordTest = defaultconfig.PasswordTest
                End If
            Else
                config.PasswordTest = defaultconfig.PasswordTest
            End If

            If Not config.TempPDFLocationSELVINIAServer Is Nothing Then
                ' Example: a server PDF location set only on the default is copied into the
                ' configuration when the configuration has none.
                If defaultconfig.TempPDFLocationSELVINIAServer <> config.TempPDFLocationSELVINIAServer Then
                    config.z_TempPDFLocationSELVINIAServerTextBoxCheckBox = True
                Else
                    config.TempPDFLocationSELVINIAServer = defaultconfig.TempPDFLocationSELVINIAServer
                End If
            Else
                config.TempPDFLocationSELVINIAServer = defaultconfig.TempPDFLocationSELVINIAServer
            End If

            If Not config.AllowedToForwardInvoice Is Nothing Then
                If defaultconfig.AllowedToForwardInvoice <> config.AllowedToForwardInvoice Then
                    config.z_AllowedToForwardInvoiceCheckBoxCheckBox = True
                Else
                    config.AllowedToForwardInvoice = defaultconfig.AllowedToForwardInvoice
                End If
            Else
                config.AllowedToForwardInvoice = defaultconfig.AllowedToForwardInvoice
            End If

            If Not config.ShowWorkflowRemarks Is Nothing Then
                If defaultconfig.ShowWorkflowRemarks <> config.ShowWorkflowRemarks Then
                    config.z_ShowWorkflowRemarksCheckBoxCheckBox = True
                Else
                    config.ShowWorkflowRemarks = defaultconfig.ShowWorkflowRemarks
                End If
            Else
                config.ShowWorkflowRemarks = defaultconfig.ShowWorkflowRemarks
            End If

            If Not config.EditInvoiceInKing Is Nothing Then
                If defaultconfig.EditInvoiceInKing <> config.EditInvoiceInKing Then
                    config.z_EditInvoiceInKingCheckBoxCheckBox = True
                Else
                    config.EditInvoiceInKing = defaultconfig.EditInvoiceInKing
                End If
            Else
                config.EditInvoiceInKing = defaultconfig.EditInvoiceInKing
            End If

            If Not config.EditApproversInDashboard Is Nothing Then
                ' The dashboard and approver options in this stretch have no fallback value of
                ' their own; a missing value simply takes whatever the default stores.
                If defaultconfig.EditApproversInDashboard <> config.EditApproversInDashboard Then
                    config.z_EditApproversInDashboardCheckBoxCheckBox = True
                Else
                    config.EditApproversInDashboard = defaultconfig.EditApproversInDashboard
                End If
            Else
                config.EditApproversInDashboard = defaultconfig.EditApproversInDashboard
            End If

            If Not config.RequireMinimumOneApprover Is Nothing Then
                If defaultconfig.RequireMinimumOneApprover <> config.RequireMinimumOneApprover Then
                    config.z_RequireMinimumOneApproverCheckBoxCheckBox = True
                Else
                    config.RequireMinimumOneApprover = defaultconfig.RequireMinimumOneApprover
                End If
            Else
                config.RequireMinimumOneApprover = defaultconfig.RequireMinimumOneApprover
            End If

            If Not config.SkipZeroSplitRow Is Nothing Then
                If defaultconfig.SkipZeroSplitRow <> config.SkipZeroSplitRow Then
                    config.z_SkipZeroSplitRowCheckBoxCheckBox = True
                Else
                    config.SkipZeroSplitRow = defaultconfig.SkipZeroSplitRow
                End If
            Else
                config.SkipZeroSplitRow = defaultconfig.SkipZeroSplitRow
            End If

            If Not config.ApproverCanAccessDashboard Is Nothing Then
                If defaultconfig.ApproverCanAccessDashboard <> config.ApproverCanAccessDashboard Then
                    config.z_ApproverCanAccessDashboardCheckBoxCheckBox = True
                Else
                    config.ApproverCanAccessDashboard = defaultconfig.ApproverCanAccessDashboard
                End If
            Else
                config.ApproverCanAccessDashboard = defaultconfig.ApproverCanAccessDashboard
            End If

            If Not config.WarehouseKingDagboekCode Is Nothing Then
                ' This journal code for warehouse bookings is judged separately from
                ' KingDagboekCode.
                If defaultconfig.WarehouseKingDagboekCode <> config.WarehouseKingDagboekCode Then
                    config.z_WarehouseKingDagboekCodeTextBoxCheckBox = True
                Else
                    config.WarehouseKingDagboekCode = defaultconfig.WarehouseKingDagboekCode
                End If
            Else
                config.WarehouseKingDagboekCode = defaultconfig.WarehouseKingDagboekCode
            End If

            ' As with WorkflowMaxDays, 0 means unset and is filled from the default. A reset
            ' writes 0 here as well.
            If Not config.WarehouseReceiptMonths = 0 Then
                ' Example: configuration 6 and default 12 tick the box and keep 6; configuration 0
                ' and default 12 give 12 with no tick.
                If defaultconfig.WarehouseReceiptMonths <> config.WarehouseReceiptMonths Then
                    config.z_WarehouseReceiptMonthsTextBoxCheckBox = True
                Else
                    config.WarehouseReceiptMonths = defaultconfig.WarehouseReceiptMonths
                End If
            Else
                config.WarehouseReceiptMonths = defaultconfig.WarehouseReceiptMonths
            End If

            If Not config.CustomDev_AdmiCode Is Nothing Then
                ' Example: configuration "X1" and default Nothing differ, so the box is ticked and
                ' "X1" is kept.
                If defaultconfig.CustomDev_AdmiCode <> config.CustomDev_AdmiCode Then
                    config.z_CustomDev_AdmiCodeTextBoxCheckBox = True
                Else
                    config.CustomDev_AdmiCode = defaultconfig.CustomDev_AdmiCode
                End If
            Else
                config.CustomDev_AdmiCode = defaultconfig.CustomDev_AdmiCode
            End If

            If Not config.CustomDev_VRBuyingLedgerNumber Is Nothing Then
                If defaultconfig.CustomDev_VRBuyingLedgerNumber <> config.CustomDev_VRBuyingLedgerNumber Then
                    config.z_CustomDev_VRBuyingLedgerNumberTextBoxCheckBox = True
                Else
                    config.CustomDev_VRBuyingLedgerNumber = defaultconfig.CustomDev_VRBuyingLedgerNumber
                End If
            Else
                config.CustomDev_VRBuyingLedgerNumber = defaultconfig.CustomDev_VRBuyingLedgerNumber
            End If

            If Not config.ExportInDateOrder Is Nothing Then
                ' The ordering, receipt-date and receipt-number options follow the same direct
                ' comparison, each with its own flag.
                If defaultconfig.ExportInDateOrder <> config.ExportInDateOrder Then
                    config.z_ExportInDateOrderCheckBoxCheckBox = True
                Else
                    config.ExportInDateOrder = defaultconfig.ExportInDateOrder
                End If
            Else
                config.ExportInDateOrder = defaultconfig.ExportInDateOrder
            End If

            If Not config.UseWarehouseReceiptDate Is Nothing Then
                If defaultconfig.UseWarehouseReceiptDate <> config.UseWarehouseReceiptDate Then
                    config.z_UseWarehouseReceiptDateCheckBoxCheckBox = True
                Else
                    config.UseWarehouseReceiptDate = defaultconfig.UseWarehouseReceiptDate
                End If
            Else
                config.UseWarehouseReceiptDate = defaultconfig.UseWarehouseReceiptDate
            End If

            If Not config.WarehouseReceiptNumberInDescription Is Nothing Then
                If defaultconfig.WarehouseReceiptNumberInDescription <> config.WarehouseReceiptNumberInDescription Then
                    config.z_WarehouseReceiptNumberInDescriptionCheckBoxCheckBox = True
                Else
                    config.WarehouseReceiptNumberInDescription = defaultconfig.WarehouseReceiptNumberInDescription
                End If
            Else
                config.WarehouseReceiptNumberInDescription = defaultconfig.WarehouseReceiptNumberInDescription
            End If

            If Not config.WarnForRequiredFields Is Nothing Then
                ' Each warning option is judged on its own; a configuration can override one
                ' warning while the others follow the default.
                If defaultconfig.WarnForRequiredFields <> config.WarnForRequiredFields Then
                    config.z_WarnForRequiredFieldsCheckBoxCheckBox = True
                Else
                    config.WarnForRequiredFields = defaultconfig.WarnForRequiredFields
                End If
            Else
                config.WarnForRequiredFields = defaultconfig.WarnForRequiredFields
            End If

            If Not config.WarnForIBANRequired Is Nothing Then
                If defaultconfig.WarnForIBANRequired <> config.WarnForIBANRequired Then
                    config.z_WarnForIBANRequiredCheckBoxCheckBox = True
                Else
                    config.WarnForIBANRequired = defaultconfig.WarnForIBANRequired
                End If
            Else
                config.WarnForIBANRequired = defaultconfig.WarnForIBANRequired
            End If

            If Not config.WarnForVATRequired Is Nothing Then
                If defaultconfig.WarnForVATRequired <> config.WarnForVATRequired Then
                    config.z_WarnForVATRequiredCheckBoxCheckBox = True
                Else
                    config.WarnForVATRequired = defaultconfig.WarnForVATRequired
                End If
            Else
                config.WarnForVATRequired = defaultconfig.WarnForVATRequired
            End If

            If Not config.WarnForCompanyRequired Is Nothing Then
                If defaultconfig.WarnForCompanyRequired <> config.WarnForCompanyRequired Then
                    config.z_WarnForCompanyRequiredCheckBoxCheckBox = True
                Else
                    config.WarnForCompanyRequired = defaultconfig.WarnForCompanyRequired
                End If
            Else
                config.WarnForCompanyRequired = defaultconfig.WarnForCompanyRequired
            End If

            If Not config.HideInvoiceBookingDateField Is Nothing Then
                If defaultconfig.HideInvoiceBookingDateField <> config.HideInvoiceBookingDateField Then
                    config.z_HideInvoiceBookingDateFieldCheckBoxCheckBox = True
                Else
                    config.HideInvoiceBookingDateField = defaultconfig.HideInvoiceBookingDateField
                End If
            Else
                config.HideInvoiceBookingDateField = defaultconfig.HideInvoiceBookingDateField
            End If

            If Not config.HideInvoiceCostBookingDateField Is Nothing Then
                If defaultconfig.HideInvoiceCostBookingDateField <> config.HideInvoiceCostBookingDateField Then
                    config.z_HideInvoiceCostBookingDateFieldCheckBoxCheckBox = True
                Else
                    config.HideInvoiceCostBookingDateField = defaultconfig.HideInvoiceCostBookingDateField
                End If
            Else
                config.HideInvoiceCostBookingDateField = defaultconfig.HideInvoiceCostBookingDateField
            End If

            If Not config.PriceDiffLedgerNumber Is Nothing Then
                ' Example: default "8000" and configuration Nothing; the configuration takes
                ' "8000" and no box is ticked.
                If defaultconfig.PriceDiffLedgerNumber <> config.PriceDiffLedgerNumber Then
                    config.z_PriceDiffLedgerNumberTextBoxCheckBox = True
                Else
                    config.PriceDiffLedgerNumber = defaultconfig.PriceDiffLedgerNumber
                End If
            Else
                config.PriceDiffLedgerNumber = defaultconfig.PriceDiffLedgerNumber
            End If

            If Not config.ProjectKingDagboekCode Is Nothing Then
                ' The last compared setting; the flags after it are set without any comparison.
                If defaultconfig.ProjectKingDagboekCode <> config.ProjectKingDagboekCode Then
                    config.z_ProjectKingDagboekCodeTextBoxCheckBox = True
                Else
                    config.ProjectKingDagboekCode = defaultconfig.ProjectKingDagboekCode
                End If
            Else
                config.ProjectKingDagboekCode = defaultconfig.ProjectKingDagboekCode
            End If

            'New config
            config.z_InvoiceSharingApiKeyTextBoxCheckBox = True
            ' Like the API key box above, these settings are never compared with the default.
            ' Their override boxes are ticked every time a configuration is opened.
            config.z_InvoiceSharingPasswordTextBoxCheckBox = True
            config.z_InvoiceSharingUserTextBoxCheckBox = True
            config.z_Go2UBLKvKTextBoxCheckBox = True
            config.z_Go2UBLAccountTextBoxCheckBox = True
            config.z_Go2UBLPasswordTextBoxCheckBox = True
            config.z_StoreCoveUserTextBoxCheckBox = True
            config.z_StoreCovePasswordTextBoxCheckBox = True
            config.z_StoreCoveApiKeyTextBoxCheckBox = True
            ' The two ledger-matching number flags are ticked here unconditionally, even though
            ' EnableLedgerMatching itself was compared with the default above.
            config.z_LedgerMatchingLedgernumberTextBoxCheckBox = True
            config.z_LedgerMatchingLedgernumberSalesInvoiceTextBoxCheckBox = True

        End If

    End Sub

    ''' <summary>
    ''' Determine if the confiration has previously been edited
    ''' </summary>
    Function HasConfigBeenEdited() As Boolean

        ' Any exception, including a missing view or current item, is swallowed and reported as
        ' not edited.
        Try
            ' After an edit command the current item is the configuration being edited. In the
            ' full list it is whichever row is current, and a row never changed while
            ' UserIsEditing was True reports False.
            If Not CType(KingConfigCollectionView.View.CurrentItem, KingConfig) Is Nothing Then
                If CType(KingConfigCollectionView.View.CurrentItem, KingConfig).isDirty Then
                    ' The Finally block runs before this value leaves the function, so the
                    ' connection is closed on this path too.
                    Return True
                End If
            End If

        Catch ex As Exception
        Finally
            ' The shared connection is closed on every call, whether or not the configuration was
            ' edited.
            If Not conn Is Nothing Then
                If conn.State = ConnectionState.Open Then
                    conn.Close()
                End If
            End If
        End Try
        ' Reached when nothing is current, the current item is clean, or anything in the Try
        ' threw.
        Return False
    End Function

    ''' <summary>
    ''' Monitors when the collection is modified and sets the corresponding boolean flag in the config
    ''' </summary>
    Private Sub KingConfigCollection_ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Handles KingConfigCollection.ItemPropertyChanged
        ' The sender is the collection. It is replaced with the changed item at e.CollectionIndex.
        sender = DirectCast(sender, FullyObservableCollection(Of KingConfig))(e.CollectionIndex)
        ' Changes made while UserIsEditing is False come from loading and are not treated as
        ' edits.
        If UserIsEditing = True Then
            ' isDirty is only ever set to True in this class, never cleared, so
            ' HasConfigBeenEdited keeps reporting an edit for this object once any change has
            ' arrived here.
            Dim currentconfig As KingConfig = CType(sender, KingConfig)
            currentconfig.isDirty = True
            ' This singleton flag is cleared again only by the constructor and by
            ' EditConfigurationCommand_Execute.
            ConfigFeedback.Instance.HasConfigBeenEdited = True
            ' The current item is recorded; in edit mode it is the only entry in the list.
            ConfigFeedback.Instance.EditedConfiguration = CType(KingConfigCollectionView.View.CurrentItem, KingConfig)
        End If

    End Sub


    ''' <summary>
    ''' Saves the configuration to the database
    ''' </summary>
    Function SaveConfig(ByVal asktosave As Boolean) As Boolean

        ' The CType to WinUIMessageBoxService throws if the registered message box service is of
        ' another type. This function returns True no matter what SaveConfiguration.SaveConfig
        ' does.
        SaveConfiguration.SaveConfig(asktosave, CType(KingConfigCollectionView.View.CurrentItem, KingConfig), CType(MessageBoxService, WinUIMessageBoxService), False)

        ' After saving, the shared feedback no longer points at an edited configuration.
        ConfigFeedback.Instance.EditedConfiguration = Nothing

        Return True
    End Function

    Private _ResetConfigurationCommand As ICommand
    ''' <summary>
    ''' Created once on first read and always enabled; the handler asks for confirmation before
    ''' changing anything.
    ''' </summary>
    Public ReadOnly Property ResetConfigurationCommand() As ICommand
        Get
            If _ResetConfigurationCommand Is Nothing Then
                _ResetConfigurationCommand = New DelegateCommand(AddressOf ResetConfigurationCommand_Execute)
            End If
            Return _ResetConfigurationCommand
        End Get
    End Property

    ''' <summary>
    ''' Turns the selected configuration back into one that follows the default. After confirmation
    ''' it reloads the stored record, clears each own setting listed below, marks it active and not
    ''' custom, saves it and refreshes the list.
    ''' </summary>
    Private Sub ResetConfigurationCommand_Execute()

        ' SelectedItem must be set, because its code is read before the question is shown. OK is
        ' the default button.
        Dim messageResult As MessageBoxResult = MessageBoxServicePlatformExtensions.Show(MessageBoxService, String.Format("Weet u zeker dat u de aangepaste configuratie voor administratie ""{0}"" wilt verwijderen?{1}{1}Deze administratie maakt dan weer gebruik van de DEFAULT instellingen.", SelectedItem.AdministratieCode, vbCrLf), "Configuratie naar DEFAULT?", MessageBoxButton.OKCancel, MessageBoxImage.Question, MessageBoxResult.OK)
        ' Any answer other than OK leaves the database and the list untouched.
        If messageResult = MessageBoxResult.OK Then


            ' Used only as the receiver for SaveConfiguration below; the record saved is
            ' documentconfig.
            Dim newkingconfig As New KingConfig
            ' As in SetCheckBoxes, this instance only serves to call
            ' CreateOrGetDefaultConfigurationID.
            Dim defaultconfig As New KingConfig

            defaultconfig = _KingConfig.GetAdminKingConfigByID(CInt(defaultconfig.CreateOrGetDefaultConfigurationID))
            ' The stored record is reloaded by ID, so edits not yet saved on screen play no part
            ' in the reset.
            Dim documentconfig As KingConfig = _KingConfig.GetAdminKingConfigByID(CInt(SelectedItem.ID))

            'reset everything so it uses the default configuration
            'repair existing cnofigs that were incompletein the past

            documentconfig.AllowBlockInvoices = Nothing
            ' Overrides are cleared so each setting is filled from the default when the
            ' configuration is next opened. The two numeric settings below get 0 instead of
            ' Nothing, which matches the 0-means-unset checks in SetCheckBoxes.
            documentconfig.AllowNewRelations = Nothing
            documentconfig.ArchiefstukOpmerkingveld = Nothing
            ' This setting, CustomDev and LocatieKingjobexe have no block in SetCheckBoxes, so
            ' after a reset they stay empty when the configuration is next opened instead of being
            ' filled from the default.
            documentconfig.BTWHulprekeningCrediteur = Nothing
            documentconfig.CustomBoekingsgangDescription = Nothing
            documentconfig.CustomDescription = Nothing
            documentconfig.CustomDev = Nothing
            documentconfig.CustomDev_PDFLocation1 = Nothing
            documentconfig.CustomDev_XMLLocation1 = Nothing
            documentconfig.CustomJournalRowDescription = Nothing
            documentconfig.CustomPaymentDescription = Nothing
            documentconfig.DefaultMiscCreditorSalesInvoice = Nothing
            documentconfig.DefaultTegenrekening = Nothing
            documentconfig.DefaultTegenrekeningSalesInvoice = Nothing
            documentconfig.KingDagboekCode = Nothing
            documentconfig.KingDagboekCodeVerkoopfacturen = Nothing
            documentconfig.KingDigitaalArchiefCode = Nothing
            documentconfig.KingDigitaalArchiefsoortCodeSalesInvoice = Nothing
            documentconfig.KingJobFoutLogCreditors = Nothing
            documentconfig.KingJobFoutLogDebtors = Nothing
            documentconfig.KingJobFoutlogDigitaalArchief = Nothing
            documentconfig.KingJobFoutlogJournaal = Nothing
            documentconfig.KingJobFoutLogLedgers = Nothing
            documentconfig.KingJobNumberExportCreditors = Nothing
            documentconfig.KingJobNumberExportDebtors = Nothing
            documentconfig.KingJobNummerDigitaalArchief = Nothing
            documentconfig.KingJobNummerJournaalposten = Nothing
            documentconfig.KingJobNumberExportLedgers = Nothing
            documentconfig.KingWebserviceLocation = Nothing
            documentconfig.LocatieKingjobexe = Nothing
            documentconfig.LocatiePDFScanBestanden = Nothing
            documentconfig.LocatiePDFScanBestandenVerkoopfacturen = Nothing
            documentconfig.ProcessSalesInvoices = Nothing
            documentconfig.SetDefaultTegenrekening = Nothing
            documentconfig.SetDefaultTegenrekeningSalesInvoice = Nothing
            documentconfig.SetMiscCreditor = Nothing
            ' With UseCustomConfig False, GetActiveAdminKingConfigs shows this configuration as
            ' activated.
            documentconfig.UseCustomConfig = False
            documentconfig.UseSystemDate = Nothing
            documentconfig.WorkflowMaxDays = 0
            documentconfig.WorkflowOverruleStatus = Nothing
            documentconfig.WorkflowKeepBlockWhenApproved = Nothing
            documentconfig.EnableWorkflow = Nothing
            documentconfig.ExportAsOneBG = Nothing
            documentconfig.ManualItemNumber = Nothing
            documentconfig.ManualItemNumberISExternalInvoiceID = Nothing
            documentconfig.ManualItemNumberSalesInvoices = Nothing
            documentconfig.SalesInvoiceStripKingNumber = Nothing
            documentconfig.NoneVATCompany = Nothing
            documentconfig.ArchiveJobNumber = Nothing
            documentconfig.JournalJobNumber = Nothing
            documentconfig.CreditorJobNumber = Nothing
            documentconfig.DebtorJobNumber = Nothing
            documentconfig.LedgerJobNumber = Nothing
            documentconfig.ProjectMutationJobNumber = Nothing
            documentconfig.KingWebservicePort = Nothing
            documentconfig.ProcessPaymentDiscounts = Nothing
            documentconfig.PaymentDiscountDefaultDescription = Nothing
            documentconfig.PaymentCreditReductionDefaultDescription = Nothing
            documentconfig.ProcessGAccounts = Nothing
            documentconfig.ProcessUBLInvoices = Nothing
            documentconfig.GAccountVRName = Nothing
            documentconfig.GAccountPercentageVRName = Nothing
            documentconfig.GAccountDefaultDescription = Nothing
            documentconfig.SplitRowsVATIncluded = Nothing
            documentconfig.SplitRowsVATIncludedSalesInvoices = Nothing
            documentconfig.EnableWorkflowTemporaryPDFLocation = Nothing
            documentconfig.WorkflowTemporaryPDFLocation = Nothing
            documentconfig.CalcPaymentDiscountOnTaxIncluded = Nothing
            documentconfig.UBLInvoiceLocation = Nothing
            documentconfig.UBLSalesInvoiceLocation = Nothing
            ' The InvoiceSharing values and the two ledger-matching numbers are cleared, but
            ' SetCheckBoxes ticks their override boxes on every open without filling them, so
            ' after a reset they open empty with their boxes ticked.
            documentconfig.InvoiceSharingApiKey = Nothing
            documentconfig.InvoiceSharingPassword = Nothing
            documentconfig.InvoiceSharingUser = Nothing
            documentconfig.EnableOrderMatching = Nothing
            documentconfig.EnableLedgerMatching = Nothing
            documentconfig.LedgerMatchingLedgernumber = Nothing
            documentconfig.LedgerMatchingLedgernumberSalesInvoice = Nothing
            documentconfig.EnableProjectMutations = Nothing
            documentconfig.WorkflowCommentRequired = Nothing
            documentconfig.HideReferenceWhenBookingMade = Nothing
            documentconfig.WarehouseDifferenceNotAllowed = Nothing
            documentconfig.WarehouseDifferenceLimit = Nothing
            documentconfig.WarehouseEnterQuantities = Nothing
            documentconfig.WebserviceVersion = Nothing
            documentconfig.WebserviceProtocol = Nothing
            documentconfig.PasswordOsp = Nothing
            documentconfig.PasswordRemoveInvoice = Nothing
            documentconfig.PasswordTest = Nothing
            documentconfig.AllowedToForwardInvoice = Nothing
            documentconfig.ShowWorkflowRemarks = Nothing
            documentconfig.EditInvoiceInKing = Nothing
            documentconfig.EditApproversInDashboard = Nothing
            documentconfig.RequireMinimumOneApprover = Nothing
            documentconfig.SkipZeroSplitRow = Nothing
            documentconfig.ApproverCanAccessDashboard = Nothing
            documentconfig.WarehouseKingDagboekCode = Nothing
            documentconfig.WarehouseReceiptMonths = 0
            documentconfig.CustomDev_AdmiCode = Nothing
            documentconfig.CustomDev_VRBuyingLedgerNumber = Nothing
            documentconfig.ExportInDateOrder = Nothing
            documentconfig.UseWarehouseReceiptDate = Nothing
            documentconfig.WarehouseReceiptNumberInDescription = Nothing
            documentconfig.WarnForRequiredFields = Nothing
            documentconfig.WarnForIBANRequired = Nothing
            documentconfig.WarnForVATRequired = Nothing
            documentconfig.WarnForCompanyRequired = Nothing
            documentconfig.HideInvoiceBookingDateField = Nothing
            documentconfig.HideInvoiceCostBookingDateField = Nothing
            documentconfig.TempPDFLocationSELVINIAServer = Nothing
            documentconfig.PriceDiffLedgerNumber = Nothing
            documentconfig.ProjectKingDagboekCode = Nothing
            ' The reset also makes the configuration active again.
            documentconfig.Actief = True

            ' SaveConfiguration receives the cleared record together with False; the refresh that
            ' follows rebuilds the full list from the database and reruns the ODBC matching.
            newkingconfig.SaveConfiguration(documentconfig, False)

            'refresh screen
            MatchKingConfigsToODBC()

        End If
    End Sub

    Private _DeleteConfigurationCommand As ICommand
    ''' <summary>
    ''' Created once on first read and always enabled; the handler asks for confirmation first.
    ''' </summary>
    Public ReadOnly Property DeleteConfigurationCommand() As ICommand
        Get
            If _DeleteConfigurationCommand Is Nothing Then
                _DeleteConfigurationCommand = New DelegateCommand(AddressOf DeleteConfigurationCommand_Execute)
            End If
            Return _DeleteConfigurationCommand
        End Get
    End Property

    ''' <summary>
    ''' Deletes the selected configuration after a warning. SelectedItem must be set, since its code
    ''' is read for the message before anything else happens.
    ''' </summary>
    Private Sub DeleteConfigurationCommand_Execute()
        ' {0} is the administration code and {1} is vbCrLf, used in pairs to put blank lines
        ' between the paragraphs.
        Dim message As String = String.Format("Weet u zeker dat u de administratie ""{0}"" wilt verwijderen uit Factuur2King?{1}{1}Let op, alle verwerkte of aan fiattering gekoppelde facturen zijn dan niet meer op te vragen,{1}u kunt de configuratie ook inactief maken door het Is Actief vinkje weg te halen bij de aangepaste configuratie.{1}{1}Is Externe Toegang (ODBC) actief op een PC waarop Factuur2King wordt uitgevoerd,{1}dan zal Factuur2King de administratie opnieuw toevoegen.", SelectedItem.AdministratieCode, vbCrLf)
        Dim msgCaption As String = "Administratie verwijderen?"
        ' Cancel is the default button because deleting removes access to processed invoices, as
        ' the message explains.
        Dim messageResult As MessageBoxResult = MessageBoxServicePlatformExtensions.Show(MessageBoxService, message, msgCaption, MessageBoxButton.OKCancel, MessageBoxImage.Warning, MessageBoxResult.Cancel)

        ' Only an explicit OK proceeds; Cancel is both the default button and the no-op answer.
        If messageResult = MessageBoxResult.OK Then
            Try
                ' The ID is taken before the delete so the list entry can still be found
                ' afterwards.
                Dim CurrentAdminID As Long = SelectedItem.ID
                ' The ID is passed as a Long here, while the edit and reset paths convert it with
                ' CInt.
                _KingConfig.DeleteConfigurationByID(CurrentAdminID)

                ' The list entry is removed only after the database delete returns. First throws
                ' if no entry has this ID, and that ends up in the error box below.
                KingConfigCollection.Remove(KingConfigCollection.Where(Function(x) x.ID = CurrentAdminID).First)
            Catch ex As Exception
                ' The error text combines the administration code with the exception message; when
                ' the database delete throws, the list removal above is never reached and the list
                ' stays as it was.
                Dim message1 As String = String.Format("Fout bij het verwijderen van administratie ""{0}"":{1}{1}{2}.", SelectedItem.AdministratieCode, vbCrLf, ex.Message)
                Dim msgCaption1 As String = "Fout bij administratie verwijderen?"
                MessageBoxServicePlatformExtensions.Show(MessageBoxService, message1, msgCaption1, MessageBoxButton.OK, MessageBoxImage.Error)

            End Try

        End If

    End Sub
    Private _EditDefaultConfigurationCommand As ICommand
    ''' <summary>
    ''' Created once on first read and always enabled.
    ''' </summary>
    Public ReadOnly Property EditDefaultConfigurationCommand() As ICommand
        Get
            If _EditDefaultConfigurationCommand Is Nothing Then
                _EditDefaultConfigurationCommand = New DelegateCommand(AddressOf EditDefaultConfigurationCommand_Execute)
            End If
            Return _EditDefaultConfigurationCommand
        End Get
    End Property

    ''' <summary>
    ''' Opens the DEFAULT configuration: ticks all its override boxes, connects to the selected
    ''' administration's data source if one is selected, loads job and free-field lists and narrows
    ''' the list to it. Unlike EditConfigurationCommand_Execute it does not clear
    ''' HasConfigBeenEdited or touch UserIsEditing. As an Async Sub with no Await, it runs to
    ''' completion when the command fires.
    ''' </summary>
    Private Async Sub EditDefaultConfigurationCommand_Execute()
        If Not IsDesignMode Then
            ' Only used to obtain the default's ID; the configuration itself is then loaded into
            ' selectconfig.
            Dim defaultconfig As New KingConfig
            ' An ID of 0 from CreateOrGetDefaultConfigurationID leaves the screen unchanged.
            defaultconfig.ID = defaultconfig.CreateOrGetDefaultConfigurationID

            If defaultconfig.ID <> 0 Then
                ' The default is reread from the database every time, so unsaved changes to a copy
                ' opened earlier are not carried over.
                selectconfig = _KingConfig.GetAdminKingConfigByID(CInt(defaultconfig.ID))
                ' The default is not compared with itself; every override box is ticked.
                SetCheckBoxes(selectconfig, True)

                ' The default's job and field lists are read through the selected administration's
                ' ODBC connection. With no selection, the existing shared connection is used as it
                ' stands.
                If Not SelectedItem Is Nothing Then
                    ' The lookup uses SelectedItem.ID, so the job lists come from whichever
                    ' administration was selected; with no ODBC entry for it the connection string
                    ' becomes Nothing.
                    ODBCSingleton.Instance.ConnectionString = KingODBCCollection.FirstOrDefault(Function(x) x.ConfigurationID = SelectedItem.ID)?.ConnectionString
                    Try
                        If Not conn Is Nothing Then
                            If conn.State = ConnectionState.Open Then
                                conn.Close()
                            End If
                        End If
                        conn = ODBCSingleton.Instance.KingODBCConnection
                        If conn Is Nothing Then
                            ' The suffix is joined with + here; for two Strings VB concatenates as
                            ' with &, and a Nothing connection string yields just "autostop=YES;".
                            ODBCSingleton.Instance.KingODBCConnection = New OdbcConnection(ODBCSingleton.Instance.ConnectionString + "autostop=YES;")
                            conn = ODBCSingleton.Instance.KingODBCConnection
                        Else
                            ODBCSingleton.Instance.KingODBCConnection.ConnectionString = ODBCSingleton.Instance.ConnectionString + "autostop=YES;"
                            conn.ConnectionString = ODBCSingleton.Instance.ConnectionString + "autostop=YES;"
                        End If
                        ' A failed open is ignored here without a message, unlike when an
                        ' administration is edited. The lists below are loaded anyway.
                        conn.Open()
                    Catch ex As Exception
                    End Try
                End If

                ' Only the job and free-field lists are attached to the default; its creditor,
                ' debtor, ledger and user-right collections are left as loaded.
                ReloadKingjobCollection()
                selectconfig.ArchiveJobCollection = ArchiveJobCollection
                selectconfig.JournalJobCollection = JournalJobCollection
                selectconfig.CreditorJobCollection = CreditorJobCollection
                selectconfig.DebtorJobCollection = DebtorJobCollection
                selectconfig.LedgerJobCollection = LedgerJobCollection
                selectconfig.ProjectMutationJobCollection = ProjectMutationJobCollection

                ReloadKingVrijeRubriekCollection()
                selectconfig.KingVrijeRubriekCollection = KingVrijeRubriekCollection

                ' The list is narrowed to one item, as in EditConfigurationCommand_Execute, so the
                ' view's current item is the default configuration.
                KingConfigCollection.Clear()
                ' Because UserIsEditing is not changed here, whether later changes to the default
                ' count as edits depends on the value left by the last administration edit.
                KingConfigCollection.Add(selectconfig)

                If KingConfigCollectionView Is Nothing Then
                    KingConfigCollectionView = New CollectionViewSource With {
                        .Source = KingConfigCollection
                    }
                Else
                    KingConfigCollectionView.Source = KingConfigCollection
                End If
                KingConfigCollectionView.View.MoveCurrentToFirst()
            End If
        End If
    End Sub


#End Region

#Region "Workflow"

    ''' <summary>
    ''' Created once in the constructor and reused for every new-group dialog; AddNewApproverGroup
    ''' clears its Kenmerk before each use.
    ''' </summary>
    Protected Property NewApproverGroupDialogViewModel As NewApproverGroupDialogViewModel
    Public Property DialogCommands As List(Of UICommand)

    ''' <summary>
    ''' DialogService allowing showing a dialog.
    ''' </summary>
    Private ReadOnly Property DialogService_NewApproverGroup() As IDialogService
        Get
            ' The key "NewApproverGroup" must match the key of a registered IDialogService.
            Return Me.GetService(Of IDialogService)("NewApproverGroup")
        End Get
    End Property


    ''' <summary>
    ''' Returns the new group's ID. It returns 0 when the dialog is cancelled, the name is blank, or
    ''' a group with exactly that name already exists.
    ''' </summary>
    Function AddNewApproverGroup() As Long
        ' Stays 0 unless a group is actually created.
        Dim newid As Long = 0
        ' Cleared so the dialog opens with an empty name instead of the one entered last time.
        Me.NewApproverGroupDialogViewModel.Kenmerk = ""
        ' Shows the NewApproverGroup dialog with the dialog view model's own commands; the
        ' UICommand returned is the one the user chose, and a Nothing result is treated like
        ' cancel.
        Dim result As UICommand = DialogServiceExtensions.ShowDialog(DialogService_NewApproverGroup, Me.NewApproverGroupDialogViewModel.DialogCommands, "Aanmaken nieuw kenmerk", Me.NewApproverGroupDialogViewModel)
        If Not result Is Nothing Then
            ' The check compares against the literal caption of the create command, so that
            ' caption must stay "Aanmaken".
            If result.Caption.ToString = "Aanmaken" Then
                ' The new name is read from the chosen command's Tag, not from the dialog view
                ' model; a Tag that is Nothing, empty or only spaces creates nothing.
                If Not String.IsNullOrWhiteSpace(CStr(result.Tag)) Then
                    ' The name check is case-sensitive: "Inkoop" and "inkoop" can both be created.
                    If ApproverGroupCollection.FirstOrDefault(Function(x) x.Name = CType(result.Tag, String)) Is Nothing Then
                        ' Example: groups "" and "Purchase" exist. Entering "Sales" creates a
                        ' group and returns its ID, while entering "Purchase" again returns 0.
                        Dim newworkflowapprovergroup As New WorkflowApproverGroup With {
                            .Name = CType(result.Tag, String),
                            .KingConfigID = 0
                        }
                        ' The group is stored with KingConfigID 0.
                        newid = WorkflowApproverGroup.AddWorkflowApproverGroupForKingConfigID(newworkflowapprovergroup).ID

                        ' The list is rebuilt from the database, with the blank ID 0 entry first,
                        ' as when an administration is opened.
                        ApproverGroupCollection.Clear()
                        ApproverGroupCollection.Add(New WorkflowApproverGroup With {
                            .ID = 0,
                            .Name = ""
                        })
                        For Each item In WorkflowApproverGroup.GetWorkflowApproverGroups()
                            ApproverGroupCollection.Add(item)
                        Next
                    End If
                End If

            Else
                'cancel button is pressed
            End If
        End If

        ' Every path that created nothing returns 0, which is also the ID of the blank entry in
        ' the list.
        Return newid
    End Function

    ''' <summary>
    ''' Deletes an approver group after a Yes/No confirmation. A Nothing argument does nothing and
    ''' shows no box.
    ''' </summary>
    Public Sub DeleteWorkfowApproverGroup(ByVal deleteapprovergroup As WorkflowApproverGroup)

        If Not deleteapprovergroup Is Nothing Then

            ' No is the default button.
            Dim messageResult As MessageBoxResult = MessageBoxServicePlatformExtensions.Show(MessageBoxService, String.Format("Weet u zeker dat u het kenmerk ""{0}"" definitief wilt verwijderen?", deleteapprovergroup.Name), "Kenmerk definitief verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
            ' Only Yes proceeds; No, the default button, leaves database and list unchanged.
            If messageResult = MessageBoxResult.Yes Then

                ' The group is deleted from the database before it leaves the list. Remove matches
                ' the exact instance passed in.
                _WorkflowApproverGroup.DeleteWorkflowApproverGroup(deleteapprovergroup.ID)

                'reload form
                ApproverGroupCollection.Remove(deleteapprovergroup)

            End If
        End If
    End Sub

#End Region

#Region "Leveranciers"

#End Region

#Region "King Debiteuren"


#End Region

#Region "King Grootboekrekeningen"

    ''' <summary>
    ''' These lookup collections are auto-properties created once and refilled in place by the
    ''' loaders below; configurations opened for editing receive these same instances.
    ''' </summary>
    Public Property CreditorCollection As New FullyObservableCollection(Of Creditor)
    Public Property DebtorCollection As New FullyObservableCollection(Of Debtor)
    Public Property LedgerCollection As New FullyObservableCollection(Of Ledger)
    Public Property KingJobCollection As New FullyObservableCollection(Of KingJob)
    Public Property KingVrijeRubriekCollection As New FullyObservableCollection(Of KingVrijeRubriek)
    ''' <summary>
    ''' Six per-type job lists, all filled from one load in ReloadKingjobCollection and attached to
    ''' the configuration being edited.
    ''' </summary>
    Public Property ArchiveJobCollection As New FullyObservableCollection(Of KingJob)
    Public Property JournalJobCollection As New FullyObservableCollection(Of KingJob)
    Public Property CreditorJobCollection As New FullyObservableCollection(Of KingJob)
    Public Property DebtorJobCollection As New FullyObservableCollection(Of KingJob)
    Public Property LedgerJobCollection As New FullyObservableCollection(Of KingJob)
    Public Property ProjectMutationJobCollection As New FullyObservableCollection(Of KingJob)

    ''' <summary>
    ''' Only the receiver for DeleteWorkflowApproverGroup; its own values are not used.
    ''' </summary>
    Private _WorkflowApproverGroup As New WorkflowApproverGroup

    Public Sub ReloadCreditorCollection()
        ' The lists are cleared and refilled in place, never replaced. A configuration holding a
        ' reference to the same collection sees the new items.
        CreditorCollection.Clear()
        ' LoadCreditors is called on the type with False; an empty result leaves an empty list.
        For Each item As Creditor In KingDatabase.LoadCreditors(False)
            CreditorCollection.Add(item)
        Next
    End Sub

    Public Sub ReloadDebtorCollection()

        DebtorCollection.Clear()
        ' Called on the shared _kingdatabase instance, unlike the other loaders, which use
        ' KingDatabase members on the type.
        For Each item As Debtor In _kingdatabase.LoadDebtors(False)
            DebtorCollection.Add(item)
        Next
    End Sub

    Public Sub ReloadLedgerCollection()
        LedgerCollection.Clear()
        ' The literal "FAC" and two Nothing arguments are passed to LoadLedgerNumbers as they
        ' stand.
        For Each item As Ledger In KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
            LedgerCollection.Add(item)
        Next
    End Sub

    Public Sub ReloadKingVrijeRubriekCollection()
        KingVrijeRubriekCollection.Clear()
        ' Filled from GetVrijerubriekFieldNames; both edit commands attach this list to the
        ' configuration they open.
        For Each item As KingVrijeRubriek In KingDatabase.GetVrijerubriekFieldNames
            KingVrijeRubriekCollection.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Splits all jobs into six per-type lists. Each list is cleared before it is refilled, so
    ''' repeated calls never duplicate entries.
    ''' </summary>
    Public Sub ReloadKingjobCollection()
        KingJobCollection.Clear()
        ' The jobs are loaded once and split by ImportType, which is compared with the description
        ' of each KingJobType value. A job whose ImportType matches none of the six types appears
        ' in none of the lists.
        Dim myKingJobs As List(Of KingJob) = KingDatabase.LoadKingJobs
        JournalJobCollection.Clear()
        ArchiveJobCollection.Clear()
        CreditorJobCollection.Clear()
        DebtorJobCollection.Clear()
        LedgerJobCollection.Clear()
        ProjectMutationJobCollection.Clear()

        ' Example: of three jobs, two whose ImportType equals the Journal description and one with
        ' the Archive description, the first two land here and the third in ArchiveJobCollection.
        For Each item As KingJob In myKingJobs.Where(Function(x) x.ImportType = KingJobType.Journal.GetDescription)
            JournalJobCollection.Add(item)
        Next

        For Each item As KingJob In myKingJobs.Where(Function(x) x.ImportType = KingJobType.Archive.GetDescription)
            ArchiveJobCollection.Add(item)
        Next

        For Each item As KingJob In myKingJobs.Where(Function(x) x.ImportType = KingJobType.Creditor.GetDescription)
            CreditorJobCollection.Add(item)
        Next

        For Each item As KingJob In myKingJobs.Where(Function(x) x.ImportType = KingJobType.Debtor.GetDescription)
            DebtorJobCollection.Add(item)
        Next

        For Each item As KingJob In myKingJobs.Where(Function(x) x.ImportType = KingJobType.Ledger.GetDescription)
            LedgerJobCollection.Add(item)
        Next

        For Each item As KingJob In myKingJobs.Where(Function(x) x.ImportType = KingJobType.ProjectMutation.GetDescription)
            ProjectMutationJobCollection.Add(item)
        Next

    End Sub

#End Region

#Region "Gebruikers"

    ''' <summary>
    ''' Makes sure every user has a rights row for the given configuration, saving new ones, then
    ''' loads all rows for it into KingConfigUserRightCollection together with their approver group
    ''' and the shared group list.
    ''' </summary>
    Public Sub ReloadUserAccessCollection(ByVal KingConfigID As Integer)

        ' Used only as the receiver for the two GetUserAccessByKingConfigID calls.
        Dim _userrights As New KingConfigUserRight
        Dim userrights As List(Of KingConfigUserRight)

        Dim users As List(Of User)

        ' Every user gets a rights row for this configuration. Missing rows are created with all
        ' rights off and all last-invoice IDs at 0.
        userrights = _userrights.GetUserAccessByKingConfigID(KingConfigID)
        'get a list of all users
        users = User.GetUsers
        ' Example: three users and stored rows for two of them. One row is created and saved for
        ' the third user, so the second read below returns three rows.
        For Each Item In users
            'check if userID is in list

            Dim userright As KingConfigUserRight = userrights.FirstOrDefault(Function(x) x.UserID = Item.ID)

            ' Users are matched by UserID only. Rows for users that User.GetUsers no longer
            ' returns are not removed and still appear in the collection below.
            If userright Is Nothing Then
                Dim newuserright As New KingConfigUserRight
                newuserright.AccessAdministration = False
                newuserright.CreateNewCreditor = False
                newuserright.DeleteInvoices = False
                newuserright.KingConfigID = KingConfigID
                newuserright.LastInvoiceID = 0
                newuserright.LastSalesInvoiceID = 0
                newuserright.LastUBLInvoiceID = 0
                newuserright.LastUBLSalesInvoiceID = 0
                newuserright.OwnInvoicesOnly = False
                newuserright.SendToKing = False
                newuserright.UserID = Item.ID
                newuserright.ManageWorkflow = False
                newuserright.Workflowapprover = False
                newuserright.DeleteApproveInvoices = False
                newuserright.EditInvoiceApproverList = False
                ' Each new row is saved immediately, so opening a configuration already stores
                ' rows for users who had none.
                newuserright.SaveUserAccessForConfig(newuserright)
            End If
        Next

        'Populate collection
        KingConfigUserRightCollection.Clear()
        ' The rows are read again from the database so the collection includes those created
        ' above.
        For Each item In _userrights.GetUserAccessByKingConfigID(KingConfigID)
            ' The returned approver is dereferenced, so a record is expected for every row. Its
            ' group is copied onto the row.
            Dim _workflowapprover As WorkflowApprover = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(item.UserID, item.KingConfigID)
            item.WorkflowApproverApproverGroup = _workflowapprover.WorkflowApproverApproverGroup
            ' Every row shares this one group list instance.
            item.ApproverGroupCollection = ApproverGroupCollection
            ' Rows are added in the order the second database read returns them.
            KingConfigUserRightCollection.Add(item)
        Next
    End Sub


#End Region

#Region "Boekhoudpakket instellingen"

    ''' <summary>
    ''' Fills the job-info dialog from the job with this number and type, looked up with the given
    ''' connection string, and shows it. When no job is found, no dialog opens.
    ''' </summary>
    Public Function ShowJobConfiguration(ByVal JobNumber As String, ByVal JobType As SELVINIA.Enums.Enums.KingJobType, ByVal ConnectionString As String) As Object
        Dim _kingjob As KingJob = KingDatabase.GetKingJobByJobNumber(JobNumber, JobType, ConnectionString)
        If Not _kingjob Is Nothing Then
            KingJobInfoDialogViewModel.JobDescription = _kingjob.Description
            ' The placeholders in the job file names are filled in; Replace is case-sensitive.
            ' Example: "<admin>_<job_nummer>.log" with administration ABC and job 12 becomes
            ' "ABC_12.log". The view's current item must be set.
            KingJobInfoDialogViewModel.ErrorFilename = _kingjob.ErrorFilename.Replace("<admin>", (CType(KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode)).Replace("<job_nummer>", JobNumber)
            KingJobInfoDialogViewModel.Filename = _kingjob.Filename.Replace("<admin>", (CType(KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode)).Replace("<job_nummer>", JobNumber)
            ' ImportType, Jobnumber and MakeJoblog are copied as stored, without placeholder
            ' replacement.
            KingJobInfoDialogViewModel.ImportType = _kingjob.ImportType
            KingJobInfoDialogViewModel.Jobnumber = _kingjob.Jobnumber
            KingJobInfoDialogViewModel.LogFilename = _kingjob.LogFilename.Replace("<admin>", (CType(KingConfigCollectionView.View.CurrentItem, KingConfig).AdministratieCode)).Replace("<job_nummer>", JobNumber)
            KingJobInfoDialogViewModel.MakeJoblog = _kingjob.MakeJoblog

            ' The main window is brought to the front before the dialog opens.
            Application.Current.MainWindow.Activate()
            Application.Current.MainWindow.Focus()


            ' The dialog's result is ignored; its title shows the job number in quotes.
            DialogServiceExtensions.ShowDialog(DialogService_KingJob, Me.KingJobInfoDialogViewModel.DialogCommands, String.Format("King Job ""{0}"" gegevens", JobNumber), Me.KingJobInfoDialogViewModel)

        End If

        ' Always returns True, also when no job was found and no dialog was shown.
        Return True
    End Function

    ''' <summary>
    ''' DialogService allowing showing a dialog.
    ''' </summary>
    Private ReadOnly Property DialogService_KingJob() As IDialogService
        Get
            ' The key "KingJobInfo" must match the key of a registered IDialogService.
            Return Me.GetService(Of IDialogService)("KingJobInfo")
        End Get
    End Property

    ''' <summary>
    ''' Created once in the constructor; ShowJobConfiguration overwrites the fields it shows before
    ''' every dialog, so nothing from an earlier job stays visible in them.
    ''' </summary>
    Protected Property KingJobInfoDialogViewModel As KingJobInfoDialogViewModel

#End Region


End Class

End Namespace
