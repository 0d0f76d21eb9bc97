' Backs the license settings page: it shows license details read live from the Licensing singleton
' and edits the license server address, the extra functionality code and the invoice portal
' credentials. The displayed license properties compute their text in the getter on every read.
' Their setters exist mainly to raise PropertyChanged, so commands refresh the view simply by
' assigning to them. SetLicenseServerAddressCommand stores the editable settings in the registry
' in a fixed order, testing a new server address against the license service and reverting it on
' failure. The remaining commands install, refresh or check the license through the singleton and
' report the outcome in message boxes.
Imports DevExpress.Mvvm
Imports System.Windows
Imports System.Windows.Input
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports Factuur2King20.RegistrySettings
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Licensing

Namespace ViewModel
    Public Class ConfigLicenseViewModel
        Inherits NavigationViewModelBase
        Friend ReadOnly Property MessageBoxService As IMessageBoxService
            Get
                Return GetService(Of IMessageBoxService)()
            End Get
        End Property
        Dim _LicenseUserName As String
        ''' <summary>
        ''' The getter always reads the singleton; the backing field is only what SetProperty
        ''' compares against to decide whether to notify. The setter writes through to the singleton
        ''' first, so the value is stored even when no notification is raised.
        ''' </summary>
        Public Property LicenseUserName As String
            Get
                Dim licenseInfo = Licensing.Instance
                Return licenseInfo.LicenseUserName
            End Get
            Set(value As String)
                Dim licenseInfo = Licensing.Instance
                licenseInfo.LicenseUserName = value
                SetProperty(_LicenseUserName, value, Function() LicenseUserName)
            End Set
        End Property

        Dim _LicenseProductName As String
        ''' <summary>
        ''' Same write-through pattern as LicenseUserName.
        ''' </summary>
        Public Property LicenseProductName As String
            Get
                Dim licenseInfo = Licensing.Instance
                Return licenseInfo.LicenseProductName
            End Get
            Set(value As String)
                Dim licenseInfo = Licensing.Instance
                licenseInfo.LicenseProductName = value
                SetProperty(_LicenseProductName, value, Function() LicenseProductName)
            End Set
        End Property

        Public Property _LicenseExpiryDate As String

        ''' <summary>
        ''' The text is chosen in order. A non-SQL Server database with a valid license shows the
        ''' expiry date. Otherwise the wrong code or user name reason gives the no-license text, and
        ''' a date past expiry gives the expired text. Past that, MU with SQL Server shows the
        ''' expiry date and everything else the no-license text. Example: a non-SQL Server setup
        ''' with an invalid license expiring next year, for another reason, ends in the no-license
        ''' text.
        ''' </summary>
        Public Property LicenseExpiryDate As String
            Get
                Dim _licensing = Licensing.Instance
                If Not SELVINIAVersion.Instance.DBType = DatabaseType.SQLServer
                    If _licensing.isValid Then
                        Return "Uw licentie verloopt op " + _licensing.LicenseExpiryDate.ToString("dd-MM-yyyy")
                    End If
                End If
                If _licensing.isInvalidReason = "licentiecode en/of gebruikersnaam niet juist ingevoerd" Then
                    Return "Geen geldige licentie"
                Else
                    ' Only today's date, without the time of day, is compared with the expiry
                    ' date.
                    If CDate(Date.Now.ToString("dd-MM-yyyy")) > _licensing.LicenseExpiryDate Then
                        Return "Uw licentie is verlopen op " + _licensing.LicenseExpiryDate.ToString("dd-MM-yyyy")
                    Else
                        If SELVINIAVersion.Instance.Type = SELVINIAType.MU And SELVINIAVersion.Instance.DBType = DatabaseType.SQLServer
                            Return "Uw licentie verloopt op " + _licensing.LicenseExpiryDate.ToString("dd-MM-yyyy")
                        Else
                            Return "Geen geldige licentie"
                        End If
                    End If
                End If
            End Get
            Set(value As String)
                ' The assigned value is ignored; assigning anything only raises PropertyChanged,
                ' so a bound view reads the getter again.
                RaisePropertyChanged("LicenseExpiryDate")
            End Set
        End Property

        Public Property _LicenseMaxUsers As String

        Public Property LicenseMaxUsers As String
            Get
                Dim _licensing = Licensing.Instance
                ' Example: a license with 5 users shows "Uw licentie bevat 5 gelijktijdige
                ' gebruikers".
                Return String.Format("Uw licentie bevat {0} gelijktijdige gebruikers", _licensing.LicenseMaxUsers)
            End Get
            Set(value As String)
                ' As with LicenseExpiryDate, the value is discarded and only a notification is
                ' raised.
                RaisePropertyChanged("LicenseMaxUsers")
            End Set
        End Property

        Dim _LicenseServerAddress As String
        Public Property LicenseServerAddress As String
            Get
                Return _LicenseServerAddress
            End Get
            Set(value As String)
                SetProperty(_LicenseServerAddress, value, Function() LicenseServerAddress)
            End Set
        End Property

        Dim _ExtraFunctionalityCode As String
        Public Property ExtraFunctionalityCode As String
            Get
                Return _ExtraFunctionalityCode
            End Get
            Set(value As String)
                SetProperty(_ExtraFunctionalityCode, value, Function() ExtraFunctionalityCode)
            End Set
        End Property

        Dim _InvoicePortalUser As String
        Public Property InvoicePortalUser As String
            Get
                Return _InvoicePortalUser
            End Get
            Set(value As String)
                ' Surrounding spaces are trimmed from real input, so " user1 " becomes "user1";
                ' Nothing, empty or whitespace-only input is stored unchanged.
                If Not String.IsNullOrWhiteSpace(value) Then
                    value = value.Trim
                End If
                SetProperty(_InvoicePortalUser, value, Function() InvoicePortalUser)
            End Set
        End Property

        Dim _InvoicePortalPassword As String
        Public Property InvoicePortalPassword As String
            Get
                Return _InvoicePortalPassword
            End Get
            Set(value As String)
                SetProperty(_InvoicePortalPassword, value, Function() InvoicePortalPassword)
            End Set
        End Property

        Private _SetLicenseServerAddressCommand As ICommand
        Public ReadOnly Property SetLicenseServerAddressCommand() As ICommand
            Get
                If _SetLicenseServerAddressCommand Is Nothing Then _SetLicenseServerAddressCommand = New DelegateCommand(AddressOf SetLicenseServerAddressCommand_Execute)
                Return _SetLicenseServerAddressCommand
            End Get
        End Property
        ''' <summary>
        ''' Three independent steps run in order: the license server address (only MU without SQL
        ''' Server), the extra functionality code (only with an enterprise license) and the invoice
        ''' portal settings (only with an invoice portal license). A failed first registry write
        ''' returns from the whole method, so the later steps are skipped too.
        ''' </summary>
        Private Sub SetLicenseServerAddressCommand_Execute()
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso Not SELVINIAVersion.Instance.DBType = DatabaseType.SQLServer
                ' Kept so the address can be restored if the new one does not yield a floating
                ' license.
                Dim oldLicenseServerAddress = GetRegistryValue("LicenseServerAddress")
                Try
                    ' The new address is stored before the connection test, not after it.
                    SaveRegistrySetting("LicenseServerAddress", LicenseServerAddress)

                Catch ex As Exception
                    MessageBoxService.ShowMessage(String.Format("Het wijzigen van deze instelling vereist administrator rechten, start Factuur2King opnieuw op{0}" _
                                                            & "door met de rechtermuisknop op de programma snelkoppeling te klikken en 'Als administrator{0}'uitvoeren' te selecteren.", Environment.NewLine), "Factuur2King service locatie kan niet worden opgeslagen", MessageButton.OK, MessageIcon.Error)
                    Return
                End Try
                Try
                    ' Any currently held floating license is released first; failures here are
                    ' ignored.
                    Licensing.ReleaseFloatingLicense()

                Catch ex As Exception
                End Try
                ' On success the displayed values are refreshed, the license just obtained is
                ' released again and the address is saved a second time, with a failed save
                ' ignored. On failure both the property and the registry go back to the old
                ' address.
                If Licensing.LoadFloatingLicense(MessageBoxService, Nothing) Then
                    ' These assignments only trigger change notifications; the setters discard the
                    ' values.
                    LicenseMaxUsers = Licensing.Instance.LicenseMaxUsers
                    LicenseExpiryDate = Licensing.Instance.LicenseExpiryDate
                    MessageBoxService.ShowMessage("Succesvol verbinding gemaakt met de Factuur2King Licentie service", "Verbinding succesvol", MessageButton.OK, MessageIcon.Information)
                    Licensing.ReleaseFloatingLicense()
                    Try
                        SaveRegistrySetting("LicenseServerAddress", LicenseServerAddress)
                    Catch ex As Exception
                        ' niet gelukt ivm privileges
                    End Try
                Else
                    LicenseServerAddress = oldLicenseServerAddress
                    Try
                        SaveRegistrySetting("LicenseServerAddress", oldLicenseServerAddress)
                    Catch ex As Exception
                        ' niet gelukt ivm privileges
                    End Try
                End If
            End If

            If SELVINIALicense.Instance.EnterpriseLicense Then
                Dim _KingConfig As New KingConfig
                ' The code is handed to KingConfig only with an enterprise license; otherwise this
                ' method does not store the edited code anywhere.
                _KingConfig.SetExtraFunctionalityCode(ExtraFunctionalityCode)
            End If

            Try
                ' The user name is stored as entered and the password only in encrypted form. A
                ' registry failure shows the administrator-rights message, and the confirmation
                ' appears only for MU with SQL Server Compact.
                If SELVINIALicense.Instance.InvoicePortalLicense

                    RegistrySettings.SaveRegistrySetting("InvoicePortalUser", InvoicePortalUser)
                    RegistrySettings.SaveRegistrySetting("InvoicePortalPassword", RegistrySettings.EncryptValue(InvoicePortalPassword))
                    If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIAVersion.Instance.DBType = DatabaseType.SQLCeCompact
                        MessageBoxService.ShowMessage(
                            String.Format("De factuurportal instellingen zijn opgeslagen.", Environment.NewLine),
                            "Factuurportal instellingen opgeslagen", MessageButton.OK, MessageIcon.Information)
                    End If
                End If
            Catch ex As Exception

                MessageBoxService.ShowMessage(
                    String.Format("Het wijzigen van deze instelling vereist administrator rechten, start Factuur2King opnieuw op{0}" _
                                  & "door met de rechtermuisknop op de programma snelkoppeling te klikken en 'Als administrator{0}'uitvoeren' te selecteren.", Environment.NewLine),
                    "Factuurportal instellingen kunnen niet worden opgeslagen", MessageButton.OK, MessageIcon.Error)
                Return
            End Try

        End Sub

        Private _SaveLicenseInformation As ICommand
        Public ReadOnly Property SaveLicenseInformation() As ICommand
            Get
                If _SaveLicenseInformation Is Nothing Then _SaveLicenseInformation = New DelegateCommand(AddressOf SaveLicenseInformation_Execute)
                Return _SaveLicenseInformation
            End Get
        End Property

        Private _RefreshLicense As ICommand
        Public ReadOnly Property RefreshLicense() As ICommand
            Get
                If _RefreshLicense Is Nothing Then _RefreshLicense = New DelegateCommand(AddressOf RefreshLicense_Execute)
                Return _RefreshLicense
            End Get
        End Property
        ''' <summary>
        ''' Asks the singleton to refresh the license, then reports either the invalid reason or
        ''' that a restart is needed for changes to apply.
        ''' </summary>
        Private Sub RefreshLicense_Execute()
            Dim _licensing = Licensing.Instance
            _licensing.RefreshLicense()
            If Not _licensing.isValid
                MessageBoxService.Show(String.Format("De licentie is niet in orde, zie melding: {0}.", _licensing.isInvalidReason), "Licentie kan niet worden geactiveerd", MessageBoxButton.OK, MessageBoxImage.Error)

            Else
                MessageBoxService.Show("Herstart Factuur2King zodat eventuele wijzigingen toegepast worden.", "Licentie is ververst", MessageBoxButton.OK, MessageBoxImage.Information)


            End If
        End Sub
        Private Sub SaveLicenseInformation_Execute()
            Dim _licensing = Licensing.Instance
            ' An invalid result after installing shows its reason, but the method continues and
            ' refreshes the view either way.
            _licensing.InstallLicense()
            If Not _licensing.isValid
                MessageBoxService.Show(String.Format("Controleer de licentiegegevens in de configuratie, {0}.", _licensing.isInvalidReason), "Licentie kan niet worden geactiveerd", MessageBoxButton.OK, MessageBoxImage.Error)

            End If
            ' Writing the user name back through the setter stores it on the singleton again and
            ' notifies the view; the two expiry date assignments only raise notifications,
            ' whatever value is passed.
            LicenseUserName = _licensing.LicenseUserName
            LicenseExpiryDate = _licensing.LicenseExpiryDate

            LicenseExpiryDate = ""
        End Sub

        Private _CheckIfLicenseValid As ICommand
        Public ReadOnly Property CheckIfLicenseValid() As ICommand
            Get
                If _CheckIfLicenseValid Is Nothing Then _CheckIfLicenseValid = New DelegateCommand(AddressOf CheckIfLicenseValid_Execute)
                Return _CheckIfLicenseValid
            End Get
        End Property
        Private Sub CheckIfLicenseValid_Execute()
            ' Runs only for databases other than SQL Server; for SQL Server the command does
            ' nothing. A valid license whose user name contains "DEMO" (case-sensitive) gets the
            ' demo message.
            If Not SELVINIAVersion.Instance.DBType = DatabaseType.SQLServer
                Dim _licensing = Licensing.Instance
                If Not _licensing.isValid
                    MessageBoxService.Show(String.Format("De ingevoerde gegevens zijn niet geldig, {0}.", _licensing.isInvalidReason), "Geen geldige licentie", MessageBoxButton.OK, MessageBoxImage.Error)
                Else
                    If _licensing.LicenseUserName.Contains("DEMO")
                        MessageBoxService.Show(String.Format("De demolicentie is geactiveerd en geldig tot {0}.", _licensing.LicenseExpiryDate.ToString("dd-MM-yyyy")), "Demolicentie geactiveerd", MessageBoxButton.OK, MessageBoxImage.Information)
                    Else
                        MessageBoxService.Show(String.Format("De licentie is geactiveerd en geldig tot {0}.", _licensing.LicenseExpiryDate.ToString("dd-MM-yyyy")), "Licentie geactiveerd", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
