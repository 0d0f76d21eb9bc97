#Region "Imports"

Imports System.ComponentModel
Imports System.Net.Http
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Input
Imports System.Xml
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Navigation
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.Views
Imports log4net
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports System.Web
Imports SELVINIA.Common
Imports Infralution.Licensing
Imports System.Text
Imports PortalModel
Imports Factuur2King20.Factuur2King2._0

#End Region

Namespace ViewModel
''' <summary>
''' Viewmodel for start screen
''' </summary>
Public Class StartScreenViewModel : Inherits NavigationViewModelBase

    Public Shared ViewModel As StartScreenViewModel
    ''' <summary>
    ''' Logger
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(StartScreenViewModel).ToString())


    Public Sub New()
        UploadedInvoicesSyncTileVisible = Visibility.Collapsed
        UBLSyncTileVisible = Visibility.Collapsed
        UBLSalesInvoiceTileVisible = Visibility.Collapsed
        ProcessSalesInvoicesTileVisible = Visibility.Collapsed
        TileCountToApproveInvoices = 0
        TileCountApprovedInvoices = 0
        AddHandler _pollingtimer.Tick, AddressOf PollingEvent
        AddHandler _approvepollingtimer.Tick, AddressOf ApprovePollingEvent
        AddHandler _workflowstatustimer.Tick, AddressOf WorkflowPollingEvent
    End Sub
#Region "Properties"

    ''' <summary>
    ''' gets the messageboxservice
    ''' </summary>
    Friend ReadOnly Property MessageBoxService As IMessageBoxService
        Get
            Return Me.GetService(Of IMessageBoxService)()
        End Get
    End Property
    ''' <summary>
    ''' Gets the default  dialog service 
    ''' </summary>
    Private ReadOnly Property DialogService() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)()
        End Get
    End Property
    ''' <summary>
    ''' Gets the logon dialog service 
    ''' </summary>
    Private ReadOnly Property DialogService_Login() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)("LoginDialog")
        End Get
    End Property
    ''' <summary>
    ''' Gets the sql dialog service 
    ''' </summary>
    Private ReadOnly Property DialogService_SetSQL() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)("SetSQLDialog")
        End Get
    End Property
    ''' <summary>
    ''' Gets the license server dialog service
    ''' </summary>
    Private ReadOnly Property DialogService_SetLicenseServer() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)("SetLicenseServerDialog")
        End Get
    End Property
    ''' <summary>
    ''' Gets the edit password dialog service
    ''' </summary>
    Private ReadOnly Property DialogService_EditPassword() As IDialogService
        Get
            Return Me.GetService(Of IDialogService)("EditPassword")
        End Get
    End Property
    Private ReadOnly Property SplashScreenService As ISplashScreenService
        Get
            Return Me.GetService(Of ISplashScreenService)()
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the king configs loaded from the database
    ''' by default this is an empty collection that needs to be loaded first
    ''' </summary>
    Public WithEvents KingConfigCollection As New FullyObservableCollection(Of KingConfig)
    ''' <summary>
    ''' Gets or sets the count of files in each admin folder
    ''' </summary>
    Public AdmiFileCountCollection As New FullyObservableCollection(Of AdmiFileCount)

    ''' <summary>
    ''' Gets Version of SELVINIA
    ''' </summary>
    ''' <value>
    ''' Version
    ''' </value>
    ''' <returns>
    '''  Version
    ''' </returns>
    Public Shared ReadOnly Property SELVINIAVersion As String
        Get
            Return Singletons.SELVINIAVersion.Instance.Version
        End Get
    End Property


    ''' <summary>
    ''' Gets the release date of SELVINIA
    ''' </summary>
    ''' <value>
    ''' Release date
    ''' </value>
    ''' <returns>
    '''  Release date
    ''' </returns>
    Public Shared ReadOnly Property SELVINIAReleaseDate As String
        Get
            Return Singletons.SELVINIAVersion.Instance.SELVINIAReleaseDate
        End Get
    End Property

    ''' <summary>
    ''' New invoice object
    ''' </summary>
    ''' <value>
    ''' Count totals
    ''' </value>
    ''' <returns>
    '''  <see cref="Invoice"/> object
    ''' </returns>
    Private ReadOnly _Invoice As New Invoice

    Private _listBoxSource As FullyObservableCollection(Of AdmiFileCount)

    Public Property ListBoxSource As FullyObservableCollection(Of AdmiFileCount)
        Get
            Return Me._listBoxSource
        End Get
        Set(value As FullyObservableCollection(Of AdmiFileCount))
            Me._listBoxSource = value
            Me.RaisePropertyChanged("ListBoxSource")
        End Set
    End Property

    Private _approvelistBoxSource As FullyObservableCollection(Of AdmiFileCount)

    Public Property ApproveListBoxSource As FullyObservableCollection(Of AdmiFileCount)
        Get
            Return Me._approvelistBoxSource
        End Get
        Set(value As FullyObservableCollection(Of AdmiFileCount))
            Me._approvelistBoxSource = value
            Me.RaisePropertyChanged("ApproveListBoxSource")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the config for the application
    ''' by default this is set to nothing and needs to be retrieved from the database 
    ''' </summary>
    Private _selectedConfiguration As KingConfig

    ''' <summary>
    ''' Gets the config
    ''' </summary>
    ''' <value>The configuration.</value>
    Public Property SelectedConfiguration() As KingConfig
        Get
            Return Me._selectedConfiguration
        End Get
        Set(value As KingConfig)
            Me.SetProperty(Of KingConfig)(Me._selectedConfiguration, value, Function() Me.SelectedConfiguration)
            ProcessInvoicesTileVisible = Visibility.Collapsed
            ProcessSalesInvoicesTileVisible = Visibility.Collapsed
            configTileVisible = Visibility.Collapsed
            workflowTileVisible = Visibility.Collapsed
            workflowApproverTileVisible = Visibility.Collapsed
            ChangeUserTileVisible = Visibility.Collapsed
            UploadedInvoicesSyncTileVisible = Visibility.Collapsed
            UBLSyncTileVisible = Visibility.Collapsed
            UBLSalesInvoiceTileVisible = Visibility.Collapsed

            If SelectedConfiguration IsNot Nothing Then
                My.Settings.LastSelectedAdmi = SelectedConfiguration.ID
                My.Settings.Save()

                If CustomDevSingleton.Instance.IsJaguarCustomDevActive Then
                    CustomDevTileVisible = Visibility.Visible
                Else
                    CustomDevTileVisible = Visibility.Collapsed
                End If

                ''//Toon alleen de menu met UBL bewerkingen als licentie UBL rechten geeft en de administratie UBL verwerking toestaat en de gebruiker rechten heeft tot administratie
                If SELVINIALicense.Instance.UBLInvoiceLicense = True AndAlso SelectedConfiguration.ProcessUBLInvoices = True AndAlso AllowedToAccessAdministration() = True Then
                    UBLInvoiceTileVisible = Visibility.Visible
                Else
                    UBLInvoiceTileVisible = Visibility.Collapsed
                End If
                ''//Toon alleen de menu met verkoopfactuur bewerkingen als de licentie UBL rechten geeft en administratie UBL verwerking toestaat en de administratie openstaat voor bewerken via SELVINIA en de administratie verkoopfacturen toestaat
                If SELVINIALicense.Instance.UBLInvoiceLicense = True AndAlso SelectedConfiguration.ProcessUBLInvoices = True AndAlso AllowedToAccessAdministration() = True Then
                    If SelectedConfiguration.ProcessSalesInvoices = True Then
                        UBLSalesInvoiceTileVisible = Visibility.Visible
                    Else
                        UBLSalesInvoiceTileVisible = Visibility.Collapsed
                    End If
                Else
                    UBLSalesInvoiceTileVisible = Visibility.Collapsed
                End If
                ''//Toon alleen de menu voor het goedkeuren van facturen als de gebruiker rechten heeft, fiatteren op deze administratie is toegestaan en de licentie geen InvoicePortal licentie is
                If AllowedToApproveInvoices() = True AndAlso SelectedConfiguration.EnableWorkflow = True AndAlso SELVINIALicense.Instance.InvoicePortalLicense = False Then
                    ApproveInvoicesTileVisible = Visibility.Visible
                Else
                    ApproveInvoicesTileVisible = Visibility.Collapsed
                End If
                ''//Start workflow timer voor de tiles als de gebruiker rechten heeft tot workflow en deze administratie SelectedConfiguration.EnableWorkflow = True
                If SelectedConfiguration.EnableWorkflow = True AndAlso GetUserConfigRights.ManageWorkflow = True Then
                    ''//minimaal 20 seconden of sneller
                    StartWorkflowTimer(20)
                    FillTilesWithCount()
                End If

                Try
                    ODBCSingleton.Instance.ConnectionString = SelectedConfiguration.ODBCConnectionString
                Catch ex As Exception

                End Try

                Try
                    Application.Current.Dispatcher.Invoke(Sub()
                                                              Me.ToProcessInvoices = SelectedConfiguration.ToProcessInvoices
                                                              Me.ToProcessSalesInvoices = SelectedConfiguration.ToProcessSalesInvoices
                                                              Me.ToProcessUBLInvoices = SelectedConfiguration.ToProcessUBLInvoices
                                                              Me.ToProcessUBLSalesInvoices = SelectedConfiguration.ToProcessUBLSalesInvoices
                                                              Me.ToProcessZENNEDEXInvoices = SelectedConfiguration.ToProcessZENNEDEXInvoices
                                                              Me.ToApproveInvoices = SelectedConfiguration.ToApproveInvoices
                                                              Me.CountToProcessInvoices = SelectedConfiguration.ToProcessInvoicesAvailable
                                                              Me.CountToProcessSalesInvoices = SelectedConfiguration.ToProcessSalesInvoicesAvailable
                                                              Me.CountToProcessUBLInvoices = SelectedConfiguration.ToProcessUBLInvoicesAvailable
                                                              Me.CountToProcessUBLSalesInvoices = SelectedConfiguration.ToProcessUBLSalesInvoicesAvailable
                                                              Me.CountToProcessZENNEDEXInvoices = SelectedConfiguration.ToProcessZENNEDEXInvoicesAvailable
                                                          End Sub)
                Catch ex As Exception
                    'Do nuffin'
                End Try
            End If
        End Set
    End Property

    Private Function AllowedToApproveInvoices() As Boolean
        ''//Check of er een configuratie geselecteerd is
        If SelectedConfiguration IsNot Nothing Then
            ''//Alleen toestaan fiatteren als administratie daar ingesteld op is en SELVINIA is ingesteld op Workflow
            If SelectedConfiguration.EnableWorkflow = True And Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                ''//Gebruiker 0 (Super admin) krijgt hier geen rechten
                If LoggedInUser.Instance.UserID <> 0 Then
                    ''//Kijk naar de gebruikersrechten voor deze administratie
                    Dim LoggedInUserConfigRights As KingConfigUserRight = GetUserConfigRights()

                    If LoggedInUserConfigRights.Workflowapprover = True And LoggedInUser.Instance.isWorkflowUser Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ''//workflow is niet actief op deze administratie of SELVINIA is niet ingesteld op Workflow
                Return False
            End If
        End If
        Return False
    End Function

    Private Function AllowedToAccessAdministration() As Boolean
        ''//Check of er een configuratie geselecteerd is
        If SelectedConfiguration IsNot Nothing Then
            ''//Alleen toestaan (verder) bewerken als SELVINIA is ingesteld op Workflow
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                If LoggedInUser.Instance.UserID = 0 Then
                    ''//Super admin
                    Return False
                Else
                    ''//Gebruiker is geen 0 (dus niet Super admin)
                    ''//Kijk dan naar het gebruiker rechtenniveau 0 = sysadmin, 1 = beheerder, 2 = gebruiker, 3 = gast
                    Dim LoggedInUserConfigRights As KingConfigUserRight = GetUserConfigRights()

                    If LoggedInUserConfigRights.AccessAdministration = True Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ''//SELVINIA is niet ingesteld op Workflow
                Return True
            End If
        End If
        ''//Geen SelectedConfiguration
        Return False
    End Function

    Private _customdevtilevisible As Visibility
    ''' <summary>
    ''' Gets or sets if customdev jaguar is active
    ''' Ribbon option
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property CustomDevTileVisible As Visibility
        Get
            Return Me._customdevtilevisible
        End Get
        Set(value As Visibility)
            Me.SetProperty(Of Visibility)(Me._customdevtilevisible, value, Function() Me.CustomDevTileVisible)
        End Set
    End Property

    Private _UBLInvoiceTileVisible As Visibility
    ''' <summary>
    ''' Gets or sets if option for processing UBL invoices is visible
    ''' Ribbon option
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property UBLInvoiceTileVisible As Visibility
        Get
            Return Me._UBLInvoiceTileVisible
        End Get
        Set(value As Visibility)
            Me.SetProperty(Of Visibility)(Me._UBLInvoiceTileVisible, value, Function() Me.UBLInvoiceTileVisible)
        End Set
    End Property

    Private _UBLSalesInvoiceTileVisible As Visibility
    ''' <summary>
    ''' Gets or sets if option for processing UBL sales invoices is visible
    ''' Ribbon option
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property UBLSalesInvoiceTileVisible As Visibility
        Get
            Return Me._UBLSalesInvoiceTileVisible
        End Get
        Set(value As Visibility)
            Me.SetProperty(Of Visibility)(Me._UBLSalesInvoiceTileVisible, value, Function() Me.UBLSalesInvoiceTileVisible)
        End Set
    End Property

    Private _approveinvoicestilevisible As Visibility
    ''' <summary>
    ''' Gets or sets if option for processing workflow invoice approvals is visible
    ''' Ribbon option
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property ApproveInvoicesTileVisible As Visibility
        Get
            Return Me._approveinvoicestilevisible
        End Get
        Set(value As Visibility)
            Me.SetProperty(Of Visibility)(Me._approveinvoicestilevisible, value, Function() Me.ApproveInvoicesTileVisible)
        End Set
    End Property

    Private _processsalesinvoicesTileVisible As Visibility
    ''' <summary>
    ''' Gets or sets if process sales invoices tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property ProcessSalesInvoicesTileVisible As Visibility
        Get
            Return Me._processsalesinvoicesTileVisible
        End Get
        Set(value As Visibility)
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.Simple AndAlso SELVINIALicense.Instance.SalesInvoicesLicense = True Then
                If SelectedConfiguration IsNot Nothing Then
                    ''//toon menu als de administratie in staat stelt om verkoopfacturen te verwerken
                    If SelectedConfiguration.ProcessSalesInvoices = True Then
                        value = Visibility.Visible
                    Else
                        value = Visibility.Collapsed
                    End If
                Else
                    ''// geen configuratie geselecteerd
                    value = Visibility.Collapsed
                End If
            ElseIf SELVINIALicense.Instance.SalesInvoicesLicense = True Or Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then

                If SelectedConfiguration IsNot Nothing Then
                    ''//toon verkoopfactuur menu's als administratie toegang heeft tot administratie/verkoopfacturen
                    If AllowedToAccessAdministration() AndAlso SelectedConfiguration.ProcessSalesInvoices = True Then
                        value = Visibility.Visible
                    Else
                        value = Visibility.Collapsed
                    End If
                Else
                    ''// geen configuratie geselecteerd
                    value = Visibility.Collapsed
                End If
            Else
                ''//geen licentierechten voor verkoopfacturen
                value = Visibility.Collapsed
            End If

            Me.SetProperty(Of Visibility)(Me._processsalesinvoicesTileVisible, value, Function() Me.ProcessSalesInvoicesTileVisible)
        End Set
    End Property


    Private _processinvoicestilevisible As Visibility
    ''' <summary>
    ''' Gets or sets if process invoices tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property ProcessInvoicesTileVisible As Visibility
        Get
            Return Me._processinvoicestilevisible
        End Get
        Set(value As Visibility)
            If SelectedConfiguration IsNot Nothing Then
                If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                    ''//Toon inkoopfactuur menu's als administratie toegang heeft tot administratie/inkoopfacturen
                    If AllowedToAccessAdministration() Then
                        value = Visibility.Visible
                    Else
                        value = Visibility.Collapsed
                    End If
                Else
                    ''//SELVINIA is niet ingesteld op multi user ,altijd inkoopfactuur menu's tonen
                    value = Visibility.Visible
                End If
            Else
                ''//geen geselecteerde configuratie, verberg
                value = Visibility.Collapsed
            End If

            Me.SetProperty(Of Visibility)(Me._processinvoicestilevisible, value, Function() Me.ProcessInvoicesTileVisible)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if config tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Private _configTileVisible As Visibility
    Public Property configTileVisible As Visibility
        Get
            Return Me._configTileVisible
        End Get
        Set(value As Visibility)
            ''//Check of Selvinia is ingesteld als MULTI USER versus ROLLEN
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                ''Multi-user
                ''//Check of gebruiker een beheerder is
                If LoggedInUser.Instance.isAdmin = False Then
                    ''//Gebruiker is geen admin
                    value = Visibility.Collapsed
                Else
                    ''//Gebruiker is een admin
                    value = Visibility.Visible
                End If

            Else
                ''//SELVINIA staat ingesteld op Rollen visualisatie, admin mogelijkheden altijd getoond
                value = Visibility.Visible
            End If
            Me.SetProperty(Of Visibility)(Me._configTileVisible, value, Function() Me.configTileVisible)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if workflow tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Private _workflowTileVisible As Visibility
    Public Property workflowTileVisible As Visibility
        Get
            Return Me._workflowTileVisible
        End Get
        Set(value As Visibility)
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                ''//SELVINIA is ingesteld als MULTI USER
                If SelectedConfiguration Is Nothing Then
                    ''//Geen configuratie ingeladen ,verberg
                    value = Visibility.Collapsed
                Else
                    ''//Er is een administratie configuratie ingeladen
                    ''Alleen toestaan workflow beheer als administratie daar ingesteld op is
                    If SelectedConfiguration.EnableWorkflow = True AndAlso GetUserConfigRights.ManageWorkflow = True Then
                        ''//Workflow staat actief op geselecteerde administratie en de ingelogde gebruiker kan workflow beheren
                        value = Visibility.Visible
                    Else
                        ''//User management niet actief op deze administratie of gebruiker heeft geen rechten tot workflow beheer
                        value = Visibility.Collapsed
                    End If
                End If

            Else
                ''//SELVINIA staat ingesteld op Rollen visualisatie, admin mogelijkheden altijd verbergen
                value = Visibility.Collapsed
            End If
            Me.SetProperty(Of Visibility)(Me._workflowTileVisible, value, Function() Me.workflowTileVisible)
        End Set
    End Property

    Private _workflowApproverTileVisible As Visibility
    ''' <summary>
    ''' Gets or sets if workflow approver tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property workflowApproverTileVisible As Visibility
        Get
            Return Me._workflowApproverTileVisible
        End Get
        Set(value As Visibility)
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                ''//SELVINIA is ingesteld als MULTI USER
                If SelectedConfiguration Is Nothing Then
                    ''//Geen configuratie ingeladen ,verberg
                    value = Visibility.Collapsed
                Else
                    ''//Er is een administratie configuratie ingeladen
                    ''Alleen tonen/toestaan workflow dashboard (fiatteren) als administratie daar ingesteld op is en als het licentieaat tot InvoicePortal aangeeft dat er geen workflow wordt gebruikt
                    If SelectedConfiguration.EnableWorkflow = True AndAlso SELVINIALicense.Instance.InvoicePortalLicense = False AndAlso SelectedConfiguration.ApproverCanAccessDashboard = True AndAlso GetUserConfigRights.ManageWorkflow = False AndAlso GetUserConfigRights.Workflowapprover = True Then
                        ''//Workflow staat actief op geselecteerde administratie en de ingelogde gebruiker is fiatteur
                        value = Visibility.Visible
                    Else
                        ''//Workflow fiatteren dashboard staat niet open of hier is niet voor geactiveerd
                        value = Visibility.Collapsed
                    End If
                End If

            Else
                ''//SELVINIA staat ingesteld op Rollen visualisatie, admin mogelijkheden altijd verbergen
                value = Visibility.Collapsed
            End If
            Me.SetProperty(Of Visibility)(Me._workflowApproverTileVisible, value, Function() Me.workflowApproverTileVisible)
        End Set
    End Property


    Private _UploadedInvoicesSyncTileVisible As Visibility


    ''' <summary>
    ''' Gets or sets if online invoice portal sync tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property UploadedInvoicesSyncTileVisible As Visibility
        Get
            Return Me._UploadedInvoicesSyncTileVisible
        End Get
        Set(value As Visibility)
            ''//MU
            ''//Licentie met Invoice Portal recht
            ''//Gebruiker heeft rechten tot Administratie beheer
            ''//Administratie dit toestaat
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense AndAlso AllowedToAccessAdministration() Then
                If SelectedConfiguration Is Nothing Then
                    ''//geen geselecteerde configuratie
                    value = Visibility.Collapsed
                Else
                    ''//Controleer of er klantaccount informatie in de registry staat
                    ''//Check de klant gegevens in de registry
                    Dim portalinvoiceClientUsername As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                    Dim portalinvoiceClientPassword As String = ""
                    Try
                        portalinvoiceClientPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                    Catch ex As Exception
                        portalinvoiceClientPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                    End Try

                    If Not String.IsNullOrWhiteSpace(portalinvoiceClientUsername) AndAlso Not String.IsNullOrWhiteSpace(portalinvoiceClientPassword) Then
                        ''//Er is invoiceportal account informatie in de registry 
                        ''//Controleer of er naast defaultbenamming in het klantenbeheer gekoppeld is aan deze administratie
                        Dim countportalcustomers As Integer = Aggregate x In Model.User.GetUsers Where x.PortalCustomer = True AndAlso x.PortalCustomerKingAdministratieCode = SelectedConfiguration.AdministratieCode Into Count()
                        If countportalcustomers > 0 Then
                            value = Visibility.Visible
                        Else
                            ''//Geen klanten voor deze administratie
                            value = Visibility.Collapsed
                        End If
                    Else
                        ''//Geen InvoicePortal account informatie in de registry
                        value = Visibility.Collapsed
                    End If
                End If
            Else
                ''//Geen recht op invoiceportal ,verberg
                value = Visibility.Collapsed
            End If
            Me.SetProperty(Of Visibility)(Me._UploadedInvoicesSyncTileVisible, value, Function() Me.UploadedInvoicesSyncTileVisible)
        End Set
    End Property

    Private Function InvoiceSharingEnabled() As Boolean
        If SelectedConfiguration.ProcessUBLInvoices = True Then
            If Not String.IsNullOrWhiteSpace(SelectedConfiguration.InvoiceSharingApiKey) _
                    AndAlso Not String.IsNullOrWhiteSpace(SelectedConfiguration.InvoiceSharingPassword) _
                    AndAlso Not String.IsNullOrWhiteSpace(SelectedConfiguration.InvoiceSharingUser) _
                    AndAlso Not String.IsNullOrWhiteSpace(SelectedConfiguration.UBLInvoiceLocation) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Function go2UBLEnabled() As Boolean
        If SelectedConfiguration.ProcessUBLInvoices = True Then
            If Not String.IsNullOrWhiteSpace(SelectedConfiguration.Go2UBLAccount) _
                    AndAlso Not String.IsNullOrWhiteSpace(SelectedConfiguration.Go2UBLPassword) _
                    AndAlso Not String.IsNullOrWhiteSpace(SelectedConfiguration.UBLInvoiceLocation) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Function StoreCoveEnabled() As Boolean
        Return False
    End Function

    Private _UBLSyncTileVisible As Visibility


    ''' <summary>
    ''' Gets or sets if online UBL sync tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property UBLSyncTileVisible As Visibility
        Get
            Return Me._UBLSyncTileVisible
        End Get
        Set(value As Visibility)
            ''//Licentie met UBL rechten
            ''//Gebruiker heeft rechten tot Administratie beheer
            ''//Administratie dit toestaat
            If SELVINIALicense.Instance.UBLInvoiceLicense And AllowedToAccessAdministration() Then
                If SelectedConfiguration Is Nothing Then
                    ''//geen geselecteerde configuratie
                    value = Visibility.Collapsed
                Else
                    ''and if a UBL service is enabled for this administratie
                    value = If(InvoiceSharingEnabled() Or go2UBLEnabled() Or StoreCoveEnabled(), Visibility.Visible, Visibility.Collapsed)
                End If
            Else
                ''//Geen recht op UBL ,verberg
                value = Visibility.Collapsed
            End If

            Me.SetProperty(Of Visibility)(Me._UBLSyncTileVisible, value, Function() Me.UBLSyncTileVisible)
        End Set
    End Property

    Private _changeuserTileVisible As Visibility
    ''' <summary>
    ''' Gets or sets if change user tile is visible
    ''' </summary>
    ''' <value>
    ''' Visibility
    ''' </value>
    ''' <returns>
    '''  Visibility
    ''' </returns>
    Public Property ChangeUserTileVisible As Visibility
        Get
            Return Me._changeuserTileVisible
        End Get
        Set(value As Visibility)
            ''//MU
            If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
                value = Visibility.Visible
            Else
                value = Visibility.Collapsed
            End If
            Me.SetProperty(Of Visibility)(Me._changeuserTileVisible, value, Function() Me.ChangeUserTileVisible)
        End Set
    End Property

    Private _LoggedInUserName As String
    ''' <summary>
    ''' Gets or sets the logged in user name 
    ''' </summary>
    ''' <value>
    ''' The logged in user name
    ''' </value>
    ''' <returns>
    '''  The logged in user name
    ''' </returns>
    Public Property LoggedInUserName As String
        Get
            Return If(Me._LoggedInUserName IsNot Nothing, Me._LoggedInUserName.ToUpper, "")
        End Get
        Set(value As String)
            Me.SetProperty(Of String)(Me._LoggedInUserName, value, Function() Me.LoggedInUserName)
        End Set
    End Property

    Private Function GetUserConfigRights() As KingConfigUserRight
        Dim LoadedKingConfigUserRight As New KingConfigUserRight
        If SelectedConfiguration IsNot Nothing Then
            ''//Nu de rechten ophalen voor de combinatie ingelogde gebruiker en de geladen admin
            LoadedKingConfigUserRight = LoadedKingConfigUserRight.GetConfigUserRightsByID(LoggedInUser.Instance.UserID, SelectedConfiguration.ID)
            Return LoadedKingConfigUserRight
        End If
        Return LoadedKingConfigUserRight
    End Function

    Public ReadOnly Property PDFCount As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Return SelectedConfiguration.ToProcessInvoices
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property PDFCountSalesInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Return SelectedConfiguration.ToProcessSalesInvoices
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property PDFCountZENNEDEXInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Return SelectedConfiguration.ToProcessZENNEDEXInvoices
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property PDFCountUBLInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Return SelectedConfiguration.ToProcessUBLInvoices
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property PDFCountUBLSalesInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Return SelectedConfiguration.ToProcessUBLSalesInvoices
            Else
                Return 0
            End If
        End Get
    End Property

    Private _tilecountapprovedinvoices As Integer = 0
    Public Property TileCountApprovedInvoices As Integer
        Get
            Return Me._tilecountapprovedinvoices
        End Get
        Set(value As Integer)

            Me._tilecountapprovedinvoices = value
            Me.RaisePropertyChanged("TileCountApprovedInvoices")

        End Set
    End Property

    Private _tilecounttoapproveinvoices As Integer = 0
    Public Property TileCountToApproveInvoices As Integer
        Get
            Return Me._tilecounttoapproveinvoices
        End Get
        Set(value As Integer)

            Me._tilecounttoapproveinvoices = value
            Me.RaisePropertyChanged("TileCountToApproveInvoices")

        End Set
    End Property
    Private _tilecountuploadedinvoices As Integer = 0
    ''' <summary>
    ''' Gets the uploaded invoice count
    ''' </summary>
    ''' <value>
    ''' The count
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public ReadOnly Property TileCountUploadedInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Dim t = Task.Run(Function() GetCountUploadedInvoicesAsync())
                _tilecountuploadedinvoices = t.Result
                Return _tilecountuploadedinvoices.ToString
            Else
                Return "0"
            End If
        End Get
    End Property

    Private _tilecountgo2ublinvoices As Integer = 0
    ''' <summary>
    ''' Gets the go2UBL invoice count
    ''' </summary>
    ''' <value>
    ''' The count
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public ReadOnly Property TileCountGo2UBLInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                Dim t = Task.Run(Function() GetCountGo2UBLInvoicesAsync())
                _tilecountgo2ublinvoices = t.Result
                Return _tilecountgo2ublinvoices.ToString
            Else
                Return "0"
            End If
        End Get
    End Property

    Private _toprocessinvoices As String = "0"
    ''' <summary>
    ''' Gets or sets the invoice from the config ToProcessPDFInvoices
    ''' </summary>
    ''' <value>
    ''' The to process invoices
    ''' </value>
    ''' <returns>
    '''  The to process invoices
    ''' </returns>
    Public Property ToProcessInvoices As String
        Get
            Return Me._toprocessinvoices
        End Get
        Set(value As String)
            Me._toprocessinvoices = value
            Me.RaisePropertyChanged("ToProcessInvoices")
        End Set
    End Property

    Private _toapproveinvoices As String = "0"
    ''' <summary>
    ''' Gets or sets the ToApproveInvoices int from the config
    ''' </summary>
    ''' <value>
    ''' The to approve invoices
    ''' </value>
    ''' <returns>
    '''  The to approve invoices
    ''' </returns>
    Public Property ToApproveInvoices As String
        Get
            Return Me._toapproveinvoices
        End Get
        Set(value As String)
            Me._toapproveinvoices = value
            Me.RaisePropertyChanged("ToApproveInvoices")
        End Set
    End Property


    Private _toprocesssalesinvoices As String = "0"
    ''' <summary>
    ''' Gets or sets the sales invoices from the config
    ''' </summary>
    ''' <value>
    ''' The to process sales invoices
    ''' </value>
    ''' <returns>
    '''  The to process sales invoices
    ''' </returns>
    Public Property ToProcessSalesInvoices As String
        Get
            Return Me._toprocesssalesinvoices
        End Get
        Set(value As String)
            Me._toprocesssalesinvoices = value
            Me.RaisePropertyChanged("ToProcessSalesInvoices")
        End Set
    End Property

    Private _toprocessublinvoices As String = "0"
    ''' <summary>
    ''' Gets or sets the UBL invoices from the config
    ''' </summary>
    ''' <value>
    ''' The to process UBL invoices
    ''' </value>
    ''' <returns>
    '''  The to process UBL invoices
    ''' </returns>
    Public Property ToProcessUBLInvoices As String
        Get
            Return Me._toprocessublinvoices
        End Get
        Set(value As String)
            Me._toprocessublinvoices = value
            Me.RaisePropertyChanged("ToProcessUBLInvoices")
        End Set
    End Property

    Private _toprocessublsalesinvoices As String = "0"
    ''' <summary>
    ''' Gets or sets the UBL sales invoices from the config
    ''' </summary>
    ''' <value>
    ''' The to process UBL sales invoices
    ''' </value>
    ''' <returns>
    '''  The to process UBL sales invoices
    ''' </returns>
    Public Property ToProcessUBLSalesInvoices As String
        Get
            Return Me._toprocessublsalesinvoices
        End Get
        Set(value As String)
            Me._toprocessublsalesinvoices = value
            Me.RaisePropertyChanged("ToProcessUBLSalesInvoices")
        End Set
    End Property

    Private _toprocesskbsinvoices As String = "0"
    ''' <summary>
    ''' Gets or sets the ZENNEDEX invoices from the config
    ''' </summary>
    ''' <value>
    ''' The to process ZENNEDEX invoices
    ''' </value>
    ''' <returns>
    '''  The to process ZENNEDEX invoices
    ''' </returns>
    Public Property ToProcessZENNEDEXInvoices As String
        Get
            Return Me._toprocesskbsinvoices
        End Get
        Set(value As String)
            Me._toprocesskbsinvoices = value
            Me.RaisePropertyChanged("ToProcessZENNEDEXInvoices")
        End Set
    End Property

    Private _countedinvoices As Integer = 0
    ''' <summary>
    ''' Gets or sets the invoice avaibable count
    ''' </summary>
    ''' <value>
    ''' The to process invoices avaibable
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public Property CountToProcessInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then

                _countedinvoices = SelectedConfiguration.ToProcessInvoicesAvailable

                If Not PDFCount = "Fout" Then
                    Return $"{_countedinvoices + PDFCount} TE VERWERKEN INKOOPFACTUREN"
                Else
                    Return "CONTROLEER CONFIGURATIE"
                End If
            Else
                Return "VERWERKEN INKOOPFACTUREN"
            End If
        End Get
        Set(value As String)
            _countedinvoices = value
            Me.RaisePropertyChanged("CountToProcessInvoices")
        End Set
    End Property


    Private _countedsalesinvoices As Integer = 0
    ''' <summary>
    ''' Gets or sets the invoice avaibable count
    ''' </summary>
    ''' <value>
    ''' The to process sales invoices
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public Property CountToProcessSalesInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                _countedsalesinvoices = SelectedConfiguration.ToProcessSalesInvoicesAvailable
                If Not PDFCountSalesInvoices = "Fout" Then
                    Return $"{_countedsalesinvoices + PDFCountSalesInvoices} TE VERWERKEN VERKOOPFACTUREN"
                Else
                    Return "CONTROLEER CONFIGURATIE"
                End If
            Else
                Return "VERWERKEN VERKOOPFACTUREN"
            End If
        End Get
        Set(value As String)
            _countedsalesinvoices = value
            Me.RaisePropertyChanged("CountToProcessSalesInvoices")
        End Set
    End Property

    Private _counttoprocesskbsinvoices As Integer = 0
    ''' <summary>
    ''' Gets or sets the invoice avaibable count
    ''' </summary>
    ''' <value>
    ''' The to process ZENNEDEX invoices
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public Property CountToProcessZENNEDEXInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                _counttoprocesskbsinvoices = SelectedConfiguration.ToProcessZENNEDEXInvoicesAvailable
                If Not PDFCountZENNEDEXInvoices = "Fout" Then
                    Return $"{_counttoprocesskbsinvoices + PDFCountZENNEDEXInvoices} TE VERWERKEN ZENNEDEX FACTUREN"
                Else
                    Return "CONTROLEER CONFIGURATIE"
                End If
            Else
                Return "VERWERKEN ZENNEDEX FACTUREN"
            End If
        End Get
        Set(value As String)
            _counttoprocesskbsinvoices = value
            Me.RaisePropertyChanged("CountToProcessZENNEDEXInvoices")
        End Set
    End Property


    Private _counttoprocessublinvoices As Integer = 0
    ''' <summary>
    ''' Gets or sets the ubl invoice avaibable count
    ''' </summary>
    ''' <value>
    ''' The to process ubl invoice avaibable
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public Property CountToProcessUBLInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then

                _counttoprocessublinvoices = SelectedConfiguration.ToProcessUBLInvoicesAvailable

                If Not PDFCountUBLInvoices = "Fout" Then
                    Return $"{_counttoprocessublinvoices + PDFCountUBLInvoices} TE VERWERKEN UBL INKOOPFACTUREN"
                Else
                    Return "CONTROLEER CONFIGURATIE"
                End If
            Else
                Return "VERWERKEN UBL INKOOPFACTUREN"
            End If
        End Get
        Set(value As String)
            _counttoprocessublinvoices = value
            Me.RaisePropertyChanged("CountToProcessUBLInvoices")
        End Set
    End Property


    Private _counttoprocessublsalesinvoices As Integer = 0
    ''' <summary>
    ''' Gets or sets the ubl sales invoice avaibable count
    ''' </summary>
    ''' <value>
    ''' The to process ubl sales invoice avaibable
    ''' </value>
    ''' <returns>
    '''  String
    ''' </returns>
    Public Property CountToProcessUBLSalesInvoices As String
        Get
            If SelectedConfiguration IsNot Nothing Then
                _counttoprocessublsalesinvoices = SelectedConfiguration.ToProcessUBLSalesInvoicesAvailable
                If Not PDFCountUBLSalesInvoices = "Fout" Then
                    Return $"{_counttoprocessublsalesinvoices + PDFCountUBLSalesInvoices} TE VERWERKEN UBL VERKOOPFACTUREN"
                Else
                    Return "CONTROLEER CONFIGURATIE"
                End If
            Else
                Return "VERWERKEN UBL VERKOOPFACTUREN"
            End If

        End Get
        Set(value As String)
            _counttoprocessublsalesinvoices = value
            Me.RaisePropertyChanged("CountToProcessUBLSalesInvoices")
        End Set
    End Property


    Private _countedapproveinvoices As Integer = 0
    ''' <summary>
    ''' Gets the count of invoices to approve
    ''' </summary>
    ''' <value>
    ''' The invoices to approve
    ''' </value>
    ''' <returns>
    '''  Integer
    ''' </returns>
    Public ReadOnly Property CountToApproveInvoices As Integer
        Get
            If SelectedConfiguration IsNot Nothing AndAlso ApproveInvoicesTileVisible = Visibility.Visible Then

                _countedapproveinvoices = GetApproveInvoiceCountAsync(LoggedInUser.Instance.UserID)
                Return _countedapproveinvoices

            Else
                Return 0
            End If
        End Get
    End Property

    Private Function GetInvoiceCountGroupedByTypeAndKingConfigID(CountCustomDev As Boolean) As List(Of ToProcessCount)
        Dim counts As New List(Of ToProcessCount)
        Try
            counts = _Invoice.GetInvoiceCountGroupedByTypeAndKingConfigID(CountCustomDev)
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("GetInvoiceCountGroupedByTypeAndKingConfigID", ex)
        End Try
        Return counts
    End Function

    Private Function GetApproveInvoiceByApproverIDCountByUserID(UserID As Long) As List(Of ToApproveCount)
        Dim counts As New List(Of ToApproveCount)
        Try
            counts = WorkflowApproveInvoice.GetApproveInvoiceByApproverIDCountByUserID(UserID)
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("GetApproveInvoiceByApproverIDCountByUserID", ex)
        End Try
        Return counts
    End Function
    ''' <summary>
    ''' gets the approve invoice count
    ''' </summary>
    ''' <returns>Integer</returns>
    Private Function GetApproveInvoiceCountAsync(UserID As Long) As Integer
        Dim NewApproveInvoices As Integer = WorkflowApproveInvoice.GetApproveInvoiceByApproverIDByKingConfigID(UserID, CInt(SelectedConfiguration.ID))
        Return NewApproveInvoices
    End Function

    ''' <summary>
    ''' Counts the pdf in the hotfolder
    ''' </summary>
    ''' <param name="path">location</param>
    ''' <returns>count</returns>
    Public Shared Function CountPDF(ByVal path As String) As String
        Try
            If DirectoryExists(path) Then
                Dim count As String = IO.Directory.EnumerateFiles(path, "*.pdf", IO.SearchOption.TopDirectoryOnly).Count.ToString
                Return count
            End If
        Catch ex As Exception
            Return "Fout"
        End Try

        Return "Fout"
    End Function
    ''' <summary>
    ''' counts the xml files in the ubl invoice location
    ''' </summary>
    ''' <param name="path">file location</param>
    ''' <returns>count as string</returns>
    Public Shared Function CountXML(ByVal path As String) As String
        Try
            If DirectoryExists(path) Then
                Dim count As String = IO.Directory.EnumerateFiles(path, "*.xml", IO.SearchOption.TopDirectoryOnly).Count.ToString
                Return count
            End If
        Catch ex As Exception
            Return "Fout"
        End Try

        Return "Fout"
    End Function

#End Region 'Properties

#Region "NavigationViewModelBase initializing"

    Public Function PreNavigationAction() As Boolean

        Return True
    End Function

#End Region 'NavigationViewModelBase initializing

#Region "Command"
    Private _RefreshAdminsCommand As ICommand

    Public ReadOnly Property RefreshAdminsCommand As ICommand
        Get
            If Me._RefreshAdminsCommand Is Nothing Then
                Me._RefreshAdminsCommand = New DelegateCommand(AddressOf RefreshAdminsCommand_Execute)
            End If

            Return Me._RefreshAdminsCommand
        End Get
    End Property

    Private Sub RefreshAdminsCommand_Execute()
        RefreshKingAdminList()

    End Sub

    Private _AppLoadedCommand As ICommand

    Public ReadOnly Property AppLoadedCommand As ICommand
        Get
            If Me._AppLoadedCommand Is Nothing Then
                Me._AppLoadedCommand = New DelegateCommand(AddressOf AppLoadedCommand_Execute)
            End If

            Return Me._AppLoadedCommand
        End Get
    End Property

    Private Sub AppLoadedCommand_Execute()
        ''//Start main application and begin with checking if to show the login dialog
        ''//Hide ribbon tiles until active user has logged in
        If Logging.IsLoggingEnabled Then _logger.Info("APPLOADEDCOMMAND")
        CustomDevTileVisible = Visibility.Collapsed
        UBLInvoiceTileVisible = Visibility.Collapsed
        ApproveInvoicesTileVisible = Visibility.Collapsed
        workflowTileVisible = Visibility.Collapsed
        workflowApproverTileVisible = Visibility.Collapsed
        ChangeUserTileVisible = Visibility.Collapsed
        SplashScreenService.ShowSplashScreen()

        SplashScreenService.SetSplashScreenState("Openen Factuur2King...")

        ''/FIRST GET THE DATABASE LOCATION !

        ''//if the database location has not yet been set the go get it from the user
        If Logging.IsLoggingEnabled Then _logger.Info("GET DATABASE LOCATION")
        Dim loaddatabaselocation As New LoadDatabaseConnection(Me.SplashScreenService, MessageBoxService, DialogService, DialogService_SetSQL, Me)
        If Not loaddatabaselocation.GetDatabaseLocation() Then
            Exit Sub
        Else
            ''//Everyting is processed in the code getting the db location
            Dim settings As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
            ''//No need to go any further db location has not been sucesfully set
            If String.IsNullOrWhiteSpace(settings.DatabaseLocation) Then Exit Sub
            If Logging.IsLoggingEnabled Then _logger.Info("DATABASE LOCATION SET")
        End If

        ''THEN CHECK LICENSE AND SET VERSION !

        If Logging.IsLoggingEnabled Then _logger.Info("CHECK LICENSE AND SET VERSION")
        If Not CheckLicenseAndSetSELVINIAVersion() Then
            Exit Sub
        End If

        If Logging.IsLoggingEnabled Then _logger.Info("GET LOGGED IN USER AND ODBC")
        GetLoggedInUser()

        ProcessInvoicesTileVisible = Visibility.Collapsed
        ProcessSalesInvoicesTileVisible = Visibility.Collapsed
        Try
            SplashScreenService.SetSplashScreenState("Openen Factuur2King... Voltooid.")

            SplashScreenService.HideSplashScreen()

        Catch ex As Exception

        End Try
        If Logging.IsLoggingEnabled Then _logger.Info("STARTSCREEN LOADED")

    End Sub
#End Region 'Command

#Region "Workflow get status"
    Private WithEvents _workflowbgworker As New BackgroundWorker()
    Private _workflowstatustimer As New System.Windows.Threading.DispatcherTimer
    Private Shared WorkflowCountRunning As Boolean = False

    Private Sub StartWorkflowTimer(IntervalInSeconds As Double)
        _workflowstatustimer.Interval = TimeSpan.FromSeconds(IntervalInSeconds)
        If _workflowstatustimer.IsEnabled = False Then
            _workflowstatustimer.Start()
        Else
            _workflowstatustimer.Stop()
            _workflowstatustimer.Start()
        End If
    End Sub

    Private Sub StopWorkflowTimer()
        If Logging.IsLoggingEnabled Then _logger.Info("STOP WORKFLOW COUNT PROCESS")
        _workflowstatustimer.Stop()
    End Sub

    Private Sub WorkflowPollingEvent(ByVal sender As Object, ByVal e As EventArgs)
        ''Stop Poller when it ticks
        ''While poller working stop polling again and only start after this method has finished
        _workflowstatustimer.Stop()

        If WorkflowCountRunning = False Then
            While _workflowbgworker.IsBusy
                If Logging.IsLoggingEnabled Then _logger.Info("POLLER BUSY")
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            End While
            _workflowbgworker.RunWorkerAsync()
        End If


        ''Poller start every Tick
        _workflowstatustimer.Start()


    End Sub
    Private Sub GetWorkflowCounts(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _workflowbgworker.DoWork

        If Logging.IsLoggingEnabled Then _logger.Info("START WORKFLOW COUNT PROCESS")
        If Logging.IsLoggingEnabled Then _logger.Info("  Get administration workflow status count")


        FillTilesWithCount()
        If Logging.IsLoggingEnabled Then
            _logger.Info("  Finished getting administration workflow status count")
            _logger.Info("END WORKFLOW COUNT PROCESS")
        End If
    End Sub


    Private Sub FillTilesWithCount()

        WorkflowCountRunning = True
        Try


        Dim toapproveinvoices = WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigIDForTiles(CInt(SelectedConfiguration.ID), "CRED")
        Me.TileCountToApproveInvoices = (From toapproveinvoice In toapproveinvoices
                                 Where toapproveinvoice.SendToKing = False
                                 Select toapproveinvoice).Count

        Me.TileCountApprovedInvoices = (From toapproveinvoice In toapproveinvoices
                                        Where toapproveinvoice.SendToKing = True
                                        Select toapproveinvoice).Count

        Finally
            WorkflowCountRunning = False
        End Try
    End Sub

#End Region

#Region "PollingEvent"
    Private WithEvents _bgworker As New BackgroundWorker()
    Private _pollingtimer As New System.Windows.Threading.DispatcherTimer
    Private Shared FileCountRunning As Boolean = False
    Private Shared ApprovalCountRunning As Boolean = False

    Private Sub PollingEvent(ByVal sender As Object, ByVal e As EventArgs)
        ''Stop Poller when it ticks
        ''While poller working stop polling again and only start after this method has finished
        _pollingtimer.Stop()

        If FileCountRunning = False Then
            While _bgworker.IsBusy
                If Logging.IsLoggingEnabled Then _logger.Info("POLLER BUSY")
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            End While
            _bgworker.RunWorkerAsync()
        End If


        ''Poller start every Tick
        _pollingtimer.Start()


    End Sub

    Private Sub StartPollingTimer(IntervalInSeconds As Double)
        _pollingtimer.Interval = TimeSpan.FromSeconds(IntervalInSeconds)
        If _pollingtimer.IsEnabled = False Then
            _pollingtimer.Start()
        Else
            _pollingtimer.Stop()
            _pollingtimer.Start()
        End If
    End Sub

    Private Sub StopPollingTimer()
        If Logging.IsLoggingEnabled Then _logger.Info("STOP POLLER PROCESS")
        _pollingtimer.Stop()
    End Sub

    Private Sub KingConfigCollection_GetFileCount(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bgworker.DoWork
        FileCountRunning = True

        If Logging.IsLoggingEnabled Then _logger.Info("START POLLER PROCESS")
        If Logging.IsLoggingEnabled Then _logger.Info(" Get administration folder count")

        Try
            ''set the pdfcount with the pdfcount from the pdflocation 
            Parallel.ForEach(KingConfigCollection,
                             Sub(kingconfig As KingConfig)
                                 ''//get the creditor/purchase invoice count
                                 If Logging.IsLoggingEnabled Then _logger.Info("      PDF Invoices location: " & kingconfig.LocatiePDFScanBestanden)
                                 kingconfig.ToProcessInvoices = StartScreenViewModel.CountPDF(kingconfig.LocatiePDFScanBestanden)
                                 If Logging.IsLoggingEnabled Then _logger.Info("      PDF Invoices count: " & kingconfig.ToProcessInvoices)
                                 ''//get the sales invoice count if the administration is configured to process sales invoices
                                 If kingconfig.ProcessSalesInvoices = True Then
                                     If Logging.IsLoggingEnabled Then _logger.Info("      PDF Salesinvoices location: " & kingconfig.LocatiePDFScanBestandenVerkoopfacturen)
                                     kingconfig.ToProcessSalesInvoices = StartScreenViewModel.CountPDF(kingconfig.LocatiePDFScanBestandenVerkoopfacturen)
                                     If Logging.IsLoggingEnabled Then _logger.Info("      PDF Salesinvoices count: " & kingconfig.ToProcessSalesInvoices)
                                 End If
                                 ''//get the ubl creditor/purchase invoice count
                                 If kingconfig.ProcessUBLInvoices = True Then
                                     If Logging.IsLoggingEnabled Then _logger.Info("      UBL Invoices location: " & kingconfig.UBLInvoiceLocation)
                                     kingconfig.ToProcessUBLInvoices = StartScreenViewModel.CountXML(kingconfig.UBLInvoiceLocation)
                                     If Logging.IsLoggingEnabled Then _logger.Info("      UBL Invoices count: " & kingconfig.ToProcessUBLInvoices)
                                 End If
                                 ''//get the ubl sales invoice count if the administration is configured to process sales invoices
                                 If kingconfig.ProcessUBLInvoices = True AndAlso kingconfig.ProcessSalesInvoices = True Then
                                     If Logging.IsLoggingEnabled Then _logger.Info("      UBL Salesinvoices location: " & kingconfig.UBLSalesInvoiceLocation)
                                     kingconfig.ToProcessUBLSalesInvoices = StartScreenViewModel.CountXML(kingconfig.UBLSalesInvoiceLocation)
                                     If Logging.IsLoggingEnabled Then _logger.Info("      UBL Salesinvoices count: " & kingconfig.ToProcessUBLSalesInvoices)
                                 End If
                                 ''//get the Jaguar invoice count
                                 If Logging.IsLoggingEnabled Then _logger.Info("      XML Custom Dev location: " & kingconfig.CustomDev_XMLLocation1)
                                 kingconfig.ToProcessZENNEDEXInvoices = StartScreenViewModel.CountXML(kingconfig.CustomDev_XMLLocation1)
                                 If Logging.IsLoggingEnabled Then _logger.Info("      XML Custom Dev count: " & kingconfig.ToProcessZENNEDEXInvoices)
                             End Sub)
            AddTotalToProcessToListBox()
        Catch ex As Exception
            'Do nothing
        End Try
        If Logging.IsLoggingEnabled Then
            _logger.Info("  Finished getting administration folder count")
            _logger.Info("END POLLER PROCESS")
        End If
        FileCountRunning = False
    End Sub

#End Region

#Region "GetApproveInvoiceCount"
    Private WithEvents _approvebgworker As New BackgroundWorker()
    Private _approvepollingtimer As New System.Windows.Threading.DispatcherTimer
    Private Sub ApprovePollingEvent(ByVal sender As Object, ByVal e As EventArgs)
        ''Stop Poller when it ticks
        ''While poller working stop polling again and only start after this method has finished
        _approvepollingtimer.Stop()

        If ApprovalCountRunning = False Then
            While _approvebgworker.IsBusy
                If Logging.IsLoggingEnabled Then _logger.Info("APPROVE POLLER BUSY")
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            End While
            _approvebgworker.RunWorkerAsync()
        End If


        ''Poller start every Tick
        _approvepollingtimer.Start()


    End Sub

    Private Sub StartApprovePollingTimer(IntervalInSeconds As Double)
        _approvepollingtimer.Interval = TimeSpan.FromSeconds(IntervalInSeconds)
        If _approvepollingtimer.IsEnabled = False Then
            _approvepollingtimer.Start()
        Else
            _approvepollingtimer.Stop()
            _approvepollingtimer.Start()
        End If
    End Sub

    Private Sub StopApprovePollingTimer()
        If Logging.IsLoggingEnabled Then _logger.Info("STOP APPROVE POLLER PROCESS")
        _approvepollingtimer.Stop()
    End Sub

    Private Sub KingConfigCollection_UpdateApprovalCount(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _approvebgworker.DoWork

        ApprovalCountRunning = True
        Try
        GetDatabaseToApproveTotals()


        Finally
            ApprovalCountRunning = False
        End Try
    End Sub


    ''' <summary>
    ''' Checks if the given dictory exists
    ''' </summary>
    ''' <param name="Location">directory location</param>
    ''' <returns>boolean</returns>
    Public Shared Function DirectoryExists(ByVal Location As String) As Boolean
        If Not String.IsNullOrWhiteSpace(Location) Then
            If IO.Directory.Exists(Location) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds the config with the total invoices to process to the listbox
    ''' </summary>
    Private Sub AddTotalToProcessToListBox()
        Dim listboxvalues As New FullyObservableCollection(Of AdmiFileCount)
        Try
            For Each config As KingConfig In (From x In KingConfigCollection Order By x.TotalToProcess Descending)

                If config.TotalToProcess > 0 Then
                    listboxvalues.Add(New AdmiFileCount With {.KingAdministratiecode = config.AdministratieCode, .TotalToProcess = config.TotalToProcess})
                End If
                If SelectedConfiguration IsNot Nothing Then
                    If config.AdministratieCode = SelectedConfiguration.AdministratieCode Then
                        CountToProcessInvoices = config.ToProcessInvoicesAvailable
                        CountToProcessSalesInvoices = config.ToProcessSalesInvoicesAvailable
                        CountToProcessUBLInvoices = config.ToProcessUBLInvoicesAvailable
                        CountToProcessUBLSalesInvoices = config.ToProcessUBLSalesInvoicesAvailable
                        CountToProcessZENNEDEXInvoices = config.ToProcessZENNEDEXInvoicesAvailable
                        ToProcessInvoices = config.ToProcessInvoices
                        ToProcessSalesInvoices = config.ToProcessSalesInvoices
                        ToProcessUBLInvoices = config.ToProcessUBLInvoices
                        ToProcessUBLSalesInvoices = config.ToProcessUBLSalesInvoices
                        ToProcessZENNEDEXInvoices = config.ToProcessZENNEDEXInvoices
                    End If
                End If
            Next
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("AddTotalToProcessToListBox", ex)
        End Try

        ''//set the new listbox datasource
        Me.ListBoxSource = listboxvalues

    End Sub

    ''' <summary>
    ''' Adds the config with the total invoices to approve to the listbox
    ''' </summary>
    Private Sub AddTotalToApproveToListBox()
        Dim listboxvalues As New FullyObservableCollection(Of AdmiFileCount)
        Try
            For Each config As KingConfig In (From x In KingConfigCollection Order By x.TotalToApprove Descending)

                If config.TotalToApprove > 0 AndAlso config.EnableWorkflow = True Then
                    listboxvalues.Add(New AdmiFileCount With {.KingAdministratiecode = config.AdministratieCode, .TotalToProcess = config.TotalToApprove})
                End If
                If SelectedConfiguration IsNot Nothing Then
                    If config.AdministratieCode = SelectedConfiguration.AdministratieCode Then
                        ToApproveInvoices = config.ToApproveInvoices
                    End If
                End If
            Next
        Catch ex As Exception
            If Logging.IsErrorLoggingEnabled Then _logger.Error("AddTotalToProcessToListBox", ex)
        End Try

        ''//set the new listbox datasource
        Me.ApproveListBoxSource = listboxvalues

    End Sub
