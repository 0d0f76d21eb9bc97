' Builds the effective settings for one administration: loadConfiguration takes the selected
' KingConfig and loads the default configuration. It then takes either that default or the
' selected row's stored settings, and fills each setting on the selected object from the stored
' value, falling back to the default and then to a fixed value. Every helper writes through the
' shared selectconfig property, so loadConfiguration assigns it before any helper runs, and the
' object returned is the very instance passed in. Along the way the code queries KingDatabase,
' checks or creates folders, resolves KingJob numbers and files, and tests the webservice. It
' shows blocking dialogs through the injected message box and splash screen services and switches
' features off when their prerequisites are missing. A Nothing result means a fatal problem was
' already shown; ProcessType, WorkflowConfig and whether SELVINIAVersion.Instance.Type is MU
' decide which groups of settings are loaded at all.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.WindowsUI
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports log4net


''' <summary>
''' View model holding the two UI services and the shared selectconfig that every loading helper
''' fills. Calls must not overlap on one instance, because each loadConfiguration call replaces
''' selectconfig while all helpers keep writing through it.
''' </summary>
Public Class LoadKingConfiguration
    Inherits NavigationViewModelBase
    ''' <summary>
    ''' Shared log4net logger named after this type's full name; in this class only
    ''' LoadCustomDevSettings writes to it, and only when Logging.IsLoggingEnabled() is true.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(LoadKingConfiguration).ToString())
    Public WithEvents KingConfigUserRightCollection As New FullyObservableCollection(Of KingConfigUserRight)
    ''' <summary>
    ''' Used for every dialog in this class; FindOtherJobsAndAskToSave also casts it to
    ''' WinUIMessageBoxService when it saves a configuration, so on that path it must be of that
    ''' type.
    ''' </summary>
    Dim _messageBoxService As IMessageBoxService
    ''' <summary>
    ''' Every dialog in this class is preceded by HideSplashScreen; ShowSplashScreen is called again
    ''' only after a failed live webservice test, so after any other message the splash stays hidden
    ''' for the rest of the load.
    ''' </summary>
    Dim _splashScreenService As ISplashScreenService

