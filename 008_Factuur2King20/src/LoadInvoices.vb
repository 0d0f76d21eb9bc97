' Starts an invoice processing session for one King administration and, when every step succeeds,
' opens the invoice check view in the main window. Load drives the whole sequence in a fixed
' order: license and user checks, reopening the shared ODBC connection, loading and validating the
' configuration, checking user rights, counting waiting invoices, importing new files, reading
' invoices from the database and navigating. The checking helpers handle their own failures by
' hiding the splash screen and showing a message box, so Load only has to return False. Results
' are handed on through process-wide singletons such as ODBCSingleton, ProcessType and
' ExportToKingConfig rather than through return values.
Imports System.Data.Odbc
Imports System.Windows
Imports DevExpress.Mvvm
Imports SELVINIA.Common.Model
Imports SELVINIA.Common
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports Factuur2King20.ViewModel

Public Class LoadInvoices

    ''' <summary>
    ''' Decides which case is taken in Load and in every helper; it is also written into the
    ''' ProcessType and ExportToKingConfig singletons during Load.
    ''' </summary>
    Private _importProcessType As Enums.ImportProcessType
    Private _messageBoxService As IMessageBoxService
    Private _splashScreenService As ISplashScreenService
    ''' <summary>
    ''' Starts as the configuration chosen by the caller; Load replaces it with the configuration
    ''' returned by LoadKingConfiguration, and every later step reads the replaced object.
    ''' </summary>
    Private _selectedConfiguration As KingConfig
    ''' <summary>
    ''' Supplied by the caller and read only when the process type is ApproveInvoice, where a value
    ''' of zero or less stops the run.
    ''' </summary>
    Private _countToApproveInvoices As Integer
    Private _userConfigRights As KingConfigUserRight
    ''' <summary>
    ''' Shared by all instances and taken from the ODBCSingleton when the type is first used; Load
    ''' reads it again from the singleton on each run, because the singleton's connection may have
    ''' been replaced in the meantime.
    ''' </summary>
    Private Shared conn As OdbcConnection = SELVINIA.Common.Singletons.ODBCSingleton.Instance.KingODBCConnection
    Private Shared KingConfigCollection As New FullyObservableCollection(Of KingConfig)

    ''' <summary>
    ''' Only stores the arguments; no checks or connections happen until Load is called.
    ''' </summary>
    Public Sub New _
    (ByVal ImportProcessType As Enums.ImportProcessType, ByVal MessageBoxService As IMessageBoxService, ByVal SplashScreenService As ISplashScreenService, ByVal SelectedConfiguration As KingConfig, ByVal CountToApproveInvoices As Integer, ByVal UserConfigRights As KingConfigUserRight)
        Me._importProcessType = ImportProcessType
        Me._messageBoxService = MessageBoxService
        Me._splashScreenService = SplashScreenService
        Me._selectedConfiguration = SelectedConfiguration
        Me._countToApproveInvoices = CountToApproveInvoices
        Me._userConfigRights = UserConfigRights
    End Sub

    ''' <summary>
    ''' Returns True only after the CheckInvoice view has been set as the main window content; every
    ''' False return happens before any navigation.
    ''' </summary>
    Public Function Load() As Boolean
        Dim l As Licensing = Licensing.Instance

        Me._splashScreenService.ShowSplashScreen()

        If Me._importProcessType = Enums.ImportProcessType.ApproveInvoice Then
            Me._splashScreenService.SetSplashScreenState("Verwerken te fiatteren facturen")
        Else
            Me._splashScreenService.SetSplashScreenState("Verwerken nieuwe facturen")
        End If

        ' A missing configuration and an invalid license both end the run here, but only the
        ' license case explains itself to the user.
        If Me._selectedConfiguration Is Nothing OrElse ValidLicenseCheckIfNotSQLMU(l) = False Then
            If ValidLicenseCheckIfNotSQLMU(l) = False Then
                Me._splashScreenService.HideSplashScreen()
                Me._messageBoxService.Show($"Controleer de licentiegegevens in de configuratie, {l.isInvalidReason}.", "Geen geldige licentie",
                                    MessageBoxButton.OK, MessageBoxImage.Error)
            End If
            Return False
        Else
            ' For the MU edition a UserID of 0 is refused, so processing always runs under a
            ' created user and never under that account.
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                If SELVINIA.Common.Singletons.LoggedInUser.Instance.UserID = 0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show("Maak een (nieuwe) gebruiker aan met voldoende rechten.",
                                               "Beheerder mag geen verwerking uitvoeren", MessageBoxButton.OK,
                                               MessageBoxImage.Error)
                    Return False
                End If
            End If

            'Create connection with King Database (using ODBC)
            Me._splashScreenService.SetSplashScreenState("Verbinding maken met King database...")
            ' Open connection using ODBC to get the configured company connection in a database using the file location from the previous connection.
            Try
                ' An ADO.NET connection string cannot be changed while the connection is open, so
                ' any open connection is closed before its string is rebuilt below.
                If Not conn Is Nothing Then
                    If conn.State = ConnectionState.Open Then
                        conn.Close()
                    End If
                End If

                conn = SELVINIA.Common.Singletons.ODBCSingleton.Instance.KingODBCConnection
                ' When no connection exists yet, one is created from the singleton's connection
                ' string with "autostop=YES;" appended directly, so the base string needs to end
                ' with a separator.
                If conn Is Nothing Then
                    SELVINIA.Common.Singletons.ODBCSingleton.Instance.KingODBCConnection =
                        New OdbcConnection($"{SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString}autostop=YES;")
                    conn = SELVINIA.Common.Singletons.ODBCSingleton.Instance.KingODBCConnection
                Else
                    ' Setting ConnectionString throws InvalidOperationException if the connection
                    ' is not closed; the catch closes it and assigns the strings again.
                    Try
                        SELVINIA.Common.Singletons.ODBCSingleton.Instance.KingODBCConnection.ConnectionString =
                            $"{SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString}autostop=YES;"
                        conn.ConnectionString = SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString
                    Catch ex2 As InvalidOperationException
                        conn.Close()
                        SELVINIA.Common.Singletons.ODBCSingleton.Instance.KingODBCConnection.ConnectionString =
                            $"{SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString}autostop=YES;"
                        conn.ConnectionString = SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString
                    End Try
                End If
                ' Any failure while opening, including a bad connection string, falls into the
                ' catch, which names the administration code and the driver's message.
                conn.Open()
            Catch ex As Exception
                Me._splashScreenService.HideSplashScreen()
                Me._messageBoxService.Show(
                    $"Er was een probleem bij het maken van verbinding met de ""{Me._selectedConfiguration.AdministratieCode}"" administratie: {Environment.NewLine}{Environment.NewLine}{ex.Message}{Environment.NewLine}{Environment.NewLine}Controleer de externe toegang instellingen en dat de King server actief is.",
                    "Probleem met ODBC verbinding", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End Try

            Me._splashScreenService.SetSplashScreenState("Laden configuratie...")
            'Load KingConfig
            Dim loadKingConfiguration As New LoadKingConfiguration(Me._messageBoxService, Me._splashScreenService)
            ' ApproveInvoice and ShowWorkflowInvoice pass True as the fourth argument and every
            ' other type passes False; the other arguments are the same in both calls.
            If Me._importProcessType = Enums.ImportProcessType.ApproveInvoice OrElse
               Me._importProcessType = Enums.ImportProcessType.ShowWorkflowInvoice Then
                Me._selectedConfiguration =
                    loadKingConfiguration.loadConfiguration(Me._selectedConfiguration, Me._importProcessType, False,
                                                            True, True, SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString)
            Else
                Me._selectedConfiguration =
                    loadKingConfiguration.loadConfiguration(Me._selectedConfiguration, Me._importProcessType, False,
                                                            False, True, SELVINIA.Common.Singletons.ODBCSingleton.Instance.ConnectionString)
            End If

            ' Check if configuration for selected company is loaded successfully
            If Not Me._selectedConfiguration Is Nothing Then
                ' Check if there is a valid configuration: if a required field is not filled in, display error and go back to the configuration.
                If Not isConfigurationValid() Then Return False

                Try
                    ' This reads the shared ProcessType singleton, which Load sets to the current
                    ' import type only further down, after the rights check.
                    If SELVINIA.Common.Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice OrElse
                       SELVINIA.Common.Singletons.ProcessType.Instance.ImportProcessType = Enums.ImportProcessType.ImportUBLInvoice Then
                        Dim kingConfigsQuery = From x In ExportToKingConfig.Instance.KingConfigCollection
                                                Where Not String.IsNullOrWhiteSpace(x.CustomDev)

                        ' The first distinct configuration with a non-blank CustomDev wins and its
                        ' value is copied onto the selected configuration; with no such
                        ' configuration, CustomDev is left unchanged.
                        For Each kingConfig In kingConfigsQuery.Distinct.ToList
                            If Not String.IsNullOrWhiteSpace(kingConfig.CustomDev) Then
                                Me._selectedConfiguration.CustomDev = kingConfig.CustomDev
                                Exit For
                            End If
                        Next

                    End If
                Catch ex As Exception

                End Try

                ' Stored in the singleton before the check below, so the rights are already in
                ' place for GetInvoicesFromDatabase, which reads them back from
                ' ExportToKingConfig.
                ExportToKingConfig.Instance.UserConfigRights = Me._userConfigRights

                ' AccessAdministration is nullable; having no value means the user has no access
                ' to this administration, while any value, even False, lets the run continue.
                If Not ExportToKingConfig.Instance.UserConfigRights.AccessAdministration.HasValue Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        "Deze gebruiker mag geen facturen verwerken voor deze administratie.",
                        "Controleer de rechten van deze gebruiker", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                ' Check to see if there are invoices to process before proceeding
                Me._splashScreenService.SetSplashScreenState("Controleren op (nieuwe) facturen...")
                ' Set before counting and importing so that code reading the ProcessType singleton
                ' sees the type of this run.
                SELVINIA.Common.Singletons.ProcessType.Instance.ImportProcessType = Me._importProcessType
                If Not AreThereInvoicesToProcess() Then Return False

                Dim errorMessage As String = ""

                ' New - SELVINIA 2.0 Can be reading all imported files and process it.
                If Me._importProcessType <> Enums.ImportProcessType.ApproveInvoice Then
                    errorMessage = ImportInvoices()
                End If

                ' An empty string from ImportInvoices means success; any text is shown as the
                ' error and the in-progress marker for this configuration is reset so a later run
                ' is not blocked.
                If errorMessage <> "" Then
                    Me._splashScreenService.HideSplashScreen()

                    Me._messageBoxService.Show(
                        errorMessage,
                        "Fout bij inlezen facturen", MessageBoxButton.OK, MessageBoxImage.Error)

                    ImportInProgress.ResetImportInProgress(Me._selectedConfiguration)
                    Return False
                End If

                'Open Invoice Overview Screen
                Me._splashScreenService.SetSplashScreenState("Laden facturen...")
                Dim ReadInvoices As New FullyObservableCollection(Of Invoice)

                ' The configuration, process type and correction flag are written to the singleton
                ' before the database read and before the CheckInvoice view is created.
                ExportToKingConfig.Instance.KingConfiguration = Me._selectedConfiguration
                ExportToKingConfig.Instance.ImportProcessType = Me._importProcessType
                ExportToKingConfig.Instance.InvoiceCorrection = False

                ReadInvoices.Clear()
                ' The database read gets the logged-in user and rights, and its returned
                ' collection replaces ReadInvoices; the empty collection passed in is a starting
                ' point for it to fill.
                ReadInvoices = ProcessInvoices.GetInvoicesFromDatabase(Singletons.LoggedInUser.Instance.UserID,
                                                                       ReadInvoices,
                                                                       Me._importProcessType,
                                                                       ExportToKingConfig.Instance.KingConfiguration,
                                                                       ExportToKingConfig.Instance.UserConfigRights,
                                                                       Me._splashScreenService,
                                                                       Me._messageBoxService)
                ' No invoices found (for example, none the user is allowed to see) ends the run
                ' quietly without a message box.
                If ReadInvoices.Count = 0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Return False
                End If

                ' The splash screen is shown again here regardless of whether the database read
                ' left it visible, so the status text stays on screen while navigation happens.
                Me._splashScreenService.ShowSplashScreen()

                Me._splashScreenService.SetSplashScreenState("Laden facturen...")
                If ReadInvoices.Count > 0 Then
                    ExportToKingConfig.Instance.InvoiceCollection = ReadInvoices
                    ' The main window must be of type Factuur2King2._0.MainWindow, otherwise the
                    ' cast throws; the new CheckInvoice view replaces whatever content was shown
                    ' before.
                    CType(System.Windows.Application.Current.MainWindow, Factuur2King2._0.MainWindow).MainWindowViewNavigation.Content =
                        New CheckInvoice
                Else
                    'This person doesn't have rights to access invoices
                    Me._splashScreenService.HideSplashScreen()
                    Return False
                End If

            Else
                Me._splashScreenService.HideSplashScreen()
                Me._messageBoxService.Show(
                    $"Controleer de Factuur2King configuratie voor deze administratie,{Environment.NewLine}niet alle verplichte velden zijn geconfigureerd.",
                    "Probleem met ophalen configuratie", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

            Return True
        End If

    End Function

    ''' <summary>
    ''' Only three process types have required-field checks; any other type, for example
    ''' ImportInvoice, matches no case and returns True.
    ''' </summary>
    Private Function isConfigurationValid() As Boolean

        'Check if configuration has been found and all required fields are configured.

        Select Case Me._importProcessType
            Case Is = Enums.ImportProcessType.ImportUBLSalesInvoice
                If Me._selectedConfiguration.isConfigurationValid.isConfigurationValid = False Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Niet alle benodigde configuratie velden voor de verwerking van Inkoopfacturen zijn ingevuld: {Environment.NewLine}{Environment.NewLine}{Me._selectedConfiguration.isConfigurationValid.ConfigurationErrors}.",
                        "Controleer de configuratie", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

            Case Is = Enums.ImportProcessType.ApproveInvoice
                If Me._selectedConfiguration.isConfigurationValid.isConfigurationValid = False Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Niet alle benodigde configuratie velden voor de Fiattering van Inkoopfacturen zijn ingevuld: {Environment.NewLine}{Environment.NewLine}{Me._selectedConfiguration.isConfigurationValid.ConfigurationErrors}.",
                        "Controleer de configuratie", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

            ' This case tests the separate validating-invoices result instead of
            ' isConfigurationValid, unlike the two cases above.
            Case Is = Enums.ImportProcessType.ValidateZENNEDEXInvoice
                If Me._selectedConfiguration.isConfigurationValidatingInvoicesValid.isConfigurationValid = _
                    False Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Niet alle benodigde configuratie velden voor de verwerking van ZENNEDEX Inkoopfacturen zijn ingevuld: {Environment.NewLine}{Environment.NewLine}{Me._selectedConfiguration.isConfigurationValid.ConfigurationErrors}.",
                        "Controleer de configuratie", MessageBoxButton.OK,
                        MessageBoxImage.Error)
                    Return False
                End If

        End Select
        Return True

    End Function

    ''' <summary>
    ''' For each file-based type the count is the number of files in the configured folder plus the
    ''' count reported as waiting in the database; a sum of zero or less stops the run. Example: 0
    ''' PDF files and "3" waiting gives 3, so processing continues. Types with no case, such as
    ''' ShowWorkflowInvoice, always pass.
    ''' </summary>
    Private Function AreThereInvoicesToProcess() As Boolean
        Select Case Me._importProcessType

            ' Trailing directory separators are trimmed before counting, so a location like
            ' "C:\Scans\" is passed on as "C:\Scans".
            Case Enums.ImportProcessType.ImportInvoice
                'Check to see if there are invoices to process before opening the login dialog
                If CountFiles(Me._selectedConfiguration.LocatiePDFScanBestanden.TrimEnd(IO.Path.DirectorySeparatorChar,
                                                                                        IO.Path.AltDirectorySeparatorChar),
                              True,
                              False) + ToProcessInDatabase(Me._selectedConfiguration.ToProcessInvoicesAvailable) <= _
                    0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Er zijn geen (nieuwe) inkoopfacturen gevonden voor deze administratie.{ControlChars.NewLine}{ControlChars.NewLine}Plaats facturen voor deze administratie in de map{ControlChars.NewLine}""{Me._selectedConfiguration.LocatiePDFScanBestanden}""",
                        "Geen facturen om te verwerken", MessageBoxButton.OK,
                        MessageBoxImage.Error)
                    Return False
                End If
            Case Enums.ImportProcessType.ImportSalesInvoice
                If CountFiles(
                       Me._selectedConfiguration.LocatiePDFScanBestandenVerkoopfacturen.TrimEnd(
                           IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar), True, False) +
                   ToProcessInDatabase(Me._selectedConfiguration.ToProcessSalesInvoicesAvailable) <= 0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Er zijn geen (nieuwe) verkoopfacturen gevonden voor deze administratie.{ControlChars.NewLine}{ControlChars.NewLine}Plaats facturen voor deze administratie in de map{ControlChars.NewLine}""{Me._selectedConfiguration.LocatiePDFScanBestandenVerkoopfacturen}""",
                        "Geen facturen om te verwerken", MessageBoxButton.OK,
                        MessageBoxImage.Error)
                    Return False
                End If

            Case Enums.ImportProcessType.ApproveInvoice
                ' Approval does not look at files at all; it relies on the count given to the
                ' constructor.
                If Me._countToApproveInvoices <= 0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show("Er zijn geen te fiatteren facturen gevonden voor deze administratie.",
                                               "Geen facturen om te fiatteren", MessageBoxButton.OK,
                                               MessageBoxImage.Error)
                    Return False
                End If

            ' ZENNEDEX and UBL invoices are counted as XML files, not PDF.
            Case Enums.ImportProcessType.ValidateZENNEDEXInvoice
                If CountFiles(Me._selectedConfiguration.CustomDev_XMLLocation1.TrimEnd(IO.Path.DirectorySeparatorChar,
                                                                                       IO.Path.AltDirectorySeparatorChar),
                              False,
                              True) + ToProcessInDatabase(Me._selectedConfiguration.ToProcessZENNEDEXInvoicesAvailable) <= 0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Er zijn geen (nieuwe) ZENNEDEX inkoopfacturen gevonden voor deze administratie.{ControlChars.NewLine}{ControlChars.NewLine}Plaats facturen voor deze administratie in de map{ControlChars.NewLine}""{Me._selectedConfiguration.CustomDev_PDFLocation1}""",
                        "Geen facturen om te verwerken", MessageBoxButton.OK,
                        MessageBoxImage.Error)
                    Return False
                End If

            Case Enums.ImportProcessType.ImportUBLInvoice
                If CountFiles(Me._selectedConfiguration.UBLInvoiceLocation.TrimEnd(IO.Path.DirectorySeparatorChar,
                                                                                   IO.Path.AltDirectorySeparatorChar),
                              False,
                              True) + ToProcessInDatabase(Me._selectedConfiguration.ToProcessUBLInvoicesAvailable) <= _
                    0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Er zijn geen (nieuwe) UBL inkoopfacturen gevonden voor deze administratie.{ControlChars.NewLine}{ControlChars.NewLine}Plaats facturen voor deze administratie in de map{ControlChars.NewLine}""{Me._selectedConfiguration.UBLInvoiceLocation}""",
                        "Geen facturen om te verwerken", MessageBoxButton.OK,
                        MessageBoxImage.Error)
                    Return False
                End If

            Case Enums.ImportProcessType.ImportUBLSalesInvoice
                If CountFiles(Me._selectedConfiguration.UBLSalesInvoiceLocation.TrimEnd(IO.Path.DirectorySeparatorChar,
                                                                                        IO.Path.AltDirectorySeparatorChar),
                              False,
                              True) + ToProcessInDatabase(Me._selectedConfiguration.ToProcessUBLSalesInvoicesAvailable) _
                    <= 0 Then
                    Me._splashScreenService.HideSplashScreen()
                    Me._messageBoxService.Show(
                        $"Er zijn geen (nieuwe) UBL verkoopfacturen gevonden voor deze administratie.{ControlChars.NewLine}{ControlChars.NewLine}Plaats facturen voor deze administratie in de map{ControlChars.NewLine}""{Me._selectedConfiguration.UBLSalesInvoiceLocation}""",
                        "Geen facturen om te verwerken", MessageBoxButton.OK,
                        MessageBoxImage.Error)
                    Return False
                End If

        End Select
        Return True
    End Function

    ''' <summary>
    ''' Turns the text result of the StartScreenViewModel counters into a number, treating "Fout"
    ''' and any unparsable text as 0. When both flags are True the XML count replaces the PDF count;
    ''' when both are False the empty string parses to nothing and 0 is returned.
    ''' </summary>
    Private Function CountFiles(ByVal Location As String, ByVal CountPDF As Boolean, ByVal CountXML As Boolean) As Integer

        ' Check to see if there are invoices to process before opening the login dialog
        Dim strCount As String = ""

        If CountPDF Then strCount = StartScreenViewModel.CountPDF(Location)
        If CountXML Then strCount = StartScreenViewModel.CountXML(Location)

        'Sanity check of world situation
        Dim toProcess As Integer
        If Not strCount = "Fout" Then
            If Integer.TryParse(strCount, toProcess) Then _
                Return toProcess
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same conversion as CountFiles for a count already held as text in the configuration: "12"
    ''' gives 12, while "Fout", "" or "abc" give 0. A negative number such as "-2" parses as is and
    ''' lowers the sum in AreThereInvoicesToProcess.
    ''' </summary>
    Private Function ToProcessInDatabase(ByVal ToProcess As String) As Integer

        'Sanity check of world situation
        Dim toProcessAvailable As Integer
        If Not ToProcess = "Fout" Then
            If Integer.TryParse(ToProcess, toProcessAvailable) Then _
                Return toProcessAvailable
        End If

        Return 0
    End Function

    ''' <summary>
    ''' For ValidateZENNEDEXInvoice and ApproveInvoice no later status replaces "Laden configuratie".
    ''' </summary>
    Private Function ImportInvoices() As String
        'Retrieve config from database
        Me._splashScreenService.SetSplashScreenState("Laden configuratie")
        ' Each of the four file import types replaces the status with its own text; Load never
        ' calls this method for ApproveInvoice.
        If Me._importProcessType = Enums.ImportProcessType.ImportInvoice Then
            Me._splashScreenService.SetSplashScreenState("Ophalen nieuwe facturen")
        ElseIf Me._importProcessType = Enums.ImportProcessType.ImportSalesInvoice Then
            Me._splashScreenService.SetSplashScreenState("Ophalen nieuwe verkoopfacturen")
        ElseIf Me._importProcessType = Enums.ImportProcessType.ImportUBLInvoice Then
            Me._splashScreenService.SetSplashScreenState("Ophalen nieuwe UBL inkoopfacturen")
        ElseIf Me._importProcessType = Enums.ImportProcessType.ImportUBLSalesInvoice Then
            Me._splashScreenService.SetSplashScreenState("Ophalen nieuwe UBL verkoopfacturen")
        End If

        ' The string from GetPDFFiles is passed straight back, and Load treats an empty string as
        ' a successful import.
        Return ProcessInvoices.GetPDFFiles(Me._importProcessType, Me._splashScreenService, Me._messageBoxService,
                                           Me._selectedConfiguration)
    End Function

    ''' <summary>
    ''' Load calls this before any connection is made, and shows the same Licensing instance's
    ''' isInvalidReason when it returns False.
    ''' </summary>
    Private Function ValidLicenseCheckIfNotSQLMU(ByRef licensing As Licensing) As Boolean
        'If the database type is not SQLServer the license must be valid, otherwise the check always passes.
        Return If(Singletons.SELVINIAVersion.Instance.DBType <> Enums.DatabaseType.SQLServer, licensing.isValid, True)
    End Function

End Class
