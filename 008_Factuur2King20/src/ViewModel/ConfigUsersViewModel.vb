' Loads users, administration configs and active ODBC connections into observable collections for
' a user-configuration screen, and lets one user at a time be edited, created, saved or deleted.
' The constructor reads the ODBC connections first and, only when there are some, loads the admin
' configs and links them to those connections. It then fills the user list. Editing puts a single
' user in EditUserCollection, and the password and save actions read that user back as the view's
' current item. The ItemPropertyChanged handlers use UserIsEditing to decide whether a change
' counts as a user edit that must be reported to ConfigFeedback, and they also enforce the
' workflow-approver limit.
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports System.ComponentModel
Imports DevExpress.Mvvm
Imports SELVINIA.Common.Model
Imports System.Windows.Data
Imports System.Windows
Imports DevExpress.Mvvm.Native
Imports DevExpress.Mvvm.UI
Imports DevExpress.Utils
Imports System.Windows.Controls
Imports System.Security.Permissions
Imports DevExpress.Mvvm.DataAnnotations
Imports System.IO.Compression
Imports Microsoft.ApplicationInsights
Imports DevExpress.Mvvm.POCO
Imports System.Windows.Input
Imports System.Timers
Imports SELVINIA.Helpers
Imports SELVINIA.King

