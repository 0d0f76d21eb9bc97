' Checks and installs a key-file license, turns its options into shared feature flags and a
' product title, and obtains and keeps a floating license from a remote license server. The
' singleton Instance holds the details that isValid reads from the license file, and
' CheckLicenseProductInfo then judges them against the expiry date, so isValid has to run first.
' GetOptions copies the licensed options into the shared license flags and then picks the title.
' For the floating path, LoadFloatingLicense calls GetFloatingLicense in a retry loop and then
' starts a 30-second timer. Each tick renews the license, and a failed renewal leads to a reload
' or to the application exiting. ReleaseFloatingLicense hands the license back.
Imports System
Imports System.Windows
Imports System.Security.Permissions
Imports Infralution.Licensing.WPF
Imports System.Reflection
Imports SELVINIA.Common
Imports SELVINIA.Licensing
Imports System.IO
Imports DevExpress.Mvvm

Public NotInheritable Class Licensing
    Inherits ObjectBase
    ''' <summary>
    ''' Per-user license path under roaming application data. isValid points it at the older path
    ''' when moving the file there fails.
    ''' </summary>
    Shared _licenseFile As String = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\LanvaNo-Business-Software\Factuur2King20\Factuur2King20SU.lic"
    ''' <summary>
    ''' Older per-user location under local application data. isValid moves the file from here to
    ''' the roaming path.
    ''' </summary>
    Shared _originalLicenseFile As String = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\LanvaNo-Business-Software\Factuur2King20\Factuur2King20SU.lic"
    ''' <summary>
    ''' System.Lazy creates the single instance on first access to Instance, and by default only one
    ''' thread runs the factory.
    ''' </summary>
    Shared lazy As New System.Lazy(Of Licensing)(Function() New Licensing)
    Public Shared ReadOnly Property Instance As Licensing
        Get
            Return lazy.Value
        End Get
    End Property
    ''' <summary>
    ''' Private, so Instance is the only way to get an object of this class.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Shared backing for License. isValid and InstallLicense replace it with a new object built
    ''' from keys, and RefreshLicense works on whatever it currently holds.
    ''' </summary>
    Private Shared _license As KingLicensing
    Public ReadOnly Property License As KingLicensing
        Get
            Return _license
        End Get
    End Property

    Dim _licenseUserName As String
    Public Property LicenseUserName As String
        Get
            Return _licenseUserName
        End Get
        Set(ByVal value As String)
            _licenseUserName = value
            ' The setter runs as a method named "set_LicenseUserName", so removing its first 4
            ' characters gives "LicenseUserName" as the changed property name. The setters below
            ' use the same trick.
            OnPropertyChanged(MethodBase.GetCurrentMethod().Name.Remove(0, 4))
        End Set
    End Property
    Dim _licenseProductName As String
    Public Property LicenseProductName As String
        Get
            Return _licenseProductName
        End Get
        Set(ByVal value As String)
            _licenseProductName = value
            OnPropertyChanged(MethodBase.GetCurrentMethod().Name.Remove(0, 4))
        End Set
    End Property
    ''' <summary>
    ''' This getter does file work on every read: it migrates and removes the per-user license,
    ''' makes sure the shared license folder exists, then loads and validates the shared key file.
    ''' On success it fills the instance properties and the shared feature flags. On failure it sets
    ''' isInvalidReason.
    ''' </summary>
    Public ReadOnly Property isValid As Boolean

        Get
            ' Moves the per-user file only when it exists at the old path and not yet at the new
            ' one, creating the target folder first.
            If System.IO.File.Exists(_originalLicenseFile) AndAlso Not System.IO.File.Exists(_licenseFile) Then
                ' move license to new location
                Try
                    Directory.CreateDirectory(System.IO.Path.GetDirectoryName(_licenseFile))
                    File.Move(_originalLicenseFile, _licenseFile)
                Catch ex As Exception
                    MsgBox(String.Format("Fout bij verplaatsen {0} naar {1}: {2}. Voer opnieuw uw licentiecodes in.", _originalLicenseFile, _licenseFile, ex.Message))
                    ' After a failed move, the checks below use the old path instead.
                    _licenseFile = _originalLicenseFile
                End Try
            End If
            If System.IO.File.Exists(_licenseFile) Then
                Try
                    ' Removes the whole folder that holds the per-user license file, including
                    ' everything inside it, at whichever path _licenseFile now holds. A failure
                    ' only shows a message.
                    Directory.Delete(System.IO.Path.GetDirectoryName(_licenseFile), True)
                Catch ex As Exception
                    MsgBox(String.Format("Fout bij verwijderen van de volgende map: {0}", System.IO.Path.GetDirectoryName(_licenseFile)))
                End Try
            End If
            ' The shared license file location comes from the version singleton and is the one
            ' that is actually validated below.
            Dim CommonLicenseFile As String = Singletons.SELVINIAVersion.Instance.KingLicenseFile
            If Not System.IO.File.Exists(CommonLicenseFile) Then
                ' make sure directory exists
                Dim _DirectoryPath As String = System.IO.Path.GetDirectoryName(CommonLicenseFile)
                ' Only the folder is created here, and only when it is missing. The file itself is
                ' not.
                If Not Directory.Exists(_DirectoryPath) Then
                    Try
                        Directory.CreateDirectory(_DirectoryPath)
                    Catch ex As Exception
                        MsgBox(String.Format("Fout bij het aanmaken van de volgende map: {0}", _DirectoryPath))
                    End Try
                End If
            End If
            Dim OldCommonLicenseFile As String = Singletons.SELVINIAVersion.Instance.OldKingLicenseFile
            ' A license at the older shared path is moved across only when the new path has none
            ' yet.
            If System.IO.File.Exists(OldCommonLicenseFile) And Not System.IO.File.Exists(CommonLicenseFile) Then
                ' move old license to new:
                System.IO.File.Move(OldCommonLicenseFile, CommonLicenseFile)
            End If
            If System.IO.File.Exists(CommonLicenseFile) Then
                ' Each line of the file becomes one key passed to the license object.
                Dim keys() As String = System.IO.File.ReadAllLines(CommonLicenseFile)
                _license = New KingLicensing(keys)
                Dim res As IsValidResult = _license.IsInstallationKeyValid()
                ' The validator's reason is kept for the caller, and the instance properties keep
                ' whatever they held before.
                If Not res.IsValid Then
                    isInvalidReason = res.ReasonInvalid
                    Return False
                End If

                ' These copies are what CheckLicenseProductInfo and the UI work with afterwards.
                LicenseProductName = res.Installation.LicensedProduct
                LicenseUserName = res.Installation.LicensedUsername
                LicenseExpiryDate = res.Installation.VerlooptOp.DateTime
                LicenseMaxUsers = res.Installation.MaxApprovers
                ' Refreshes the feature flags and the title from this installation's options.
                GetOptions(res.Installation)
                Return True
            Else
                isInvalidReason = "Er is geen licentie geïnstalleerd"
                Return False
            End If
        End Get
    End Property
    Dim _HideLicenseExpiredNotification As Boolean
    Public Property HideLicenseExpiredNotification As Boolean
        Get
            Return _HideLicenseExpiredNotification
        End Get
        Set(ByVal value As Boolean)
            _HideLicenseExpiredNotification = value
            OnPropertyChanged(MethodBase.GetCurrentMethod().Name.Remove(0, 4))
        End Set
    End Property
    ''' <summary>
    ''' Applies a 30-day grace period after LicenseExpiryDate and expects isValid to have filled the
    ''' expiry date and user name first. Example with an expiry date of 1 March: on 1 April it
    ''' returns False, with a demo or subscription message depending on whether the user name
    ''' contains "DEMO". On 20 March it returns True but sets a warning naming 31 March. On 10 March
    ''' it returns True and leaves isInvalidReason untouched.
    ''' </summary>
    Public Function CheckLicenseProductInfo() As Boolean
        If DateTime.Now > LicenseExpiryDate.AddDays(30) Then
            If LicenseUserName.Contains("DEMO") Then
                isInvalidReason = String.Format("deze demoversie is verlopen op {0}.{1}Voer de nieuwe licentiegegevens in om verder te kunnen werken met Factuur2King.", LicenseExpiryDate.ToString("dd-MM-yyyy"), vbCrLf)
            Else
                isInvalidReason = String.Format("het serviceabonnement (SAB) is verlopen op {0}.{1}Voer de nieuwe licentiegegevens in om verder te kunnen werken met Factuur2King.", LicenseExpiryDate.ToString("dd-MM-yyyy"), vbCrLf)
            End If

            Return False
        Else
            ' Between 14 and 30 days past expiry, the date in the warning is the end of the grace
            ' period, not the expiry date itself.
            If DateTime.Now > LicenseExpiryDate.AddDays(14) AndAlso DateTime.Now <= LicenseExpiryDate.AddDays(30) Then
                isInvalidReason = String.Format("Het Factuur2King serviceabonnement (SAB) verloopt na {0}.{1}{1}Voer zo snel mogelijk de nieuwe licentiegegevens in die u heeft ontvangen{1}om zonder problemen verder te kunnen werken met Factuur2King.", LicenseExpiryDate.AddDays(30).ToString("dd-MM-yyyy"), vbCrLf)
            End If
            ' True can still come with a warning in isInvalidReason, so callers need to check it
            ' as well.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Shows the key entry dialog. A Nothing result means no keys were entered and nothing happens.
    ''' _license is replaced even when the new keys don't validate, but the stored extra
    ''' functionality code is updated only for valid keys.
    ''' </summary>
    Public Sub InstallLicense()
        Dim f2klicensefrm As New SELVINIA.Licensing.WPF.KingInstallLicenseForm
        Dim keys() As String = f2klicensefrm.ShowInstallDialog()
        If keys IsNot Nothing Then
            _license = New KingLicensing(keys)
            Dim res As IsValidResult = _license.IsInstallationKeyValid()
            If res.IsValid Then
                ' Only an enterprise installation with a non-blank code stores that code. Every
                ' other valid installation stores an empty string, which clears any earlier code.
                If res.Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.EnterpriseLicense) AndAlso Not String.IsNullOrWhiteSpace(res.Installation.ExtraFunctionalityCode) Then
                    Dim f2kconfig As New SELVINIA.Common.Model.KingConfig
                    ' store extra functionality code:
                    f2kconfig.SetExtraFunctionalityCode(res.Installation.ExtraFunctionalityCode)
                Else
                    Dim f2kconfig As New SELVINIA.Common.Model.KingConfig
                    ' store extra functionality code:
                    f2kconfig.SetExtraFunctionalityCode(String.Empty)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does nothing before a license object has been built by isValid or InstallLicense.
    ''' </summary>
    Public Sub RefreshLicense()
        ' refresh license
        If _license IsNot Nothing Then
            ' Blocks the caller until the refresh finishes. GetAwaiter().GetResult() rethrows the
            ' original exception rather than an AggregateException.
            Task.Run(Function() _license.RefreshLicense()).GetAwaiter().GetResult()
        End If
    End Sub


    ''' <summary>
    ''' Set by isValid and CheckLicenseProductInfo, and it can hold a warning as well as a failure
    ''' reason.
    ''' </summary>
    Public Property isInvalidReason As String
    Public Property LicenseExpiryDate As DateTime
    Public Property LicenseMaxUsers As Integer
    ''' <summary>
    ''' Shared option string taken from the floating license in GetFloatingLicense.
    ''' </summary>
    Public Shared Property LicenseOptions As String
    ''' <summary>
    ''' Turns the installation's option bit flags into the shared license flags, then sets the
    ''' product title from the installation type.
    ''' </summary>
    Public Shared Sub GetOptions(Installation As SELVINIA.Licensing.InstallationKey)
        ' All nine flags are cleared first, so an option from an earlier license doesn't stay
        ' switched on.
        Singletons.SELVINIALicense.Instance.SalesInvoicesLicense = False
        Singletons.SELVINIALicense.Instance.PaymentDiscountLicense = False
        Singletons.SELVINIALicense.Instance.GAccountLicense = False
        Singletons.SELVINIALicense.Instance.UBLInvoiceLicense = False
        Singletons.SELVINIALicense.Instance.InvoicePortalLicense = False
        Singletons.SELVINIALicense.Instance.WarehouseReceiptMatchingLicense = False
        Singletons.SELVINIALicense.Instance.LedgermatchingLicense = False
        Singletons.SELVINIALicense.Instance.EnterpriseLicense = False
        Singletons.SELVINIALicense.Instance.ProjectMutationsLicense = False

        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.SalesInvoicesLicense) Then Singletons.SELVINIALicense.Instance.SalesInvoicesLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.PaymentDiscountLicense) Then Singletons.SELVINIALicense.Instance.PaymentDiscountLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.GAccountLicense) Then Singletons.SELVINIALicense.Instance.GAccountLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.UBLInvoiceLicense) Then Singletons.SELVINIALicense.Instance.UBLInvoiceLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.InvoicePortalLicense) Then Singletons.SELVINIALicense.Instance.InvoicePortalLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.WarehouseReceiptMatchingLicense) Then Singletons.SELVINIALicense.Instance.WarehouseReceiptMatchingLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.LedgermatchingLicense) Then Singletons.SELVINIALicense.Instance.LedgermatchingLicense = True
        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.ProjectMutationsLicense) Then Singletons.SELVINIALicense.Instance.ProjectMutationsLicense = True

        If Installation.Options.HasFlag(SELVINIA.Licensing.LicenseOptions.EnterpriseLicense) Then Singletons.SELVINIALicense.Instance.EnterpriseLicense = True

        ' The installation type decides the title. Types other than "SU", "MU" and "MUdemo" leave
        ' the current title unchanged.
        If Installation.SELVINIAType = "SU" Then
            SetTitleToFactuur2King()
        End If
        If Installation.SELVINIAType = "MU" Or Installation.SELVINIAType = "MUdemo" Then
            SetTitleToFactuur2KingPlus()
            ' The title setters overwrite one another, so the last one that applies wins:
            ' Enterprise beats Pro, and Pro beats Plus.
            If Singletons.SELVINIALicense.Instance.WarehouseReceiptMatchingLicense = True OrElse Singletons.SELVINIALicense.Instance.LedgermatchingLicense Then
                SetTitleToFactuur2KingPro()
            End If
            If Singletons.SELVINIALicense.Instance.EnterpriseLicense Then
                SetTitleToFactuur2KingEnterprise()
            End If
        End If
    End Sub
    Public Shared Sub SetTitleToFactuur2King()
        ' Every "v" is removed from the version. The full version goes into the name, and its
        ' first three characters go into the start screen title. For example, "v2.0.15" gives
        ' "2.0.15" and "2.0".
        Singletons.SELVINIAVersion.Instance.SELVINIAName = "Factuur2King " & Singletons.SELVINIAVersion.Instance.Version.Replace("v", "")
        Singletons.SELVINIAVersion.Instance.StartScreenTitle = "Factuur2King " & Left(Singletons.SELVINIAVersion.Instance.Version.Replace("v", ""), 3)
    End Sub
    Public Shared Sub SetTitleToFactuur2KingPlus()
        Singletons.SELVINIAVersion.Instance.SELVINIAName = "Factuur2King " & Singletons.SELVINIAVersion.Instance.Version.Replace("v", "") + " Plus"
        Singletons.SELVINIAVersion.Instance.StartScreenTitle = "Factuur2King " & Left(Singletons.SELVINIAVersion.Instance.Version.Replace("v", ""), 3) + " Plus"
    End Sub
    Public Shared Sub SetTitleToFactuur2KingPro()
        Singletons.SELVINIAVersion.Instance.SELVINIAName = "Factuur2King " & Singletons.SELVINIAVersion.Instance.Version.Replace("v", "") + " Pro"
        Singletons.SELVINIAVersion.Instance.StartScreenTitle = "Factuur2King " & Left(Singletons.SELVINIAVersion.Instance.Version.Replace("v", ""), 3) + " Pro"
    End Sub
    Public Shared Sub SetTitleToFactuur2KingEnterprise()
        Singletons.SELVINIAVersion.Instance.SELVINIAName = "Factuur2King " & Singletons.SELVINIAVersion.Instance.Version.Replace("v", "") + " Enterprise"
        Singletons.SELVINIAVersion.Instance.StartScreenTitle = "Factuur2King " & Left(Singletons.SELVINIAVersion.Instance.Version.Replace("v", ""), 3) + " Enterprise"
        ' Only the Enterprise title changes the start screen font size and the version margin. The
        ' other title setters leave them as they are.
        Singletons.SELVINIAVersion.Instance.StartScreenTitleFontSize = 60
        Singletons.SELVINIAVersion.Instance.StartScreenVersionMargin = "345,-15,0,0"
    End Sub
    ''' <summary>
    ''' Pairs the license with a message. Both are set when a license was obtained but expires soon.
    ''' </summary>
    Public Class FloatingLicenseResult
        Public Property FloatingLicense As Factuur2KingService.FloatingLicense
        Public Property errormessage As String
    End Class
    ''' <summary>
    ''' Asks the remote license server for a license for this machine. Every exit from the loop
    ''' leaves either a license, a message, or both, so callers can test the message to tell failure
    ''' from success.
    ''' </summary>
    Public Shared Function GetFloatingLicense(ByVal serverAddress As String, serverPort As Integer) As FloatingLicenseResult
        Dim result As New FloatingLicenseResult
        Dim newFloatingLicense As Factuur2KingService.FloatingLicense = Nothing
        Dim errormessage As String = Nothing
        ' When the server returns Nothing without throwing, the loop asks again.
        While newFloatingLicense Is Nothing
            Try
                Dim url As String = String.Format("tcp://{0}:{1}/LicenseServer", serverAddress, serverPort)
                Dim FL_LicenseServer As Factuur2KingService.LicenseServer = TryCast(Activator.GetObject(GetType(Factuur2KingService.LicenseServer), url), Factuur2KingService.LicenseServer)

                ' The machine name identifies this computer to the server.
                newFloatingLicense = FL_LicenseServer.GetLicense(Environment.MachineName)
                Try
                    If newFloatingLicense IsNot Nothing Then
                        ' Copies the expiry date, the user limit and the option string into the
                        ' shared state.
                        Licensing.Instance.LicenseExpiryDate = newFloatingLicense.expirydate
                        Licensing.Instance.LicenseMaxUsers = CInt(newFloatingLicense.maxusers)
                        Licensing.LicenseOptions = newFloatingLicense.LicenseOptions
                        ' This warns from 14 days before expiry onwards. With an expiry date of 20
                        ' May, a request made on 7 May gets the warning.
                        If DateTime.Now > newFloatingLicense.expirydate.AddDays(-14) Then
                            errormessage = String.Format("Het Factuur2King serviceabonnement (SAB) verloopt na {0}.{1}{1}Voer zo snel mogelijk de nieuwe licentiegegevens in die u heeft ontvangen{1}om zonder problemen verder te kunnen werken met Factuur2King.", newFloatingLicense.expirydate.ToString("dd-MM-yyyy"), vbCrLf)
                        End If
                    End If

                Catch ex As Exception
                    ' A failure while copying the license data ends with this message even though
                    ' a license was returned. LoadFloatingLicense reacts to this exact text.
                    errormessage = "Geen geldige licentie gevonden"
                    Exit While
                End Try

            Catch ex As Factuur2KingService.LicenseExpiredException
                ' If building the dated message fails, a message without a date is used instead.
                Try
                    errormessage = String.Format("Het serviceabonnement (SAB) is verlopen op {0}.{1}Voer de nieuwe licentiegegevens in bij de Factuur2King Service{1}om verder te kunnen werken met Factuur2King.", newFloatingLicense.expirydate.ToString("dd-MM-yyyy"), vbCrLf)
                Catch ex1 As Exception
                    errormessage = String.Format("Het serviceabonnement (SAB) is verlopen. Voer de nieuwe licentiegegevens in om verder te kunnen werken met Factuur2King.")
                End Try
                Exit While
            Catch ex As Factuur2KingService.LicenseLimitException
                ' The server's exception supplies the limit on concurrent users shown in the
                ' message.
                errormessage = String.Format("Het maximum aantal gelijktijdige Factuur2King licenties ({0}) is op dit moment in gebruik op andere computers. Sluit de applicatie op een andere computer en probeer nogmaals om Factuur2King te activeren.", ex.Limit)
                Exit While
            Catch ex As Exception
                ' Any other failure, such as an unreachable server, becomes a connection message
                ' that includes the server address.
                errormessage = String.Format("Er was een fout bij het valideren van de licentie. Foutmelding: {0}. Licentie service: {1}. Controleer dat de Factuur2King licentie service actief is en dat poort {2} bereikbaar is. Probeer hierna nogmaals te verbinden.", ex.Message, serverAddress, 19399)
                Exit While
            End Try

            ' error occured?
            If errormessage IsNot Nothing Then
                ' A message at this point can only be the expiry warning, which comes together
                ' with a valid license.
                Exit While
            End If
        End While
        result.FloatingLicense = newFloatingLicense
        result.errormessage = errormessage
        Return result
    End Function

    ''' <summary>
    ''' The timer is created and started only once. Later calls, including those made by
    ''' LoadFloatingLicense from a tick, do nothing.
    ''' </summary>
    Public Shared Sub StartFloatingLicenseTimer()
        If _floatingLicenseTimer Is Nothing Then
            _floatingLicenseTimer = New System.Windows.Forms.Timer()
            ' The interval is in milliseconds, so it ticks every 30 seconds.
            _floatingLicenseTimer.Interval = 30000
            AddHandler _floatingLicenseTimer.Tick, AddressOf _floatingLicenseTimer_Tick
            _floatingLicenseTimer.Start()
        End If
    End Sub
    Private Shared _floatingLicenseTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the thread that runs the message loop, so the dialogs
    ''' that LoadFloatingLicense may show open on that thread.
    ''' </summary>
    Public Shared Sub _floatingLicenseTimer_Tick(sender As Object, e As EventArgs)
        If _floatingLicense IsNot Nothing Then
            Try
                _floatingLicense.Renew()
            Catch
                ' The failed license is dropped before reloading. If the user cancels the reload
                ' or it fails, the application exits.
                _floatingLicense = Nothing

                If Not LoadFloatingLicense() Then System.Windows.Forms.Application.Exit()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shared by the tick handler and by ReleaseFloatingLicense.
    ''' </summary>
    Public Shared _floatingLicense As Factuur2KingService.FloatingLicense
    ''' <summary>
    ''' The services are kept in shared fields so that later calls without arguments, such as those
    ''' from the timer tick, still use the last ones supplied.
    ''' </summary>
    Private Shared messageboxservice As DevExpress.Mvvm.IMessageBoxService
    Private Shared splashscreen As DevExpress.Mvvm.ISplashScreenService

    ''' <summary>
    ''' Obtains the floating license, letting the user retry or cancel after each failure. On
    ''' success it starts the renewal timer. It returns True only when a license is held and the "no
    ''' valid license" case did not occur.
    ''' </summary>
    Public Shared Function LoadFloatingLicense(Optional ByRef msgbox As DevExpress.Mvvm.IMessageBoxService = Nothing, Optional ByRef splash As DevExpress.Mvvm.ISplashScreenService = Nothing) As Boolean
        If msgbox IsNot Nothing Then
            messageboxservice = msgbox
        End If
        If splash IsNot Nothing Then
            splashscreen = splash
        End If
        ' The server address is read from the registry, and the port is fixed at 19399.
        Dim licenseresult As FloatingLicenseResult = GetFloatingLicense(RegistrySettings.GetRegistryValue("LicenseServerAddress"), 19399)
        _floatingLicense = licenseresult.FloatingLicense
        While _floatingLicense Is Nothing
            If licenseresult.errormessage IsNot Nothing Then
                If splashscreen IsNot Nothing Then
                    splashscreen.HideSplashScreen()
                End If
                If messageboxservice Is Nothing Then
                    ' Without a DevExpress message box service, a Windows Forms message box is
                    ' shown instead.
                    Dim msgresult As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show(licenseresult.errormessage, "Aanmelden mislukt", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Error)
                    ' Cancel stops retrying and leaves the license as Nothing.
                    If msgresult = System.Windows.Forms.DialogResult.Cancel Then Exit While
                Else
                    Dim msgresult As MessageBoxResult = messageboxservice.Show(licenseresult.errormessage, "Aanmelden mislukt", MessageBoxButton.OKCancel, MessageBoxImage.Error, MessageBoxResult.Cancel)
                    If msgresult = MessageBoxResult.Cancel Then Exit While
                End If
                If splashscreen IsNot Nothing Then
                    ' Brings the splash screen back while the next attempt runs.
                    splashscreen.SetSplashScreenState("Controleren Factuur2King licentie...")
                    splashscreen.ShowSplashScreen("")
                End If

            End If
            ' clear previous license result:
            licenseresult = GetFloatingLicense(RegistrySettings.GetRegistryValue("LicenseServerAddress"), 19399)
            ' A fresh result replaces the old one, so the check after the loop sees only the last
            ' attempt's message.
            _floatingLicense = licenseresult.FloatingLicense
        End While
        If licenseresult.errormessage IsNot Nothing Then
            ' An expiry warning is shown only when a message box service exists, and loading
            ' continues afterwards.
            If licenseresult.errormessage.Contains("Het Factuur2King serviceabonnement (SAB) verloopt na") Then
                If splashscreen IsNot Nothing Then
                    splashscreen.HideSplashScreen()
                End If
                If messageboxservice IsNot Nothing Then
                    messageboxservice.Show(licenseresult.errormessage, "Licentie verloopt binnenkort", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                End If

            ElseIf licenseresult.errormessage.Contains("Geen geldige licentie gevonden") Then
                If splashscreen IsNot Nothing Then
                    splashscreen.HideSplashScreen()
                End If
                If messageboxservice IsNot Nothing Then
                    messageboxservice.Show(licenseresult.errormessage, "Factuur2King Service foutmelding", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                End If

                ' Returns False here even though the field may hold a license, and the renewal
                ' timer is not started.
                Return False
            End If
        End If
        ' If the user cancelled, the field is Nothing and no timer is started.
        If _floatingLicense IsNot Nothing Then
            StartFloatingLicenseTimer()
        End If
        If splashscreen IsNot Nothing Then
            splashscreen.HideSplashScreen()
        End If
        Return _floatingLicense IsNot Nothing
    End Function
    ''' <summary>
    ''' Release errors are ignored. The field and the timer are left unchanged.
    ''' </summary>
    Public Shared Sub ReleaseFloatingLicense()
        If _floatingLicense IsNot Nothing Then
            Try
                _floatingLicense.Release()
            Catch
            End Try
        End If
    End Sub

End Class
