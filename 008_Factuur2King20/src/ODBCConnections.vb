' Builds the list of King administrations the user gets to see by joining SELVINIA administration
' configurations from the database with the KingDataDigger ODBC data sources registered in the
' Windows registry. GetODBCforKingCollection drives the flow. It loads the default configuration
' and the active configurations, and reads the data sources through GetODBCCollection, which
' relies on the registry helpers at the end of the class. It then lets MatchKingConfigsToODBC
' create a configuration for each data source that has none. Each matched configuration then gets
' its connection string, settings taken from or backed up by the default configuration, and paths
' expanded by GeneratePathWithoutTrailingSlash, and a missing description is fetched over ODBC.
' Shared state is ODBCSingleton's connection string and NotifiedOfErrors flag, plus LoggedInUser
' for the user ID and the user-name placeholder.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.Helpers.Extensions
Imports Microsoft.Win32
Imports System.Data.Odbc


Public Class ODBCConnections

    ''' <summary>
    ''' Shared log4net logger named after the class's full type name. Every Info call in this class
    ''' is guarded by Logging.IsLoggingEnabled, and the one Error call by
    ''' Logging.IsErrorLoggingEnabled.
    ''' </summary>
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ODBCConnections).ToString)
    ''' <summary>
    ''' Krijg alle administraties uit SELVINIA waaraan de gebruiker toegang heeft en vul deze aan met de informatie van de ODBC verbinding naar King. Zie of een SELVINIA configuratie voor de ODBC connectie. Zo niet maak een nieuwe SELVINIA configuratie
    ''' </summary>
    ''' <param name="kingconfigcollection">De ODBC collectie waar de nieuwe kingconfiguraties aan toegevoegd moeten worden</param>    
    ''' <param name="filterDisabled">Moeten de alleen kingconfiguraties die niet zijn uitgeschakeld geretourneerd worden?</param>
    ''' <param name="WorkflowFilter">Moeten alleen kingconfiguraties met workflow geretourneerd worden?</param>
    ''' <returns>Collectie met King Configs met ODBC informatie</returns>
    Public Shared Function GetODBCforKingCollection(kingconfigcollection As FullyObservableCollection(Of Model.KingConfig), filterDisabled As Boolean, WorkflowFilter As Boolean, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As FullyObservableCollection(Of Model.KingConfig)
        ' Order matters here. Matching runs before the MU reload, so configurations are created
        ' for every registry data source, while only the reloaded list is filled in, filtered and
        ' returned.
        If Logging.IsLoggingEnabled Then _logger.Info("START GET ODBC COLLECTION")

        Dim gebruikersnaam As String = LoggedInUser.Instance.UserName

        If Logging.IsLoggingEnabled Then _logger.Info("   Get DEFAULT administration from SELVINIA database")
        Dim defaultAdminConfig As New KingConfig
        ' The fresh instance only serves to call CreateOrGetDefaultConfigurationID and
        ' GetAdminKingConfigByID. The returned configuration replaces it and supplies every
        ' default flag and path used below.
        defaultAdminConfig = defaultAdminConfig.GetAdminKingConfigByID(defaultAdminConfig.CreateOrGetDefaultConfigurationID)

        Dim tempConfig As New KingConfig
        If Logging.IsLoggingEnabled Then _logger.Info("   Get administrations from SELVINIA database")
        ' Called with 0 here, and in MU mode called again below with the logged-in user's ID.
        ' Matching uses this first list, so this list decides which data sources count as already
        ' configured.
        Dim kingconfigs As List(Of KingConfig) = tempConfig.GetActiveAdminKingConfigs(0)

        If Logging.IsLoggingEnabled Then _logger.Info("   Get ODBC connections set up on system")
        Dim _kingODBCcollection As New FullyObservableCollection(Of ODBC)
        _kingODBCcollection = GetODBCCollection(_kingODBCcollection)

        If Logging.IsLoggingEnabled Then _logger.Info("  MATCH ODBC")
        If _kingODBCcollection.Count > 0 Then
            ' Matching adds a newly created configuration to kingconfigs for each data source that
            ' had none. Without the MU reload, every data source therefore meets a configuration
            ' in the loop below.
            MatchKingConfigsToODBC(_kingODBCcollection, kingconfigs, defaultAdminConfig.ID)
        End If
        If Logging.IsLoggingEnabled Then _logger.Info("  END MATCH ODBC")

        If SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
            If Logging.IsLoggingEnabled Then _logger.Info("  Remove administrations for UserID " & LoggedInUser.Instance.UserID)
            'get only administrations that are accessible by logged in user
            kingconfigs.Clear()
            ' The reloaded list replaces the matched one, so configurations just created by the
            ' matching step take part only if this query returns them for the user.
            kingconfigs = tempConfig.GetActiveAdminKingConfigs(LoggedInUser.Instance.UserID)
        End If

        If Logging.IsLoggingEnabled Then _logger.Info("  Get configuration for administrations that have ODBC")
        ' Pairs each data source with each configuration whose AdministratieCode equals its admin
        ' name, ignoring case. GetODBCCollection keeps one entry per admin name, so a
        ' configuration is handled once per data source.
        For Each odbc As ODBC In _kingODBCcollection
            For Each config In kingconfigs
                If config.AdministratieCode.ToLower = odbc.AdminName.ToLower Then
                    ' Kept on the configuration so the description lookup below can point the
                    ' shared ODBC connection at this administration.
                    config.ODBCConnectionString = odbc.ConnectionString

                    ' UseCustomConfig is nullable (see MatchKingConfigsToODBC).
                    ' When it is Nothing, "Not" gives Nothing, which If treats as False, so the
                    ' own-config branch runs.
                    If Not config.UseCustomConfig Then
                        'use default config
                        If defaultAdminConfig.EnableWorkflow IsNot Nothing Then
                            ' In the default branch, each of the four flags takes the default
                            ' configuration's value, or False where that is Nothing, overwriting
                            ' whatever the administration stored. None is Nothing afterwards, so
                            ' the workflow filter below always gets a definite value.
                            config.EnableWorkflow = defaultAdminConfig.EnableWorkflow
                        Else
                            config.EnableWorkflow = False
                        End If

                        If defaultAdminConfig.ProcessSalesInvoices IsNot Nothing Then
                            config.ProcessSalesInvoices = defaultAdminConfig.ProcessSalesInvoices
                        Else
                            config.ProcessSalesInvoices = False
                        End If

                        If defaultAdminConfig.ProcessUBLInvoices IsNot Nothing Then
                            config.ProcessUBLInvoices = defaultAdminConfig.ProcessUBLInvoices
                        Else
                            config.ProcessUBLInvoices = False
                        End If

                        If defaultAdminConfig.ApproverCanAccessDashboard IsNot Nothing Then
                            config.ApproverCanAccessDashboard = defaultAdminConfig.ApproverCanAccessDashboard
                        Else
                            config.ApproverCanAccessDashboard = False
                        End If

                        ' A default path replaces the administration's own path only when the
                        ' default has one; otherwise the stored path stays as it is, unexpanded.
                        ' Example: default "D:/Scans/<administratiecode>/" for code "001" becomes
                        ' "D:\Scans\001".
                        If defaultAdminConfig.LocatiePDFScanBestanden IsNot Nothing Then config.LocatiePDFScanBestanden = GeneratePathWithoutTrailingSlash(defaultAdminConfig.LocatiePDFScanBestanden, config.AdministratieCode)
                        If defaultAdminConfig.LocatiePDFScanBestandenVerkoopfacturen IsNot Nothing Then config.LocatiePDFScanBestandenVerkoopfacturen = GeneratePathWithoutTrailingSlash(defaultAdminConfig.LocatiePDFScanBestandenVerkoopfacturen, config.AdministratieCode)
                        If defaultAdminConfig.CustomDev_PDFLocation1 IsNot Nothing Then config.CustomDev_PDFLocation1 = GeneratePathWithoutTrailingSlash(defaultAdminConfig.CustomDev_PDFLocation1, config.AdministratieCode)
                        If defaultAdminConfig.CustomDev_XMLLocation1 IsNot Nothing Then config.CustomDev_XMLLocation1 = GeneratePathWithoutTrailingSlash(defaultAdminConfig.CustomDev_XMLLocation1, config.AdministratieCode)
                        If defaultAdminConfig.UBLInvoiceLocation IsNot Nothing Then config.UBLInvoiceLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.UBLInvoiceLocation, config.AdministratieCode)
                        If defaultAdminConfig.UBLSalesInvoiceLocation IsNot Nothing Then config.UBLSalesInvoiceLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.UBLSalesInvoiceLocation, config.AdministratieCode)
                        If defaultAdminConfig.PortalInvoiceHotFolderLocation IsNot Nothing Then config.PortalInvoiceHotFolderLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.PortalInvoiceHotFolderLocation, config.AdministratieCode)
                        If defaultAdminConfig.PortalSalesInvoiceHotFolderLocation IsNot Nothing Then config.PortalSalesInvoiceHotFolderLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.PortalSalesInvoiceHotFolderLocation, config.AdministratieCode)
                        If defaultAdminConfig.PortalInternetbankingLocation IsNot Nothing Then config.PortalInternetbankingLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.PortalInternetbankingLocation, config.AdministratieCode)


                    Else
                        'use own config, only replace with default if not existing in user config
                        If config.EnableWorkflow Is Nothing Then
                            ' In the own-config branch, each stored flag is kept. Only a flag that
                            ' is Nothing falls back to the default's value, then to False, so here
                            ' too no flag is left Nothing.
                            If defaultAdminConfig.EnableWorkflow IsNot Nothing Then
                                config.EnableWorkflow = defaultAdminConfig.EnableWorkflow
                            Else
                                config.EnableWorkflow = False
                            End If
                        End If

                        If config.ProcessSalesInvoices Is Nothing Then
                            If defaultAdminConfig.ProcessSalesInvoices IsNot Nothing Then
                                config.ProcessSalesInvoices = defaultAdminConfig.ProcessSalesInvoices
                            Else
                                config.ProcessSalesInvoices = False
                            End If
                        End If

                        If config.ProcessUBLInvoices Is Nothing Then
                            If defaultAdminConfig.ProcessUBLInvoices IsNot Nothing Then
                                config.ProcessUBLInvoices = defaultAdminConfig.ProcessUBLInvoices
                            Else
                                config.ProcessUBLInvoices = False
                            End If
                        End If

                        If config.ApproverCanAccessDashboard Is Nothing Then
                            If defaultAdminConfig.ApproverCanAccessDashboard IsNot Nothing Then
                                config.ApproverCanAccessDashboard = defaultAdminConfig.ApproverCanAccessDashboard
                            Else
                                config.ApproverCanAccessDashboard = False
                            End If
                        End If

                        ' An own path of Nothing takes the expanded default, or stays Nothing if
                        ' the default has none too. Any other own value is expanded in place.
                        If config.LocatiePDFScanBestanden Is Nothing Then
                            If defaultAdminConfig.LocatiePDFScanBestanden IsNot Nothing Then config.LocatiePDFScanBestanden = GeneratePathWithoutTrailingSlash(defaultAdminConfig.LocatiePDFScanBestanden, config.AdministratieCode)
                        Else
                            ' Own paths are expanded again on every call, so <gebruikersnaam>
                            ' resolves for whoever is logged in now. An own value that is empty or
                            ' whitespace is not Nothing, so it becomes "" instead of falling back
                            ' to the default.
                            config.LocatiePDFScanBestanden = GeneratePathWithoutTrailingSlash(config.LocatiePDFScanBestanden, config.AdministratieCode)
                        End If

                        If config.LocatiePDFScanBestandenVerkoopfacturen Is Nothing Then
                            If defaultAdminConfig.LocatiePDFScanBestandenVerkoopfacturen IsNot Nothing Then config.LocatiePDFScanBestandenVerkoopfacturen = GeneratePathWithoutTrailingSlash(defaultAdminConfig.LocatiePDFScanBestandenVerkoopfacturen, config.AdministratieCode)
                        Else
                            config.LocatiePDFScanBestandenVerkoopfacturen = GeneratePathWithoutTrailingSlash(config.LocatiePDFScanBestandenVerkoopfacturen, config.AdministratieCode)
                        End If

                        If config.CustomDev_PDFLocation1 Is Nothing Then
                            If defaultAdminConfig.CustomDev_PDFLocation1 IsNot Nothing Then config.CustomDev_PDFLocation1 = GeneratePathWithoutTrailingSlash(defaultAdminConfig.CustomDev_PDFLocation1, config.AdministratieCode)
                        Else
                            config.CustomDev_PDFLocation1 = GeneratePathWithoutTrailingSlash(config.CustomDev_PDFLocation1, config.AdministratieCode)
                        End If

                        If config.CustomDev_XMLLocation1 Is Nothing Then
                            If defaultAdminConfig.CustomDev_XMLLocation1 IsNot Nothing Then config.CustomDev_XMLLocation1 = GeneratePathWithoutTrailingSlash(defaultAdminConfig.CustomDev_XMLLocation1, config.AdministratieCode)
                        Else
                            config.CustomDev_XMLLocation1 = GeneratePathWithoutTrailingSlash(config.CustomDev_XMLLocation1, config.AdministratieCode)
                        End If

                        If config.UBLInvoiceLocation Is Nothing Then
                            If defaultAdminConfig.UBLInvoiceLocation IsNot Nothing Then config.UBLInvoiceLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.UBLInvoiceLocation, config.AdministratieCode)
                        Else
                            config.UBLInvoiceLocation = GeneratePathWithoutTrailingSlash(config.UBLInvoiceLocation, config.AdministratieCode)
                        End If

                        If config.UBLSalesInvoiceLocation Is Nothing Then
                            If defaultAdminConfig.UBLSalesInvoiceLocation IsNot Nothing Then config.UBLSalesInvoiceLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.UBLSalesInvoiceLocation, config.AdministratieCode)
                        Else
                            config.UBLSalesInvoiceLocation = GeneratePathWithoutTrailingSlash(config.UBLSalesInvoiceLocation, config.AdministratieCode)
                        End If

                        If config.PortalInvoiceHotFolderLocation Is Nothing Then
                            If defaultAdminConfig.PortalInvoiceHotFolderLocation IsNot Nothing Then config.PortalInvoiceHotFolderLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.PortalInvoiceHotFolderLocation, config.AdministratieCode)
                        Else
                            config.PortalInvoiceHotFolderLocation = GeneratePathWithoutTrailingSlash(config.PortalInvoiceHotFolderLocation, config.AdministratieCode)
                        End If

                        If config.PortalSalesInvoiceHotFolderLocation Is Nothing Then
                            If defaultAdminConfig.PortalSalesInvoiceHotFolderLocation IsNot Nothing Then config.PortalSalesInvoiceHotFolderLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.PortalSalesInvoiceHotFolderLocation, config.AdministratieCode)
                        Else
                            config.PortalSalesInvoiceHotFolderLocation = GeneratePathWithoutTrailingSlash(config.PortalSalesInvoiceHotFolderLocation, config.AdministratieCode)
                        End If

                        If config.PortalInternetbankingLocation Is Nothing Then
                            If defaultAdminConfig.PortalInternetbankingLocation IsNot Nothing Then config.PortalInternetbankingLocation = GeneratePathWithoutTrailingSlash(defaultAdminConfig.PortalInternetbankingLocation, config.AdministratieCode)
                        Else
                            config.PortalInternetbankingLocation = GeneratePathWithoutTrailingSlash(config.PortalInternetbankingLocation, config.AdministratieCode)
                        End If

                    End If

                    ' Only an empty description triggers an ODBC query. A successful query is
                    ' saved with UpdateKingAdmiDescription, so later calls take the else branch
                    ' and just build the display name.
                    If String.IsNullOrWhiteSpace(config.AdmiDescription) Then
                        If Logging.IsLoggingEnabled Then _logger.Info("   Get admi description from King for " & config.AdministratieCode)
                        ' GetKingAdminName takes no connection argument, so the shared singleton's
                        ' connection string is switched to this administration first. It keeps
                        ' pointing at the last administration queried after the loop.
                        ODBCSingleton.Instance.ConnectionString = config.ODBCConnectionString
                        Try
                            config.AdmiDescription = GetKingAdminName()
                            config.DisplayName = String.Format("{0} - {1}", config.AdministratieCode, config.AdmiDescription)
                            Model.KingConfig.UpdateKingAdmiDescription(config.ID, config.AdmiDescription)
                        Catch ex As Exception
                            If Logging.IsErrorLoggingEnabled Then _logger.Error("    ODBC ERROR DB " & config.AdministratieCode & " - " & ex.Message)
                            ' A failed lookup does not drop the configuration. It gets an error
                            ' display name, still passes through the filters below and can be
                            ' added to the result.
                            config.DisplayName = String.Format("{0} - {1}", config.AdministratieCode, "ODBC Fout!")
                            ' NotifiedOfErrors is set to True only after the loop. So during the
                            ' first call each failing administration shows its own message box,
                            ' and later calls show none.
                            If ODBCSingleton.Instance.NotifiedOfErrors = False Then
                                SplashScreenService.HideSplashScreen()
                                Dim message As String = ""
                                ' The inner exception's message is shown when there is one;
                                ' otherwise the outer message is used.
                                If ex.InnerException IsNot Nothing Then
                                    message = ex.InnerException.Message
                                Else
                                    message = ex.Message
                                End If
                                MessageBoxService.Show($"Fout bij het maken van een ODBC verbinding met administratie ""{config.AdministratieCode}"": {Environment.NewLine}{message}.{Environment.NewLine}{Environment.NewLine}Controleer op deze PC de Externe Toegang instelling voor deze administratie in King en laat King de{Environment.NewLine}gebruikersnaam en wachtwoord opslaan als hierom wordt gevraagd.", "ODBC ophalen mislukt", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                            End If
                        End Try
                        If Logging.IsLoggingEnabled Then _logger.Info("   END GET DESCRIPION " & config.AdministratieCode)
                    Else
                        config.DisplayName = String.Format("{0} - {1}", config.AdministratieCode, config.AdmiDescription)
                    End If

                    '' FILTER OP ENABLED
                    Dim filterEnabledResult As Boolean? = If(filterDisabled, Not config.IsEnabled, False) 'indien niet filteren op enabled, dan false resulteren
                    Dim filterWorkflowResult As Boolean? = If(WorkflowFilter, Not config.EnableWorkflow, False)

                    '' Het onderstaande includes wanneer de administratie niet disabled/enabled is of niet is met de workflow
                    Dim filterDecisionResult As Boolean? = filterEnabledResult OrElse filterWorkflowResult
                    If filterDecisionResult Then
                        Continue For
                    End If
                    ' Appended to the caller's collection, which this method never clears, so
                    ' calling again with the same collection adds the configurations again.
                    kingconfigcollection.Add(config)
                End If
            Next
        Next

        ' From here on, ODBC failures in later calls only log and mark the display name; no
        ' message box is shown.
        ODBCSingleton.Instance.NotifiedOfErrors = True

        If Logging.IsLoggingEnabled Then _logger.Info("END GET ODBC COLLECTION")

        ' Returns the same collection instance that was passed in.
        Return kingconfigcollection

    End Function

    ''' <summary>
    ''' Overeenkomsten zoeken voor SELVINIA configuraties en ODBC connecties. Indien meer dan één, nieuwe maken voor alleen de benodigde.
    ''' </summary>
    Public Shared Sub MatchKingConfigsToODBC(ByRef kingODBCCollection As FullyObservableCollection(Of ODBC), ByRef KingConfigCollection As List(Of KingConfig), DefaultConfigID As Long)
        ' Updates only the ODBC entries for configurations that already exist; the configurations
        ' themselves are left as they are. For each data source, the first configuration with the
        ' same code (ignoring case) is used, and any further ones with that code are ignored.
        For Each odbc As ODBC In kingODBCCollection
            '' FIND SELVINIA CONFIG FOR ODBC
            Dim config As Model.KingConfig = (From kingconfig In KingConfigCollection
                                              Where kingconfig.AdministratieCode.ToLower = odbc.AdminName.ToLower
                                              Select kingconfig).FirstOrDefault

            If config IsNot Nothing Then
                If Logging.IsLoggingEnabled Then _logger.Info("      Existing SELVINIA configuration for " & odbc.AdminName)
                ' IsActivated is the inverse of UseCustomConfig. A UseCustomConfig of Nothing
                ' counts as False.
                If config.UseCustomConfig.GetValueOrDefault() Then
                ''not use default config
                    odbc.IsActivated = False
                    odbc.useCustomConfiguration = config.UseCustomConfig
                    odbc.IsEnabled = config.IsEnabled
                Else
                    ''use default config
                    odbc.IsActivated = True
                    ' UseCustomConfig is copied as it is, so a Nothing stays Nothing on the ODBC
                    ' entry while IsActivated is set to True.
                    odbc.useCustomConfiguration = config.UseCustomConfig
                    odbc.IsEnabled = config.IsEnabled
                End If

                ' Links the data source to its configuration by ID for callers of the ODBC
                ' entries.
                odbc.ConfigurationID = config.ID

            Else
                If Logging.IsLoggingEnabled Then _logger.Info("      Created new SELVINIA configuration for " & odbc.AdminName)
                ' With no configuration for this admin name, one is created through
                ' CreateAdminConfiguration with 0 and the admin name. The returned object replaces
                ' newconfig, and its ID links the data source to it.
                Dim newconfig As New Model.KingConfig
                newconfig.Actief = True
                '' CREATE NEW SELVINIA CONFIGURATION
                newconfig = newconfig.CreateAdminConfiguration(0, odbc.AdminName)
                odbc.ConfigurationID = newconfig.ID
                odbc.IsActivated = True
                odbc.IsEnabled = True
                odbc.useCustomConfiguration = False
                ' Adding it to the list lets the caller's fill-in loop find a configuration for
                ' this data source, at least when no MU reload follows.
                KingConfigCollection.Add(newconfig)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Vervang de informatie in de padnaam met gegevens van de administratie en/of de ingelogde gebruiker
    ''' </summary>
    Public Shared Function GeneratePathWithoutTrailingSlash(path As String, AdministratieCode As String) As String
        ' Forward slashes become backslashes on Windows. The case-sensitive placeholders
        ' <administratiecode> and <admin> become the code, and <gebruikersnaam> becomes the
        ' logged-in user name. Trailing separators are then trimmed. Example: "D:/Scans/<admin>/"
        ' with code "001" gives "D:\Scans\001".
        If Not String.IsNullOrWhiteSpace(path) Then
            Return path.Replace(System.IO.Path.AltDirectorySeparatorChar, System.IO.Path.DirectorySeparatorChar).Replace(System.IO.Path.AltDirectorySeparatorChar, System.IO.Path.VolumeSeparatorChar).Replace("<administratiecode>", AdministratieCode).Replace("<admin>", AdministratieCode).Replace("<gebruikersnaam>", LoggedInUser.Instance.UserName).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
        End If
        ' Nothing, empty or whitespace input gives "" rather than Nothing, so callers always get a
        ' string back.
        Return ""
    End Function


    ''' <summary>
    ''' No Try here, so a failing database call throws to the caller. GetODBCforKingCollection
    ''' catches it, logs it and gives the administration an error display name.
    ''' </summary>
    Public Shared Function GetKingAdminName() As String
        Return KingDatabase.GetAdmiDescription()
    End Function

    ''' <summary>
    ''' Haalt de ODBC connecties uit windows registry en stopt de informatie in King ODBC object. Display name wordt ingevuld met data van DB uit ODBC connectie.
    ''' </summary>
    ''' <param name="kingODBCCollection">Object waar de gegevens in moeten</param>
    Public Shared Function GetODBCCollection(kingODBCCollection As FullyObservableCollection(Of ODBC)) As FullyObservableCollection(Of ODBC)
        ' Clears and refills the collection passed in, then returns that same instance.
        kingODBCCollection.Clear()
        Dim sl As SortedList = GetUserDataSourceNames()
        ' With an empty list, Count - 1 is -1, which declares a zero-length array. The loop then
        ' does nothing and an empty collection is returned.
        Dim arrKeys(sl.Count - 1) As String
        sl.Keys.CopyTo(arrKeys, 0)
        For i As Integer = 0 To arrKeys.Length - 1
            Dim keyName As String = arrKeys(i)
            ' GetUserDataSourceNames keeps names containing "KingDataDigger"; this stricter test
            ' also needs the underscore, so a name without it is dropped here.
            If keyName.Contains("KingDataDigger_") Then
                Dim odbcItem As New ODBC
                ' Replace removes every occurrence of the prefix, so "KingDataDigger_001" gives
                ' admin name "001".
                odbcItem.AdminName = keyName.Replace("KingDataDigger_", "")
                ' {0} is the admin name, {1} the data source's EngineName value and {2} its UID
                ' value. A missing registry value arrives as Nothing, and String.Format renders
                ' that as empty text.
                odbcItem.ConnectionString = String.Format("Dsn=KingDataDigger_{0};uid={2};databasename={0};servername={1};connectionname=KingDataDigger_{0};integrated=NO;debug=NO;encryption=NONE;disablemultirowfetch=NO;compress=NO;description=KingDataDigger_{0};isolationlevel=0;", odbcItem.AdminName, GetODBCServerName(keyName), GetODBCUID(keyName))
                ' Keeps one entry per admin name, compared ignoring case; a later key with the
                ' same name is skipped.
                If kingODBCCollection.Where(Function(x) x.AdminName.ToLower = odbcItem.AdminName.ToLower).Count > 0 Then
                    'already added
                Else
                    kingODBCCollection.Add(odbcItem)
                End If

            End If
        Next
        Return kingODBCCollection
    End Function


#Region "Registry"

    ''' <summary>
    ''' Tag stored as the value for each data source name in the list built below; the code here
    ''' only ever stores System.
    ''' </summary>
    Enum DataSourceType
        System
        User
    End Enum

    ''' <summary>
    ''' Returns a SortedList keyed by value name from the machine-wide ODBC Data Sources key. Its
    ''' keys come back sorted, and GetODBCCollection processes the data sources in that order.
    ''' </summary>
    Public Shared Function GetUserDataSourceNames() As SortedList

        Dim list As New SortedList

        ' If any subkey in the path is missing, key is Nothing and an empty list is returned.
        Using key As RegistryKey = Registry.LocalMachine?.OpenSubKey("Software\ODBC\ODBC.INI\ODBC Data Sources")
            If key IsNot Nothing Then
                ' In a 32-bit process on 64-bit Windows, registry redirection serves this path
                ' from WOW6432Node, which is the path the log text names.
                If Logging.IsLoggingEnabled Then _logger.Info("  Reading HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\ODBC\ODBC.INI\ODBC Data Sources")
                For Each aName In key.GetValueNames
                    Try
                        If aName.Contains("KingDataDigger") Then
                            If Logging.IsLoggingEnabled Then
                                _logger.Info("      Name: " & aName)
                                _logger.Info("      Driver: " & key.GetValue(aName).ToString)
                            End If
                            ' The driver text loses "King ", every "." and every lowercase "a",
                            ' and the rest is compared as one number. "King 5.50" gives 550 and is
                            ' kept, while "King 6.1" gives 61 and is dropped. A missing value or
                            ' leftover non-digit text throws, and the empty Catch skips that name
                            ' silently.
                            If CDbl(key.GetValue(aName).ToString.Replace("King ", "").Replace(".", "").Replace("a", "")) >= 550 Then
                                list.Add(aName, DataSourceType.System)
                            End If

                        End If
                    Catch ex As Exception

                    End Try
                Next aName
                If Logging.IsLoggingEnabled Then _logger.Info("  Finished HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\ODBC\ODBC.INI\ODBC Data Sources")
            End If
        End Using

        ' Empty when the key is missing or no name passes both the name test and the driver test.
        Return list

    End Function

    ''' <summary>
    ''' Reads the EngineName value from the data source's own key under ODBC.INI. Returns Nothing
    ''' when either the key or the value is absent.
    ''' </summary>
    Public Shared Function GetODBCServerName(KingName As String) As String
        Dim Engine As String = Nothing
        Using ODBCKing As RegistryKey = Registry.LocalMachine?.OpenSubKey("Software\ODBC\ODBC.INI\" & KingName)
            If ODBCKing IsNot Nothing Then
                Engine = CStr(ODBCKing.GetValue("EngineName"))
            End If
        End Using
        Return Engine
    End Function

    ''' <summary>
    ''' Same lookup as GetODBCServerName, but for the UID value. Nothing when absent, which leaves
    ''' uid empty in the built connection string.
    ''' </summary>
    Public Shared Function GetODBCUID(KingName As String) As String
        Dim UID As String = Nothing
        Using ODBCkey As RegistryKey = Registry.LocalMachine?.OpenSubKey("Software\ODBC\ODBC.INI\" & KingName)
            If ODBCkey IsNot Nothing Then
                UID = CStr(ODBCkey.GetValue("UID"))
            End If
        End Using
        Return UID
    End Function

#End Region
End Class
