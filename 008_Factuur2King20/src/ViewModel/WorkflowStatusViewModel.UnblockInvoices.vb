' Unblocks approved invoices in King through its webservice, then records the result locally and
' on the invoice portal. UnblockInvoicesInKingCommand_Execute loads and validates a configuration
' and resolves the webservice version, password, location and keep-block setting for the
' administration, falling back to the default configuration. It then walks every invoice flagged
' SendToKing. For each one it fills the shared SplitInvoiceCollection with the invoice's GREK
' split rows and calls UnblockInvoiceInKing once per row, or once with the creditor number when
' there are none. UnblockInvoiceInKing retries the webservice step until it reports completion,
' then updates the invoice status, removes temporary PDFs and updates the linked portal approvals.
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports SELVINIA.Model
Imports SELVINIA.Workflow
Imports Microsoft.Win32
Imports System.Windows.Controls
Imports DevExpress.Docs
Imports System.Windows

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase

#Region "UNBLOCK INVOICES IN KING"
        ''' <summary>
        ''' Every return path in this function yields True, so callers cannot tell an aborted run
        ''' from a finished one. UserIsExporting is set to True before the configuration is loaded
        ''' and reset to False before each Return. ShowNotificationToUser only controls whether the
        ''' "no invoices" message is shown.
        ''' </summary>
        Public Async Function UnblockInvoicesInKingCommand_Execute(ShowNotificationToUser) As Task(Of Boolean)
            If Logging.IsLoggingEnabled() Then _logger.Info("UNBLOCK INVOICES IN KING")

            If Logging.IsLoggingEnabled() Then _logger.Info("     Get default configuration")
            Dim KingConfig = New KingConfig
            ' This is the default configuration, found through CreateOrGetDefaultConfigurationID.
            ' Its values are the fallback whenever the selected administration's entry in
            ' KingConfigCollection leaves a setting blank or unset.
            KingConfig = KingConfig.GetAdminKingConfigByID(KingConfig.CreateOrGetDefaultConfigurationID)

            ' The invoice list is captured before any webservice work, so only invoices flagged
            ' SendToKing at this moment are processed.
            Dim invoicesSendToKing = InvoiceCollection.Where(Function(x) x.SendToKing).ToList

            UserIsExporting = True
            If Logging.IsLoggingEnabled() Then _logger.Info("     Load configuration")
            Dim configLoader = New LoadKingConfiguration(MessageBoxService, SplashScreenService)

            Dim ConfigurationTuple As KingConfig = configLoader.loadConfiguration(SelectedConfiguration,
                                                                                  ImportProcessType.ApproveInvoice,
                                                                                  True,
                                                                                  False,
                                                                                  True,
                                                                                  ODBCSingleton.Instance.ConnectionString)

            ' A Nothing result means loading was abandoned. The run stops here without touching
            ' any invoice.
            If ConfigurationTuple Is Nothing Then
                UserIsExporting = False
                ' The property is assigned to itself so that its setter runs again. The same thing
                ' happens on the normal exit at the end of the function.
                SelectedConfiguration = SelectedConfiguration
                Return True
            End If
            If Logging.IsLoggingEnabled() Then _logger.Info("     Configuration loaded")

            ' If the loaded configuration is not valid, every step below is skipped and the
            ' function falls through to the common exit.
            If ConfigurationTuple.isConfigurationValid.isConfigurationValid Then
                If Logging.IsLoggingEnabled() Then _logger.Info("     Configuration is valid")
                If invoicesSendToKing.Count > 0 Then
                    If Logging.IsLoggingEnabled() Then _logger.Info("     Check blocking invoices is enabled for this administration")
                    ' When blocking is not active for this administration, nothing is unblocked
                    ' and the user gets no message.
                    If Not IsBlockingInvoicesActive(KingConfig, ConfigurationTuple.AdministratieCode) Then
                        UserIsExporting = False
                        Return True
                    End If

                    If Logging.IsLoggingEnabled() Then _logger.Info("     Get the webservice version")
                    ' This lookup, and the similar ones for password, location and keep-block,
                    ' expects KingConfigCollection to hold an entry for the administration code.
                    ' With no match, FirstOrDefault returns Nothing and reading the property
                    ' throws.
                    Dim webserviceVersion = KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = ConfigurationTuple.AdministratieCode).WebserviceVersion
                    Dim rWebserviceVersion = ""
                    ' A blank per-administration value falls back to the default configuration's
                    ' protocol. For example, an empty WebserviceVersion combined with a default
                    ' protocol of "V2" selects KingWebserviceV2.
                    If String.IsNullOrWhiteSpace(webserviceVersion) Then
                        rWebserviceVersion = KingConfig.WebserviceProtocol
                    Else
                        rWebserviceVersion = webserviceVersion
                    End If

                    If Logging.IsLoggingEnabled() Then _logger.Info("     Webservice version: " & rWebserviceVersion)
                    Dim kingWebservice As IWebservice = New KingWebserviceV1
                    ' Only the exact value "V2" switches to the V2 client; any other value keeps
                    ' KingWebserviceV1.
                    If rWebserviceVersion = "V2" Then kingWebservice = New KingWebserviceV2

                    Dim webservicePassword = KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = ConfigurationTuple.AdministratieCode).PasswordOsp
                    Dim rWebservicePassword = ""
                    If String.IsNullOrWhiteSpace(webservicePassword) Then
                        rWebservicePassword = KingConfig.PasswordOsp
                    Else
                        rWebservicePassword = webservicePassword
                    End If

                    Dim webserviceLocation = KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = ConfigurationTuple.AdministratieCode).KingWebserviceLocation
                    Dim rWebserviceLocation = ""
                    If String.IsNullOrWhiteSpace(webserviceLocation) Then
                        rWebserviceLocation = KingConfig.KingWebserviceLocation
                    Else
                        rWebserviceLocation = webserviceLocation
                    End If

                    If Logging.IsLoggingEnabled() Then _logger.Info("     Check if webservice can be reached")
                    ' The settings are checked with the resolved password (rWebservicePassword).
                    ' The unblock calls further down pass ConfigurationTuple.PasswordOsp instead.
                    If Not WebserviceSettingsValid(rWebserviceLocation, ConfigurationTuple.AdministratieCode, rWebservicePassword, kingWebservice) Then
                        ' The splash screen is hidden first so the error dialog is not covered.
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("Fout bij benaderen webservice {0}", rWebserviceLocation),
                                                "King Webservice niet gevonden",
                                                MessageBoxButton.OK,
                                                MessageBoxImage.Error,
                                                MessageBoxResult.OK)
                        UserIsExporting = False
                        Return True
                    End If

                    Dim WorkflowKeepBlockWhenApproved = False
                    Dim workflowKeepblockWhenApprovedConfig = KingConfigCollection.FirstOrDefault(Function(x) x.AdministratieCode = ConfigurationTuple.AdministratieCode).WorkflowKeepBlockWhenApproved

                    ' Precedence runs from the administration's own setting, to the default
                    ' configuration's value, to False. For example, an administration entry of
                    ' Nothing with a default of True gives True.
                    If Not workflowKeepblockWhenApprovedConfig.HasValue Then
                        If KingConfig.WorkflowKeepBlockWhenApproved.HasValue Then
                            WorkflowKeepBlockWhenApproved = KingConfig.WorkflowKeepBlockWhenApproved.Value
                        Else
                            WorkflowKeepBlockWhenApproved = False
                        End If
                    Else
                        WorkflowKeepBlockWhenApproved = workflowKeepblockWhenApprovedConfig.Value
                    End If

                    'Unblock each approved invoice
                    If Logging.IsLoggingEnabled() Then _logger.Info("     Unblock every approved invoice")
                    For Each invoice In invoicesSendToKing
                        If Logging.IsLoggingEnabled() Then
                            _logger.Info("     Invoice Number: " & invoice.ExternalInvoiceID)
                            _logger.Info("     Customer Number: " & invoice.CreditorNumber)
                            _logger.Info("     Invoice Date: " & invoice.InvoiceDate)
                        End If

                        ' The splash screen is shown again for each invoice and hidden once that
                        ' invoice is finished. This is needed because UnblockInvoiceInKing may
                        ' hide it when an error occurs.
                        SplashScreenService.ShowSplashScreen()
                        SplashScreenService.SetSplashScreenState("Facturen markeren als gedeblokkeerd...")

                        ' SplitInvoiceCollection is class-level state. Clearing it per invoice
                        ' keeps rows from the previous invoice from being unblocked again.
                        SplitInvoiceCollection.Clear()
                        For Each row In _SplitInvoiceRow.GetSplitInvoicesByInvoiceID(invoice.ID, False, False, True)
                            ' Only split rows with line type "GREK" are unblocked. Rows of any
                            ' other type are ignored.
                            If row.LineType = "GREK" Then
                                SplitInvoiceCollection.Add(row)
                            End If
                        Next

                        'Any approvers do not unblock
                        Dim approveInvoicesByInvoiceID = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, False, False, 0, False)
                        ' The setting is taken afresh for each invoice, so such an approver lifts
                        ' the block for this invoice only.
                        Dim InvoiceKeepBlockWhenApproved = WorkflowKeepBlockWhenApproved
                        ' A Nothing result from the lookup leaves the configured keep-block value
                        ' unchanged.
                        If approveInvoicesByInvoiceID IsNot Nothing AndAlso approveInvoicesByInvoiceID.Any(Function(x) x.DoNotBlockInvoice = True) Then
                            InvoiceKeepBlockWhenApproved = False
                        End If

                        ' Each GREK row is unblocked separately, with its ledger number passed in
                        ' the CreditorNumber argument. For example, two GREK rows lead to two
                        ' calls, and each call repeats the status update and the portal update.
                        If SplitInvoiceCollection.Count > 0 Then
                            If Logging.IsLoggingEnabled() Then _logger.Info("     Await unblock for every split row of invoice")
                            For Each splitRow In SplitInvoiceCollection
                                Dim unblockResult As Boolean
                                Do
                                    ' UnblockInvoiceInKing returns True on every path it reaches,
                                    ' so this loop body runs once per row. The retrying happens
                                    ' inside that function.
                                    unblockResult = Await UnblockInvoiceInKing(invoice,
                                                                               splitRow.LineLedgerNumber,
                                                                               InvoiceKeepBlockWhenApproved,
                                                                               invoice.TemporaryPDFLocation,
                                                                               rWebserviceLocation,
                                                                               ConfigurationTuple.AdministratieCode,
                                                                               ConfigurationTuple.PasswordOsp)
                                Loop While unblockResult = False
                            Next
                        Else
                            ' Without split rows, the invoice is unblocked once under its own
                            ' creditor number.
                            If Logging.IsLoggingEnabled() Then _logger.Info("     Await unblock invoice without split rows")
                            Dim unblockResult As Boolean
                            Do
                                unblockResult = Await UnblockInvoiceInKing(invoice,
                                                                           invoice.CreditorNumber,
                                                                           InvoiceKeepBlockWhenApproved,
                                                                           invoice.TemporaryPDFLocation,
                                                                           rWebserviceLocation,
                                                                           ConfigurationTuple.AdministratieCode,
                                                                           ConfigurationTuple.PasswordOsp)
                            Loop While unblockResult = False
                        End If
                        If Logging.IsLoggingEnabled() Then _logger.Info("     Finished unblocking")
                        SplashScreenService.HideSplashScreen()
                    Next
                Else
                    If ShowNotificationToUser Then
                        If Logging.IsLoggingEnabled() Then _logger.Info("     No invoices to unblock")
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("Alleen facturen met de status Goedgekeurd worden{0}betaalbaar gesteld (blokkering opgeheven) in King.", vbNewLine),
                                               "Geen facturen om bij te werken in King",
                                               MessageBoxButton.OK,
                                               MessageBoxImage.Error)
                    End If
                End If
            End If
            UserIsExporting = False
            SelectedConfiguration = SelectedConfiguration
            Return True
        End Function

        ''' <summary>
        ''' Drives a single unblock through UnblockInvoiceAndCheckStatus, then does the local and
        ''' portal follow-up. It returns True in every case, including when the unblock was not
        ''' confirmed and when the follow-up failed with an error shown to the user.
        ''' </summary>
        Public Async Function UnblockInvoiceInKing(ApprovedInvoice As Invoice,
                                                   CreditorNumber As String,
                                                   WorkflowKeepBlockWhenApproved As Boolean,
                                                   TemporaryPDFLocation As String,
                                                   webservicelocation As String,
                                                   AdministratieCode As String,
                                                   WebservicesV2AccessCode As String) As Task(Of Boolean)
            ' Item2 starts as False so the loop body runs at least once.
            Dim unblockResult As Tuple(Of Boolean, Boolean) = New Tuple(Of Boolean, Boolean)(False, False)
            ' The call is repeated for as long as its second tuple value is False. There is no
            ' retry limit and no delay between attempts.
            While unblockResult.Item2 = False
                unblockResult = UnblockInvoiceAndCheckStatus(ApprovedInvoice,
                                                             CreditorNumber,
                                                             WorkflowKeepBlockWhenApproved,
                                                             TemporaryPDFLocation,
                                                             webservicelocation,
                                                             AdministratieCode,
                                                             WebservicesV2AccessCode)
            End While

            ' Once the loop has ended, a first tuple value other than True skips the status
            ' change, PDF cleanup and portal update entirely.
            If unblockResult.Item1 <> True Then
                Return True
            End If

            Try
                ' The local status is written before the portal work. If a later step throws, the
                ' invoice stays marked GedeblokkeerdInKing while the portal is left un-updated.
                ApprovedInvoice.UpdateInvoiceStatus(ApprovedInvoice.ID, InvoiceStatus.GedeblokkeerdInKing)

                'Set invoice status completed in Approve invoice(s) po web
                Dim SELVINIAAdminID = WorkflowService.GetSELVINIAAdminID(CInt(SelectedConfiguration.ID))

                ' The approval rows are looked up for the workflow admin ID that belongs to the
                ' selected configuration.
                Dim approveInvoicesByInvoiceID = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(ApprovedInvoice.ID, True, False, SELVINIAAdminID, False)
                For Each approvedInvoiceRow In approveInvoicesByInvoiceID

                    ' Temporary PDFs are deleted only for the MU type, with workflow and its
                    ' temporary PDF location enabled, and only when approvers cannot reach the
                    ' dashboard.
                    If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                        If SelectedConfiguration.EnableWorkflow AndAlso
                        SelectedConfiguration.EnableWorkflowTemporaryPDFLocation AndAlso
                        Not SelectedConfiguration.ApproverCanAccessDashboard Then

                            'Remove temporary PDF
                            Try
                                ' Each deletion has its own Try. A failure shows a message and
                                ' processing carries on, so one locked file does not stop the
                                ' portal update.
                                If IO.File.Exists(approvedInvoiceRow.TemporaryPDFLocation) Then
                                    IO.File.Delete(approvedInvoiceRow.TemporaryPDFLocation)
                                End If
                            Catch ex As Exception
                                MessageBox.Show(String.Format("Er heeft zich een fout voorgedaan tijdens het verwijderen van het tijdelijke factuurbestand: {0}{1}{1}{2}.", approvedInvoiceRow.TemporaryPDFLocation, Environment.NewLine, ex.Message),
                                       "Probleem bij verwijderen tijdelijk bestand",
                                       MessageBoxButton.OK,
                                       MessageBoxImage.Error)
                            End Try

                            Try
                                ' This deletion sits inside the row loop. After the first row has
                                ' removed the invoice's PDF, File.Exists is False for later rows
                                ' and they skip it.
                                If IO.File.Exists(TemporaryPDFLocation) Then
                                    IO.File.Delete(TemporaryPDFLocation)
                                End If
                            Catch ex As Exception
                                MessageBox.Show(String.Format("Er heeft zich een fout voorgedaan tijdens het verwijderen van het tijdelijke factuurbestand: {0}{1}{1}{2}.", TemporaryPDFLocation, Environment.NewLine, ex.Message),
                                       "Probleem bij verwijderen tijdelijk bestand",
                                       MessageBoxButton.OK,
                                       MessageBoxImage.Error)
                            End Try
                        End If
                    End If

                    ' A row is pushed to the portal only when it has an approval GUID, the type is
                    ' MU and the invoice portal license is active.
                    If Not String.IsNullOrWhiteSpace(approvedInvoiceRow.ApproveInvoiceGUID) AndAlso
                    SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso
                    SELVINIALicense.Instance.InvoicePortalLicense Then

                        Dim portalUsername = RegistrySettings.GetRegistryValue("InvoicePortalUser")

                        'Get portal password
                        Dim portalPassword = ""
                        Try
                            ' The stored password is normally decrypted. If decryption throws, the
                            ' raw registry value is used as the password instead.
                            portalPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                        Catch ex As Exception
                            portalPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                        End Try

                        SplashScreenService.SetSplashScreenState("Bijwerken status factuur op factuurportal...")
                        ' Portal updates are awaited one row at a time. Each row is set to status
                        ' Verwerkt.
                        Await ChangePortalInvoiceStatus(approvedInvoiceRow,
                                                         portalUsername,
                                                         portalPassword,
                                                         ApproveInvoiceStatus.Verwerkt,
                                                         False)
                    End If
                Next
            Catch ex As Exception
                ' Any failure in the status update or the portal loop ends up here. The user is
                ' informed, but the function still returns True, so the caller goes on to the next
                ' row or invoice.
                SplashScreenService.HideSplashScreen()
                MessageBox.Show(
                    String.Format("Er heeft zich een fout voorgedaan tijdens het bijwerken van de fiattering status van factuur ""{0}"" van crediteur ""{1}"": {2}{2}{3}.",
                                  New Object() {ApprovedInvoice.ExternalInvoiceID, ApprovedInvoice.CreditorNumber, Environment.NewLine, ex.Message}),
                                  "Probleem bijwerken fiattering status",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Error)
                Return True
            End Try

            Return True
        End Function
#End Region

    End Class
End Namespace