#Region "Constructor"

    ''' <summary>
    ''' Only stores the injected services; no loading happens here, all work starts in
    ''' loadConfiguration.
    ''' </summary>
    Public Sub New(ByVal MessageBoxService As IMessageBoxService, ByVal SplashScreenService As ISplashScreenService)
        _messageBoxService = MessageBoxService
        _splashScreenService = SplashScreenService
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The configuration being filled. loadConfiguration points it at the caller's
    ''' SelectedConfiguration, and every helper writes through it inside a With block, so all
    ''' results land on the caller's own instance.
    ''' </summary>
    Private Property selectconfig As KingConfig


#End Region


#Region "Functions"
    ''' <summary>
    ''' Resolves every setting onto SelectedConfiguration and returns that same object, or Nothing
    ''' once a fatal problem has been shown. ProcessType picks purchase or sales groups.
    ''' WorkflowConfig skips the VAT, job, KingJob.exe, archive, invoice, relation and custom-dev
    ''' steps and silences the webservice messages. DoNotCheckDirectories lets every folder check
    ''' pass untested. ConnectionString is used for KingJob and project lookups.
    ''' SelectedConfiguration must not be Nothing, as its UseCustomConfig is read first.
    ''' </summary>
    Public Function loadConfiguration(SelectedConfiguration As KingConfig, ProcessType As Enums.ImportProcessType, WorkflowConfig As Boolean, DoNotCheckDirectories As Boolean, UseCustomWarehouseDatabase As Boolean, ConnectionString As String) As KingConfig
        ' The default configuration, fetched by the ID that CreateOrGetDefaultConfigurationID
        ' yields, is the second level of almost every fallback below; the New instance only serves
        ' to call these members.
        Dim AdminConfig As New KingConfig
        AdminConfig = AdminConfig.GetAdminKingConfigByID(AdminConfig.CreateOrGetDefaultConfigurationID)
        Dim SelectedFullConfiguration = New KingConfig


        ' A configuration without its own settings borrows the whole default object, then takes
        ' back its ID, description, active flag, administration code and counters from the
        ' selected row. The assignment shares the reference, so these writes also change
        ' AdminConfig, and later fallbacks from SelectedFullConfiguration to AdminConfig read
        ' identical values.
        If SelectedConfiguration.UseCustomConfig = Not (True) Then
            SelectedFullConfiguration = AdminConfig
            SelectedFullConfiguration.ID = SelectedConfiguration.ID ' ID Moet gelijk zijn aan die van geselecteerde Object
            SelectedFullConfiguration.AdmiDescription = SelectedConfiguration.AdmiDescription
            SelectedFullConfiguration.Actief = SelectedConfiguration.Actief
            SelectedFullConfiguration.AdministratieCode = SelectedConfiguration.AdministratieCode
            ' The four last-invoice counters are copied here too, but in the MU type they are
            ' replaced near the end by the logged-in user's own counters.
            SelectedFullConfiguration.LastInvoiceID = SelectedConfiguration.LastInvoiceID
            SelectedFullConfiguration.LastSalesInvoiceID = SelectedConfiguration.LastSalesInvoiceID
            SelectedFullConfiguration.LastUBLInvoiceID = SelectedConfiguration.LastUBLInvoiceID
            SelectedFullConfiguration.LastUBLSalesInvoiceID = SelectedConfiguration.LastUBLSalesInvoiceID
            SelectedFullConfiguration.LastInvoicePortalSync = SelectedConfiguration.LastInvoicePortalSync
        Else
            ' A configuration with its own settings reloads its stored row by ID; any field left
            ' Nothing in that row falls back to AdminConfig field by field below.
            Dim AdminCollection = SelectedConfiguration.GetAdminKingConfigByID(CInt(SelectedConfiguration.ID))
            SelectedFullConfiguration = AdminCollection
        End If
        ' Must be set before the With block and before any helper call, since every helper reads
        ' and writes selectconfig rather than a parameter.
        selectconfig = SelectedConfiguration

        'Bedrijfsgegevens
        With selectconfig
            ' Company VAT data, KingJob files and the KingJob.exe path are only resolved for a
            ' normal load; a workflow-only load skips them and so cannot fail on them.
            If Not WorkflowConfig Then
                ' Three-level fallback used for most flags: the resolved configuration's value,
                ' else the default's, else a fixed value, here False. For example Nothing in both
                ' gives False, while False in the resolved configuration wins over a True default.
                If SelectedFullConfiguration.NoneVATCompany Is Nothing Then
                    If Not AdminConfig.NoneVATCompany Is Nothing Then
                        .NoneVATCompany = AdminConfig.NoneVATCompany
                    Else
                        .NoneVATCompany = False
                    End If
                Else
                    .NoneVATCompany = SelectedFullConfiguration.NoneVATCompany
                End If
                Try
                    ' With NoneVATCompany True, OwnVATID gets a fixed value and KingDatabase is
                    ' not queried. Otherwise the VAT number read from the administration is
                    ' required, and a blank one aborts the whole load with Nothing after a
                    ' message.
                    If .NoneVATCompany = True Then
                        .OwnVATID = "000" 'zolang Factuur2King nog geen 0/0 facturen kan verwerken
                    Else
                        .OwnVATID = KingDatabase.GetAdmiFinancialVAT
                        If String.IsNullOrWhiteSpace(.OwnVATID) Then
                            _splashScreenService.HideSplashScreen()
                            MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Geen Btw-nummer gevonden in de King administratie. Vul deze in bij" & vbNewLine & "Organisatie > Bedrijfsgegevens > tabblad Financiële Geg.", "Geen Btw-nummer gevonden", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return Nothing
                        End If
                    End If
                Catch ex As System.Data.Odbc.OdbcException
                    _splashScreenService.HideSplashScreen()
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("De ODBC verbinding met Administratie ""{1}"" kan niet worden opgezet in verband met de volgende foutmelding:{0}{2}.{0}{0}" &
                                                        "Controleer op deze PC de Externe Toegang instelling voor deze administratie in King en laat King de{0}gebruikersnaam en wachtwoord opslaan als hierom wordt gevraagd.", Environment.NewLine, .AdministratieCode, ex.Message), "Geen ODBC verbinding mogelijk", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return Nothing
                Catch ex As Exception
                    _splashScreenService.HideSplashScreen()
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("De ODBC verbinding met Administratie ""{1}"" kan niet worden opgezet in verband met de volgende foutmelding:{0}{2}.{0}{0}" &
                                                        "Controleer op deze PC de Externe Toegang instelling voor deze administratie in King en laat King de{0}gebruikersnaam en wachtwoord opslaan als hierom wordt gevraagd.", Environment.NewLine, .AdministratieCode, ex.Message), "Geen ODBC verbinding mogelijk", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return Nothing
                End Try
                ' Resolves the archive and journal job numbers, import files and log paths; if
                ' either job cannot be resolved the load stops here, after CheckKingJobSettings
                ' has already shown its own messages.
                If Not GetFileLocationsfromKingJob(SelectedConfiguration, SelectedFullConfiguration, AdminConfig, DoNotCheckDirectories, ConnectionString) Then
                    Return Nothing
                End If
                Try
                    ' The executable is expected directly in the install folder that KingDatabase
                    ' reports; only its existence is checked, and a missing file aborts the load.
                    .LocatieKingjobexe = IO.Path.Combine(KingDatabase.GetKingInstallDir, "KingJob.exe")
                    If Not IO.File.Exists(.LocatieKingjobexe) Then
                        _splashScreenService.HideSplashScreen()
                        MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Het programma Kingjob.exe kon niet worden gevonden in de locatie ""{0}"".{1}" &
                                                         "Hierdoor is het niet mogelijk archiefstukken en journaalposten in King in te lezen.{1}{1}Neem contact op met de King helpdesk.",
                                                           IO.Path.GetFullPath(.LocatieKingjobexe), Environment.NewLine), "Kingjob.exe niet gevonden", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return Nothing
                    End If
                Catch ex As Exception
                    _splashScreenService.HideSplashScreen()
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Het programma Kingjob.exe kon niet worden gevonden in de locatie ""{0}"".{1}" &
                                                        "Hierdoor is het niet mogelijk archiefstukken en journaalposten in King in te lezen.{1}{1}Neem contact op met de King helpdesk.",
                                                            .LocatieKingjobexe, Environment.NewLine), "Kingjob.exe niet gevonden", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return Nothing
                End Try
            End If

            'Configuratie gegevens
            .Actief = SelectedFullConfiguration.Actief

            ' Resolved before the webservice check, which reads it. The fallback always leaves a
            ' non-Nothing value, which the .Value read for ConfigValidation below relies on.
            If SelectedFullConfiguration.AllowBlockInvoices Is Nothing Then
                If Not AdminConfig.AllowBlockInvoices Is Nothing Then
                    .AllowBlockInvoices = AdminConfig.AllowBlockInvoices
                Else
                    .AllowBlockInvoices = False

                End If
            Else
                .AllowBlockInvoices = SelectedFullConfiguration.AllowBlockInvoices
            End If
            ' EnableWorkflow is only resolved for the MU type; otherwise it keeps whatever the
            ' selected object already held, and IsWebserviceConfigValid treats workflow as off
            ' outside MU.
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                If SelectedFullConfiguration.EnableWorkflow Is Nothing Then
                    If Not AdminConfig.EnableWorkflow Is Nothing Then
                        .EnableWorkflow = AdminConfig.EnableWorkflow
                    Else
                        .EnableWorkflow = False
                    End If
                Else
                    .EnableWorkflow = SelectedFullConfiguration.EnableWorkflow
                End If
            End If
            ' ConfigValidation is a shared singleton, so this flag applies to later validation
            ' regardless of which configuration object is used. It is taken here, before the
            ' webservice test below can still switch AllowBlockInvoices off on selectconfig.
            With ConfigValidation.Instance
                .AllowBlockInvoices = selectconfig.AllowBlockInvoices.Value
            End With

            ' The webservice check runs here for its effects on selectconfig: it copies the
            ' webservice fields, extends the location with port and protocol, and creates the
            ' WebService object. In workflow mode it runs with ComplainAboutThis False; its
            ' Boolean result is not acted on in either branch.
            If WorkflowConfig Then
                'Controleren of webserviceconfiguratie wel mogelijk wordt gebruikt voor de werkstroom
                If Not IsWebserviceConfigValid(SelectedFullConfiguration, AdminConfig, False, False, ProcessType) Then
                End If
                ' Workflow loads skip LoadInvoiceSettings, so the purchase journal code is
                ' resolved here on its own, with the plain two-level fallback that can leave it
                ' Nothing.
                If SelectedFullConfiguration.KingDagboekCode Is Nothing Then
                    .KingDagboekCode = AdminConfig.KingDagboekCode
                Else
                    .KingDagboekCode = SelectedFullConfiguration.KingDagboekCode
                End If

            Else
                ' Normal loads run the check with ComplainAboutThis True, so problems are shown;
                ' any flags it switches off stay off for the rest of the load.
                If Not IsWebserviceConfigValid(SelectedFullConfiguration, AdminConfig, False, True, ProcessType) Then
                    'Niet automatisch zetten, user moet bewust kiezen voor wel/niet blokkeren
                End If
            End If
            'Archief gegevensen
            If Not WorkflowConfig Then
                'Configuratie gegevens gekoppeld aan elkaar
                LoadArchiveSettings(SelectedConfiguration, SelectedFullConfiguration, AdminConfig)

                'Factuurgegevens
                LoadInvoiceSettings(SelectedConfiguration, SelectedFullConfiguration, AdminConfig, DoNotCheckDirectories)

                ' Resolved after LoadInvoiceSettings with the three-level fallback, False as last
                ' resort.
                If SelectedFullConfiguration.UseSystemDate Is Nothing Then
                    If Not AdminConfig.UseSystemDate Is Nothing Then
                        .UseSystemDate = AdminConfig.UseSystemDate
                    Else
                        .UseSystemDate = False
                    End If
                Else
                    .UseSystemDate = SelectedFullConfiguration.UseSystemDate
                End If

                ' Sales-invoice settings are only loaded for the two sales process types, and
                ' always after LoadInvoiceSettings, which matters because both write the same
                ' SplitRowsVATIncluded field.
                If ProcessType = Enums.ImportProcessType.ImportSalesInvoice Or ProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
                    'Verkoopfactuurgegevens
                    LoadSalesInvoiceSettings(SelectedConfiguration, SelectedFullConfiguration, AdminConfig, DoNotCheckDirectories)
                End If
                ' Payment discounts belong to purchase processing: every process type except the
                ' two sales types resolves the flag, and the discount details are loaded only when
                ' it ends up True.
                If Not ProcessType = Enums.ImportProcessType.ImportSalesInvoice AndAlso Not ProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
                    If SelectedFullConfiguration.ProcessPaymentDiscounts Is Nothing Then
                        If Not AdminConfig.ProcessPaymentDiscounts Is Nothing Then
                            .ProcessPaymentDiscounts = AdminConfig.ProcessPaymentDiscounts
                        Else
                            .ProcessPaymentDiscounts = False
                        End If
                    Else
                        .ProcessPaymentDiscounts = SelectedFullConfiguration.ProcessPaymentDiscounts
                    End If

                    If selectconfig.ProcessPaymentDiscounts = True Then
                        CreatePaymentDiscountConfig(SelectedFullConfiguration, AdminConfig)
                    End If
                End If

                ' The UBL processing flag is resolved for every process type in a normal load,
                ' with the three-level fallback.
                If SelectedFullConfiguration.ProcessUBLInvoices Is Nothing Then
                    If Not AdminConfig.ProcessUBLInvoices Is Nothing Then
                        .ProcessUBLInvoices = AdminConfig.ProcessUBLInvoices
                    Else
                        .ProcessUBLInvoices = False
                    End If
                Else
                    .ProcessUBLInvoices = SelectedFullConfiguration.ProcessUBLInvoices
                End If

                ' Published to the shared ConfigValidation; GetValueOrDefault(False) turns a
                ' Nothing into False.
                With ConfigValidation.Instance
                    .ProcessUBLInvoices = selectconfig.ProcessUBLInvoices.GetValueOrDefault(False)
                End With
                'Specifieke File Locaties
                LoadCustomDevSettings(SelectedConfiguration, SelectedFullConfiguration, AdminConfig, DoNotCheckDirectories, UseCustomWarehouseDatabase)
            End If
            ' G-account handling is resolved for non-sales types in workflow loads as well, unlike
            ' payment discounts. CreateGAccountConfig may switch the flag off again, and the value
            ' is published to ConfigValidation only after that, so the published flag reflects
            ' those checks.
            If Not ProcessType = Enums.ImportProcessType.ImportSalesInvoice AndAlso Not ProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
                If SelectedFullConfiguration.ProcessGAccounts Is Nothing Then
                    If Not AdminConfig.ProcessGAccounts Is Nothing Then
                        .ProcessGAccounts = AdminConfig.ProcessGAccounts
                    Else
                        .ProcessGAccounts = False
                    End If
                Else
                    .ProcessGAccounts = SelectedFullConfiguration.ProcessGAccounts
                End If

                If selectconfig.ProcessGAccounts = True Then
                    CreateGAccountConfig(SelectedFullConfiguration, AdminConfig)
                End If
                With ConfigValidation.Instance
                    .ProcessGAccount = selectconfig.ProcessGAccounts.GetValueOrDefault(False)
                End With
            End If

            ' Outside the MU type this empty right object is not read by anything below.
            Dim ConfigUserRight As New KingConfigUserRight
            ' In the MU type the last processed invoice IDs come from the logged-in user's rights
            ' row for this configuration, replacing the per-configuration counters copied at the
            ' start.
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                Dim KingConfiguserrightDB As New KingConfigUserRight
                ConfigUserRight = KingConfiguserrightDB.GetConfigUserRightsByID(LoggedInUser.Instance.UserID, CInt(selectconfig.ID))
                .LastInvoiceID = ConfigUserRight.LastInvoiceID
                .LastSalesInvoiceID = ConfigUserRight.LastSalesInvoiceID
                .LastUBLInvoiceID = ConfigUserRight.LastUBLInvoiceID
                .LastUBLSalesInvoiceID = ConfigUserRight.LastUBLSalesInvoiceID
                ' Import progress fields are not part of any fallback: they are copied from the
                ' resolved configuration as they are, including Nothing.
                .ImportStartDateTime = SelectedFullConfiguration.ImportStartDateTime
                .ImportInProgress = SelectedFullConfiguration.ImportInProgress
                'Laden en controleren van MU gegevens
                LoadMUFunctionalitySettings(SelectedConfiguration, ConfigUserRight, SelectedFullConfiguration, AdminConfig, ProcessType, WorkflowConfig, DoNotCheckDirectories, ConnectionString)

            End If
        End With
        ' Returns the caller's own object, now filled; the early Return Nothing paths leave it
        ' filled only up to the failing step.
        Return selectconfig
    End Function
    ''' <summary>
    ''' Copies the webservice settings onto selectconfig and decides whether blocking invoices
    ''' through the webservice is usable. ComplainAboutThis controls whether messages appear and
    ''' whether the live test result is acted on; RequiredForWorflow picks the text for a blank
    ''' location and whether EnableWorkflow is cleared then. Most False paths apply only to
    ''' complaining calls for purchase, UBL purchase or workflow-edit processing; a blank location
    ''' while blocking is allowed returns False for every process type. Otherwise the result is
    ''' True.
    ''' </summary>
    Private Function IsWebserviceConfigValid(ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ByVal RequiredForWorflow As Boolean, ByVal ComplainAboutThis As Boolean, ProcessType As ImportProcessType) As Boolean
        With selectconfig
            'Webservice gegevens 
            If KingConfiguration.WebserviceVersion Is Nothing Then
                ' Seven webservice fields use the plain two-level fallback: the resolved
                ' configuration's value, else the default's, which may itself be Nothing.
                .WebserviceVersion = Default_KingConfiguration.WebserviceVersion
            Else
                .WebserviceVersion = KingConfiguration.WebserviceVersion
            End If

            If KingConfiguration.WebserviceProtocol Is Nothing Then
                .WebserviceProtocol = Default_KingConfiguration.WebserviceProtocol
            Else
                .WebserviceProtocol = KingConfiguration.WebserviceProtocol
            End If
            If KingConfiguration.PasswordOsp Is Nothing Then
                .PasswordOsp = Default_KingConfiguration.PasswordOsp
            Else
                .PasswordOsp = KingConfiguration.PasswordOsp
            End If
            If KingConfiguration.PasswordRemoveInvoice Is Nothing Then
                .PasswordRemoveInvoice = Default_KingConfiguration.PasswordRemoveInvoice
            Else
                .PasswordRemoveInvoice = KingConfiguration.PasswordRemoveInvoice
            End If
            If KingConfiguration.PasswordTest Is Nothing Then
                .PasswordTest = Default_KingConfiguration.PasswordTest
            Else
                .PasswordTest = KingConfiguration.PasswordTest
            End If
            If KingConfiguration.KingWebserviceLocation Is Nothing Then
                .KingWebserviceLocation = Default_KingConfiguration.KingWebserviceLocation
            Else
                .KingWebserviceLocation = KingConfiguration.KingWebserviceLocation
            End If
            If KingConfiguration.KingWebservicePort Is Nothing Then
                .KingWebservicePort = Default_KingConfiguration.KingWebservicePort
            Else
                .KingWebservicePort = KingConfiguration.KingWebservicePort
            End If


            'Voeg de poort en/of protocol toe aan de webservicelocatie voor gebruik in de connectionstring
            If .WebserviceVersion = "V1" Then
                ' V1 gets the port appended, V2 gets the protocol prefixed as well: location
                ' "host", port "81" and protocol "P" give "host:81" for V1 and "Phost:81" for V2.
                ' If any needed part is blank the location stays as copied. Because the location
                ' is recopied from the source configuration on every call, a second call rebuilds
                ' it rather than appending the port twice.
                If Not String.IsNullOrWhiteSpace(.KingWebserviceLocation) AndAlso Not String.IsNullOrWhiteSpace(.KingWebservicePort) Then
                    .KingWebserviceLocation = String.Format("{0}:{1}", .KingWebserviceLocation, .KingWebservicePort)
                End If
            ElseIf .WebserviceVersion = "V2" Then
                If Not String.IsNullOrWhiteSpace(.WebserviceProtocol) AndAlso Not String.IsNullOrWhiteSpace(.KingWebserviceLocation) AndAlso Not String.IsNullOrWhiteSpace(.KingWebservicePort) Then
                    .KingWebserviceLocation = String.Format("{0}{1}:{2}", .WebserviceProtocol, .KingWebserviceLocation, .KingWebservicePort)
                End If
            End If
            'Controleren of webserviceconfiguratie wel mogelijk wordt gebruikt
            If If(SELVINIAVersion.Instance.Type <> SELVINIAType.MU, False, .EnableWorkflow) = True AndAlso .AllowBlockInvoices = False Then
                ' The condition above holds only for the MU type with workflow on and blocking
                ' off. A complaining call for purchase-type processing then tells the user and
                ' switches workflow off; other process types and silent calls fall through to the
                ' location check.
                If ComplainAboutThis Then
                    _splashScreenService.HideSplashScreen()
                    Select Case ProcessType
                        Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                            MessageBoxServicePlatformExtensions.Show(_messageBoxService, "De webservice functionaliteit is niet actief in de configuratie, hierdoor kunnen te fiatteren facturen" & vbNewLine &
                                                                "niet worden geblokkeerd in King." & vbNewLine & vbNewLine &
                                                                "Activeer de webservices op het Factuur2King configuratie tabblad Inkoopfacturen behorend bij deze administratie.",
                                                            "King Webservice niet actief", MessageBoxButton.OK, MessageBoxImage.Error)
                            ' Workflow is switched off on selectconfig before returning, so
                            ' callers see the disabled state even where they ignore the result.
                            .EnableWorkflow = False
                            Return False
                    End Select
                End If
            Else
                'Blokkeerfacturen in King = niet, dan alleen webservice testen/gebruiken als workflow is ingeschakeld
                If .EnableWorkflow = Not True AndAlso .AllowBlockInvoices = Not True Then
                    ' Reached when workflow and blocking are both False. A complaining call for
                    ' purchase-type processing returns False here without a message. A flag that
                    ' is Nothing makes the comparison yield Nothing, which If treats as false, so
                    ' this path is skipped.
                    If ComplainAboutThis Then
                        _splashScreenService.HideSplashScreen()
                        Select Case ProcessType
                            Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                                Return False
                        End Select
                    End If
                End If
            End If
            'Maak verbinding met King Webservice indien nodig
            If String.IsNullOrWhiteSpace(.KingWebserviceLocation) AndAlso .AllowBlockInvoices = True Then
                ' A blank location while blocking is allowed always ends in False, whatever the
                ' process type; only complaining calls for purchase-type processing explain why,
                ' and only a call with RequiredForWorflow also clears EnableWorkflow.
                Select Case ProcessType
                    Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                        If ComplainAboutThis Then
                            _splashScreenService.HideSplashScreen()
                            If RequiredForWorflow Then
                                MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Er is geen webservice locatie ingevuld in de configuratie, hierdoor kunnen te fiatteren facturen" & vbNewLine &
                                                                "niet worden geblokkeerd in King." & vbNewLine & vbNewLine &
                                                                "Vul de webservice locatie in op het Factuur2King configuratie tabblad Inkoopfacturen behorend bij deze administratie.",
                                                           "Geen King Webservice locatie", MessageBoxButton.OK, MessageBoxImage.Error)
                                .EnableWorkflow = False
                            Else
                                MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Er is geen webservice locatie ingevuld in de configuratie, hierdoor kunnen facturen" & vbNewLine &
                                                                   "niet worden geblokkeerd (toegestaan in de Factuur2King configuratie van deze administratie)." & vbNewLine & vbNewLine &
                                                                   "Vul de webservice locatie in op het Factuur2King configuratie tabblad Inkoopfacturen behorend bij deze administratie.",
                                                              "Geen King Webservice locatie", MessageBoxButton.OK, MessageBoxImage.Error)
                            End If
                        End If
                End Select
                Return False
            End If

            ' Any version other than "V2", including Nothing, gets the V1 client; the object is
            ' created even when no live test follows.
            If .WebserviceVersion = "V2" Then
                .WebService = New SELVINIA.King.KingWebserviceV2
            Else
                .WebService = New SELVINIA.King.KingWebserviceV1
            End If
            ' The live test runs only when blocking is allowed. It gets the test password as
            ' access code, the location including port, and the administration code of the source
            ' configuration rather than of selectconfig.
            If .AllowBlockInvoices = True Then
                Dim ServiceSettings As New WebserviceSettings
                ServiceSettings.AccessCode = selectconfig.PasswordTest
                ServiceSettings.KingWebserviceLocation = selectconfig.KingWebserviceLocation
                ServiceSettings.AdministratieCode = KingConfiguration.AdministratieCode
                ' IsWebServiceValid returns an error text, blank on success; it also receives the
                ' OSP and remove-invoice passwords and the workflow flag, with Nothing passed as
                ' False.
                Dim errormsg = .WebService.IsWebServiceValid(ServiceSettings, selectconfig.PasswordOsp, selectconfig.PasswordRemoveInvoice, selectconfig.EnableWorkflow.GetValueOrDefault(False))

                ' Only complaining calls act on the test: a failure shows the error, restores the
                ' splash screen and switches both blocking and workflow off. A silent call returns
                ' True straight away, whatever the test returned.
                If ComplainAboutThis Then
                    If Not String.IsNullOrWhiteSpace(errormsg) Then
                        _splashScreenService.HideSplashScreen()
                        MessageBoxServicePlatformExtensions.Show(_messageBoxService, errormsg, "Fout bij testen King Webservice", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                        _splashScreenService.ShowSplashScreen()
                        .AllowBlockInvoices = False
                        .EnableWorkflow = False
                        Return False
                    End If
                Else
                    Return True
                End If
            End If

        End With
        Return True
    End Function
    ''' <summary>
    ''' Resolves the archive remark field and digital archive code with the two-level fallback,
    ''' which can leave either Nothing.
    ''' </summary>
    Private Sub LoadArchiveSettings(ByVal SelectedCofiguration As KingConfig, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig)
        'Archiefgegevens
        With selectconfig
            If KingConfiguration.ArchiefstukOpmerkingveld Is Nothing Then
                .ArchiefstukOpmerkingveld = Default_KingConfiguration.ArchiefstukOpmerkingveld
            Else
                .ArchiefstukOpmerkingveld = KingConfiguration.ArchiefstukOpmerkingveld
            End If
            If KingConfiguration.KingDigitaalArchiefCode Is Nothing Then
                .KingDigitaalArchiefCode = Default_KingConfiguration.KingDigitaalArchiefCode
            Else
                .KingDigitaalArchiefCode = KingConfiguration.KingDigitaalArchiefCode
            End If

        End With
    End Sub
    ''' <summary>
    ''' Replaces &lt;administratiecode&gt; and &lt;admin&gt; with the administration code and
    ''' &lt;gebruikersnaam&gt; with the logged-in user's name, then combines with " " and trims,
    ''' which leaves exactly one trailing separator. Example: "D:\Scan\&lt;admin&gt;" with code "01"
    ''' becomes "D:\Scan\01\ " and then "D:\Scan\01\"; an input already ending in "\" gets no second
    ''' one. The trailing separator makes CheckIfDirectoryExists test this folder itself rather than
    ''' its parent. Value must not be Nothing, as Replace is called on it.
    ''' </summary>
    Private Function GenerateAdminFolderName(ByVal Value As String) As String
        Dim WindowsUser = LoggedInUser.Instance.UserName
        Return IO.Path.Combine(Value.Replace("<administratiecode>", selectconfig.AdministratieCode).Replace("<admin>", selectconfig.AdministratieCode).Replace("<gebruikersnaam>", WindowsUser), " ").TrimEnd

    End Function
    Private Function GenerateAdminFolderNameWithoutReplacingUserName(ByVal Value As String) As String
        Dim WindowsUser = LoggedInUser.Instance.UserName
        Return IO.Path.Combine(Value.Replace("<administratiecode>", selectconfig.AdministratieCode).Replace("<admin>", selectconfig.AdministratieCode).Replace("<gebruikersnaam>", WindowsUser), " ").TrimEnd.Replace(WindowsUser, "<gebruikersnaam>")
    End Function
    ''' <summary>
    ''' Resolves the purchase-invoice settings: journal and its VAT helper account, descriptions,
    ''' invoice and portal folders, sharing credentials and a set of flags. Plain settings use the
    ''' two-level fallback, flags the three-level one. Must run after selectconfig.AdministratieCode
    ''' is known, since every folder path is expanded with it.
    ''' </summary>
    Private Sub LoadInvoiceSettings(ByVal SelectedConfiguration As KingConfig, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ByVal DoNotCheckDirectories As Boolean)
        With selectconfig
            Dim WindowsUser = LoggedInUser.Instance.UserName
            If KingConfiguration.KingDagboekCode Is Nothing Then
                .KingDagboekCode = Default_KingConfiguration.KingDagboekCode
            Else
                .KingDagboekCode = KingConfiguration.KingDagboekCode
            End If
            ' Must follow the journal code: the VAT helper account is looked up by the journal
            ' code just set, and a Nothing code is passed through as it is.
            .BTWHulprekeningCrediteur = KingDatabase.BTWHulpRekeningWithCreditor(selectconfig.KingDagboekCode)
            If KingConfiguration.DefaultTegenrekening Is Nothing Then
                .DefaultTegenrekening = Default_KingConfiguration.DefaultTegenrekening
            Else
                .DefaultTegenrekening = KingConfiguration.DefaultTegenrekening
            End If
            If KingConfiguration.CustomBoekingsgangDescription Is Nothing Then
                .CustomBoekingsgangDescription = Default_KingConfiguration.CustomBoekingsgangDescription
            Else
                .CustomBoekingsgangDescription = KingConfiguration.CustomBoekingsgangDescription
            End If
            If KingConfiguration.CustomDescription Is Nothing Then
                .CustomDescription = Default_KingConfiguration.CustomDescription
            Else
                .CustomDescription = KingConfiguration.CustomDescription
            End If
            If KingConfiguration.CustomJournalRowDescription Is Nothing Then
                .CustomJournalRowDescription = Default_KingConfiguration.CustomJournalRowDescription
            Else
                .CustomJournalRowDescription = KingConfiguration.CustomJournalRowDescription
            End If
            If KingConfiguration.CustomPaymentDescription Is Nothing Then
                .CustomPaymentDescription = Default_KingConfiguration.CustomPaymentDescription
            Else
                .CustomPaymentDescription = KingConfiguration.CustomPaymentDescription
            End If
            If KingConfiguration.SetMiscCreditor Is Nothing Then
                .SetMiscCreditor = Default_KingConfiguration.SetMiscCreditor
            Else
                .SetMiscCreditor = KingConfiguration.SetMiscCreditor
            End If

            ' Folder pattern used for each location in this method: with no own value, the
            ' default's is used only when non-blank, else the field keeps its current value. The
            ' folder is checked, possibly with a create prompt, but the result is not used here:
            ' the expanded path is stored either way, unlike the sales, workflow and custom
            ' folders, which are cleared on a failed check. A non-Nothing blank own value is
            ' expanded to "" and stored.
            If KingConfiguration.LocatiePDFScanBestanden Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.LocatiePDFScanBestanden) Then
                    CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.LocatiePDFScanBestanden), DoNotCheckDirectories)
                    .LocatiePDFScanBestanden = GenerateAdminFolderName(Default_KingConfiguration.LocatiePDFScanBestanden)
                End If
            Else
                CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.LocatiePDFScanBestanden), DoNotCheckDirectories)
                .LocatiePDFScanBestanden = GenerateAdminFolderName(KingConfiguration.LocatiePDFScanBestanden)
            End If

            If KingConfiguration.UBLInvoiceLocation Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.UBLInvoiceLocation) Then
                    CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.UBLInvoiceLocation), DoNotCheckDirectories)
                    .UBLInvoiceLocation = GenerateAdminFolderName(Default_KingConfiguration.UBLInvoiceLocation)
                End If
            Else
                CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.UBLInvoiceLocation), DoNotCheckDirectories)
                .UBLInvoiceLocation = GenerateAdminFolderName(KingConfiguration.UBLInvoiceLocation)
            End If

            If KingConfiguration.UBLSalesInvoiceLocation Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.UBLSalesInvoiceLocation) Then
                    CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.UBLSalesInvoiceLocation), DoNotCheckDirectories)
                    .UBLSalesInvoiceLocation = GenerateAdminFolderName(Default_KingConfiguration.UBLSalesInvoiceLocation)
                End If
            Else
                CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.UBLSalesInvoiceLocation), DoNotCheckDirectories)
                .UBLSalesInvoiceLocation = GenerateAdminFolderName(KingConfiguration.UBLSalesInvoiceLocation)
            End If

            ' Portal hot folders go through the same check; with DoNotCheckDirectories True the
            ' check passes without looking, and the expanded path is stored unverified.
            If KingConfiguration.PortalInvoiceHotFolderLocation Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.PortalInvoiceHotFolderLocation) Then
                    CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.PortalInvoiceHotFolderLocation), DoNotCheckDirectories)
                    .PortalInvoiceHotFolderLocation = GenerateAdminFolderName(Default_KingConfiguration.PortalInvoiceHotFolderLocation).TrimEnd
                End If
            Else
                CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.PortalInvoiceHotFolderLocation), DoNotCheckDirectories)
                .PortalInvoiceHotFolderLocation = GenerateAdminFolderName(KingConfiguration.PortalInvoiceHotFolderLocation)
            End If
            If KingConfiguration.PortalSalesInvoiceHotFolderLocation Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.PortalSalesInvoiceHotFolderLocation) Then
                    CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.PortalSalesInvoiceHotFolderLocation), DoNotCheckDirectories)
                    .PortalSalesInvoiceHotFolderLocation = GenerateAdminFolderName(Default_KingConfiguration.PortalSalesInvoiceHotFolderLocation)
                End If
            Else
                CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.PortalSalesInvoiceHotFolderLocation), DoNotCheckDirectories)
                .PortalSalesInvoiceHotFolderLocation = GenerateAdminFolderName(KingConfiguration.PortalSalesInvoiceHotFolderLocation)
            End If

            If KingConfiguration.PortalInternetbankingLocation Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.PortalInternetbankingLocation) Then
                    CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.PortalInternetbankingLocation), DoNotCheckDirectories)
                    .PortalInternetbankingLocation = GenerateAdminFolderName(Default_KingConfiguration.PortalInternetbankingLocation)
                End If
            Else
                CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.PortalInternetbankingLocation), DoNotCheckDirectories)
                .PortalInternetbankingLocation = GenerateAdminFolderName(KingConfiguration.PortalInternetbankingLocation)
            End If
            'Temp pdf folder instellen
            If KingConfiguration.TempPDFLocationSELVINIAServer Is Nothing Then
                ' The temporary PDF folder uses the same placeholder expansion and trailing
                ' separator as GenerateAdminFolderName, written out inline, and its check result
                ' is likewise not used.
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.TempPDFLocationSELVINIAServer) Then
                    CheckIfDirectoryExists(IO.Path.Combine(Default_KingConfiguration.TempPDFLocationSELVINIAServer.Replace("<administratiecode>", .AdministratieCode).Replace("<admin>", .AdministratieCode).Replace("<gebruikersnaam>", WindowsUser), " ").TrimEnd, DoNotCheckDirectories)
                    .TempPDFLocationSELVINIAServer = IO.Path.Combine(Default_KingConfiguration.TempPDFLocationSELVINIAServer.Replace("<administratiecode>", .AdministratieCode).Replace("<admin>", .AdministratieCode).Replace("<gebruikersnaam>", WindowsUser), " ").TrimEnd
                End If
            Else
                CheckIfDirectoryExists(IO.Path.Combine(KingConfiguration.TempPDFLocationSELVINIAServer.Replace("<administratiecode>", .AdministratieCode).Replace("<admin>", .AdministratieCode).Replace("<gebruikersnaam>", WindowsUser), " ").TrimEnd, DoNotCheckDirectories)
                .TempPDFLocationSELVINIAServer = IO.Path.Combine(KingConfiguration.TempPDFLocationSELVINIAServer.Replace("<administratiecode>", .AdministratieCode).Replace("<admin>", .AdministratieCode).Replace("<gebruikersnaam>", WindowsUser), " ").TrimEnd
            End If
            ' The sharing and UBL account credentials are copied with the two-level fallback and
            ' no validation, so blank values are kept.
            If KingConfiguration.InvoiceSharingUser Is Nothing Then
                .InvoiceSharingUser = Default_KingConfiguration.InvoiceSharingUser
            Else
                .InvoiceSharingUser = KingConfiguration.InvoiceSharingUser

            End If
            If KingConfiguration.InvoiceSharingPassword Is Nothing Then
                .InvoiceSharingPassword = Default_KingConfiguration.InvoiceSharingPassword
            Else
                .InvoiceSharingPassword = KingConfiguration.InvoiceSharingPassword
            End If
            If KingConfiguration.InvoiceSharingApiKey Is Nothing Then
                .InvoiceSharingApiKey = Default_KingConfiguration.InvoiceSharingApiKey
            Else
                .InvoiceSharingApiKey = KingConfiguration.InvoiceSharingApiKey
            End If
            If KingConfiguration.Go2UBLAccount Is Nothing Then
                .Go2UBLAccount = Default_KingConfiguration.Go2UBLAccount
            Else
                .Go2UBLAccount = KingConfiguration.Go2UBLAccount
            End If
            If KingConfiguration.Go2UBLPassword Is Nothing Then
                .Go2UBLPassword = Default_KingConfiguration.Go2UBLPassword
            Else
                .Go2UBLPassword = KingConfiguration.Go2UBLPassword
            End If

            ' The remaining flags use the three-level fallback; the last-resort value is False
            ' except for SplitRowsVATIncluded, ExportInDateOrder, WarnForRequiredFields and
            ' WarnForIBANRequired, which become True when neither configuration sets them.
            If KingConfiguration.SetDefaultTegenrekening Is Nothing Then
                If Not Default_KingConfiguration.SetDefaultTegenrekening Is Nothing Then
                    .SetDefaultTegenrekening = Default_KingConfiguration.SetDefaultTegenrekening
                Else
                    .SetDefaultTegenrekening = False
                End If
            Else
                .SetDefaultTegenrekening = KingConfiguration.SetDefaultTegenrekening
            End If

            If KingConfiguration.ExportAsOneBG Is Nothing Then
                If Not Default_KingConfiguration.ExportAsOneBG Is Nothing Then
                    .ExportAsOneBG = Default_KingConfiguration.ExportAsOneBG
                Else
                    .ExportAsOneBG = False
                End If
            Else
                .ExportAsOneBG = KingConfiguration.ExportAsOneBG
            End If

            If KingConfiguration.SkipZeroSplitRow Is Nothing Then
                If Not Default_KingConfiguration.SkipZeroSplitRow Is Nothing Then
                    .SkipZeroSplitRow = Default_KingConfiguration.SkipZeroSplitRow
                Else
                    .SkipZeroSplitRow = False
                End If
            Else
                .SkipZeroSplitRow = KingConfiguration.SkipZeroSplitRow
            End If

            If KingConfiguration.ManualItemNumber Is Nothing Then
                If Not Default_KingConfiguration.ManualItemNumber Is Nothing Then
                    .ManualItemNumber = Default_KingConfiguration.ManualItemNumber
                Else
                    .ManualItemNumber = False
                End If
            Else
                .ManualItemNumber = KingConfiguration.ManualItemNumber
            End If

            ' This purchase value can be replaced later in the same load, because
            ' LoadSalesInvoiceSettings writes its sales value into this same field.
            If KingConfiguration.SplitRowsVATIncluded Is Nothing Then
                If Not Default_KingConfiguration.SplitRowsVATIncluded Is Nothing Then
                    .SplitRowsVATIncluded = Default_KingConfiguration.SplitRowsVATIncluded
                Else
                    .SplitRowsVATIncluded = True
                End If
            Else
                .SplitRowsVATIncluded = KingConfiguration.SplitRowsVATIncluded
            End If


            If KingConfiguration.ExportInDateOrder Is Nothing Then
                If Not Default_KingConfiguration.ExportInDateOrder Is Nothing Then
                    .ExportInDateOrder = Default_KingConfiguration.ExportInDateOrder
                Else
                    .ExportInDateOrder = True
                End If
            Else
                .ExportInDateOrder = KingConfiguration.ExportInDateOrder
            End If

            If KingConfiguration.WarnForRequiredFields Is Nothing Then
                If Not Default_KingConfiguration.WarnForRequiredFields Is Nothing Then
                    .WarnForRequiredFields = Default_KingConfiguration.WarnForRequiredFields
                Else
                    .WarnForRequiredFields = True
                End If
            Else
                .WarnForRequiredFields = KingConfiguration.WarnForRequiredFields
            End If

            If KingConfiguration.WarnForIBANRequired Is Nothing Then
                If Not Default_KingConfiguration.WarnForIBANRequired Is Nothing Then
                    .WarnForIBANRequired = Default_KingConfiguration.WarnForIBANRequired
                Else
                    .WarnForIBANRequired = True
                End If
            Else
                .WarnForIBANRequired = KingConfiguration.WarnForIBANRequired
            End If

            If KingConfiguration.WarnForVATRequired Is Nothing Then
                If Not Default_KingConfiguration.WarnForVATRequired Is Nothing Then
                    .WarnForVATRequired = Default_KingConfiguration.WarnForVATRequired
                Else
                    .WarnForVATRequired = False
                End If
            Else
                .WarnForVATRequired = KingConfiguration.WarnForVATRequired
            End If


            If KingConfiguration.WarnForCompanyRequired Is Nothing Then
                If Not Default_KingConfiguration.WarnForCompanyRequired Is Nothing Then
                    .WarnForCompanyRequired = Default_KingConfiguration.WarnForCompanyRequired
                Else
                    .WarnForCompanyRequired = False
                End If
            Else
                .WarnForCompanyRequired = KingConfiguration.WarnForCompanyRequired
            End If

            If KingConfiguration.HideInvoiceBookingDateField Is Nothing Then
                If Not Default_KingConfiguration.HideInvoiceBookingDateField Is Nothing Then
                    .HideInvoiceBookingDateField = Default_KingConfiguration.HideInvoiceBookingDateField
                Else
                    .HideInvoiceBookingDateField = False
                End If
            Else
                .HideInvoiceBookingDateField = KingConfiguration.HideInvoiceBookingDateField
            End If

            If KingConfiguration.HideInvoiceCostBookingDateField Is Nothing Then
                If Not Default_KingConfiguration.HideInvoiceCostBookingDateField Is Nothing Then
                    .HideInvoiceCostBookingDateField = Default_KingConfiguration.HideInvoiceCostBookingDateField
                Else
                    .HideInvoiceCostBookingDateField = False
                End If
            Else
                .HideInvoiceCostBookingDateField = KingConfiguration.HideInvoiceCostBookingDateField
            End If


        End With
    End Sub
    ''' <summary>
    ''' Resolves the sales-invoice folder, journal and VAT helper account, archive type,
    ''' miscellaneous relation and counter-account settings. Unlike the purchase folders, the sales
    ''' PDF folder is stored only when CheckIfDirectoryExists succeeds and is set to Nothing on a
    ''' failed, refused or cancelled check.
    ''' </summary>
    Private Sub LoadSalesInvoiceSettings(ByRef SelectedConfiguration As KingConfig, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ByVal DoNotCheckDirectories As Boolean)
        'Verkoopfactuurgegevens
        With selectconfig
            ' With no own value and a blank default the folder keeps its current value and no
            ' check runs.
            If KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen) Then
                    If CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen), DoNotCheckDirectories) Then
                        .LocatiePDFScanBestandenVerkoopfacturen = GenerateAdminFolderName(Default_KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen)
                    Else
                        .LocatiePDFScanBestandenVerkoopfacturen = Nothing
                    End If
                End If
            Else
                If CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen), DoNotCheckDirectories) Then
                    .LocatiePDFScanBestandenVerkoopfacturen = GenerateAdminFolderName(KingConfiguration.LocatiePDFScanBestandenVerkoopfacturen)
                Else
                    .LocatiePDFScanBestandenVerkoopfacturen = Nothing
                End If
            End If
            If KingConfiguration.KingDagboekCodeVerkoopfacturen Is Nothing Then
                .KingDagboekCodeVerkoopfacturen = Default_KingConfiguration.KingDagboekCodeVerkoopfacturen
            Else
                .KingDagboekCodeVerkoopfacturen = KingConfiguration.KingDagboekCodeVerkoopfacturen
            End If
            ' As for purchases, the VAT helper account follows the freshly resolved sales journal
            ' code, so the order of these two steps matters.
            .BTWHulprekeningCrediteurSalesInvoice = KingDatabase.BTWHulpRekeningWithCreditor(selectconfig.KingDagboekCodeVerkoopfacturen)
            If KingConfiguration.KingDigitaalArchiefsoortCodeSalesInvoice Is Nothing Then
                .KingDigitaalArchiefsoortCodeSalesInvoice = Default_KingConfiguration.KingDigitaalArchiefsoortCodeSalesInvoice
            Else
                .KingDigitaalArchiefsoortCodeSalesInvoice = KingConfiguration.KingDigitaalArchiefsoortCodeSalesInvoice
            End If
            If KingConfiguration.SalesInvoiceStripKingNumber Is Nothing Then
                If Not Default_KingConfiguration.SalesInvoiceStripKingNumber Is Nothing Then
                    .SalesInvoiceStripKingNumber = Default_KingConfiguration.SalesInvoiceStripKingNumber
                Else
                    .SalesInvoiceStripKingNumber = False
                End If
            Else
                .SalesInvoiceStripKingNumber = KingConfiguration.SalesInvoiceStripKingNumber
            End If
            If KingConfiguration.DefaultMiscCreditorSalesInvoice Is Nothing Then
                .DefaultMiscCreditorSalesInvoice = Default_KingConfiguration.DefaultMiscCreditorSalesInvoice
            Else
                .DefaultMiscCreditorSalesInvoice = KingConfiguration.DefaultMiscCreditorSalesInvoice
            End If

            If KingConfiguration.SetDefaultTegenrekeningSalesInvoice Is Nothing Then
                If Not Default_KingConfiguration.SetDefaultTegenrekeningSalesInvoice Is Nothing Then
                    .SetDefaultTegenrekeningSalesInvoice = Default_KingConfiguration.SetDefaultTegenrekeningSalesInvoice
                Else
                    .SetDefaultTegenrekeningSalesInvoice = False
                End If
            Else
                .SetDefaultTegenrekeningSalesInvoice = KingConfiguration.SetDefaultTegenrekeningSalesInvoice
            End If
            If KingConfiguration.DefaultTegenrekeningSalesInvoice Is Nothing Then
                .DefaultTegenrekeningSalesInvoice = Default_KingConfiguration.DefaultTegenrekeningSalesInvoice
            Else
                .DefaultTegenrekeningSalesInvoice = KingConfiguration.DefaultTegenrekeningSalesInvoice
            End If
            If KingConfiguration.ManualItemNumberSalesInvoices Is Nothing Then
                If Not Default_KingConfiguration.ManualItemNumberSalesInvoices Is Nothing Then
                    .ManualItemNumberSalesInvoices = Default_KingConfiguration.ManualItemNumberSalesInvoices
                Else
                    .ManualItemNumberSalesInvoices = False
                End If
            Else
                .ManualItemNumberSalesInvoices = KingConfiguration.ManualItemNumberSalesInvoices
            End If
            If KingConfiguration.ManualItemNumberISExternalInvoiceID Is Nothing Then
                If Not Default_KingConfiguration.ManualItemNumberISExternalInvoiceID Is Nothing Then
                    .ManualItemNumberISExternalInvoiceID = Default_KingConfiguration.ManualItemNumberISExternalInvoiceID
                Else
                    .ManualItemNumberISExternalInvoiceID = False
                End If
            Else
                .ManualItemNumberISExternalInvoiceID = KingConfiguration.ManualItemNumberISExternalInvoiceID
            End If
            ' The sales setting is written into the shared SplitRowsVATIncluded field, overwriting
            ' the value LoadInvoiceSettings set; last-resort default True.
            If KingConfiguration.SplitRowsVATIncludedSalesInvoices Is Nothing Then
                If Not Default_KingConfiguration.SplitRowsVATIncludedSalesInvoices Is Nothing Then
                    .SplitRowsVATIncluded = Default_KingConfiguration.SplitRowsVATIncludedSalesInvoices
                Else
                    .SplitRowsVATIncluded = True
                End If
            Else
                .SplitRowsVATIncluded = KingConfiguration.SplitRowsVATIncludedSalesInvoices
            End If

        End With
    End Sub
    ''' <summary>
    ''' Loads the MU-only features, each behind its license: order matching, reference matching,
    ''' project mutations, relation creation and workflow with its extra settings. Features whose
    ''' prerequisites fail are switched off on selectconfig, with a message where the code shows
    ''' one. It relies on LoadCustomDevSettings having run first in a normal load, and calls
    ''' IsWebserviceConfigValid a second time when workflow is on.
    ''' </summary>
    Private Sub LoadMUFunctionalitySettings(ByVal SelectedConfiguration As KingConfig, ByVal ConfigUserRight As KingConfigUserRight, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ProcessType As ImportProcessType, WorkflowConfig As Boolean, DoNotCheckDirectories As Boolean, ConnectionString As String)
        With selectconfig
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                'Ordercontrole / Matching
                If SELVINIALicense.Instance.WarehouseReceiptMatchingLicense Then
                    ' Order matching is resolved only for purchase, UBL purchase and workflow
                    ' show, edit and approve process types; for sales types EnableOrderMatching
                    ' keeps its earlier value, and the checks below still act on it.
                    Select Case ProcessType
                        Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.ShowWorkflowInvoice, ImportProcessType.EditWorkflowInvoice, ImportProcessType.ApproveInvoice
                            If KingConfiguration.EnableOrderMatching Is Nothing Then
                                If Not Default_KingConfiguration.EnableOrderMatching Is Nothing Then
                                    .EnableOrderMatching = Default_KingConfiguration.EnableOrderMatching
                                Else
                                    .EnableOrderMatching = False
                                End If
                            Else
                                .EnableOrderMatching = KingConfiguration.EnableOrderMatching
                            End If
                    End Select

                    If .EnableOrderMatching = True Then
                        ' With the custom-dev flag on CustomDevSingleton set, receipt settings
                        ' come from the alternate connection string. In a normal load
                        ' LoadCustomDevSettings has just set it, when UseCustomWarehouseDatabase
                        ' was passed and a code was found; a workflow load reads whatever the
                        ' singleton already holds.
                        If CustomDevSingleton.Instance.IsPrideVikCustomDevActive Then 'Warehouse receipts worden uit andere custom database gehaald
                            .WarehouseReceiptSettings = GetWarehouseReceiptSettingsFromKing(ODBCSingleton.Instance.PridevikCustomDevConnectionString)
                        Else
                            .WarehouseReceiptSettings = GetWarehouseReceiptSettingsFromKing(ODBCSingleton.Instance.ConnectionString)
                        End If
                        ' GetWarehouseReceiptSettingsFromKing returns an unfilled setting after
                        ' its own message when the journal or ledger is missing, so this test
                        ' switches matching off without a second message.
                        If String.IsNullOrWhiteSpace(.WarehouseReceiptSettings.KingPurchaseDagboek) OrElse String.IsNullOrWhiteSpace(.WarehouseReceiptSettings.PurchasesLedgerNumber) Then
                            .EnableOrderMatching = False
                        End If
                    End If
                    ' Detail settings are loaded only when matching survived the test above.
                    If .EnableOrderMatching = True Then
                        CreateWarehouseMatchingConfig(KingConfiguration, Default_KingConfiguration)
                    End If
                End If
                'Referentie matching
                If SELVINIALicense.Instance.LedgermatchingLicense Then
                    ' Reference matching uses the three-level fallback with False as last resort.
                    If KingConfiguration.EnableLedgerMatching Is Nothing Then
                        If Not Default_KingConfiguration.EnableLedgerMatching Is Nothing Then
                            .EnableLedgerMatching = Default_KingConfiguration.EnableLedgerMatching
                        Else
                            .EnableLedgerMatching = False
                        End If
                    Else
                        .EnableLedgerMatching = KingConfiguration.EnableLedgerMatching
                    End If
                    'Zowel referentieveld instellingen als tussenrekening bij inkoop en verkoop controleren
                    If .EnableLedgerMatching = True Then
                        ' Both interim ledger numbers are loaded first; only the one matching the
                        ' process type is then required, and a blank one switches reference
                        ' matching off with a message. Other process types keep it on without
                        ' either test.
                        CreateLedgerMatchingConfig(KingConfiguration, Default_KingConfiguration)
                        Select Case ProcessType
                            Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                                If String.IsNullOrWhiteSpace(.LedgerMatchingLedgernumber) Then
                                    _splashScreenService.HideSplashScreen()
                                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Er is geen referentie tussenrekening bij inkoopfacturen ingevuld in de configuratie." & vbNewLine &
                                                               "Hierdoor kunnen geen referentienummers worden opgehaald (toegestaan in de Factuur2King configuratie van deze administratie)." & vbNewLine &
                                                               "Vul deze in op het Factuur2King configuratie tabblad Tussenrekening behorend bij deze administratie.", "Geen referentie tussenrekening bij inkoopfacturen", MessageBoxButton.OK, MessageBoxImage.Error)
                                    .EnableLedgerMatching = False
                                End If
                            Case ImportProcessType.ImportSalesInvoice, ImportProcessType.ImportUBLSalesInvoice
                                If String.IsNullOrWhiteSpace(.LedgerMatchingLedgernumberSalesInvoice) Then
                                    _splashScreenService.HideSplashScreen()
                                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Er is geen referentie tussenrekening bij verkoopfacturen ingevuld in de configuratie." & vbNewLine &
                                                               "Hierdoor kunnen geen referentienummers worden opgehaald (toegestaan in de Factuur2King configuratie van deze administratie)." & vbNewLine &
                                                               "Vul deze in op het Factuur2King configuratie tabblad Tussenrekening behorend bij deze administratie.", "Geen referentie tussenrekening bij verkoopfacturen", MessageBoxButton.OK, MessageBoxImage.Error)
                                    .EnableLedgerMatching = False
                                End If

                        End Select


                    End If
                End If
                ' The shared project-mutation flag is reset on each MU load before the license
                ' check, so a value left by an earlier configuration does not carry over; it
                ' becomes True only when this configuration enables the feature.
                KingConfigSingleton.Instance.EnableProjectMutations = False
                If SELVINIALicense.Instance.ProjectMutationsLicense Then
                    If KingConfiguration.EnableProjectMutations Is Nothing Then
                        If Not Default_KingConfiguration.EnableProjectMutations Is Nothing Then
                            .EnableProjectMutations = Default_KingConfiguration.EnableProjectMutations
                        Else
                            .EnableProjectMutations = False
                        End If
                    Else
                        .EnableProjectMutations = KingConfiguration.EnableProjectMutations
                    End If
                    If .EnableProjectMutations = True Then
                        ' The shared flag is raised before CreateNewProjectMutationConfig checks
                        ' its prerequisites; a failure there is recorded in
                        ' MissingConfigForNewProjectMutation and does not lower this flag.
                        KingConfigSingleton.Instance.EnableProjectMutations = True
                        'Zowel dagboek als job controleren
                        Select Case ProcessType
                            ' Project prerequisites are only checked for purchase-type processing,
                            ' and the function's Boolean result is not used.
                            Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                                CreateNewProjectMutationConfig(selectconfig, KingConfiguration, Default_KingConfiguration, DoNotCheckDirectories, ConnectionString)
                        End Select
                    End If
                End If
                'Create new relation functionaliteit
                If Not WorkflowConfig Then
                    ' Relation creation is resolved only for normal loads, with the three-level
                    ' fallback.
                    If KingConfiguration.AllowNewRelations Is Nothing Then
                        If Not Default_KingConfiguration.AllowNewRelations Is Nothing Then
                            .AllowNewRelations = Default_KingConfiguration.AllowNewRelations
                        Else
                            .AllowNewRelations = False
                        End If
                    Else
                        .AllowNewRelations = KingConfiguration.AllowNewRelations
                    End If
                    ' Relation jobs are resolved only when new relations are allowed;
                    ' CreateNewCredDebLedgerConfig additionally needs the user's CreateNewCreditor
                    ' right.
                    If selectconfig.AllowNewRelations = True Then
                        CreateNewCredDebLedgerConfig(selectconfig, ConfigUserRight, KingConfiguration, Default_KingConfiguration, ProcessType, DoNotCheckDirectories, ConnectionString)
                    End If
                End If

                ' Werkstroom gegevens
                If .EnableWorkflow = True Then
                    ' With workflow on, blocking is forced on for purchase-type processing even
                    ' when the configuration disallows it; the webservice check below then sees
                    ' that forced value.
                    If .AllowBlockInvoices = Not True Then
                        Select Case ProcessType
                            Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                                .AllowBlockInvoices = True
                        End Select
                        'bij Workflow moet AllowBlockInvoices aan staan, anders blijft de workflowicoon gewoon op grijs staan'
                    End If
                    ' Workflow loads test silently, normal loads with messages, both with
                    ' RequiredForWorflow True; either way a False result switches workflow off.
                    ' All webservice fields are recopied, so the location is rebuilt rather than
                    ' extended.
                    If WorkflowConfig Then
                        'Controleren of webserviceconfiguratie wel mogelijk wordt gebruikt voor de werkstroom
                        If Not IsWebserviceConfigValid(KingConfiguration, Default_KingConfiguration, True, False, ProcessType) Then
                            .EnableWorkflow = False
                        End If
                    Else
                        'Controleren of webserviceconfiguratie wel mogelijk wordt gebruikt voor de werkstroom
                        If Not IsWebserviceConfigValid(KingConfiguration, Default_KingConfiguration, True, True, ProcessType) Then
                            .EnableWorkflow = False
                        End If
                    End If
                    ' The extra workflow settings are loaded only when workflow survived the
                    ' webservice check; otherwise they keep their earlier values.
                    If .EnableWorkflow = True Then
                        'Extra werkstroom instellingen laden
                        If KingConfiguration.WorkflowMaxDays = Nothing Then
                            ' The test above uses = Nothing instead of Is Nothing; for a
                            ' non-nullable numeric property VB reads that as a comparison with 0,
                            ' so a zero value takes the default's.
                            .WorkflowMaxDays = Default_KingConfiguration.WorkflowMaxDays
                        Else
                            .WorkflowMaxDays = KingConfiguration.WorkflowMaxDays
                        End If
                        If KingConfiguration.WorkflowOverruleStatus Is Nothing Then
                            If Not Default_KingConfiguration.WorkflowOverruleStatus Is Nothing Then
                                .WorkflowOverruleStatus = Default_KingConfiguration.WorkflowOverruleStatus
                            Else
                                .WorkflowOverruleStatus = False
                            End If
                        Else
                            .WorkflowOverruleStatus = KingConfiguration.WorkflowOverruleStatus
                        End If
                        If KingConfiguration.AllowedToForwardInvoice Is Nothing Then
                            If Not Default_KingConfiguration.AllowedToForwardInvoice Is Nothing Then
                                .AllowedToForwardInvoice = Default_KingConfiguration.AllowedToForwardInvoice
                            Else
                                .AllowedToForwardInvoice = False
                            End If
                        Else
                            .AllowedToForwardInvoice = KingConfiguration.AllowedToForwardInvoice
                        End If
                        If KingConfiguration.ShowWorkflowRemarks Is Nothing Then
                            If Not Default_KingConfiguration.ShowWorkflowRemarks Is Nothing Then
                                .ShowWorkflowRemarks = Default_KingConfiguration.ShowWorkflowRemarks
                            Else
                                .ShowWorkflowRemarks = False
                            End If
                        Else
                            .ShowWorkflowRemarks = KingConfiguration.ShowWorkflowRemarks
                        End If
                        If KingConfiguration.EditInvoiceInKing Is Nothing Then
                            If Not Default_KingConfiguration.EditInvoiceInKing Is Nothing Then
                                .EditInvoiceInKing = Default_KingConfiguration.EditInvoiceInKing
                            Else
                                .EditInvoiceInKing = False
                            End If
                        Else
                            .EditInvoiceInKing = KingConfiguration.EditInvoiceInKing
                        End If
                        If KingConfiguration.EditApproversInDashboard Is Nothing Then
                            If Not Default_KingConfiguration.EditApproversInDashboard Is Nothing Then
                                .EditApproversInDashboard = Default_KingConfiguration.EditApproversInDashboard
                            Else
                                .EditApproversInDashboard = False
                            End If
                        Else
                            .EditApproversInDashboard = KingConfiguration.EditApproversInDashboard
                        End If
                        If KingConfiguration.RequireMinimumOneApprover Is Nothing Then
                            If Not Default_KingConfiguration.RequireMinimumOneApprover Is Nothing Then
                                .RequireMinimumOneApprover = Default_KingConfiguration.RequireMinimumOneApprover
                            Else
                                .RequireMinimumOneApprover = False
                            End If
                        Else
                            .RequireMinimumOneApprover = KingConfiguration.RequireMinimumOneApprover
                        End If
                        If KingConfiguration.ApproverCanAccessDashboard Is Nothing Then
                            If Not Default_KingConfiguration.ApproverCanAccessDashboard Is Nothing Then
                                .ApproverCanAccessDashboard = Default_KingConfiguration.ApproverCanAccessDashboard
                            Else
                                .ApproverCanAccessDashboard = False
                            End If
                        Else
                            .ApproverCanAccessDashboard = KingConfiguration.ApproverCanAccessDashboard
                        End If
                        If KingConfiguration.WorkflowKeepBlockWhenApproved Is Nothing Then
                            If Not Default_KingConfiguration.WorkflowKeepBlockWhenApproved Is Nothing Then
                                .WorkflowKeepBlockWhenApproved = Default_KingConfiguration.WorkflowKeepBlockWhenApproved
                            Else
                                .WorkflowKeepBlockWhenApproved = False
                            End If
                        Else
                            .WorkflowKeepBlockWhenApproved = KingConfiguration.WorkflowKeepBlockWhenApproved
                        End If
                        If KingConfiguration.WorkflowCommentRequired Is Nothing Then
                            If Not Default_KingConfiguration.WorkflowCommentRequired Is Nothing Then
                                .WorkflowCommentRequired = Default_KingConfiguration.WorkflowCommentRequired
                            Else
                                ' Unlike the Boolean settings this one is text; "Nooit" is its
                                ' last-resort value.
                                .WorkflowCommentRequired = "Nooit"
                            End If
                        Else
                            .WorkflowCommentRequired = KingConfiguration.WorkflowCommentRequired
                        End If
                        If KingConfiguration.EnableWorkflowTemporaryPDFLocation Is Nothing Then
                            If Not Default_KingConfiguration.EnableWorkflowTemporaryPDFLocation Is Nothing Then
                                .EnableWorkflowTemporaryPDFLocation = Default_KingConfiguration.EnableWorkflowTemporaryPDFLocation
                            Else
                                .EnableWorkflowTemporaryPDFLocation = False
                            End If
                        Else
                            .EnableWorkflowTemporaryPDFLocation = KingConfiguration.EnableWorkflowTemporaryPDFLocation
                        End If
                        ' The temporary folder is checked with the user name filled in but stored
                        ' with the placeholder put back by
                        ' GenerateAdminFolderNameWithoutReplacingUserName; a failed check clears
                        ' it to Nothing.
                        If KingConfiguration.WorkflowTemporaryPDFLocation Is Nothing Then
                            If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.WorkflowTemporaryPDFLocation) Then
                                If CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.WorkflowTemporaryPDFLocation), DoNotCheckDirectories) Then
                                    .WorkflowTemporaryPDFLocation = GenerateAdminFolderNameWithoutReplacingUserName(Default_KingConfiguration.WorkflowTemporaryPDFLocation)
                                Else
                                    .WorkflowTemporaryPDFLocation = Nothing
                                End If
                            End If
                        Else
                            If CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.WorkflowTemporaryPDFLocation), DoNotCheckDirectories) Then
                                .WorkflowTemporaryPDFLocation = GenerateAdminFolderNameWithoutReplacingUserName(KingConfiguration.WorkflowTemporaryPDFLocation)
                            Else
                                .WorkflowTemporaryPDFLocation = Nothing
                            End If
                        End If
                        ' Only a warning: workflow stays on when the temporary location is enabled
                        ' but blank or was cleared by the failed check above.
                        If .EnableWorkflowTemporaryPDFLocation = True AndAlso String.IsNullOrWhiteSpace(.WorkflowTemporaryPDFLocation) Then
                            _splashScreenService.HideSplashScreen()
                            MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Er is geen tijdelijke opslaglocatie voor te fiatteren factuurbestanden ingevuld in de configuratie of deze is niet bereikbaar." & vbNewLine &
                                                                         "Hierdoor kunnen facturen niet worden gekopieerd (toegestaan in de Factuur2King configuratie van deze administratie)" &
                                                                         " naar een voor de fiatteurs (wel) toegankelijke aparte map." & vbNewLine &
                                                                         "Vul deze in op het Factuur2King configuratie tabblad Fiattering behorend bij deze administratie.", "Geen opslaglocatie tijdelijke factuurbestanden", MessageBoxButton.OK, MessageBoxImage.Error)
                        End If
                    End If
                    ' Factuur Portal instellingen testen
                    If SELVINIALicense.Instance.InvoicePortalLicense AndAlso Not IsOnlinePortalEnabled() Then
                        ' This portal check sits inside the outer workflow test made before the
                        ' webservice check, so it also runs when that check has just switched
                        ' workflow off. IsOnlinePortalEnabled repeats the license test and adds
                        ' the MU test, both already true here.
                        _splashScreenService.HideSplashScreen()
                        MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Voor deze administratie is fiattering geactiveerd en is een factuurportal licentie aanwezig, maar de factuurportal inloggegevens ontbreken.{0}" &
                                                                     "Hierdoor kunnen te fiatteren facturen niet met het portal worden gesynchroniseerd.{0}{0}Vul de factuurportal inloggegevens in bij Configuratie > Factuur2King licentie.",
                                                          Environment.NewLine), "Geen factuurportal inloggegevens", MessageBoxButton.OK, MessageBoxImage.Error)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reports whether portal credentials are stored: both the registry user and password must be
    ''' non-blank. Outside the MU type or without a portal license it returns False without reading
    ''' the registry.
    ''' </summary>
    Private Function IsOnlinePortalEnabled() As Boolean
        Dim result As Boolean = False
        If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
            Dim username As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
            Dim password As String = ""
            Try
                ' The stored password is first passed through Decryptvalue; if that throws, the
                ' raw registry value is used, so a value Decryptvalue cannot handle still counts
                ' when non-blank.
                password = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
            Catch ex As Exception
                password = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
            End Try


            If String.IsNullOrWhiteSpace(username) Or String.IsNullOrWhiteSpace(password) Then
                result = False
            Else
                result = True
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Loads the custom file locations. The warehouse database part applies only when
    ''' IsPrideVikCustomDevActive is set and the caller passes UseCustomWarehouseDatabase.
    ''' </summary>
    Private Sub LoadCustomDevSettings(ByRef SelectedConfiguration As KingConfig, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ByVal DoNotCheckDirectories As Boolean, ByVal UseCustomWarehouseDatabase As Boolean)
        'Specifieke File Locaties
        Dim WindowsUser = LoggedInUser.Instance.UserName
        With selectconfig
            ' CustomDev uses the two-level fallback; the two custom folders follow the
            ' sales-folder pattern and are cleared to Nothing when the check fails.
            If KingConfiguration.CustomDev Is Nothing Then
                .CustomDev = Default_KingConfiguration.CustomDev
            Else
                .CustomDev = KingConfiguration.CustomDev
            End If
            If KingConfiguration.CustomDev_PDFLocation1 Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.CustomDev_PDFLocation1) Then
                    If CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.CustomDev_PDFLocation1), DoNotCheckDirectories) Then
                        .CustomDev_PDFLocation1 = GenerateAdminFolderName(Default_KingConfiguration.CustomDev_PDFLocation1)
                    Else
                        .CustomDev_PDFLocation1 = Nothing
                    End If
                End If
            Else
                If CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.CustomDev_PDFLocation1), DoNotCheckDirectories) Then
                    .CustomDev_PDFLocation1 = GenerateAdminFolderName(KingConfiguration.CustomDev_PDFLocation1)
                Else
                    .CustomDev_PDFLocation1 = Nothing
                End If
            End If
            If KingConfiguration.CustomDev_XMLLocation1 Is Nothing Then
                If Not String.IsNullOrWhiteSpace(Default_KingConfiguration.CustomDev_XMLLocation1) Then
                    If CheckIfDirectoryExists(GenerateAdminFolderName(Default_KingConfiguration.CustomDev_XMLLocation1), DoNotCheckDirectories) Then
                        .CustomDev_XMLLocation1 = GenerateAdminFolderName(Default_KingConfiguration.CustomDev_XMLLocation1)
                    Else
                        .CustomDev_XMLLocation1 = Nothing
                    End If
                End If
            Else
                If CheckIfDirectoryExists(GenerateAdminFolderName(KingConfiguration.CustomDev_XMLLocation1), DoNotCheckDirectories) Then
                    .CustomDev_XMLLocation1 = GenerateAdminFolderName(KingConfiguration.CustomDev_XMLLocation1)
                Else
                    .CustomDev_XMLLocation1 = Nothing
                End If

            End If

            ' This part writes the shared ODBCSingleton and KingConfigSingleton, so its values
            ' stay visible to later loads until another load overwrites them.
            If CustomDevSingleton.Instance.IsPrideVikCustomDevActive Then
                If UseCustomWarehouseDatabase Then
                    If KingConfiguration.CustomDev_AdmiCode Is Nothing Then
                        .CustomDev_AdmiCode = Default_KingConfiguration.CustomDev_AdmiCode
                    Else
                        .CustomDev_AdmiCode = KingConfiguration.CustomDev_AdmiCode
                    End If
                    If Logging.IsLoggingEnabled() Then
                        _logger.Info("    CustomDev_AdmiCode: " & .CustomDev_AdmiCode)
                    End If
                    ' The alternate connection string is taken from the user's own configuration
                    ' collection by administration code: with code "02" and entries for "01" and
                    ' "02", the "02" entry's ODBCConnectionString is used. The ?. operator yields
                    ' Nothing when no entry matches, and that Nothing is still stored on
                    ' ODBCSingleton below.
                    If Not String.IsNullOrWhiteSpace(.CustomDev_AdmiCode) Then
                        'hier moet dynamisch worden bepaald of de administratiecode niet een administratie is waar de gebruiker toegang tot heeft, dan kan
                        'de connectionstring van een adminitratie worden gebruikt die de gebruiker niet heeft geconfigureerd in SELVINIA.
                        'Sla de connectionsstring van de specifieke warehousedatabase op voor de custom dev administratie code.
                        Dim ConnectionString As String = SELVINIA.Common.Singletons.ExportToKingConfig.Instance.KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = .CustomDev_AdmiCode)?.ODBCConnectionString

                        ' The Try block only logs whether the code was found; it neither changes
                        ' ConnectionString nor prevents the assignment that follows.
                        Try
                            Dim mykingconfig = SELVINIA.Common.Singletons.ExportToKingConfig.Instance.KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = .CustomDev_AdmiCode)
                            If mykingconfig Is Nothing Then
                                If Logging.IsLoggingEnabled() Then
                                    _logger.Info(String.Format("    Admicode {0} not found in kingconfigcollection for this user!", .CustomDev_AdmiCode))
                                End If
                            Else
                                If Logging.IsLoggingEnabled() Then
                                    _logger.Info("    Warehouse Connectionstring: " & ConnectionString)
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        ' Stored on the shared ODBCSingleton, where LoadMUFunctionalitySettings
                        ' reads it when fetching warehouse receipt settings later in the same
                        ' load.
                        ODBCSingleton.Instance.PridevikCustomDevConnectionString = ConnectionString
                        If Logging.IsLoggingEnabled() Then
                            _logger.Info("    PridevikCustomDevConnectionString: " & ODBCSingleton.Instance.PridevikCustomDevConnectionString)
                        End If
                    End If

                    If KingConfiguration.CustomDev_VRBuyingLedgerNumber Is Nothing Then
                        .CustomDev_VRBuyingLedgerNumber = Default_KingConfiguration.CustomDev_VRBuyingLedgerNumber
                    Else
                        .CustomDev_VRBuyingLedgerNumber = KingConfiguration.CustomDev_VRBuyingLedgerNumber
                    End If
                    If Logging.IsLoggingEnabled() Then
                        _logger.Info("    CustomDev_VRBuyingLedgerNumber: " & .CustomDev_VRBuyingLedgerNumber)
                    End If
                    ' Also published on KingConfigSingleton; this is the only place here that sets
                    ' it, so without the custom-dev flag and UseCustomWarehouseDatabase the
                    ' singleton keeps its earlier value.
                    KingConfigSingleton.Instance.CustomDev_VRBuyingLedgerNumber = .CustomDev_VRBuyingLedgerNumber
                    'Dit zou in de bedrijfsgegevens van King moeten worden ingesteld, maar deze vrije rubriek wordt standaard ondersteund.
                    'Verder blijft het mogelijk om per administratie een afwijkende rubriek in te stellen
                End If

            End If

        End With


    End Sub
    ''' <summary>
    ''' Resolves the archive and journal job numbers and then their import files and log paths
    ''' through CheckKingJobSettings, which may prompt to link another job or create folders.
    ''' Returns False when either job ends up missing.
    ''' </summary>
    Private Function GetFileLocationsfromKingJob(ByVal SelectedConfiguration As KingConfig, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ByVal DoNotCheckDirectories As Boolean, ConnectionString As String) As Boolean
        With selectconfig
            ' A job number of "0" counts as unset, like Nothing, and takes the default's number;
            ' an empty string does not and is kept.
            If KingConfiguration.ArchiveJobNumber Is Nothing OrElse KingConfiguration.ArchiveJobNumber = "0" Then
                .ArchiveJobNumber = Default_KingConfiguration.ArchiveJobNumber
            Else
                .ArchiveJobNumber = KingConfiguration.ArchiveJobNumber
            End If
            If KingConfiguration.JournalJobNumber Is Nothing OrElse KingConfiguration.JournalJobNumber = "0" Then
                .JournalJobNumber = Default_KingConfiguration.JournalJobNumber
            Else
                .JournalJobNumber = KingConfiguration.JournalJobNumber
            End If

            Dim failed = False
            ' The With-object properties are passed ByRef, so VB copies them in and writes them
            ' back after the call; the number, file and log path that CheckKingJobSettings
            ' resolves thus land on selectconfig.
            CheckKingJobSettings(KingJobType.Archive, .AdministratieCode, .ArchiveJobNumber, .ArchiveJobFilename, .KingJobFoutlogDigitaalArchief, failed, ConnectionString, DoNotCheckDirectories, SelectedConfiguration, KingConfiguration, "Digitaal Archief importbestand")

            ' Both jobs are checked before either result is looked at, so problems with both are
            ' reported in one load.
            Dim failedjournal = False
            CheckKingJobSettings(KingJobType.Journal, .AdministratieCode, .JournalJobNumber, .JournalJobFilename, .KingJobFoutLogJournaal, failedjournal, ConnectionString, DoNotCheckDirectories, SelectedConfiguration, KingConfiguration, "Journaalpost importbestand")

            ' Either failure makes loadConfiguration abort with Nothing.
            If failed Then Return False
            If failedjournal Then Return False
            Return True
        End With
    End Function

    ''' <summary>
    ''' Returns the job's MakeJoblog flag as read from KingDatabase, or False when no job has that
    ''' number; CheckKingJobSettings treats False as a job that does not always write a log.
    ''' </summary>
    Private Function IsKingJobLogDisabled(ByVal JobNumber As String, JobType As KingJobType, ConnectionString As String) As Boolean
        Dim KingJob = KingDatabase.GetKingJobByJobNumber(JobNumber, JobType, ConnectionString)
        If Not KingJob Is Nothing Then
            Return KingJob.MakeJoblog
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Fallback when the configured job is missing: offers the King job found by the text SELVINIA for
    ''' linking. Returns False when none is found, when the user answers No, or when
    ''' UpdateKingJobNumber fails. Only on True are JobNumber, JobFileName and JobFoutLog changed.
    ''' </summary>
    Private Function FindOtherJobsAndAskToSave(SelectedConfiguration As KingConfig, KingConfiguration As KingConfig, JobType As KingJobType, ByRef JobNumber As String, ConnectionString As String, ByRef JobFileName As String, ByRef JobFoutLog As String) As Boolean

        With selectconfig
            ' Looks for a job of the same type whose name contains the fixed search text; when
            ' there is none the user is told and nothing changes.
            Dim King_Job = KingDatabase.GetKingJobByNameContains("SELVINIA", JobType, ConnectionString)
            If King_Job Is Nothing Then
                _splashScreenService.HideSplashScreen()
                MessageBoxServiceExtensions.ShowMessage(_messageBoxService, String.Format("Een {0} job met jobnummer ""{1}"" kan niet worden gevonden in deze administratie,{2}" &
                                                                                       "en we hebben ook geen job kunnen vinden met SELVINIA in de titel.{3}{4}Maak een nieuwe job aan voor deze administratie of neem deze over " &
                                                                               "van een andere administratie.", JobType.GetDescription, JobNumber, Environment.NewLine, Environment.NewLine, Environment.NewLine),
                                          "Job niet gevonden", MessageButton.OK, MessageIcon.Error)
                Return False
            Else
                Dim dialog As MessageResult
                ' In VB a Nothing string equals "", so both a missing and an empty job number get
                ' the "no job linked" question; any other number gets the "not found" question.
                If JobNumber = "" Then
                    _splashScreenService.HideSplashScreen()
                    dialog = MessageBoxServiceExtensions.ShowMessage(_messageBoxService, String.Format("Er is geen {0} job gekoppeld in deze administratie, maar in King hebben{1}" &
                                                          "we wel een {2} job met ""SELVINIA"" in de titel gevonden: ""{3} - {4}"".{5}{6}Wilt u deze job" &
                                                              " koppelen aan deze configuratie?", JobType.GetDescription, Environment.NewLine, JobType.GetDescription, CInt(King_Job.Jobnumber).ToString("D3"), King_Job.Description, Environment.NewLine, Environment.NewLine),
                                                              "Job niet gevonden", MessageButton.YesNo, MessageIcon.Error)

                Else
                    _splashScreenService.HideSplashScreen()
                    dialog = MessageBoxServiceExtensions.ShowMessage(_messageBoxService, String.Format("Een {0} job met jobnummer ""{1}"" kan niet worden gevonden in deze administratie, maar in King hebben{2}" &
                                                                           "we wel een job met ""SELVINIA"" in de titel gevonden: ""{3} - {4}"".{5}{6}Wilt u deze job" &
                                                                " koppelen aan deze configuratie?", JobType.GetDescription, JobNumber, Environment.NewLine, CInt(King_Job.Jobnumber).ToString("D3"), King_Job.Description, Environment.NewLine, Environment.NewLine),
                                                           "Job niet gevonden", MessageButton.YesNo, MessageIcon.Error)
                End If
                ' Only an explicit No stops here; the YesNo dialog offers no other answer.
                If dialog = MessageResult.No Then
                    Return False
                End If
                ' Job numbers are formatted to at least three digits: Jobnumber 7 becomes "007",
                ' while 1234 stays "1234".
                Dim NewJobNumber = CInt(King_Job.Jobnumber).ToString("D3")
                If String.IsNullOrWhiteSpace(NewJobNumber) Then
                    Return False
                Else
                    ' A configuration still on default settings is switched to its own settings
                    ' before the new number is kept: the matching job field is set,
                    ' UseCustomConfig turned on for both references, and the configuration saved.
                    ' In the shown call paths SelectedConfiguration and selectconfig are the same
                    ' object.
                    If .UseCustomConfig = Not True Then
                        If JobType = KingJobType.Archive Then
                            SelectedConfiguration.ArchiveJobNumber = NewJobNumber
                        ElseIf JobType = KingJobType.Journal Then
                            SelectedConfiguration.JournalJobNumber = NewJobNumber
                        ElseIf JobType = KingJobType.Creditor Then
                            SelectedConfiguration.CreditorJobNumber = NewJobNumber
                        ElseIf JobType = KingJobType.Debtor Then
                            SelectedConfiguration.DebtorJobNumber = NewJobNumber
                        ElseIf JobType = KingJobType.Ledger Then
                            SelectedConfiguration.LedgerJobNumber = NewJobNumber
                        ElseIf JobType = KingJobType.ProjectMutation Then
                            SelectedConfiguration.ProjectMutationJobNumber = NewJobNumber

                        End If
                        SelectedConfiguration.UseCustomConfig = True
                        .UseCustomConfig = True
                        ' The cast requires the injected message service to be a
                        ' WinUIMessageBoxService; any other implementation makes CType throw
                        ' InvalidCastException here.
                        SaveConfiguration.SaveConfig(False, SelectedConfiguration, CType(_messageBoxService, WinUIMessageBoxService), True)
                    End If

                    ' The new values are only handed back when UpdateKingJobNumber succeeds. The
                    ' import file gets <admin> replaced, the log both <admin> and <job_nummer>:
                    ' "L\<admin>_<job_nummer>.log" with code "01" and job "007" becomes
                    ' "L\01_007.log". In the default-settings case KingConfiguration.ID is the
                    ' selected ID copied at the start of loadConfiguration.
                    If KingConfig.UpdateKingJobNumber(KingConfiguration.ID, JobType, NewJobNumber) Then
                        JobNumber = NewJobNumber
                        JobFileName = King_Job.Filename.Replace("<admin>", .AdministratieCode)
                        JobFoutLog = King_Job.LogFilename.Replace("<admin>", .AdministratieCode).Replace("<job_nummer>", NewJobNumber)
                        Return True
                    Else
                        Return False

                    End If
                End If

            End If
        End With
    End Function
    ''' <summary>
    ''' Resolves the creditor, debtor and ledger job numbers and files for creating new relations.
    ''' All three depend on the user's CreateNewCreditor right; without it the MissingConfigForNew
    ''' flags keep their earlier values. Results reach those flags through ByRef; the function
    ''' returns True on every path.
    ''' </summary>
    Private Function CreateNewCredDebLedgerConfig(ByVal SelectedConfiguration As KingConfig, ByVal ConfigUserRight As KingConfigUserRight, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, ProcessType As ImportProcessType, DoNotCheckDirectories As Boolean, ConnectionString As String) As Boolean


        'Create new relation functionaliteit
        With selectconfig
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                If ConfigUserRight.CreateNewCreditor Then
                    'Alleen de importbestand nummers worden geldig als de createnewrelation ook is aangezet
                    If KingConfiguration.CreditorJobNumber Is Nothing OrElse KingConfiguration.CreditorJobNumber = "0" Then
                        .CreditorJobNumber = Default_KingConfiguration.CreditorJobNumber
                    Else
                        .CreditorJobNumber = KingConfiguration.CreditorJobNumber
                    End If
                    If KingConfiguration.DebtorJobNumber Is Nothing OrElse KingConfiguration.DebtorJobNumber = "0" Then
                        .DebtorJobNumber = Default_KingConfiguration.DebtorJobNumber
                    Else
                        .DebtorJobNumber = KingConfiguration.DebtorJobNumber
                    End If
                    If KingConfiguration.LedgerJobNumber Is Nothing OrElse KingConfiguration.LedgerJobNumber = "0" Then
                        .LedgerJobNumber = Default_KingConfiguration.LedgerJobNumber
                    Else
                        .LedgerJobNumber = KingConfiguration.LedgerJobNumber
                    End If

                    ' The creditor job is checked only for purchase-type processing, the debtor
                    ' job only for sales, and the ledger job for every process type; an unchecked
                    ' flag keeps its earlier value.
                    Select Case ProcessType
                        Case ImportProcessType.ImportInvoice, ImportProcessType.ImportUBLInvoice, ImportProcessType.EditWorkflowInvoice
                            CheckKingJobSettings(KingJobType.Creditor, .AdministratieCode, .CreditorJobNumber, .CreditorJobFilename, .KingJobFoutLogCreditors, .MissingConfigForNewCreditor, ConnectionString, DoNotCheckDirectories, SelectedConfiguration, KingConfiguration, "Cred/Deb/Grootboek import")
                    End Select
                    If ProcessType = ImportProcessType.ImportSalesInvoice OrElse ProcessType = ImportProcessType.ImportUBLSalesInvoice Then
                        CheckKingJobSettings(KingJobType.Debtor, .AdministratieCode, .DebtorJobNumber, .DebtorJobFilename, .KingJobFoutLogDebtors, .MissingConfigForNewDebtor, ConnectionString, DoNotCheckDirectories, SelectedConfiguration, KingConfiguration, "Cred/Deb/Grootboek import")
                    End If
                    CheckKingJobSettings(KingJobType.Ledger, .AdministratieCode, .LedgerJobNumber, .LedgerJobFilename, .KingJobFoutLogLedgers, .MissingConfigForNewLedger, ConnectionString, DoNotCheckDirectories, SelectedConfiguration, KingConfiguration, "Cred/Deb/Grootboek import")
                End If
            Else
                ' Outside the MU type all three creation features are marked missing.
                .MissingConfigForNewCreditor = True
                .MissingConfigForNewDebtor = True
                .MissingConfigForNewLedger = True
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Checks project-mutation prerequisites in order: the project cost ledger, then the journal
    ''' code, then the job. The first missing ledger or journal sets
    ''' MissingConfigForNewProjectMutation and returns False; once the job check is reached the
    ''' result is True and the flag reflects that check.
    ''' </summary>
    Private Function CreateNewProjectMutationConfig(ByVal SelectedConfiguration As KingConfig, ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig, DoNotCheckDirectories As Boolean, ConnectionString As String) As Boolean

        With selectconfig
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                'Haal eerst de projectkostenrekening op uit de vaste gegevens

                .ProjectCostLedgerNumber = GetProjectMutationSettingsFromKing(ConnectionString)
                ' A blank cost ledger, already reported by GetProjectMutationSettingsFromKing,
                ' stops the setup before the journal or job is looked at.
                If String.IsNullOrWhiteSpace(.ProjectCostLedgerNumber) Then
                    .MissingConfigForNewProjectMutation = True
                    Return False
                End If

                If KingConfiguration.ProjectKingDagboekCode Is Nothing Then
                    .ProjectKingDagboekCode = Default_KingConfiguration.ProjectKingDagboekCode
                Else
                    .ProjectKingDagboekCode = KingConfiguration.ProjectKingDagboekCode
                End If
                ' A journal still blank after the two-level fallback is looked up through
                ' KingDatabase.GetProjectDagboek as a third level.
                If String.IsNullOrWhiteSpace(.ProjectKingDagboekCode) Then
                    .ProjectKingDagboekCode = KingDatabase.GetProjectDagboek(ConnectionString)
                End If
                If String.IsNullOrWhiteSpace(.ProjectKingDagboekCode) Then
                    .MissingConfigForNewProjectMutation = True
                    Return False
                End If

                ' Same "0" rule as for the archive and journal jobs; the result is checked as a
                ' ProjectMutation job under the tab name "Projecten".
                If KingConfiguration.ProjectMutationJobNumber Is Nothing OrElse KingConfiguration.ProjectMutationJobNumber = "0" Then
                    .ProjectMutationJobNumber = Default_KingConfiguration.ProjectMutationJobNumber
                Else
                    .ProjectMutationJobNumber = KingConfiguration.ProjectMutationJobNumber
                End If

                CheckKingJobSettings(KingJobType.ProjectMutation, .AdministratieCode, .ProjectMutationJobNumber, .ProjectMutationJobFilename, .KingJobFoutLogProjectMutations, .MissingConfigForNewProjectMutation, ConnectionString, DoNotCheckDirectories, SelectedConfiguration, KingConfiguration, "Projecten")

            Else
                .MissingConfigForNewProjectMutation = True

            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Validates one KingJob and fills its number, import file and log path through ByRef, setting
    ''' MissingConfigField when the job cannot be used. Steps: stop early on a blank relation job;
    ''' search by name for a Nothing number; look the number up, searching by name when not found;
    ''' check both folders; require the job to always write a log; finally require a non-blank file
    ''' and log path. Later steps run only while the flag is False.
    ''' </summary>
    Private Sub CheckKingJobSettings(JobType As KingJobType, AdministratieCode As String, ByRef JobNumber As String, ByRef JobFileName As String, ByRef JobFoutLog As String, ByRef MissingConfigField As Boolean, ConnectionString As String, DoNotCheckDirectories As Boolean, SelectedConfiguration As KingConfig, KingConfiguration As KingConfig, TabName As String)
        'Je wilt dit niet per configveld checken, omdat je misschien wel wilt imorteren, maar geen nieuwe debiteur of creditor wilt aanmaken in King
        If String.IsNullOrWhiteSpace(JobNumber) AndAlso (JobType = KingJobType.Creditor OrElse JobType = KingJobType.Debtor OrElse JobType = KingJobType.Ledger) Then
            ' For the relation job types a blank number simply means the feature is not set up:
            ' the flag is set without a message or a search. Archive, journal and project-mutation
            ' jobs continue with a blank number.
            MissingConfigField = True
            Exit Sub
        End If
        ' Reset first, since the ByRef flag may still hold a result from an earlier load.
        MissingConfigField = False

        ' Only Nothing, not an empty string, triggers the name search here; an empty string goes
        ' straight to the lookup by number.
        If JobNumber Is Nothing Then
            If Not FindOtherJobsAndAskToSave(SelectedConfiguration, KingConfiguration, JobType, JobNumber, ConnectionString, JobFileName, JobFoutLog) Then
                MissingConfigField = True
            End If
        End If
        Dim King_Job As KingJob = Nothing
        If MissingConfigField = False Then

            ' When the number is not found, the user may link a job found by name; after a
            ' successful link the job is looked up again by its new number.
            King_Job = KingDatabase.GetKingJobByJobNumber(JobNumber, JobType, ConnectionString)
            If King_Job Is Nothing Then
                If Not FindOtherJobsAndAskToSave(SelectedConfiguration, KingConfiguration, JobType, JobNumber, ConnectionString, JobFileName, JobFoutLog) Then
                    MissingConfigField = True
                Else
                    King_Job = KingDatabase.GetKingJobByJobNumber(JobNumber, JobType, ConnectionString)
                    If King_Job Is Nothing Then
                        MissingConfigField = True
                    End If
                End If

            End If
        End If
        If MissingConfigField = False Then
            If Not King_Job Is Nothing Then
                ' Both the import file's and the log file's folders must exist or be created, and
                ' AndAlso skips the log check when the first fails. Only then are the ByRef paths
                ' replaced, so a failed check leaves the values they held before the call.
                If CheckIfDirectoryExists(King_Job.Filename.Replace("<admin>", AdministratieCode), DoNotCheckDirectories) AndAlso CheckIfDirectoryExists(King_Job.LogFilename.Replace("<admin>", AdministratieCode), DoNotCheckDirectories) Then
                    JobFileName = King_Job.Filename.Replace("<admin>", AdministratieCode)
                    JobFoutLog = King_Job.LogFilename.Replace("<admin>", AdministratieCode).Replace("<job_nummer>", JobNumber)

                End If
            End If
        End If

        If MissingConfigField = False Then
            If Not String.IsNullOrWhiteSpace(JobNumber) Then
                ' A False MakeJoblog flag means the job does not always write a log; this is
                ' reported and marks the job missing.
                If Not IsKingJobLogDisabled(JobNumber, JobType, ConnectionString) Then
                    _splashScreenService.HideSplashScreen()
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService,
                                                        String.Format("Er is in {0} King job ""{1}"" niet ingesteld dat er altijd een logbestand moet worden aangemaakt.{2}Hierdoor kan " & "Factuur2King eventuele foutmeldingen niet tonen.{3}{4}" &
                                                            "Selecteer ""Altijd"" in het Foutafhandeling veld ""Logbestand aanmaken"" in King Job ""{5}"" van deze King administratie.", JobType.GetDescription, JobNumber, Environment.NewLine, Environment.NewLine, Environment.NewLine, JobNumber),
                                                             "Logbestand wordt niet aangemaakt", MessageBoxButton.OK, MessageBoxImage.Error)
                    MissingConfigField = True
                End If
            Else
                ' A job number still blank at this point marks the job missing without a message.
                MissingConfigField = True
            End If
        End If

        ' A blank import file or log path marks the job missing. Archive and journal jobs get this
        ' message only when no earlier step set the flag; other job types always get it, including
        ' ones already marked missing above.
        If String.IsNullOrWhiteSpace(JobFileName) OrElse String.IsNullOrWhiteSpace(JobFoutLog) Then
            _splashScreenService.HideSplashScreen()
            If JobType = Enums.KingJobType.Archive OrElse JobType = Enums.KingJobType.Journal Then
                If MissingConfigField = False Then
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Niet alle velden voor het aanmaken van nieuwe {0} zijn ingevuld.{1}{2}Controleer dat er een King Job is gekoppeld " &
                            "op het tabblad {3} van de configuratie{4}en controleer dat de job volledig is ingevuld in King.",
                            JobType.GetDescription, Environment.NewLine, Environment.NewLine, TabName, Environment.NewLine), "King Job niet compleet", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            Else
                MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Niet alle velden voor het aanmaken van nieuwe {0} zijn ingevuld.{1}{2}Controleer dat er een King Job is gekoppeld " &
                   "op het tabblad {3} van de configuratie{4}en controleer dat de job volledig is ingevuld in King.{5}{6}Druk op OK om verder te gaan met het laden van de facturen.",
                        JobType.GetDescription, Environment.NewLine, Environment.NewLine, TabName, Environment.NewLine, Environment.NewLine, Environment.NewLine), String.Format("Mogelijkheid {0} te maken uitgeschakeld", JobType.GetDescription), MessageBoxButton.OK, MessageBoxImage.Error)

            End If
            MissingConfigField = True
        End If
    End Sub
    ''' <summary>
    ''' Loads the default descriptions and the tax-included calculation flag for payment discounts;
    ''' it does no checks and returns True.
    ''' </summary>
    Private Function CreatePaymentDiscountConfig(ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig) As Boolean
        With selectconfig
            If KingConfiguration.PaymentDiscountDefaultDescription Is Nothing Then
                .PaymentDiscountDefaultDescription = Default_KingConfiguration.PaymentDiscountDefaultDescription
            Else
                .PaymentDiscountDefaultDescription = KingConfiguration.PaymentDiscountDefaultDescription
            End If
            If KingConfiguration.CalcPaymentDiscountOnTaxIncluded Is Nothing Then
                If Not Default_KingConfiguration.CalcPaymentDiscountOnTaxIncluded Is Nothing Then
                    .CalcPaymentDiscountOnTaxIncluded = Default_KingConfiguration.CalcPaymentDiscountOnTaxIncluded
                Else
                    .CalcPaymentDiscountOnTaxIncluded = False
                End If
            Else
                .CalcPaymentDiscountOnTaxIncluded = KingConfiguration.CalcPaymentDiscountOnTaxIncluded
            End If
            If KingConfiguration.PaymentCreditReductionDefaultDescription Is Nothing Then
                .PaymentCreditReductionDefaultDescription = Default_KingConfiguration.PaymentCreditReductionDefaultDescription
            Else
                .PaymentCreditReductionDefaultDescription = KingConfiguration.PaymentCreditReductionDefaultDescription
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Loads both interim ledger numbers and the hide-reference flag; the ledger numbers may stay
    ''' Nothing, which the caller then tests per process type.
    ''' </summary>
    Private Function CreateLedgerMatchingConfig(ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig) As Boolean
        'Referentie matching
        With selectconfig
            If KingConfiguration.LedgerMatchingLedgernumber Is Nothing Then
                .LedgerMatchingLedgernumber = Default_KingConfiguration.LedgerMatchingLedgernumber
            Else
                .LedgerMatchingLedgernumber = KingConfiguration.LedgerMatchingLedgernumber
            End If
            If KingConfiguration.LedgerMatchingLedgernumberSalesInvoice Is Nothing Then
                .LedgerMatchingLedgernumberSalesInvoice = Default_KingConfiguration.LedgerMatchingLedgernumberSalesInvoice
            Else
                .LedgerMatchingLedgernumberSalesInvoice = KingConfiguration.LedgerMatchingLedgernumberSalesInvoice
            End If


            If KingConfiguration.HideReferenceWhenBookingMade Is Nothing Then
                If Not Default_KingConfiguration.HideReferenceWhenBookingMade Is Nothing Then
                    .HideReferenceWhenBookingMade = Default_KingConfiguration.HideReferenceWhenBookingMade
                Else
                    .HideReferenceWhenBookingMade = False
                End If
            Else
                .HideReferenceWhenBookingMade = KingConfiguration.HideReferenceWhenBookingMade
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Loads the warehouse matching details: journal, receipt months, quantity and difference
    ''' rules, receipt date and description options, and the price difference ledger. No checks;
    ''' returns True.
    ''' </summary>
    Private Function CreateWarehouseMatchingConfig(ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig) As Boolean
        ' Ordercontrole/Matching functionaliteit
        With selectconfig
            If KingConfiguration.WarehouseKingDagboekCode Is Nothing Then
                .WarehouseKingDagboekCode = Default_KingConfiguration.WarehouseKingDagboekCode
            Else
                .WarehouseKingDagboekCode = KingConfiguration.WarehouseKingDagboekCode
            End If
            ' Tested with = Nothing like WorkflowMaxDays, so for a non-nullable numeric property a
            ' value of 0 takes the default's.
            If KingConfiguration.WarehouseReceiptMonths = Nothing Then
                .WarehouseReceiptMonths = Default_KingConfiguration.WarehouseReceiptMonths
            Else
                .WarehouseReceiptMonths = KingConfiguration.WarehouseReceiptMonths
            End If
            If KingConfiguration.WarehouseEnterQuantities Is Nothing Then
                If Not Default_KingConfiguration.WarehouseEnterQuantities Is Nothing Then
                    .WarehouseEnterQuantities = Default_KingConfiguration.WarehouseEnterQuantities
                Else
                    .WarehouseEnterQuantities = False
                End If
            Else
                .WarehouseEnterQuantities = KingConfiguration.WarehouseEnterQuantities
            End If

            If KingConfiguration.WarehouseDifferenceNotAllowed Is Nothing Then
                If Not Default_KingConfiguration.WarehouseDifferenceNotAllowed Is Nothing Then
                    .WarehouseDifferenceNotAllowed = Default_KingConfiguration.WarehouseDifferenceNotAllowed
                Else
                    .WarehouseDifferenceNotAllowed = False
                End If
            Else
                .WarehouseDifferenceNotAllowed = KingConfiguration.WarehouseDifferenceNotAllowed
            End If

            If KingConfiguration.WarehouseDifferenceLimit Is Nothing Then
                .WarehouseDifferenceLimit = Default_KingConfiguration.WarehouseDifferenceLimit
            Else
                .WarehouseDifferenceLimit = KingConfiguration.WarehouseDifferenceLimit
            End If
            If KingConfiguration.UseWarehouseReceiptDate Is Nothing Then
                If Not Default_KingConfiguration.UseWarehouseReceiptDate Is Nothing Then
                    .UseWarehouseReceiptDate = Default_KingConfiguration.UseWarehouseReceiptDate
                Else
                    .UseWarehouseReceiptDate = False
                End If
            Else
                .UseWarehouseReceiptDate = KingConfiguration.UseWarehouseReceiptDate
            End If

            If KingConfiguration.WarehouseReceiptNumberInDescription Is Nothing Then
                If Not Default_KingConfiguration.WarehouseReceiptNumberInDescription Is Nothing Then
                    .WarehouseReceiptNumberInDescription = Default_KingConfiguration.WarehouseReceiptNumberInDescription
                Else
                    .WarehouseReceiptNumberInDescription = False
                End If
            Else
                .WarehouseReceiptNumberInDescription = KingConfiguration.WarehouseReceiptNumberInDescription
            End If

            If KingConfiguration.PriceDiffLedgerNumber Is Nothing Then
                .PriceDiffLedgerNumber = Default_KingConfiguration.PriceDiffLedgerNumber
            Else
                .PriceDiffLedgerNumber = KingConfiguration.PriceDiffLedgerNumber
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Reads the purchase settings through the given connection string. When the purchase journal
    ''' or purchases ledger is blank it shows a message and returns a new, unfilled setting, which
    ''' the caller recognises by the blank journal or ledger; otherwise it copies the four values.
    ''' </summary>
    Private Function GetWarehouseReceiptSettingsFromKing(ConnectionString As String) As WarehouseReceiptSetting
        Dim ReceiptSetting As New WarehouseReceiptSetting

        Dim WarehouseReceiptSettingDB = KingDatabase.GetWareHouseReceiptSettings(ConnectionString)

        If String.IsNullOrWhiteSpace(WarehouseReceiptSettingDB.KingPurchaseDagboek) Or String.IsNullOrWhiteSpace(WarehouseReceiptSettingDB.PurchasesLedgerNumber) Then
            _splashScreenService.HideSplashScreen()
            MessageBoxServicePlatformExtensions.Show(_messageBoxService, "Het Dagboek t.b.v inkopen en/of de Tussenrekening inkopen is niet ingevuld in de vaste gegevens inkopen." & vbNewLine &
                                                       "Hierdoor is het niet mogelijk Magazijnontvangsten correct te verwerken." & vbNewLine & vbNewLine &
                                                       "Controleer de instellingen in King bij Voorraad > Vaste gegevens inkopen.", "Ontbrekende instellingen voor Magazijnontvangsten", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            With ReceiptSetting
                .KingPurchaseDagboek = WarehouseReceiptSettingDB.KingPurchaseDagboek
                .PurchasesLedgerNumber = WarehouseReceiptSettingDB.PurchasesLedgerNumber
                .UseCostPrice = WarehouseReceiptSettingDB.UseCostPrice
                .UseVVP = WarehouseReceiptSettingDB.UseVVP

            End With

        End If
        Return ReceiptSetting
    End Function
    ''' <summary>
    ''' Returns the project cost ledger number from KingDatabase.GetProjectSettings, or "" after a
    ''' message when it is blank.
    ''' </summary>
    Private Function GetProjectMutationSettingsFromKing(ConnectionString As String) As String
        Dim ProjectCostLedgerNumber = KingDatabase.GetProjectSettings(ConnectionString)

        If String.IsNullOrWhiteSpace(ProjectCostLedgerNumber) Then
            _splashScreenService.HideSplashScreen()
            MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("De Rekening te ontvangen inkoopfacturen is niet ingevuld in de vaste gegevens projecten.{0}" & "Hierdoor is het niet mogelijk Projecten correct te verwerken.{1}{2}Controleer de instellingen bij Verkopen > Projecten > Vaste gegevens projecten in King.", Environment.NewLine, Environment.NewLine, Environment.NewLine), "Ontbrekende instellingen voor Projecten", MessageBoxButton.OK, MessageBoxImage.Error)
            Return ""
        End If
        Return ProjectCostLedgerNumber

    End Function
    ''' <summary>
    ''' Loads the G-account description and the names GAccountVRName and GAccountPercentageVRName,
    ''' then requires both names to be set and to exist in KingVrijeRubriekCollection. Each failure
    ''' shows a message and sets ProcessGAccounts False, which the later checks test, so at most one
    ''' of these messages appears. Returns True on every path.
    ''' </summary>
    Private Function CreateGAccountConfig(ByVal KingConfiguration As KingConfig, ByVal Default_KingConfiguration As KingConfig) As Boolean
        'G-rekening ordercontrole
        With selectconfig
            If KingConfiguration.GAccountDefaultDescription Is Nothing Then
                .GAccountDefaultDescription = Default_KingConfiguration.GAccountDefaultDescription
            Else
                .GAccountDefaultDescription = KingConfiguration.GAccountDefaultDescription
            End If
            If KingConfiguration.GAccountPercentageVRName Is Nothing Then
                .GAccountPercentageVRName = Default_KingConfiguration.GAccountPercentageVRName
            Else
                .GAccountPercentageVRName = KingConfiguration.GAccountPercentageVRName
            End If
            If KingConfiguration.GAccountVRName Is Nothing Then
                .GAccountVRName = Default_KingConfiguration.GAccountVRName
            Else
                .GAccountVRName = KingConfiguration.GAccountVRName
            End If
            If String.IsNullOrWhiteSpace(.GAccountPercentageVRName) Or String.IsNullOrWhiteSpace(.GAccountVRName) Then
                _splashScreenService.HideSplashScreen()
                MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Niet alle velden voor het registreren van g-rekeningen zijn ingevuld.{0}" &
                                                        "Controleer de configuratiegegevens op het tabblad G-Rekening van deze administratie.{0}{0}" &
                                                             "Druk op OK om verder te gaan met het laden van de facturen.", Environment.NewLine), "Mogelijkheid g-rekening te registeren uitgeschakeld", MessageBoxButton.OK, MessageBoxImage.Error)
                .ProcessGAccounts = False
            End If
            If .ProcessGAccounts = True Then
                ' The list is reloaded on each call that gets this far; the percentage check below
                ' reuses it, and it too runs only while ProcessGAccounts is still True, so it
                ' never reads a list this call did not load.
                ReloadKingVrijeRubriekCollection()

                If KingVrijeRubriekCollection.Where(Function(x) x.Name = .GAccountVRName).FirstOrDefault Is Nothing Then
                    _splashScreenService.HideSplashScreen()
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("De gekoppelde vrije rubriek ""{1}"" voor G-rekening crediteur kan niet worden gevonden in deze administratie.{0}" &
                                                        "Controleer de configuratiegegevens op het tabblad G-Rekening van deze administratie.{0}{0}" &
                                                             "Druk op OK om verder te gaan met het laden van de facturen.", Environment.NewLine, .GAccountVRName), "Mogelijkheid g-rekening te registeren uitgeschakeld", MessageBoxButton.OK, MessageBoxImage.Error)
                    .ProcessGAccounts = False
                End If
            End If
            If .ProcessGAccounts = True Then
                If KingVrijeRubriekCollection.Where(Function(x) x.Name = .GAccountPercentageVRName).FirstOrDefault Is Nothing Then
                    _splashScreenService.HideSplashScreen()
                    MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("De gekoppelde vrije rubriek ""{1}"" voor G-rekening percentage kan niet worden gevonden in deze administratie.{0}" &
                                                        "Controleer de configuratiegegevens op het tabblad G-Rekening van deze administratie.{0}{0}" &
                                                             "Druk op OK om verder te gaan met het laden van de facturen.", Environment.NewLine, .GAccountPercentageVRName), "Mogelijkheid g-rekening te registeren uitgeschakeld", MessageBoxButton.OK, MessageBoxImage.Error)
                    .ProcessGAccounts = False
                End If
            End If
        End With
        Return True

    End Function
    ''' <summary>
    ''' Working list filled by ReloadKingVrijeRubriekCollection and read only by the name checks in
    ''' CreateGAccountConfig.
    ''' </summary>
    Private Property KingVrijeRubriekCollection As New FullyObservableCollection(Of KingVrijeRubriek)
    ''' <summary>
    ''' Clears and refills the list from KingDatabase; an empty result leaves it empty, and both
    ''' name checks then fail.
    ''' </summary>
    Private Sub ReloadKingVrijeRubriekCollection()
        KingVrijeRubriekCollection.Clear()
        Dim KingVrijeRubriekList As List(Of KingVrijeRubriek) = SELVINIA.Common.KingDatabase.GetVrijerubriekFieldNames
        For Each item In KingVrijeRubriekList
            KingVrijeRubriekCollection.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Checks that the folder containing location exists, offering to create it. It tests
    ''' IO.Path.GetDirectoryName(location): for a file path the parent folder, for a path ending in
    ''' a separator the folder itself, so "D:\Scan\01\" checks "D:\Scan\01". Returns True when
    ''' checks are disabled, the folder exists or was created; False for blank or invalid input, a
    ''' root path, or a refused, cancelled or failed create. The attribute stops the JIT from
    ''' inlining or optimising it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Function CheckIfDirectoryExists(ByVal location As String, DoNotCheckDirectories As Boolean) As Boolean
        If DoNotCheckDirectories Then 'Voor Portal invoice hotfolder
            Return True
        End If
        Try
            Dim folder As String = ""
            ' A blank location counts as missing without any message.
            If Not String.IsNullOrWhiteSpace(location) Then
                Try
                    folder = IO.Path.GetDirectoryName(location)
                Catch ex As ArgumentException
                    'Als Location ongeldige characters bevat
                    Return False
                End Try
            Else
                Return False
            End If
            ' GetDirectoryName returns Nothing for a root such as "C:\", so Exists is false, the
            ' whitespace test fails too, and the final Return False is reached.
            If IO.Directory.Exists(folder) Then
                Return True
            ElseIf Not String.IsNullOrWhiteSpace(folder) Then
                _splashScreenService.HideSplashScreen()
                ' YesNoCancel: Yes tries to create the folder, No returns False, and Cancel falls
                ' through to the Return False at the end, likewise without a message.
                Dim dialogresult As MessageBoxResult = MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("De locatie ""{0}"" bestaat niet, wilt u deze aanmaken?{1}{1}" & "Indien u nee antwoordt zal het proces worden gestopt.", folder, vbNewLine), "Locatie bestaat niet", System.Windows.MessageBoxButton.YesNoCancel, System.Windows.MessageBoxImage.Question)
                If dialogresult = MessageBoxResult.Yes Then
                    Try
                        IO.Directory.CreateDirectory(folder)
                        ' If CreateDirectory returns but the folder is still not there, execution
                        ' also falls through to the final Return False.
                        If IO.Directory.Exists(folder) Then Return True
                    Catch ex As Exception
                        _splashScreenService.HideSplashScreen()
                        MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Het aanmaken van de locatie ""{0}"" is niet gelukt met de volgende reden: {1}.", folder, ex.Message), "Aanmaken locatie mislukt", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End Try
                ElseIf dialogresult = MessageBoxResult.No Then
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any other failure, for example from the dialog or Directory.Exists, is reported with
            ' the original location and returns False.
            _splashScreenService.HideSplashScreen()
            MessageBoxServicePlatformExtensions.Show(_messageBoxService, String.Format("Het controleren van de locatie ""{0}"" is niet gelukt met de volgende reden: {1}.", location, ex.Message), "Controleren locatie mislukt", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return False
    End Function

#End Region


End Class
