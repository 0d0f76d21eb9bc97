Imports DevExpress.Mvvm
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports System.ServiceModel
Imports System.Text
Imports System.Security.Cryptography
Imports System.Windows
Imports SELVINIA.Common
Imports SELVINIA.Views.Models

''' <summary>
''' Validates and saves an edited user record, together with its per-configuration rights and
''' workflow approver entries, after optional confirmation prompts, and lets the user re-enter a
''' password through a dialog. SaveUserConfig runs its checks in a fixed order: save confirmation,
''' required fields, validity of the rights, then a username change. When a check fails, it hides
''' any splash screen so the message box is visible and returns False. When an existing user is
''' renamed, it calls EditPassword, which hashes the dialog's entry into the user's Password and
''' updates ConfigFeedback.UsernameAtGridLoad. The two methods share state through the
''' ConfigFeedback and UserSingleton singletons, and EditPassword reads the entered password back
''' from UserSingleton after the dialog closes.
''' </summary>
Public Class SaveUserConfiguration
 Inherits NavigationViewModelBase


 ''' <summary>
 ''' Returns True when the user declines to save or the save completes, and False when validation
 ''' fails or the required password re-entry does not produce a new password. For example, answering
 ''' No to the first prompt clears the edited flag and returns True without writing anything.
 ''' </summary>
 Public Shared Function SaveUserConfig(ByVal asktosave As Boolean, ByVal SaveUserConfiguration As SELVINIA.Common.Model.User, ByVal MessageBoxService As IMessageBoxService, ByVal SplashScreenservice As ISplashScreenService, ByRef DialogService_EditPassword As IDialogService) As Boolean
     If asktosave = True Then
         If Not SplashScreenservice Is Nothing Then
             SplashScreenservice.HideSplashScreen()
         End If

         Dim response As MessageBoxResult = MessageBoxService.Show("Er zijn wijzigingen gemaakt in de configuratie van deze gebruiker," + vbCrLf + "wilt u deze wijzigingen opslaan?", "Wijzigingen opslaan?",
                             MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)
         ' Declining counts as handled: clearing the edited flag stops callers from prompting
         ' again, and True lets the caller continue.
         If Not response = MessageBoxResult.Yes Then
             ConfigFeedback.Instance.HasUserConfigBeenEdited = False
             Return True
         End If
     End If

     ' Required fields are checked only when the user record itself is dirty, so a record that is
     ' not dirty skips this check even if IsUserValid is False.
     If SaveUserConfiguration.isDirty = True AndAlso SaveUserConfiguration.IsUserValid = False Then

         If Not SplashScreenservice Is Nothing Then
             SplashScreenservice.HideSplashScreen()
         End If

         MessageBoxService.Show("Niet alle verplichte velden zijn ingevuld.", "Wijzigingen kunnen niet worden opgeslagen",
                                MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
         Return False
     End If
     ' A single right that fails IsKingConfigUserRightValid blocks the whole save; the message
     ' says that a characteristic is required for users with workflow rights.
     If Not SaveUserConfiguration.UserConfigRightsCollection.Where(Function(x) Not x.IsKingConfigUserRightValid).Count = 0 Then

         If Not SplashScreenservice Is Nothing Then
             SplashScreenservice.HideSplashScreen()
         End If

         MessageBoxService.Show("Een kenmerk is verplicht voor gebruikers met workflow rechten.", "Wijzigingen kunnen niet worden opgeslagen",
                                MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
         Return False
     End If
     ' Renaming a user that is already stored (ID not 0) forces password re-entry, because the
     ' stored hash is built from the password followed by the username.
     If SaveUserConfiguration.UserName <> ConfigFeedback.Instance.UsernameAtGridLoad And SaveUserConfiguration.ID <> 0 Then
         Dim resp = MessageBoxService.Show("De gebruikersnaam is gewijzigd, hierom moet u opnieuw het" + vbCrLf + "wachtwoord voor deze gebruiker invoeren. Wilt u dit nu doen?",
                                           "Gebruikersnaam gewijzigd", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)

         If resp = MessageBoxResult.Yes Then
             ' Keeping the old value shows whether the dialog actually produced a new hash. A
             ' cancelled dialog or an empty entry leaves Password unchanged, so the save is
             ' abandoned.
             Dim previousPassword As String = SaveUserConfiguration.Password
             EditPassword(True, SaveUserConfiguration, MessageBoxService, DialogService_EditPassword)
             If String.IsNullOrWhiteSpace(SaveUserConfiguration.Password) OrElse SaveUserConfiguration.Password = previousPassword Then
                 Return False
             End If
         Else
             Return False
         End If
     End If
     Dim ID As Int64
     ' For a new user (ID 0), the plain password is replaced by the Base64 text of a SHA1 hash
     ' over the UTF-8 bytes of the password followed by the username, the same scheme EditPassword
     ' uses. For example, password "abc" and username "jan" hash the string "abcjan". Existing
     ' users are saved with Password as it stands, which EditPassword has already hashed if it was
     ' changed.
     If SaveUserConfiguration.ID = 0 Then
         Dim buffer = SaveUserConfiguration.Password & SaveUserConfiguration.UserName

         Dim hashtype As HashAlgorithm = New SHA1CryptoServiceProvider
         Dim bytesrepresentation = System.Text.Encoding.UTF8.GetBytes(buffer)
         Dim hashedBytes = hashtype.ComputeHash(bytesrepresentation)
         hashtype.Clear()
         SaveUserConfiguration.Password = Convert.ToBase64String(hashedBytes)
         ID = User.SaveUser(SaveUserConfiguration, True)
     Else
         ID = User.SaveUser(SaveUserConfiguration, True)
     End If

     ' Each right is saved, then mirrored into a WorkflowApprover row looked up by user ID and
     ' KingConfigID. An existing row is updated; otherwise a new one is created. Rights with
     ' UserID 0 first receive the ID returned by SaveUser.
     For Each kingconfigright In SaveUserConfiguration.UserConfigRightsCollection
         If kingconfigright.UserID = 0 Then
             kingconfigright.UserID = ID
         End If

         kingconfigright.SaveUserAccessForConfig(kingconfigright)

         Dim existingApprover = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(ID, kingconfigright.KingConfigID)

         If Not existingApprover Is Nothing Then
             existingApprover.WorkflowApproverName = SaveUserConfiguration.UserName
             existingApprover.WorkflowApproverApproverGroup = kingconfigright.WorkflowApproverApproverGroup
             existingApprover.WorkflowApproverEmail = SaveUserConfiguration.UserEmail
             existingApprover.KingConfigID = kingconfigright.KingConfigID
             existingApprover.UserID = kingconfigright.UserID
             existingApprover.ApproverGUID = SaveUserConfiguration.AzureADAccount
             ' The approver is active only when the user is a workflow user and the right's
             ' nullable Workflowapprover holds True; a null value counts as inactive.
             If SaveUserConfiguration.WorkflowUser = False Then
                 existingApprover.isActive = False
             Else
                 If kingconfigright.Workflowapprover.HasValue Then
                     existingApprover.isActive = kingconfigright.Workflowapprover.Value
                 Else
                     existingApprover.isActive = False
                 End If

             End If

             existingApprover.UpdateWorkflowApprover(existingApprover)
         Else
             ' Uses the same field mapping and the same activity rule as the update branch above,
             ' then inserts a new row.
             Dim neworkflowapprover As New WorkflowApprover
             neworkflowapprover.WorkflowApproverName = SaveUserConfiguration.UserName
             neworkflowapprover.WorkflowApproverApproverGroup = kingconfigright.WorkflowApproverApproverGroup
             neworkflowapprover.WorkflowApproverEmail = SaveUserConfiguration.UserEmail
             neworkflowapprover.KingConfigID = kingconfigright.KingConfigID
             neworkflowapprover.UserID = kingconfigright.UserID
             neworkflowapprover.ApproverGUID = SaveUserConfiguration.AzureADAccount
             If SaveUserConfiguration.WorkflowUser = False Then
                 neworkflowapprover.isActive = False
             Else
                 If kingconfigright.Workflowapprover.HasValue Then
                     neworkflowapprover.isActive = kingconfigright.Workflowapprover.Value
                 Else
                     neworkflowapprover.isActive = False
                 End If

             End If
             neworkflowapprover.SaveWorkflowApprover(neworkflowapprover)
         End If

     Next kingconfigright

     ' Editing your own account, when either the user or its rights collection is dirty, sets the
     ' re-login flag. The exception is a logged-in user named exactly "Beheer", for whom the flag
     ' is cleared.
     If SaveUserConfiguration.ID = LoggedInUser.Instance.UserID AndAlso (SaveUserConfiguration.isDirty Or SaveUserConfiguration.UserConfigRightsCollection.isDirty) AndAlso Not LoggedInUser.Instance.UserName = "Beheer" Then
         ConfigFeedback.Instance.UserNeedsToLoginAgain = True

     Else
         ConfigFeedback.Instance.UserNeedsToLoginAgain = False
     End If
     ConfigFeedback.Instance.HasUserConfigBeenEdited = False
     Return True


 End Function

 ''' <summary>
 ''' Holds the view model of the most recently opened password dialog; each EditPassword call
 ''' replaces it.
 ''' </summary>
 Public Shared Property PasswordDialogViewModel As Factuur2King20.ViewModel.PasswordDialogViewModel

 ''' <summary>
 ''' Shows the password dialog for the given user and, on OK with a non-empty entry, writes the hash
 ''' into the user's Password without saving it. savingrequired only chooses which confirmation
 ''' message appears, and nothing happens for a null user.
 ''' </summary>
 Public Shared Sub EditPassword(savingrequired As Boolean, ByVal SaveUserConfiguration As SELVINIA.Common.Model.User, MessageBoxService As IMessageBoxService, ByRef DialogService_EditPassword As IDialogService)
     If Not SaveUserConfiguration Is Nothing Then
         PasswordDialogViewModel = New Factuur2King20.ViewModel.PasswordDialogViewModel

         Dim placeholderPassword As String = ""
         placeholderPassword = SaveUserConfiguration.Password
         'reset existing password of user
         UserSingleton.Instance.Password = ""
         ' The dialog exchanges its values through UserSingleton. The password is cleared first so
         ' that a value that was never entered reads as empty afterwards, and the username is set
         ' so the hash uses the current, possibly renamed, name.
         UserSingleton.Instance.UserName = SaveUserConfiguration.UserName

         Dim result As UICommand = DialogService_EditPassword.ShowDialog(PasswordDialogViewModel.DialogCommands,
                                                                               "Wijzig gebruikerswachtwoord", PasswordDialogViewModel)

         ' Only a command captioned "OK" applies a change; closing the dialog any other way leaves
         ' the user untouched.
         If result.Caption.ToString = "OK" Then
             ' An empty password after OK is reported as the two entries not matching, and
             ' Password keeps its previous value.
             If UserSingleton.Instance.Password <> "" Then
                 Dim buffer = UserSingleton.Instance.Password & UserSingleton.Instance.UserName
                 Dim hashtype As HashAlgorithm = New SHA1CryptoServiceProvider
                 Dim bytesrepresentation = System.Text.Encoding.UTF8.GetBytes(buffer)
                 Dim hashedBytes = hashtype.ComputeHash(bytesrepresentation)
                 hashtype.Clear()
                 SaveUserConfiguration.Password = Convert.ToBase64String(hashedBytes)
                 If savingrequired = True Then
                     MessageBoxService.Show(String.Format("Het wachtwoord voor gebruiker {0} is gewijzigd",
                                                          UserSingleton.Instance.UserName), "Wachtwoord gewijzigd", MessageBoxButton.OK, MessageBoxImage.Information)
                 Else
                     MessageBoxService.Show(String.Format("Het wachtwoord voor gebruiker {0} is gewijzigd," + vbCrLf + "maar wordt pas doorgevoerd als de gebruiker wordt opgeslagen",
                                                              UserSingleton.Instance.UserName), "Wachtwoord gewijzigd", MessageBoxButton.OK, MessageBoxImage.Information)
                 End If

                 ' Moving UsernameAtGridLoad to the new name stops SaveUserConfig from asking for
                 ' password re-entry again for the same rename.
                 If SaveUserConfiguration.UserName <> ConfigFeedback.Instance.UsernameAtGridLoad Then
                     ConfigFeedback.Instance.UsernameAtGridLoad = SaveUserConfiguration.UserName
                 End If
             Else
                 MessageBoxService.Show("De ingevoerde wachtwoorden komen niet overeen", "Wachtwoord niet gewijzigd", MessageBoxButton.OK, MessageBoxImage.Error)
             End If
         End If
     End If
 End Sub

End Class