Namespace ViewModel
Public Class ConfigUsersViewModel
    Inherits DevExpress.Mvvm.NavigationViewModelBase

    ''' <summary>
    ''' Used only to call GetActiveAdminKingConfigs(0). The configs it returns are copied into
    ''' KingConfigCollection.
    ''' </summary>
    Dim _KingConfig As New KingConfig

    ''' <summary>
    ''' Admin configs loaded by GetActiveAdminKingConfigs. The rights reload, the per-user config
    ''' lists and the ODBC matching all read this collection, so it must be loaded before they run.
    ''' </summary>
    Public WithEvents KingConfigCollection As New FullyObservableCollection(Of KingConfig)
    Public Property KingConfigCollectionView As CollectionViewSource

    Public WithEvents KingODBCCollection As New FullyObservableCollection(Of ODBC)
    Public Property KingODBCCollectionView As CollectionViewSource

    ''' <summary>
    ''' Rights rows for one config across all users, filled by ReloadUserAccessCollection.
    ''' </summary>
    Public WithEvents KingConfigUserRightCollection As New FullyObservableCollection(Of KingConfigUserRight)


    Public Sub New()

        ' The count check below relies on KingODBCCollection holding the connections after this
        ' call. KingConfigCollection is loaded only through MatchKingConfigsToODBC, so with no
        ' ODBC entries it stays empty until CreateNewUser reloads it.
        GetActiveODBCConnections()

        If Not KingODBCCollection Is Nothing Then
            If KingODBCCollection.Count > 0 Then
                MatchKingConfigsToODBC()
            End If
        End If

        ReloadUsersList()

    End Sub

    ''' <summary>
    ''' Resolved through the DevExpress service container. Dialogs below are looked up by the keys
    ''' "NewApproverGroup" and "EditPassword".
    ''' </summary>
    Friend ReadOnly Property MessageBoxService() As IMessageBoxService
        Get
            Return Me.GetService(Of IMessageBoxService)()
        End Get
    End Property

    Private ReadOnly Property DialogService_NewApproverGroup() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)("NewApproverGroup")
        End Get
    End Property

    Private ReadOnly Property DialogService_EditPassword() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)("EditPassword")
        End Get
    End Property

    ''' <summary>
    ''' True when the current AppDomain's friendly name contains "DefaultDomain". Most actions below
    ''' do nothing in that case, so no services or database calls are used.
    ''' </summary>
    Public Shared ReadOnly Property IsDesignMode As Boolean
        Get
            Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
        End Get
    End Property

#Region "Users"

    Public WithEvents UserCollection As New FullyObservableCollection(Of User)
    Public Property UserCollectionView As CollectionViewSource
    ''' <summary>
    ''' Rights rows of the user being edited or created. The edited User gets this same instance, so
    ''' changes made through the user raise UserConfigRightsCollection_ItemPropertyChanged.
    ''' </summary>
    Public WithEvents UserConfigRightsCollection As New FullyObservableCollection(Of KingConfigUserRight)
    Public Property UserConfigRightsCollectionView As CollectionViewSource


    Private _selectedUserItem As User
    Public Property SelectedUserItem() As User
        Get
            Return Me._selectedUserItem
        End Get
        Set(value As User)
            ' SetProperty raises change notification only when the value actually differs.
            Me.SetProperty(Of User)(Me._selectedUserItem, value, Function() Me.SelectedUserItem)
        End Set
    End Property

    ''' <summary>
    ''' UserIsEditing gates the ItemPropertyChanged handlers. It is switched off while code fills or
    ''' resets values, so those writes are not treated as user edits.
    ''' </summary>
    Public Property UserNameChanged As String
    Public Property UserIsEditing As Boolean

    ''' <summary>
    ''' Rebuilds UserCollection in place instead of replacing it, so the WithEvents handler stays
    ''' attached. The existing CollectionViewSource is reused when present.
    ''' </summary>
    Public Sub ReloadUsersList()

        UserCollection.Clear()

        For Each userEntry As User In User.GetUsers()

            UserCollection.Add(userEntry)

        Next

        If UserCollectionView Is Nothing Then
            Dim collection As New CollectionViewSource
            collection.Source = UserCollection
            UserCollectionView = collection
        Else
            UserCollectionView.Source = UserCollection
        End If

    End Sub


    ''' <summary>
    ''' This methods makes sure that admin configs are added in King_Configs table. 
    ''' Furthermore a connection between King_ODBC and King_Configs configs is made.
    ''' </summary>
    Public Sub MatchKingConfigsToODBC()
        ' Loads KingConfigCollection fresh so that configs created in earlier calls are found by
        ' the match below.
        GetActiveAdminKingConfigs()

        'Match Admin configs with ODBC
        For Each odbcItem As ODBC In KingODBCCollection

            Dim matchedConfig As KingConfig
            Dim admin As KingConfig

            ' The match ignores case and the first match wins. For example, an ODBC admin "ABC"
            ' matches a config with AdministratieCode "abc".
            matchedConfig = KingConfigCollection.Where(Function(x) x.AdministratieCode.ToLower = odbcItem.AdminName.ToLower).Select(Function(config) config).FirstOrDefault
            If Not matchedConfig Is Nothing Then
                ' A UseCustomConfig of Nothing counts as False. IsActivated is always the opposite of
                ' UseCustomConfig.
                If matchedConfig.UseCustomConfig.GetValueOrDefault() Then
                    'admin is based on own config. In case default is switched return it to default
                    odbcItem.IsActivated = False
                    odbcItem.useCustomConfiguration = matchedConfig.UseCustomConfig
                    odbcItem.IsEnabled = matchedConfig.IsEnabled
                Else
                    odbcItem.IsActivated = True
                    odbcItem.useCustomConfiguration = matchedConfig.UseCustomConfig
                    odbcItem.IsEnabled = matchedConfig.IsEnabled
                End If
                ' Links the connection to its config so later lookups can use the ID instead of
                ' the name.
                odbcItem.ConfigurationID = matchedConfig.ID
            Else
                admin = New KingConfig
                ' An ODBC admin with no config gets a new default config, created with first
                ' argument 0. That config is not added to KingConfigCollection here, so it appears
                ' there only after GetActiveAdminKingConfigs runs again.
                admin = admin.CreateAdminConfiguration(0, odbcItem.AdminName)
                odbcItem.ConfigurationID = admin.ID
                odbcItem.IsActivated = True
                odbcItem.IsEnabled = True
                odbcItem.useCustomConfiguration = False
            End If

        Next


    End Sub


    Public Sub GetActiveODBCConnections()

        Dim collection As New CollectionViewSource

        ' KingODBCCollection is passed to the helper, and whatever it returns becomes the view
        ' source. A new CollectionViewSource is created on every call.
        collection.Source = ODBCConnections.GetODBCCollection(KingODBCCollection)
        KingODBCCollectionView = collection

    End Sub


    Public Sub GetActiveAdminKingConfigs()

        ' Cleared and refilled rather than replaced, keeping the WithEvents binding and any view
        ' that already points at this collection.
        KingConfigCollection.Clear()

        For Each adminkingconfig As KingConfig In _KingConfig.GetActiveAdminKingConfigs(0)

            KingConfigCollection.Add(adminkingconfig)

        Next


        If KingConfigCollectionView Is Nothing Then
            Dim collection As New CollectionViewSource
            collection.Source = KingConfigCollection
            KingConfigCollectionView = collection
        Else
            KingConfigCollectionView.Source = KingConfigCollection
        End If

    End Sub

    Private _EditUserAccessCommand As ICommand
    Public ReadOnly Property EditUserAccessCommand As ICommand
        Get
            If _EditUserAccessCommand Is Nothing Then
                ' Created lazily on first access, then the same command instance is returned each
                ' time.
                _EditUserAccessCommand = New DelegateCommand(AddressOf EditUserAccessCommand_Execute)
            End If
            Return _EditUserAccessCommand
        End Get
    End Property

    ''' <summary>
    ''' Shared field that keeps the user's name as it was when editing started. Every change handler
    ''' copies it to ConfigFeedback, so the name before any rename stays available there.
    ''' </summary>
    Private Shared UsernameAtGridLoad As String = ""

    Public WithEvents ApproverGroupCollection As New FullyObservableCollection(Of WorkflowApproverGroup)

    Public Property EditUserCollectionView As CollectionViewSource
    Public WithEvents EditUserCollection As New FullyObservableCollection(Of User)

    ''' <summary>
    ''' Prepares SelectedUserItem for editing. It resets the feedback flags, rebuilds the approver
    ''' group list with a blank first entry, reloads the user's rights, and places the user alone in
    ''' EditUserCollection. Nothing is loaded for a user with ID 0 or when no user is selected.
    ''' </summary>
    Private Sub EditUserAccessCommand_Execute()

        ' Off while the user's fields and collections are filled, so that setup does not mark the
        ' user dirty or report an edit. It is switched back on at the end.
        UserIsEditing = False
        ConfigFeedback.Instance.UserNeedsToLoginAgain = False

        If Not IsDesignMode Then

            If Not SelectedUserItem Is Nothing Then

                If SelectedUserItem.ID <> 0 Then

                    UsernameAtGridLoad = SelectedUserItem.UserName

                    ConfigFeedback.Instance.UsernameAtGridLoad = SelectedUserItem.UserName
                    SelectedUserItem.isDirty = False
                    ApproverGroupCollection.Clear()

                    ' ID 0 with an empty name serves as the "no group" choice at the top of the
                    ' list.
                    Dim blankItem As New WorkflowApproverGroup() With {.ID = 0, .Name = ""}
                    ApproverGroupCollection.Add(blankItem)

                    For Each item As WorkflowApproverGroup In WorkflowApproverGroup.GetWorkflowApproverGroups()
                        ApproverGroupCollection.Add(item)
                    Next

                    ' Must run after ApproverGroupCollection is rebuilt, because each loaded
                    ' rights row is given that collection.
                    ReloadUserConfigRightsCollection(SelectedUserItem.ID)
                    SelectedUserItem.UserConfigRightsCollection = UserConfigRightsCollection

                    EditUserCollection.Clear()
                    ' A copy is made so the blank entry inserted at index 0 goes into this user's
                    ' list only, not into the shared KingConfigCollection.
                    Dim userKingConfigs As New FullyObservableCollection(Of KingConfig)
                    For Each config As KingConfig In KingConfigCollection
                        userKingConfigs.Add(config)
                    Next
                    SelectedUserItem.KingConfigCollection = userKingConfigs
                    SelectedUserItem.KingConfigCollection.Insert(0, (New KingConfig With {.AdministratieCode = ""}))
                    EditUserCollection.Add(SelectedUserItem)

                    If EditUserCollectionView Is Nothing Then
                        Dim collection As New CollectionViewSource
                        collection.Source = EditUserCollection
                        EditUserCollectionView = collection
                    Else
                        EditUserCollectionView.Source = EditUserCollection
                    End If

                    ' Makes the edited user the view's CurrentItem. EditPasswordCommand_Execute
                    ' and SaveUserConfig read that item.
                    EditUserCollectionView.View.MoveCurrentToFirst()

                End If

            End If

        End If

        ' Set even when nothing was loaded above, including in design mode.
        UserIsEditing = True
        
    End Sub

    Private _EditPasswordCommand As ICommand
    Public ReadOnly Property EditPasswordCommand As ICommand
        Get
            If _EditPasswordCommand Is Nothing Then
                _EditPasswordCommand = New DelegateCommand(AddressOf EditPasswordCommand_Execute)
            End If
            Return _EditPasswordCommand
        End Get
    End Property

    Private Sub EditPasswordCommand_Execute()

        Dim editCurrentUser As Boolean = False

        ' Reads the user placed in EditUserCollection by the edit or create methods. The view must
        ' already exist, so one of those methods has to run first.
        Dim currentUser As User = EditUserCollectionView.View.CurrentItem

        SaveUserConfiguration.EditPassword(editCurrentUser, currentUser, MessageBoxService, DialogService_EditPassword)

    End Sub

    ''' <summary>
    ''' Builds an unsaved user with ID 0, default rights for every admin config and its own config
    ''' list with a blank first entry, then puts it in EditUserCollection as the current item.
    ''' Unlike the edit path, nothing is written to the store here.
    ''' </summary>
    Public Sub CreateNewUser()

        If Not IsDesignMode Then

            UserConfigRightsCollection.Clear()
            ' Starts clean, so only later user changes mark the rights as modified.
            UserConfigRightsCollection.isDirty = False

            ApproverGroupCollection.Clear()
            Dim blankItem As New WorkflowApproverGroup() With {.ID = 0, .Name = ""}
            ApproverGroupCollection.Add(blankItem)

            For Each item As WorkflowApproverGroup In WorkflowApproverGroup.GetWorkflowApproverGroups()
                ApproverGroupCollection.Add(item)
            Next

            ' Reloaded here because the constructor may have skipped loading configs when there
            ' were no ODBC connections.
            GetActiveAdminKingConfigs()

            For Each adminkingconfig As KingConfig In KingConfigCollection

                Dim userConfigRight As KingConfigUserRight
                userConfigRight = New KingConfigUserRight

                userConfigRight.AccessAdministration = False
                userConfigRight.CreateNewCreditor = False
                userConfigRight.DeleteInvoices = False
                userConfigRight.KingConfigID = CInt(adminkingconfig.ID)
                userConfigRight.LastInvoiceID = 0
                userConfigRight.LastSalesInvoiceID = 0
                userConfigRight.LastUBLInvoiceID = 0
                userConfigRight.LastUBLSalesInvoiceID = 0
                userConfigRight.OwnInvoicesOnly = False
                userConfigRight.SendToKing = False
                userConfigRight.Workflowapprover = False
                userConfigRight.EditInvoiceApproverList = False
                userConfigRight.DeleteApproveInvoices = False
                userConfigRight.ManageWorkflow = False
                ' Looks up the approver group stored for user ID 0 and this config.
                userConfigRight.WorkflowApproverApproverGroup = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(0, CInt(adminkingconfig.ID)).WorkflowApproverApproverGroup
                userConfigRight.UserID = 0
                ' Rights rows carry the config's AdministratieCode in UserName.
                ' ReloadUserConfigRightsCollection relies on that when it filters rows.
                userConfigRight.UserName = adminkingconfig.AdministratieCode
                userConfigRight.ApproverGroupCollection = ApproverGroupCollection
                userConfigRight.UploadInvoicesViaPortal = False

                UserConfigRightsCollection.Add(userConfigRight)

            Next

            ' isDirty is True from the start, because a new user always needs saving.
            Dim NewCollectionItem As New User With {.ID = 0, .UserName = "", .Password = "", .UserEmail = "", .Admin = False, .Login = True, .WorkflowUser = False, .UserConfigRightsCollection = UserConfigRightsCollection, .isDirty = True,
                .AzureADAccount = "", .PortalCustomer = False}

            Dim newUserKingConfigs As New FullyObservableCollection(Of KingConfig)
            For Each config As KingConfig In KingConfigCollection
                newUserKingConfigs.Add(config)
            Next
            NewCollectionItem.KingConfigCollection = newUserKingConfigs

            NewCollectionItem.KingConfigCollection.Insert(0, (New KingConfig With {.AdministratieCode = ""}))

            EditUserCollection.Clear()
            EditUserCollection.Add(NewCollectionItem)

            If EditUserCollectionView Is Nothing Then
                Dim collection As New CollectionViewSource
                collection.Source = EditUserCollection
                EditUserCollectionView = collection
            Else
                EditUserCollectionView.Source = EditUserCollection
            End If
            EditUserCollectionView.View.MoveCurrentToFirst()

            UserIsEditing = True


        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation by name and deletes only on Yes. The list is reloaded after any
    ''' outcome, including design mode or no selection.
    ''' </summary>
    Public Sub DeleteUser()

        If Not IsDesignMode Then

            If Not SelectedUserItem Is Nothing Then

                Dim result As MessageBoxResult
                result = MessageBoxService.Show(String.Format("Weet u zeker dat u de gebruiker ""{0}"" wilt verwijderen?", SelectedUserItem.UserName), "Gebruiker verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question)
                If result = Windows.MessageBoxResult.Yes Then
                    User.DeleteUser(SelectedUserItem)
                End If

            End If

        End If

        ReloadUsersList()

    End Sub


    ''' <summary>
    ''' Makes sure every user has a rights row for the given config. Missing rows are saved with all
    ''' rights off, then all rows are read back from the store. For example, with three users and
    ''' rows for two, one default row is saved and three rows are loaded.
    ''' </summary>
    Public Sub ReloadUserAccessCollection(KingConfigID As Integer)

        Dim kingconfigright As New KingConfigUserRight

        Dim KingConfigAccessUsers As List(Of KingConfigUserRight)
        KingConfigAccessUsers = kingconfigright.GetUserAccessByKingConfigID(KingConfigID)

        Dim users As List(Of User)
        users = User.GetUsers()

        'Add missing user rights for available configs per user 
        For Each userItem In users

            ' The store is queried once before the loop. Users who get a row in this loop are not
            ' in that list, so each missing user is saved only once.
            If KingConfigAccessUsers.FirstOrDefault(Function(x) x.UserID = userItem.ID) Is Nothing Then

                Dim kingconfigrightENTRY As New KingConfigUserRight
                kingconfigrightENTRY.AccessAdministration = False
                kingconfigrightENTRY.CreateNewCreditor = False
                kingconfigrightENTRY.DeleteInvoices = False
                kingconfigrightENTRY.KingConfigID = KingConfigID
                kingconfigrightENTRY.LastInvoiceID = 0
                kingconfigrightENTRY.LastSalesInvoiceID = 0
                kingconfigrightENTRY.LastUBLInvoiceID = 0
                kingconfigrightENTRY.LastUBLSalesInvoiceID = 0
                kingconfigrightENTRY.OwnInvoicesOnly = False
                kingconfigrightENTRY.SendToKing = False
                kingconfigrightENTRY.UserID = userItem.ID
                kingconfigrightENTRY.ManageWorkflow = False
                kingconfigrightENTRY.Workflowapprover = False
                kingconfigrightENTRY.DeleteApproveInvoices = False
                kingconfigrightENTRY.EditInvoiceApproverList = False
                kingconfigrightENTRY.UploadInvoicesViaPortal = False

                ' Saves immediately, so defaults for missing users are persisted just by opening
                ' this view.
                kingconfigrightENTRY.SaveUserAccessForConfig(kingconfigrightENTRY)

            End If
        Next

        'Update the collection
        KingConfigUserRightCollection.Clear()
        ' Queried again so the rows saved above are included and carry whatever the store assigns
        ' them.
        For Each item As KingConfigUserRight In kingconfigright.GetUserAccessByKingConfigID(KingConfigID)
            item.WorkflowApproverApproverGroup = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(item.UserID, item.KingConfigID).WorkflowApproverApproverGroup
            item.ApproverGroupCollection = ApproverGroupCollection
            KingConfigUserRightCollection.Add(item)
        Next

    End Sub

    ''' <summary>
    ''' Same approach as ReloadUserAccessCollection, but per user. Each config in
    ''' KingConfigCollection gets a default row for this user when one is missing, and the rows are
    ''' then reloaded. KingConfigCollection must be loaded first, or no rows are added or kept.
    ''' </summary>
    Public Sub ReloadUserConfigRightsCollection(UserID As Long)

        Dim UserAccess As New KingConfigUserRight

        Dim UserConfigRightCollection = UserAccess.GetUserAccessByUserID(UserID)

        'Add missing user rights for available configs per user 
        For Each ConfigItem In KingConfigCollection
            ' Comparison is by config ID. With configs 5 and 7 and an existing row only for 5, a
            ' default row for 7 is saved.
            If UserConfigRightCollection.FirstOrDefault(Function(x) x.KingConfigID = ConfigItem.ID) Is Nothing Then
                Dim kingconfigrightENTRY As New KingConfigUserRight
                kingconfigrightENTRY.AccessAdministration = False
                kingconfigrightENTRY.CreateNewCreditor = False
                kingconfigrightENTRY.DeleteInvoices = False
                kingconfigrightENTRY.KingConfigID = CInt(ConfigItem.ID)
                kingconfigrightENTRY.LastInvoiceID = 0
                kingconfigrightENTRY.LastSalesInvoiceID = 0
                kingconfigrightENTRY.LastUBLInvoiceID = 0
                kingconfigrightENTRY.LastUBLSalesInvoiceID = 0
                kingconfigrightENTRY.OwnInvoicesOnly = False
                kingconfigrightENTRY.SendToKing = False
                kingconfigrightENTRY.UserID = UserID
                kingconfigrightENTRY.ManageWorkflow = False
                kingconfigrightENTRY.Workflowapprover = False
                kingconfigrightENTRY.DeleteApproveInvoices = False
                kingconfigrightENTRY.EditInvoiceApproverList = False
                kingconfigrightENTRY.UploadInvoicesViaPortal = False

                kingconfigrightENTRY.SaveUserAccessForConfig(kingconfigrightENTRY)
            End If
        Next

        'Update the collection
        UserConfigRightsCollection.Clear()
        UserConfigRightsCollection.isDirty = False

        ' Kept rows must have a UserName equal to some config's AdministratieCode. This comparison
        ' is case-sensitive, unlike the match in MatchKingConfigsToODBC.
        For Each item As KingConfigUserRight In UserAccess.GetUserAccessByUserID(UserID)
            'Verify existence of config to avoid adding admin config stamps that are deleted
            'but still existing in the database
            If KingConfigCollection.Where(Function(x) x.AdministratieCode = item.UserName).FirstOrDefault IsNot Nothing Then
                item.WorkflowApproverApproverGroup = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(UserID, item.KingConfigID).WorkflowApproverApproverGroup
                item.ApproverGroupCollection = ApproverGroupCollection
                UserConfigRightsCollection.Add(item)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Saves the current edited user through SaveUserConfiguration and returns its result. On
    ''' success the user list is reloaded so it shows stored values. asktosave is passed on
    ''' unchanged.
    ''' </summary>
    Public Function SaveUserConfig(asktosave As Boolean) As Boolean

        Dim saveResult As Boolean

        Dim currentUser As User = EditUserCollectionView.View.CurrentItem
        saveResult = SaveUserConfiguration.SaveUserConfig(asktosave, currentUser, MessageBoxService, Nothing, DialogService_EditPassword)

        If saveResult Then
            ReloadUsersList()
        End If

        Return saveResult

    End Function

    ''' <summary>
    ''' Handles property changes on users in the main list. While editing, the changed user is
    ''' marked dirty and reported to ConfigFeedback together with the name captured at edit start.
    ''' </summary>
    Private Sub UserCollection_ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Handles UserCollection.ItemPropertyChanged

        ' e.CollectionIndex points to the changed item in the collection that raised the event.
        Dim item As User = CType(sender, FullyObservableCollection(Of User))(e.CollectionIndex)

        If UserIsEditing Then

            item.isDirty = True

            ConfigFeedback.Instance.HasUserConfigBeenEdited = True
            ConfigFeedback.Instance.UsernameAtGridLoad = UsernameAtGridLoad
            ConfigFeedback.Instance.EditedUserConfiguration = item

        End If

    End Sub

    ''' <summary>
    ''' A change to any rights row marks the whole rights collection dirty. The owning user is found
    ''' by UserID in UserCollection and is reported, or Nothing when no listed user has that ID.
    ''' </summary>
    Private Sub UserConfigRightsCollection_ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Handles UserConfigRightsCollection.ItemPropertyChanged

        Dim userconfigright = CType(sender, FullyObservableCollection(Of KingConfigUserRight))(e.CollectionIndex)

        If UserIsEditing Then

            UserConfigRightsCollection.isDirty = True
            ConfigFeedback.Instance.HasUserConfigBeenEdited = True
            ConfigFeedback.Instance.UsernameAtGridLoad = UsernameAtGridLoad
            ConfigFeedback.Instance.EditedUserConfiguration = UserCollection.FirstOrDefault(Function(x) x.ID = userconfigright.UserID)

        End If
    End Sub