#End Region

#Region "Dialog Initializing"

    ''' <summary>
    ''' Gets or sets the dialog for setting the license server address
    ''' </summary>
    ''' <value>
    ''' The set license server address dialog view model.
    ''' </value>
    ''' <returns>
    '''  The set license server address dialog view model.
    ''' </returns>
    Protected Property SetLicenseServerAddressDialogViewModel() As New SetLicenseServerAddressDialogViewModel

    ''' <summary>
    ''' Gets or sets the login dialog
    ''' </summary>
    ''' <value>
    ''' The login dialog view model.
    ''' </value>
    ''' <returns>
    '''  The login dialog view model.
    ''' </returns>
    Protected Property LoginDialogViewModel() As New LoginDialogViewModel

#End Region 'Dialog Initializing

#Region "Application Parts"

    ''' <summary>
    ''' Checks if the license is valid and sets the selvinia version
    ''' </summary>
    Private Function CheckLicenseAndSetSELVINIAVersion() As Boolean

        ''============================================================================================
        ''//Load License into memory
        Dim f2klicensing As Licensing = Licensing.Instance
        ''//Check License
        ''//First ensure that the spashscreen is closed.
        SplashScreenService.HideSplashScreen()
        ''//If not licensed, then ask for new license code and check it
        If f2klicensing.isValid = False Then
            MessageBoxService.Show(String.Format("Controleer de licentiegegevens in de configuratie, {0}.", f2klicensing.isInvalidReason), "Licentie kan niet worden geactiveerd", MessageBoxButton.OK, MessageBoxImage.Error)
            f2klicensing.InstallLicense()
        End If
        ''//If still not valid then exit.
        If f2klicensing.isValid = False Then
            MessageBoxService.Show(String.Format("Licentie is niet geïnstalleerd of is corrupt, neem contact op met Support. {0}.", f2klicensing.isInvalidReason), "Licentie niet geaccepteerd", MessageBoxButton.OK, MessageBoxImage.Error)
            Try
                Application.Current.MainWindow.Close()
            Catch ex As InvalidOperationException
                'probleempje opgelost
            End Try
        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks if if there is need to show the login screen and shows it if needed
    ''' </summary>
    Private Sub GetLoggedInUser()

        Dim currentUser As LoggedInUser = LoggedInUser.Instance
        If currentUser IsNot Nothing Then
            ''//Get latest user information
            LoggedInUser.GetUserRights(currentUser.UserID)
            currentUser = LoggedInUser.Instance
        End If

        If Singletons.ConfigFeedback.Instance.HasUserConfigBeenEdited Then
            ''//user config has been edited and saved, now save the changes...
            If Singletons.ConfigFeedback.Instance.EditedUserConfiguration IsNot Nothing Then
                SaveUserConfiguration.SaveUserConfig(True, Singletons.ConfigFeedback.Instance.EditedUserConfiguration, MessageBoxService, SplashScreenService, DialogService_EditPassword)
            End If
            ''//disable edited user rights until something is changed
            Singletons.ConfigFeedback.Instance.HasUserConfigBeenEdited = False
        End If
        If Singletons.ConfigFeedback.Instance.UserNeedsToLoginAgain Then
            currentUser.UserID = -1
            currentUser.UserName = ""
            currentUser.TempPassword = ""
            currentUser.AllowedLogin = False
            currentUser.isAdmin = False
            currentUser.isWorkflowUser = False

            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show(String.Format("Er is een wijziging gemaakt in de gebruikersrechten van de ingelogde gebruiker{0}of de database configuratie is gewijzigd, het is hierom nodig opnieuw in te loggen.", vbNewLine), "Opnieuw inloggen vereist", MessageBoxButton.OK, MessageBoxImage.Information)
            Singletons.ConfigFeedback.Instance.UserNeedsToLoginAgain = False
        End If
        If currentUser.AllowedLogin = False Then currentUser = CheckIfNeedToShowLoginScreenAndShowIt()

        If currentUser IsNot Nothing Then
            If currentUser.UserID < 0 Then
                'Login Failed
                If currentUser.UserID = -1 Then
                    KingConfigCollection.Clear()
                    Try
                        Application.Current.MainWindow.Close()
                    Catch ex As InvalidOperationException
                        'probleempje opgelost
                    End Try
                End If
            Else
                ''//Login succeeded
                If currentUser.AllowedLogin Then
                    RefreshKingAdminList()
                End If
                ''//Show the logged in user's name in the lower left side of the panel
                LoggedInUserName = currentUser.UserName
            End If
        Else
            ''//Login failed
            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show("Gebruikersnaam of wachtwoord onjuist.", "Inlog onjuist", MessageBoxButton.OK, MessageBoxImage.Error)
            KingConfigCollection.Clear()
            Try
                Application.Current.MainWindow.Close()
            Catch ex As InvalidOperationException
                'probleempje opgelost
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Loads the database configuration and fills it in the datagrid
    ''' </summary>
    Private Sub RefreshKingAdminList()

        SplashScreenService.ShowSplashScreen()

        SplashScreenService.SetSplashScreenState("Ophalen King Administraties...")

        GetConfigurations()
        ''//Get alleen administraties waar de gebruiker toegang toe mag hebben
        Dim LoadedKingConfigUserRights As New List(Of KingConfigUserRight)
        If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
            ''//Nu de rechten ophalen voor deze gebruiker
            Dim LoadedKingConfigUserRight As New KingConfigUserRight
            LoadedKingConfigUserRights = LoadedKingConfigUserRight.GetUserAccessByUserID(LoggedInUser.Instance.UserID)
            ''//Voor ieder administratieconfiguratie welke niet bij de gebruiker indeling passen uit de collectie halen
            For Each invisibleadmin In (From x In LoadedKingConfigUserRights Where x.AccessAdministration <> True AndAlso x.Workflowapprover <> True AndAlso x.ManageWorkflow <> True)
                Dim removerecord As KingConfig = (From s In KingConfigCollection Where s.ID = invisibleadmin.KingConfigID).FirstOrDefault
                KingConfigCollection.Remove(removerecord)
            Next
        End If

        ''//Enable counting of directories

        If LoadedKingConfigUserRights.Count = 0 OrElse (From x In LoadedKingConfigUserRights Where x.AdministratieCode <> "DEFAULT" AndAlso x.AccessAdministration = True).Count > 0 Then
            StartPollingTimer(1)
            ''//Get db totals
            GetDatabaseTotals()
        End If
        ''//Gebruiker mag tot de administraties waar naartoe is gewerkt, fiatteer lijst alleen ophalen als het recht is ingesteld.
        If SELVINIALicense.Instance.InvoicePortalLicense = False AndAlso (From x In LoadedKingConfigUserRights Where x.AdministratieCode <> "DEFAULT" AndAlso x.Workflowapprover = True).Count > 0 Then
            StartApprovePollingTimer(10)

            GetDatabaseToApproveTotals()
        End If
        ''//Load the last selected admin combobox selection
        If Not String.IsNullOrWhiteSpace(My.Settings.LastSelectedAdmi) Then
            ''//Select the admin where this was last worked in
            SelectedConfiguration = (From s In KingConfigCollection Where s.ID = CInt(My.Settings.LastSelectedAdmi)).FirstOrDefault
        Else
            ''//Select the first from the collection
            SelectedConfiguration = KingConfigCollection.FirstOrDefault
        End If
        If SelectedConfiguration IsNot Nothing Then
            SelectedConfiguration.ToProcessInvoices = "0"
            SelectedConfiguration.ToProcessSalesInvoices = "0"
            SelectedConfiguration.ToProcessUBLInvoices = "0"
            SelectedConfiguration.ToProcessUBLSalesInvoices = "0"
            SelectedConfiguration.ToProcessZENNEDEXInvoices = "0"
            SelectedConfiguration.ToApproveInvoices = "0"
        End If
        SplashScreenService.SetSplashScreenState("Ophalen King Administraties... Voltooid.")
        SplashScreenService.HideSplashScreen()
    End Sub

    Private Sub GetDatabaseTotals()
        ''//Get db totals

        For Each config As ToProcessCount In GetInvoiceCountGroupedByTypeAndKingConfigID(CustomDevSingleton.Instance.IsJaguarCustomDevActive)

            If KingConfigCollection.Where(Function(x) x.ID = config.KingConfigID).Count > 0 Then
                KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ToProcessInvoicesAvailable = config.Invoices
                If KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ProcessSalesInvoices = True Then
                    KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ToProcessSalesInvoicesAvailable = config.Salesinvoices
                End If
                If KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ProcessUBLInvoices = True Then
                    KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ToProcessUBLInvoicesAvailable = config.UBLInvoices
                End If
                If KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ProcessSalesInvoices = True AndAlso KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ProcessUBLInvoices = True Then
                    KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ToProcessUBLSalesInvoicesAvailable = config.UBLSalesInvoices
                End If
                If CustomDevSingleton.Instance.IsJaguarCustomDevActive Then
                    KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ToProcessZENNEDEXInvoicesAvailable = config.ZENNEDEXInvoices
                End If
            End If
        Next
        AddTotalToProcessToListBox()
    End Sub

    Private Sub GetDatabaseToApproveTotals()
        For Each config As ToApproveCount In GetApproveInvoiceByApproverIDCountByUserID(LoggedInUser.Instance.UserID)
            If KingConfigCollection.Where(Function(x) x.ID = config.KingConfigID).Count > 0 Then
                KingConfigCollection.FirstOrDefault(Function(x) x.ID = config.KingConfigID).ToApproveInvoices = config.ToApproveInvoices
            End If
        Next

        AddTotalToApproveToListBox()
    End Sub


    Private Sub StopTimers()
        StopPollingTimer()
        StopApprovePollingTimer()
        StopWorkflowTimer()
    End Sub


    Private _ProcessInvoicesCommand As ICommand

    Public ReadOnly Property ProcessInvoicesCommand As ICommand
        Get
            If Me._ProcessInvoicesCommand Is Nothing Then
                Me._ProcessInvoicesCommand = New DelegateCommand(AddressOf ProcessInvoicesCommand_Execute)
            End If

            Return Me._ProcessInvoicesCommand
        End Get
    End Property

    Private Sub ProcessInvoicesCommand_Execute()
        StopTimers()
        ExportToKingConfig.Instance.KingConfigCollection = KingConfigCollection

        Dim LoadedKingConfigUserRight As KingConfigUserRight = GetUserConfigRights()
        ''//Load original procedure
        Dim invoiceloader As New LoadInvoices(Enums.ImportProcessType.ImportInvoice, MessageBoxService, SplashScreenService, SelectedConfiguration, CountToApproveInvoices, LoadedKingConfigUserRight)
        invoiceloader.Load()
    End Sub

    ''/Load properties
    Public Property CancelLoad As Boolean = False
    Public Property CancelLoadErrorHeader As String = ""
    Public Property CancelLoadError As String = ""


    ''' <summary>
    ''' Command to approve invoices
    ''' </summary>
    Private _ApproveInvoicesCommand As ICommand

    Public ReadOnly Property ApproveInvoicesCommand As ICommand
        Get
            If Me._ApproveInvoicesCommand Is Nothing Then
                Me._ApproveInvoicesCommand = New DelegateCommand(AddressOf ApproveInvoicesCommand_Execute)
            End If

            Return Me._ApproveInvoicesCommand
        End Get
    End Property
    Private Sub ApproveInvoicesCommand_Execute()
        StopTimers()


        Dim LoadedKingConfigUserRight As KingConfigUserRight = GetUserConfigRights()
        ''//Load original procedure
        Dim invoiceloader As New LoadInvoices(Enums.ImportProcessType.ApproveInvoice, MessageBoxService, SplashScreenService, SelectedConfiguration, CountToApproveInvoices, LoadedKingConfigUserRight)
        invoiceloader.Load()
    End Sub


    Private _ProcessInvoicesSalesCommand As ICommand

    Public ReadOnly Property ProcessInvoicesSalesCommand As ICommand
        Get
            If Me._ProcessInvoicesSalesCommand Is Nothing Then
                Me._ProcessInvoicesSalesCommand = New DelegateCommand(AddressOf ProcessInvoicesSalesCommand_Execute)
            End If

            Return Me._ProcessInvoicesSalesCommand
        End Get
    End Property
    Private Sub ProcessInvoicesSalesCommand_Execute()
        StopTimers()
        ExportToKingConfig.Instance.KingConfigCollection = KingConfigCollection

        Dim LoadedKingConfigUserRight As KingConfigUserRight = GetUserConfigRights()
        ''//Load original procedure
        Dim invoiceloader As New LoadInvoices(Enums.ImportProcessType.ImportSalesInvoice, MessageBoxService, SplashScreenService, SelectedConfiguration, CountToApproveInvoices, LoadedKingConfigUserRight)
        invoiceloader.Load()
    End Sub


    Private _ProcessUBLInvoiceCommand As ICommand
    Private _ProcessUBLSalesInvoiceCommand As ICommand

    Public ReadOnly Property ProcessUBLInvoiceCommand As ICommand
        Get
            If Me._ProcessUBLInvoiceCommand Is Nothing Then
                Me._ProcessUBLInvoiceCommand = New DelegateCommand(AddressOf ProcessUBLInvoiceCommand_Execute)
            End If

            Return Me._ProcessUBLInvoiceCommand
        End Get
    End Property

    Public ReadOnly Property ProcessUBLSalesInvoiceCommand As ICommand
        Get
            If Me._ProcessUBLSalesInvoiceCommand Is Nothing Then
                Me._ProcessUBLSalesInvoiceCommand = New DelegateCommand(AddressOf ProcessUBLSalesInvoiceCommand_Execute)
            End If

            Return Me._ProcessUBLSalesInvoiceCommand
        End Get
    End Property

    Public Shared Function GetXElementValueOrEmptyString(ByVal pElement As XElement, ByVal pstrElementName As String, ns As XNamespace) As String
        Dim pstrElementValue As String = String.Empty
        Try
            Dim pXElement As XElement = pElement.Element(ns + pstrElementName)
            If Not pXElement Is Nothing Then
                pstrElementValue = pXElement.Value
            End If
        Catch SELVINIAException As Exception
            ''Do nothing
        End Try
        Return pstrElementValue
    End Function
    Public Shared Function GetXAttributeValue(ByVal pElement As XElement, ByVal pstrElementName As String, ns As XNamespace, ByVal attributename As String) As String
        Dim pstrElementValue As String = String.Empty
        Try
            Dim pXElement As XElement = pElement.Element(ns + pstrElementName)
            If Not pXElement Is Nothing Then
                If pXElement.HasAttributes Then
                    pstrElementValue = pXElement.Attributes(attributename).First.Value
                End If
            End If
        Catch SELVINIAException As Exception
            ''Do nothing
        End Try
        Return pstrElementValue
    End Function

    Private Function SaveUBLPDF(UBLInvoice As XElement, UBLInvoiceLocation As String) As String
        ''// Namespaces
        Dim xsi As System.Xml.Linq.XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
        Dim cbc As System.Xml.Linq.XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
        Dim cac As System.Xml.Linq.XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
        Dim ext As System.Xml.Linq.XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2"

        Dim UBLPDFName As String = ""
        ''UBL PDF
        If Not UBLInvoice.Element(cac + "AdditionalDocumentReference") Is Nothing Then
            If Not UBLInvoice.Element(cac + "AdditionalDocumentReference").Element(cac + "Attachment") Is Nothing Then
                UBLPDFName = GetXAttributeValue(UBLInvoice.Element(cac + "AdditionalDocumentReference").Element(cac + "Attachment"), "EmbeddedDocumentBinaryObject", cbc, "filename")
                Dim base64string As String = GetXElementValueOrEmptyString(UBLInvoice.Element(cac + "AdditionalDocumentReference").Element(cac + "Attachment"), "EmbeddedDocumentBinaryObject", cbc)
                Dim binaryStringData() As Byte = Convert.FromBase64String(base64string)
                Dim UBLPDFPath As String = String.Format("{0}\{1}", UBLInvoiceLocation, UBLPDFName)
                If Not IsPathInsideFolder(UBLInvoiceLocation, UBLPDFPath) Then
                    Return ""
                End If
                Dim ms As New IO.MemoryStream(binaryStringData)
                Using fs As New IO.FileStream(UBLPDFPath, IO.FileMode.Create)
                    ms.WriteTo(fs)
                End Using
            End If
        End If
        Return UBLPDFName
    End Function

    Private Shared Function IsPathInsideFolder(folder As String, path As String) As Boolean
        Dim root As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then root &= IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function GetInvoiceSharingInvoices() As Boolean
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(New Uri(InvoicePortalSync.ServiceUri("ZALRADEX_INVOICESHARING_URI", "https://secure.invoicesharing.com/"), String.Format("api/sharing/auto/invoice/get/new/next/purchase/UBL?api_key={0}", SelectedConfiguration.InvoiceSharingApiKey)))

            request.Method = "GET"
            request.Headers("Authorization") = "Basic " + Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(String.Format("{0}:{1}", SelectedConfiguration.InvoiceSharingUser, SelectedConfiguration.InvoiceSharingPassword)))


            Using response As System.Net.HttpWebResponse = request.GetResponse()
            Dim responseStream As System.IO.Stream
            responseStream = response.GetResponseStream()
            Using responseStreamReader As New IO.StreamReader(responseStream)

            Dim responseMessage = responseStreamReader.ReadToEnd()
            If Not String.IsNullOrWhiteSpace(responseMessage) Then
                Dim InvoiceSharingXML As New XDocument
                Using reader As IO.TextReader = New IO.StringReader(responseMessage)

                    Dim readersettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing, .IgnoreWhitespace = True}
                    InvoiceSharingXML = XDocument.Load(XmlReader.Create(reader, readersettings))

                    Dim StoredPDFName = SaveUBLPDF(InvoiceSharingXML.Root, SelectedConfiguration.UBLInvoiceLocation)
                    If Not String.IsNullOrWhiteSpace(StoredPDFName) Then
                        ''//Get filename
                        Dim UBLInvoiceLocation As String = IO.Path.Combine(SelectedConfiguration.UBLInvoiceLocation, " ").TrimEnd()
                        InvoiceSharingXML.Save(String.Format("{0}{1}.xml", UBLInvoiceLocation, StoredPDFName.Replace(".pdf", "")))
                    Else
                        ''//Failed to store the pdf, leave the xml be...for now
                    End If

                End Using
                responseStreamReader.Close()
                response.Close()
            Else
                Return False
            End If
            End Using
            End Using
        Catch ex As Net.WebException
            ''//unauthorized

            ''//bad request

            ''//geen toegang (access)

            ''//Server fout 500
            SplashScreenService.HideSplashScreen()
            MessageBoxService.ShowMessage($"Er was een verbindingsfout bij het controleren op nieuwe KingUBL facturen: {Environment.NewLine}{ex.Message}{Environment.NewLine}{Environment.NewLine}Probeer het nogmaals of neem contact op met de King helpdesk.", "Verbindingsfout bij het ophalen van UBL facturen", MessageButton.OK, MessageIcon.Error)
            Return False
        Catch ex As Exception
            SplashScreenService.HideSplashScreen()
            MessageBoxService.ShowMessage($"Onbekende fout bij het controleren op nieuwe KingUBL facturen: {Environment.NewLine}{ex.ToString}{Environment.NewLine}{Environment.NewLine}Probeer het nogmaals of neem contact op met de King helpdesk.", "Fout bij het ophalen van UBL facturen", MessageButton.OK, MessageIcon.Error)
            Return False
        End Try
        Return True
    End Function

    Private Function GetStoreCoveInvoices() As Boolean
        Return True
    End Function

    Private Sub ProcessUBLInvoiceCommand_Execute()
        StopTimers()
        ExportToKingConfig.Instance.KingConfigCollection = KingConfigCollection

        Dim LoadedKingConfigUserRight As KingConfigUserRight = GetUserConfigRights()
        ''//Load original procedure
        Dim invoiceloader As New LoadInvoices(Enums.ImportProcessType.ImportUBLInvoice, MessageBoxService, SplashScreenService, SelectedConfiguration, CountToApproveInvoices, LoadedKingConfigUserRight)
        invoiceloader.Load()
    End Sub

    Private Sub ProcessUBLSalesInvoiceCommand_Execute()
        StopTimers()
        ExportToKingConfig.Instance.KingConfigCollection = KingConfigCollection

        Dim LoadedKingConfigUserRight As KingConfigUserRight = GetUserConfigRights()
        ''//Load original procedure
        Dim invoiceloader As New LoadInvoices(Enums.ImportProcessType.ImportUBLSalesInvoice, MessageBoxService, SplashScreenService, SelectedConfiguration, CountToApproveInvoices, LoadedKingConfigUserRight)
        invoiceloader.Load()
    End Sub

    Private _ProcessCustomDevCommand As ICommand

    Public ReadOnly Property ProcessCustomDevCommand As ICommand
        Get
            If Me._ProcessCustomDevCommand Is Nothing Then
                Me._ProcessCustomDevCommand = New DelegateCommand(AddressOf ProcessCustomDevCommand_Execute)
            End If

            Return Me._ProcessCustomDevCommand
        End Get
    End Property

    Private Sub ProcessCustomDevCommand_Execute()
        StopTimers()
        ExportToKingConfig.Instance.KingConfigCollection = KingConfigCollection

        Dim LoadedKingConfigUserRight As KingConfigUserRight = GetUserConfigRights()
        ''//Load original procedure
        Dim invoiceloader As New LoadInvoices(Enums.ImportProcessType.ValidateZENNEDEXInvoice, MessageBoxService, SplashScreenService, SelectedConfiguration, CountToApproveInvoices, LoadedKingConfigUserRight)
        invoiceloader.Load()
    End Sub

    Private _EditSettingsCommand As ICommand

    Public ReadOnly Property EditSettingsCommand As ICommand
        Get
            If Me._EditSettingsCommand Is Nothing Then
                Me._EditSettingsCommand = New DelegateCommand(AddressOf EditSettingsCommand_Execute)
            End If

            Return Me._EditSettingsCommand
        End Get
    End Property

    Private Sub EditSettingsCommand_Execute()
        StopTimers()
        CType(Application.Current.MainWindow, MainWindow).ConfiguratieTabs.SelectedTab = CType(Application.Current.MainWindow, MainWindow).KingAdministratiesTab
        CType(Application.Current.MainWindow, MainWindow).ConfiguratieTabs.IsOpen = True
        CType(Application.Current.MainWindow, MainWindow).Test.Visibility = Visibility.Visible
        CType(Application.Current.MainWindow, MainWindow).configKingAdministrationsTab.Content = New ConfigKingAdministrations
        If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
            If Not Singletons.SELVINIAVersion.Instance.DBType = Enums.DatabaseType.Access Then
                CType(Application.Current.MainWindow, MainWindow).LicenseTab.Content = "     Factuur2King Licentie"
                CType(Application.Current.MainWindow, MainWindow).configLicenseTab.Content = New ConfigMULicense
            Else
                CType(Application.Current.MainWindow, MainWindow).LicenseTab.Content = "     Licentiegegevens"
                CType(Application.Current.MainWindow, MainWindow).configLicenseTab.Content = New ConfigLicense
            End If

            CType(Application.Current.MainWindow, MainWindow).configUsersTab.Content = New ConfigUsers
        Else
            CType(Application.Current.MainWindow, MainWindow).LicenseTab.Content = "     Licentiegegevens"
            CType(Application.Current.MainWindow, MainWindow).configLicenseTab.Content = New ConfigLicense
            CType(Application.Current.MainWindow, MainWindow).GebruikersTab.Visibility = Visibility.Hidden
        End If
        If Singletons.SELVINIAVersion.Instance.DBType = Enums.DatabaseType.SQLServer Then
            CType(Application.Current.MainWindow, MainWindow).configDatabaseConfigurationTab.Content = New ConfigMUDatabaseConfiguration
        Else
            CType(Application.Current.MainWindow, MainWindow).configDatabaseConfigurationTab.Content = New ConfigDatabaseConfiguration
        End If
        CType(Application.Current.MainWindow, MainWindow).supportTab.Content = New ConfigSupport
    End Sub

    Private _EditWorkflowCommand As ICommand

    Public ReadOnly Property EditWorkflowCommand As ICommand
        Get
            If Me._EditWorkflowCommand Is Nothing Then
                Me._EditWorkflowCommand = New DelegateCommand(AddressOf EditWorkflowCommand_ExecuteAsync)
            End If

            Return Me._EditWorkflowCommand
        End Get
    End Property

    ''' <summary>
    ''' gets the view for setting the workflow rules
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditWorkflowCommand_ExecuteAsync()

        StopTimers()
        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Laden fiattering dashboard...")

        ''//check if there is a config..
        If SelectedConfiguration Is Nothing Then
            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show(String.Format("Selecteer eerst een administratie om workflow regels{0}in te stellen voor deze administratie", vbNewLine), "Geen administratie geselecteerd", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        ''//filter kingconfig collection to include only those where enableworkflow is true
        Dim validkingconfigs As New FullyObservableCollection(Of KingConfig)
        Dim configslist As List(Of KingConfig) = (From x In KingConfigCollection Where x.EnableWorkflow = True).ToList
        For Each config As KingConfig In configslist
            ''//Check if user has workflow management rights for config then add it to the collection
            Dim configright As New KingConfigUserRight
            configright = configright.GetConfigUserRightsByID(LoggedInUser.Instance.UserID, config.ID)
            If configright.Workflowapprover = True OrElse configright.ManageWorkflow = True Then
                validkingconfigs.Add(config)
            End If
        Next
        ''//set the collection to the collection in the singleton
        Singletons.LoadWorkflow.Instance.admincollection = validkingconfigs
        ''//set the selected admin in the singleton
        Singletons.LoadWorkflow.Instance.selectedadmin = SelectedConfiguration

        ''//open the workflow dashboard window
        CType(Application.Current.MainWindow, MainWindow).MainWindowViewNavigation.Content = New WorkflowStatus

    End Sub

    ''' <summary>
    ''' Command to sync the uploaded invoices from the invoice portal
    ''' </summary>
    ''' <value>
    ''' The command.
    ''' </value>
    Private _SyncPortalUploadsCommand As ICommand

    Public ReadOnly Property SyncPortalUploadsCommand As ICommand
        Get
            If Me._SyncPortalUploadsCommand Is Nothing Then
                Me._SyncPortalUploadsCommand = New DelegateCommand(AddressOf SyncPortalUploadsCommand_Execute)
            End If
            Return Me._SyncPortalUploadsCommand
        End Get
    End Property

    ''' <summary>
    ''' Command to sync the invoices from the UBL services
    ''' </summary>
    ''' <value>
    ''' The command.
    ''' </value>
    Private _SyncUBLServicesCommand As ICommand

    Public ReadOnly Property SyncUBLServicesCommand As ICommand
        Get
            If Me._SyncUBLServicesCommand Is Nothing Then
                Me._SyncUBLServicesCommand = New DelegateCommand(AddressOf SyncUBLServicesCommand_Execute)
            End If
            Return Me._SyncUBLServicesCommand
        End Get
    End Property


    ''' <summary>
    ''' Allows the user to quickly switch between logged in user accounts
    ''' </summary>
    Private _SwitchUserCommand As ICommand

    Public ReadOnly Property SwitchUserCommand As ICommand
        Get
            If Me._SwitchUserCommand Is Nothing Then
                Me._SwitchUserCommand = New DelegateCommand(AddressOf SwitchUserCommand_Execute)
            End If
            Return Me._SwitchUserCommand
        End Get
    End Property

    Public Sub SwitchUserCommand_Execute()
        ''//Save current user
        Dim currentuser As New Model.User
        currentuser.Login = LoggedInUser.Instance.AllowedLogin
        currentuser.Admin = LoggedInUser.Instance.isAdmin
        currentuser.ID = LoggedInUser.Instance.UserID
        currentuser.UserName = LoggedInUser.Instance.UserName
        currentuser.WorkflowUser = LoggedInUser.Instance.isWorkflowUser

        ''//Release floating license
        Dim NewUserLogin As LoggedInUser
        Try
            Licensing.ReleaseFloatingLicense()
        Catch ex As Exception

        End Try
        NewUserLogin = CheckIfNeedToShowLoginScreenAndShowIt()
        If NewUserLogin.UserID >= 0 Then
            ''//Set the new logged in user
            LoggedInUser.Instance.AllowedLogin = NewUserLogin.AllowedLogin
            LoggedInUser.Instance.isAdmin = NewUserLogin.isAdmin
            LoggedInUser.Instance.UserID = NewUserLogin.UserID
            LoggedInUser.Instance.UserName = NewUserLogin.UserName
            LoggedInUser.Instance.isWorkflowUser = NewUserLogin.isWorkflowUser
            NewUserLogin = LoggedInUser.Instance
            LoggedInUserName = NewUserLogin.UserName
        Else
            ''//No new user change, just circle back to original user
            LoggedInUser.Instance.AllowedLogin = currentuser.Login
            LoggedInUser.Instance.isAdmin = currentuser.Admin
            LoggedInUser.Instance.UserID = currentuser.ID
            LoggedInUser.Instance.UserName = currentuser.UserName
            LoggedInUser.Instance.isWorkflowUser = currentuser.WorkflowUser
            NewUserLogin = LoggedInUser.Instance
            LoggedInUserName = NewUserLogin.UserName
        End If


        If NewUserLogin IsNot Nothing Then
            If NewUserLogin.UserID >= 0 Then
                ''//Login succeeded
                If NewUserLogin.AllowedLogin Then
                    RefreshKingAdminList()
                End If
                If NewUserLogin.isAdmin = False Then
                    configTileVisible = Visibility.Hidden
                End If
            Else
                ''//User cancelled login or confirmation failed
                If NewUserLogin.UserID = -1 Then
                    ''//Login failed
                    KingConfigCollection.Clear()
                End If
            End If
        Else
            ''//Login failed
            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show("Gebruikersnaam of wachtwoord onjuist.", "Inlog onjuist", MessageBoxButton.OK, MessageBoxImage.Error)
            KingConfigCollection.Clear()
        End If
        SplashScreenService.HideSplashScreen()
    End Sub

#End Region 'Application Parts

#Region "Configuration Methods"

    ''' <summary>
    ''' Loads all configs from the database into the collection
    ''' </summary>
    ''' <returns>True</returns>
    Public Function GetConfigurations() As Boolean

        Try
            KingConfigCollection.Clear()

            KingConfigCollection = ODBCConnections.GetODBCforKingCollection(KingConfigCollection, True, False, MessageBoxService, SplashScreenService)
        Catch ex As Exception
            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show($"Fout bij het ophalen van beschikbare ODBC administraties: {vbNewLine}{ex.Message}", "ODBC ophalen mislukt", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
        End Try


        Return True

    End Function

    ''' <summary>
    ''' Gets KingConfiguration
    ''' </summary>
    ''' <param name="KingConfigID">The king configuration identifier.</param>
    ''' <returns> returns <see cref="Model.KingConfig"/>></returns>
    Public Shared Function GetKingConfigurationByID(KingConfigID As Integer) As Model.KingConfig
        Dim AdminKingConfig As New Model.KingConfig
        Return AdminKingConfig.GetAdminKingConfigByID(KingConfigID)

    End Function


    ''' <summary>
    ''' Checks if the login screen should be shown and shows it
    ''' </summary>
    ''' 
    Public Function CheckIfNeedToShowLoginScreenAndShowIt() As LoggedInUser

        Dim loginuser As LoggedInUser = Singletons.LoggedInUser.Instance

        loginuser.AllowedLogin = False

        Dim dialogresult As MessageBoxResult
        ''//When we are using a single user version of SELVINIA
        ''//Than set as admin user who is authorized
        ''Version 0 = single user
        ''Version 1 = multi user 
        If Not Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU Then
            loginuser.UserID = 0
            loginuser.UserName = "Beheerder"
            loginuser.TempPassword = ""
            loginuser.AllowedLogin = True
            loginuser.isAdmin = True
            loginuser.isWorkflowUser = False
            Return loginuser
        End If
        While loginuser.AllowedLogin = False

            SplashScreenService.HideSplashScreen()

            ''//Activate the mainwindow's ribbon panel
            Application.Current.MainWindow.Activate()
            Application.Current.MainWindow.Focus()


            Dim result As UICommand = Me.DialogService_Login.ShowDialog(Me.LoginDialogViewModel.DialogCommands, "Aanmelden bij Factuur2King", Me.LoginDialogViewModel)
            If result IsNot Nothing Then
                If result.Caption.ToString = "Aanmelden" Then

                    dialogresult = MessageBoxResult.OK
                Else
                    'Cancel
                    dialogresult = MessageBoxResult.Cancel
                End If
            End If
            ''//User pressed OK
            SplashScreenService.ShowSplashScreen()


            ''//Check user credentials
            loginuser = Singletons.LoggedInUser.Instance

            If dialogresult = MessageBoxResult.Cancel Then
                loginuser.UserID = -1
                Return loginuser
            ElseIf dialogresult = MessageBoxResult.OK Then

                If Not String.IsNullOrWhiteSpace(loginuser.UserName) AndAlso Not String.IsNullOrWhiteSpace(loginuser.TempPassword) AndAlso loginuser.UserName <> "Beheer" AndAlso loginuser.TempPassword <> "Beheer" Then
                    ''//Check the user credentials
                    Dim LoginResult As LoggedInUser = LoggedInUser.Validate
                    loginuser.AllowedLogin = LoginResult.AllowedLogin
                    loginuser.isAdmin = LoginResult.isAdmin
                    loginuser.isWorkflowUser = LoginResult.isWorkflowUser
                    loginuser.UserID = LoginResult.UserID
                    loginuser.UserName = LoginResult.UserName
                    ''//Save last logged in user name
                    If Not String.IsNullOrWhiteSpace(LoginResult.UserName) Then
                        My.Settings.LastLoggedinUserName = LoginResult.UserName
                        My.Settings.Save()
                    End If
                ElseIf loginuser.UserName = "Beheer" AndAlso loginuser.TempPassword = "Beheer" Then
                    loginuser.UserID = 0
                    loginuser.UserName = "Beheerder"
                    loginuser.AllowedLogin = True
                    loginuser.isAdmin = True
                    ''Maybe add beheer as possible workflow user
                    loginuser.isWorkflowUser = True
                ElseIf loginuser.UserName = "Beheer" AndAlso loginuser.TempPassword <> "Beheer" Then
                    ''//Login failed, just beheer no passwords for super user name
                    loginuser.UserID = -1
                    loginuser.UserName = ""
                    loginuser.AllowedLogin = False
                    loginuser.isAdmin = True
                    loginuser.isWorkflowUser = False
                End If

                If loginuser.UserID <= 0 And loginuser.AllowedLogin = False Then
                    ''//Login failed
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show("Gebruikersnaam of wachtwoord onjuist.", "Inlog onjuist", MessageBoxButton.OK, MessageBoxImage.Error)

                ElseIf loginuser.UserID > 0 And loginuser.AllowedLogin = False Then
                    ''//Login failed
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show(String.Format("Deze gebruiker mag niet inloggen, neem contact op{0}met de gebruiker met systeembeheer rechten voor deze applicatie.", vbNewLine), "Geen toegang", MessageBoxButton.OK, MessageBoxImage.Error)
                End If

                SplashScreenService.HideSplashScreen()
                ''//Remove password from all settings
                loginuser.TempPassword = ""

            End If

        End While
        Return loginuser

    End Function

    ''' <summary>
    ''' Checks if config has been saved
    ''' </summary>
    Public Sub HasConfigBeenEditedChecks(ignoreuserlogincheck As Boolean)
        ''//Check config feeback
        If Singletons.ConfigFeedback.Instance.HasConfigBeenEdited Then
            ''//config has been edited and saved, now save the changes...
            If Singletons.ConfigFeedback.Instance.EditedConfiguration IsNot Nothing Then
                SaveConfiguration.SaveConfig(True, Singletons.ConfigFeedback.Instance.EditedConfiguration, MessageBoxService, False)
            End If
            ''//disable edited config until something is changed
            Singletons.ConfigFeedback.Instance.HasConfigBeenEdited = False
        End If
    End Sub

#End Region 'Configuration Methods

#Region "InvoiceCount"

    ''' <summary>
    ''' Gets the total uploaded invoice count for the currently selected administration
    ''' </summary>
    ''' <returns></returns>
    Private Async Function GetCountUploadedInvoicesAsync() As Task(Of Integer)
        If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
            ''//Check for registry settings
            Dim portalinvoiceClientUsername As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
            Dim portalinvoiceClientPassword As String = ""
            Try
                portalinvoiceClientPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
            Catch ex As Exception
                portalinvoiceClientPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
            End Try

            If Not String.IsNullOrWhiteSpace(portalinvoiceClientUsername) AndAlso Not String.IsNullOrWhiteSpace(portalinvoiceClientPassword) Then
                Dim portalsync As New InvoicePortalSync
                Dim syncresult As Integer = Await portalsync.GetUploadedInvoicesCountAsync(portalinvoiceClientUsername, portalinvoiceClientPassword, SelectedConfiguration.AdministratieCode, MessageBoxService, SplashScreenService)

                Return syncresult
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Gets the total go2UBL invoice count for the currently selected administration
    ''' </summary>
    ''' <returns></returns>
    Private Async Function GetCountGo2UBLInvoicesAsync() As Task(Of Integer)
        If SELVINIALicense.Instance.UBLInvoiceLicense Then
            ''//Check for settings
            Dim go2UBLUsername As String = SelectedConfiguration.Go2UBLAccount
            Dim go2UBLPassword As String = SelectedConfiguration.Go2UBLPassword

            If Not String.IsNullOrWhiteSpace(go2UBLUsername) AndAlso Not String.IsNullOrWhiteSpace(go2UBLPassword) Then
                Dim portalsync As New InvoicePortalSync
                Dim syncresult As Integer = Await portalsync.GetGo2UBLInvoicesCountAsync(go2UBLUsername, go2UBLPassword, SelectedConfiguration.AdministratieCode, MessageBoxService, SplashScreenService)

                Return syncresult
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Gets all go2UBL invoices for the current administration
    ''' </summary>
    ''' <returns></returns>
    Private Async Function GetGo2UBLInvoices() As Task(Of Boolean)
        If SELVINIALicense.Instance.UBLInvoiceLicense Then
            ''//Check for settings
            Dim go2UBLUsername As String = SelectedConfiguration.Go2UBLAccount
            Dim go2UBLPassword As String = SelectedConfiguration.Go2UBLPassword

            If Not String.IsNullOrWhiteSpace(go2UBLUsername) AndAlso Not String.IsNullOrWhiteSpace(go2UBLPassword) Then
                SplashScreenService.ShowSplashScreen()
                SplashScreenService.SetSplashScreenState("Ophalen go2UBL inkoopfacturen...")

                Dim portalsync As New InvoicePortalSync

                Dim UBLInvoiceLocation As String = IO.Path.Combine(SelectedConfiguration.UBLInvoiceLocation, " ").TrimEnd()
                Dim portalinvoicesresult As SyncInvoiceResult
                portalinvoicesresult = Await portalsync.GetGo2UBLInvoicesAsync(go2UBLUsername, go2UBLPassword, UBLInvoiceLocation, SelectedConfiguration.AdministratieCode, MessageBoxService, SplashScreenService)
                While portalinvoicesresult Is Nothing
                    ''Wait
                End While
                If portalinvoicesresult.Success AndAlso portalinvoicesresult.DocumentCount > 0 Then
                    SplashScreenService.HideSplashScreen()
                    If portalinvoicesresult.DocumentCount = 1 Then
                        MessageBoxService.Show($"Er is 1 nieuwe go2UBL inkoopfactuur opgehaald en beschikbaar voor verwerking.", $"Nieuwe go2UBL inkoopfactuur opgehaald", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                    Else
                        MessageBoxService.Show($"Er zijn {portalinvoicesresult.DocumentCount} nieuwe go2UBL inkoopfacturen opgehaald en beschikbaar voor verwerking.", $"Nieuwe go2UBL inkoopfacturen opgehaald", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                    End If
                Else
                    If portalinvoicesresult.Success = False And Not String.IsNullOrWhiteSpace(portalinvoicesresult.ErrorMessage) Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show($"Fout bij communicatie met go2UBL webservice:{Environment.NewLine}{portalinvoicesresult.ErrorMessage}.{Environment.NewLine}{Environment.NewLine}Controleer waar nodig de instellingen en probeer het nogmaals of neem contact op met de King helpdesk.", $"Fout bij communiceren met go2UBL webservices", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
                    Else
                        ''//Do nothing, no new invoices
                    End If

                End If
                SplashScreenService.HideSplashScreen()

            Else
                ''// Geen go2UBL website/account informatie
            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Gets all new customer invoices for the current administration
    ''' </summary>
    ''' <returns></returns>
    Private Async Sub SyncPortalUploadsCommand_Execute()
        If Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
            ''//Check for registry settings
            Dim portalinvoiceClientUsername As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
            Dim portalinvoiceClientPassword As String = ""
            Try
                portalinvoiceClientPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
            Catch ex As Exception
                portalinvoiceClientPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
            End Try

            If Not String.IsNullOrWhiteSpace(portalinvoiceClientUsername) AndAlso Not String.IsNullOrWhiteSpace(portalinvoiceClientPassword) Then
                SplashScreenService.ShowSplashScreen()
                SplashScreenService.SetSplashScreenState("Ophalen online inkoopfacturen...")

                Dim portalsync As New InvoicePortalSync

                Dim pdfhotfolder As String = ""
                If Not String.IsNullOrWhiteSpace(SelectedConfiguration.PortalInvoiceHotFolderLocation) Then
                    pdfhotfolder = IO.Path.Combine(SelectedConfiguration.PortalInvoiceHotFolderLocation.Replace("<administratiecode>", SelectedConfiguration.AdministratieCode).Replace("<admin>", SelectedConfiguration.AdministratieCode).Replace("<gebruikersnaam>", LoggedInUser.Instance.UserName), " ").TrimEnd()
                ElseIf Not String.IsNullOrWhiteSpace(SelectedConfiguration.LocatiePDFScanBestanden) Then
                    pdfhotfolder = IO.Path.Combine(SelectedConfiguration.LocatiePDFScanBestanden, " ").TrimEnd()
                End If
                Dim portalinvoicesresult As SyncInvoiceResult
                portalinvoicesresult = Await portalsync.GetCustomerInvoicesAsync(portalinvoiceClientUsername, portalinvoiceClientPassword, pdfhotfolder, SelectedConfiguration.AdministratieCode, 1, MessageBoxService, SplashScreenService)
                While portalinvoicesresult Is Nothing
                    ''Wait
                End While
                If portalinvoicesresult.Success AndAlso portalinvoicesresult.DocumentCount > 0 Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show($"Er zijn {portalinvoicesresult.DocumentCount} nieuwe inkoopfacturen opgehaald van het Factuurportal{Environment.NewLine}en geplaatst in de map {pdfhotfolder}.", "Nieuwe inkoopfacturen opgehaald", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                Else
                    ''//Do nothing
                End If
                ''//Get the sales invoices
                SplashScreenService.ShowSplashScreen()
                SplashScreenService.SetSplashScreenState("Ophalen online verkoopfacturen...")
                Dim pdfverkoophotfolder As String = ""
                If Not String.IsNullOrWhiteSpace(SelectedConfiguration.PortalSalesInvoiceHotFolderLocation) Then
                    pdfverkoophotfolder = IO.Path.Combine(SelectedConfiguration.PortalSalesInvoiceHotFolderLocation.Replace("<administratiecode>", SelectedConfiguration.AdministratieCode).Replace("<admin>", SelectedConfiguration.AdministratieCode).Replace("<gebruikersnaam>", LoggedInUser.Instance.UserName), " ").TrimEnd()
                ElseIf Not String.IsNullOrWhiteSpace(SelectedConfiguration.LocatiePDFScanBestandenVerkoopfacturen) Then
                    pdfverkoophotfolder = IO.Path.Combine(SelectedConfiguration.LocatiePDFScanBestandenVerkoopfacturen, " ").TrimEnd()
                End If
                portalinvoicesresult = Await portalsync.GetCustomerInvoicesAsync(portalinvoiceClientUsername, portalinvoiceClientPassword, pdfverkoophotfolder, SelectedConfiguration.AdministratieCode, 2, MessageBoxService, SplashScreenService)
                While portalinvoicesresult Is Nothing
                    ''Wait
                End While
                If portalinvoicesresult.Success AndAlso portalinvoicesresult.DocumentCount > 0 Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show($"Er zijn {portalinvoicesresult.DocumentCount} nieuwe verkoopfacturen opgehaald van het Factuurportal{Environment.NewLine}en geplaatst in de map {pdfverkoophotfolder}.", "Nieuwe verkoopfacturen opgehaald", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                Else
                    ''//Do nothing
                End If

                ''//get the internetbanking files
                If Not String.IsNullOrWhiteSpace(SelectedConfiguration.PortalInternetbankingLocation) Then
                    SplashScreenService.ShowSplashScreen()
                    SplashScreenService.SetSplashScreenState("Ophalen online internetbankieren bestanden...")
                    Dim portalinternetbankingfolder As String = IO.Path.Combine(SelectedConfiguration.PortalInternetbankingLocation.Replace("<administratiecode>", SelectedConfiguration.AdministratieCode).Replace("<admin>", SelectedConfiguration.AdministratieCode).Replace("<gebruikersnaam>", LoggedInUser.Instance.UserName), " ").TrimEnd()
                    portalinvoicesresult = Await portalsync.GetCustomerInvoicesAsync(portalinvoiceClientUsername, portalinvoiceClientPassword, portalinternetbankingfolder, SelectedConfiguration.AdministratieCode, 3, MessageBoxService, SplashScreenService)
                    While portalinvoicesresult Is Nothing
                        ''Wait
                    End While
                    If portalinvoicesresult.Success AndAlso portalinvoicesresult.DocumentCount > 0 Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show($"Er zijn {portalinvoicesresult.DocumentCount} nieuwe internetbankieren mappen aangemaakt in {Environment.NewLine}{portalinternetbankingfolder}.{Environment.NewLine}{Environment.NewLine}Verwerk de internetbankieren bestanden verder via King.", "Nieuwe internetbankieren mappen aangemaakt", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                    Else
                        ''//Do nothing
                    End If
                End If
                SplashScreenService.HideSplashScreen()
            Else
                ''//Ontbreekt Factuurportal account informatie in het register..doe nuffin'
            End If
        Else
            ''//Ontbreekt Factuurportal licentie..doe nuffin'
        End If
    End Sub
    ''' <summary>
    ''' Gets all new ubl invoices for the current administration
    ''' </summary>
    ''' <returns></returns>
    Private Async Sub SyncUBLServicesCommand_Execute()
        ''//Get invoicesharing invoices
        If InvoiceSharingEnabled() Then
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Ophalen nieuwe KingUBL facturen...")


            Dim InvoiceSharingResult As Integer = 0
            While GetInvoiceSharingInvoices()
                InvoiceSharingResult += 1
            End While

            If InvoiceSharingResult > 0 Then
                SplashScreenService.HideSplashScreen()
                If InvoiceSharingResult = 1 Then
                    MessageBoxService.Show($"Er is 1 nieuwe KingUBL inkoopfactuur opgehaald en beschikbaar voor verwerking.", $"Nieuwe KingUBL inkoopfactuur opgehaald", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                Else
                    MessageBoxService.Show($"Er zijn {InvoiceSharingResult} nieuwe KingUBL inkoopfacturen opgehaald en beschikbaar voor verwerking.", $"Nieuwe KingUBL inkoopfacturen opgehaald", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                End If

            End If

        End If
        ''//Get go2UBL invoices
        If go2UBLEnabled() Then
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Ophalen nieuwe go2UBL facturen...")
            While Await GetGo2UBLInvoices() = Nothing
            End While
        End If
        ''//Get storecove invoices
        If StoreCoveEnabled() Then
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Ophalen nieuwe StoreCove facturen...")
        End If
        SplashScreenService.HideSplashScreen()

    End Sub

#End Region 'GetInvoiceCount

End Class
End Namespace