#End Region


    ''' <summary>
    ''' New ApproverGroup Dialog
    ''' </summary>
#Region "New ApproverGroup Dialog"

    ''' <summary>
    ''' Used only to call DeleteWorkflowApproverGroup by ID.
    ''' </summary>
    Private ReadOnly _WorkflowApproverGroup As New WorkflowApproverGroup

    Protected Property NewApproverGroupDialogViewModel As New NewApproverGroupDialogViewModel
    Public Property DialogCommands As List(Of UICommand)

    ''' <summary>
    ''' Shows the new-group dialog and stores a group only when the button caption is "Aanmaken",
    ''' the entered name in Tag is not blank, and no group with exactly that name is listed. Returns
    ''' the new group's ID. It returns 0 on cancel, blank input or a duplicate.
    ''' </summary>
    Public Function AddNewApproverGroup() As Long

        Dim approvergroupid As Long = 0

        ' Clears the value left from an earlier use of the shared dialog view model.
        NewApproverGroupDialogViewModel.Kenmerk = ""

        Dim dialogResult = DialogService_NewApproverGroup.ShowDialog(dialogCommands:=NewApproverGroupDialogViewModel.DialogCommands,
                                                                                        title:="Aanmaken nieuw kenmerk", viewModel:=NewApproverGroupDialogViewModel)
        If (Not dialogResult Is Nothing) Then
            If dialogResult.Caption.ToString = "Aanmaken" Then
                If Not String.IsNullOrWhiteSpace(dialogResult.Tag) Then

                    ' Exact, case-sensitive name comparison, so "Inkoop" and "inkoop" count as
                    ' different groups.
                    Dim existingApproverGroupEnties = ApproverGroupCollection.FirstOrDefault(Function(x) x.Name = CStr(dialogResult.Tag))

                    If existingApproverGroupEnties Is Nothing Then

                        Dim newApproverGroup As New WorkflowApproverGroup() With {.Name = dialogResult.Tag, .KingConfigID = 0}

                        ' Stored with KingConfigID 0, not tied to a specific config.
                        approvergroupid = WorkflowApproverGroup.AddWorkflowApproverGroupForKingConfigID(newApproverGroup).ID

                        'Clear the collection and update list
                        ApproverGroupCollection.Clear()
                        ' The list is rebuilt with the blank entry first, in the same order as in
                        ' EditUserAccessCommand_Execute, so the new group shows up for every row
                        ' that shares this collection.
                        ApproverGroupCollection.Add(New WorkflowApproverGroup() With {.ID = 0, .Name = ""})

                        For Each item As WorkflowApproverGroup In WorkflowApproverGroup.GetWorkflowApproverGroups
                            ApproverGroupCollection.Add(item)
                        Next

                    End If

                End If
            End If
        End If

        Return approvergroupid

    End Function

#End Region 'New ApproverGroup Dialog

#Region "Licensing"

    '''' <summary>
    '''' Maximum number of workflowusers is reached.
    '''' </summary>
    Public Function MaxWorkflowUsersReached(notifyuser As Boolean, AddNewUser As Boolean) As Boolean

        ' False is the result unless the limit check below returns True.
        MaxWorkflowUsersReached = False

        ' With the invoice portal license there is no limit.
        If SELVINIALicense.Instance.InvoicePortalLicense Then
            Return False
        End If

        'No aditional workflowuser is added
        Dim AddWorkflowUser As Integer = 0
        ' Adds one when the user being checked is not yet in UserCollection, so that user is
        ' counted too.
        If AddNewUser Then
            AddWorkflowUser = 1
        End If

        'Preselect default amount od workflowusers with freeware license
        Dim maxUsers As Integer = 2

        'For multiuser databases, check for maximum number of users on the network
        If SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU And SELVINIAVersion.Instance.DBType = Enums.DatabaseType.SQLServer Then

            ' Only multi-user SQL Server setups use the licensed number, and only when that value
            ' is set. Otherwise the limit stays 2.
            If Not Licensing.Instance.LicenseMaxUsers = Nothing Then
                maxUsers = Licensing.Instance.LicenseMaxUsers
            End If

        End If

        'If amount of workflowusers matches the maximum
        If UserCollection.Where(Function(x) x.WorkflowUser = True).Count + AddWorkflowUser > maxUsers Then
            ' Counts WorkflowUser flags in the loaded user list. With a limit of 2 and two flagged
            ' users, a new user makes 2 + 1 = 3 > 2, so the limit is reached.
            If notifyuser Then
                MessageBoxService.Show(String.Format("Het maximum aantal fiatteurs Is bereikt. Haal fiatteur rechten weg bij een andere gebruiker{0}of breid de Factuur2King licentie uit met extra gebruikers.", vbCrLf),
                                                        "Maximum aantal fiatteurs", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
            End If
            ' The flag is cleared with UserIsEditing off, so the write is not reported as an edit
            ' and does not trigger this check again. The edited user must be the view's current
            ' item.
            UserIsEditing = False
            CType(EditUserCollectionView.View.CurrentItem, User).WorkflowUser = False
            UserIsEditing = True
            Return True
        End If

    End Function


    ''' <summary>
    ''' Checks the limit only when WorkflowUser is switched on during editing. The current item is
    ''' the single user in EditUserCollection.
    ''' </summary>
    Private Sub EditUserCollection_ItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles EditUserCollection.ItemPropertyChanged

        If e.PropertyName = "WorkflowUser" Then
            If CType(EditUserCollectionView.View.CurrentItem, User).WorkflowUser And UserIsEditing Then

                'Check if new user has been saved before, this to prevent counting double by checking existing users which already have a workflowuser stamp
                If CType(EditUserCollectionView.View.CurrentItem, User).ID = 0 Then
                    ' A user with ID 0 is not in UserCollection yet, so it is counted as one
                    ' extra. A saved user already counts in that list when its flag is on, so it
                    ' adds nothing.
                    If MaxWorkflowUsersReached(True, True) Then
                        UserIsEditing = False
                        CType(EditUserCollectionView.View.CurrentItem, User).WorkflowUser = False
                        UserIsEditing = True
                    End If
                Else
                    If MaxWorkflowUsersReached(True, False) Then
                        UserIsEditing = False
                        CType(EditUserCollectionView.View.CurrentItem, User).WorkflowUser = False
                        UserIsEditing = True
                    End If
                End If

            End If
        End If

    End Sub

#End Region 'Licensing



#Region "WorkflowGroup"

    ''' <summary>
    ''' Asks with No as the default answer. After Yes, the group is deleted from the store by ID and
    ''' then removed from ApproverGroupCollection, so every rights row sharing that list no longer
    ''' offers it.
    ''' </summary>
    Public Sub DeleteWorkfowApproverGroup(deleteapprovergroup As WorkflowApproverGroup)

        If Not deleteapprovergroup Is Nothing Then

            Dim result As MessageBoxResult
            result = MessageBoxService.Show(String.Format("Weet u zeker dat u het kenmerk ""{0}"" definitief wilt verwijderen?", deleteapprovergroup.Name), "Kenmerk definitief verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
            If result = Windows.MessageBoxResult.Yes Then
                _WorkflowApproverGroup.DeleteWorkflowApproverGroup(deleteapprovergroup.ID)
                ApproverGroupCollection.Remove(deleteapprovergroup)
            End If

        End If

    End Sub

#End Region

End Class

End Namespace
