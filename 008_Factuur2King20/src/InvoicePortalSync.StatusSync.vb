' Pulls invoice approval statuses from the invoice portal's web API and mirrors them into local
' workflow approval records. The one async method signs in through AcquireAzureADToken and posts a
' JSON sync request carrying the last sync time. It then matches each returned row against
' WorkflowApproveInvoice records and calls UpdateApprovalStatus or CreateNewApprovalStatus. Rows
' are sorted so that rows for one invoice and account arrive together, and a counter carried
' across loop iterations maps repeated rows onto local records by position. After a non-empty
' batch the newest LastUpdated is saved, and sign-in, server, timeout and connection failures come
' back as an unsuccessful SyncInvoiceResult with a user-facing message.
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.Mvvm
Imports Common2Entities = SELVINIA.Common.Model.Common2
Imports SELVINIA.Common.Model
Imports SELVINIA.ViewModel
Imports Microsoft.ApplicationInsights


Imports log4net
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports Newtonsoft.Json
Imports PDFExtractor = SELVINIA.AnalyzePDF
Imports PortalModel
Imports System.Data.SqlClient
Imports SELVINIA.Common
Imports SELVINIA.Helpers
Imports SELVINIA.MatchWarehouse

Partial Public Class InvoicePortalSync

    Public Async Function GetInvoiceApprovalStatusAsync(AppAzureAccount As String, AppAzurePassword As String, KingConfiguration As KingConfig,
                                             LastInvoicePortalSync As Date, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of SyncInvoiceResult)

        ' Nothing from the token call is reported to the user as a wrong username or password, and
        ' no HTTP request is made.
        Dim authResult As AuthenticationResult = Me.AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)
        If authResult Is Nothing Then
            Dim SyncResult As New SyncInvoiceResult
            SyncResult.Success = False
            SyncResult.ErrorMessage = "Gebruikersnaam en/of wachtwoord onjuist"
            Return SyncResult

        End If
        Try
            Using client As New HttpClient()
            ' A request that runs past HttpClientTimeout surfaces as TaskCanceledException, which
            ' the first Catch turns into a time-out result.
            client.Timeout = HttpClientTimeout
            ' The header uses the token type returned with the token, so the scheme is whatever
            ' Azure AD issued rather than a fixed string.
            client.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue(authResult.AccessTokenType, authResult.AccessToken)
            ' Resolved against WebAPIUri with standard Uri rules, so if the base path lacks a
            ' trailing slash its last segment is replaced rather than extended.
            Dim webapiurl As New Uri(WebAPIUri, "api/invoices/approvalstatus")

            Dim multiContent = New MultipartFormDataContent()
            Dim SyncRequest As New SyncRequest
            ' When the caller passes the value saved at the end of this method, the newest
            ' LastUpdated of the previous batch, the one extra second starts the requested window
            ' just past that value.
            SyncRequest.LastInvoicePortalSyncTime = LastInvoicePortalSync.AddSeconds(1)
            SyncRequest.AzureAccountID = AppAzureAccount
            SyncRequest.KingAdministratieCode = KingConfiguration.AdministratieCode
            SyncRequest.SELVINIAVersion = SELVINIAVersionNumber

            Dim requestString As String = JsonConvert.SerializeObject(SyncRequest)

            ' The serialized request is the only part of the multipart body, added without a part
            ' name.
            multiContent.Add(New StringContent(requestString))

            Dim accountInfo As String
            Using accountResponse As HttpResponseMessage = Await client.PostAsync(webapiurl, multiContent)
                ' The body is read whatever the HTTP status code, so an error response is passed
                ' on to deserialization like a normal one.
                accountInfo = accountResponse.Content.ReadAsStringAsync().Result
            End Using
            Dim SyncResult As SyncInvoiceResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(accountInfo)

            ' A body that deserializes to Nothing, such as a JSON null, gives the generic
            ' unknown-error result.
            If SyncResult Is Nothing Then
                Dim SyncInvoiceResult As New SyncInvoiceResult
                SyncInvoiceResult.Success = False
                SyncInvoiceResult.ErrorMessage = "Onbekende fout"
                Return SyncInvoiceResult
            ElseIf SyncResult.Success = False Then
                Dim SyncInvoiceResult As New SyncInvoiceResult
                SyncInvoiceResult.Success = False
                ' A fresh result is returned so that only the server's error message, and no
                ' partial status collection, reaches the caller.
                SyncInvoiceResult.ErrorMessage = SyncResult.ErrorMessage
                Return SyncInvoiceResult
            Else
                If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"   PROCESS INVOICE APPROVALSTATUS SYNC RESULT"))
                Dim SameUpdatingAzureAccount As String = ""
                Dim SameUpdatingAzureAccountCount As Integer = 0
                Dim SameUpdatingInvoiceGUID As String = ""
                ' With an empty collection nothing is processed and the saved sync time stays
                ' unchanged, yet the method still reports success.
                If SyncResult.InvoiceStatusCollection.Count > 0 Then
                    If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Results returned: " & SyncResult.InvoiceStatusCollection.Count))
                    ' The sort puts all rows for one invoice and account next to each other,
                    ' ordered by DbID, which the position counter below depends on.
                    For Each ApprovalStatusRow In SyncResult.InvoiceStatusCollection.OrderBy(Function(x) x.InvoiceGUID).ThenBy(Function(x) x.AzureAccountName).ThenBy(Function(x) x.DbID)
                        If Logging.IsLoggingEnabled Then
                            _logger.Info(String.Format($"      SYNC RESULT"))
                            _logger.Info(String.Format($"      AddedDate: " & ApprovalStatusRow.AddedDate))
                            _logger.Info(String.Format($"      ApprovalGUID: " & ApprovalStatusRow.ApprovalGUID))
                            _logger.Info(String.Format($"      ApprovalStatus: " & ApprovalStatusRow.ApprovalStatus))
                            _logger.Info(String.Format($"      ApproveBeforeDate: " & ApprovalStatusRow.ApproveBeforeDate))
                            _logger.Info(String.Format($"      ApproveOrder: " & ApprovalStatusRow.ApproveOrder))
                            _logger.Info(String.Format("      ApproverCommentForNextApprover: {0}", ApprovalStatusRow.ApproverCommentForNextApprover))
                            _logger.Info(String.Format("      ApproverGroup: {0}", ApprovalStatusRow.ApproverGroup))
                            _logger.Info(String.Format("      ApproverGroupOrder: {0}", ApprovalStatusRow.ApproverGroupOrder))
                            _logger.Info(String.Format("      Archived: {0}", ApprovalStatusRow.Archived))
                            _logger.Info(String.Format("      AzureAccountName: {0}", ApprovalStatusRow.AzureAccountName))
                            _logger.Info(String.Format("      Comments: {0}", ApprovalStatusRow.Comments))
                            _logger.Info(String.Format("      createdByApproverAccountName: {0}", ApprovalStatusRow.createdByApproverAccountName))
                            _logger.Info(String.Format("      CreatedByApproverComment: {0}", ApprovalStatusRow.CreatedByApproverComment))
                            _logger.Info(String.Format("      ForwardToAzureAccountName: {0}", ApprovalStatusRow.ForwardToAzureAccountName))
                            _logger.Info(String.Format($"      InvoiceGUID: " & ApprovalStatusRow.InvoiceGUID))
                            _logger.Info(String.Format($"      LastUpdated: " & ApprovalStatusRow.LastUpdated))
                            _logger.Info(String.Format($"      LockForwarding: " & ApprovalStatusRow.LockForwarding))
                            _logger.Info(String.Format($"      MinimumApprovers: " & ApprovalStatusRow.MinimumApprovers))

                        End If

                        ' Starting empty means a row without an ApprovalGUID skips the direct
                        ' lookup and falls into the Count = 0 fallback below.
                        Dim ApproveInvoiceCollectionList As New List(Of WorkflowApproveInvoice)

                        If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      ApprovalGUID: " & ApprovalStatusRow.ApprovalGUID))
                        If Not String.IsNullOrWhiteSpace(ApprovalStatusRow.ApprovalGUID) Then
                            ' When this lookup returns more than one record, the list is neither 1
                            ' nor 0 long, so neither branch below handles the row.
                            ApproveInvoiceCollectionList = (From approveinvoice In WorkflowApproveInvoice.GetApproveInvoiceByApprovalGUID(ApprovalStatusRow.ApprovalGUID) Select approveinvoice).ToList
                            If ApproveInvoiceCollectionList.Count = 1 Then
                                If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Found 1 ApproveInvoice result, UpdateApprovalStatus"))
                                Me.UpdateApprovalStatus(ApproveInvoiceCollectionList, ApprovalStatusRow, SyncResult, KingConfiguration, MessageBoxService, SplashScreenService)
                                ' The counter also moves on a direct match, so such a row uses up
                                ' a position within its invoice-and-account run.
                                If SameUpdatingAzureAccount = ApprovalStatusRow.AzureAccountName AndAlso SameUpdatingInvoiceGUID = ApprovalStatusRow.InvoiceGUID Then
                                    SameUpdatingAzureAccountCount = SameUpdatingAzureAccountCount + 1
                                Else
                                    SameUpdatingAzureAccount = ApprovalStatusRow.AzureAccountName
                                    SameUpdatingInvoiceGUID = ApprovalStatusRow.InvoiceGUID
                                    SameUpdatingAzureAccountCount = 0
                                End If

                            End If
                        End If

                        ' Reached when the row has no ApprovalGUID or the ApprovalGUID lookup
                        ' found nothing.
                        If ApproveInvoiceCollectionList.Count = 0 Then
                            If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Found 0 ApproveInvoice result, UpdateApprovalStatus"))
                            ' Fallback match by invoice GUID and account name, which can return
                            ' several local records for one approver on one invoice.
                            ApproveInvoiceCollectionList = (From approveinvoice In WorkflowApproveInvoice.GetApproveInvoicesByApproveInvoiceGUID(ApprovalStatusRow.InvoiceGUID, ApprovalStatusRow.AzureAccountName) Select approveinvoice).ToList

                            If ApproveInvoiceCollectionList.Count = 0 Then
                                If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Found 0 ApproveInvoice results, CreateNewApprovalStatus"))
                                Me.CreateNewApprovalStatus(ApprovalStatusRow, KingConfiguration, MessageBoxService, SplashScreenService)
                            Else

                                ' More than one row in the batch shares this row's ApprovalGUID,
                                ' so the local records are handed out one per row by position
                                ' instead of all updated from one row.
                                If SyncResult.InvoiceStatusCollection.Where(Function(x) x.ApprovalGUID = ApprovalStatusRow.ApprovalGUID).Count > 1 Then
                                    If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Found multiple ApproveInvoice results"))
                                    ' The counter is the row's position within a run of
                                    ' consecutive rows for the same invoice and account. It starts at 0 when
                                    ' the invoice or account changes. The branch for a direct ApprovalGUID
                                    ' match moves the same counter.
                                    If SameUpdatingAzureAccount = ApprovalStatusRow.AzureAccountName AndAlso SameUpdatingInvoiceGUID = ApprovalStatusRow.InvoiceGUID Then
                                        SameUpdatingAzureAccountCount = SameUpdatingAzureAccountCount + 1
                                    Else
                                        SameUpdatingAzureAccount = ApprovalStatusRow.AzureAccountName
                                        SameUpdatingInvoiceGUID = ApprovalStatusRow.InvoiceGUID
                                        SameUpdatingAzureAccountCount = 0
                                    End If
                                    ' Example: three rows for invoice A and account X with two
                                    ' local records. The first row resets the counter to 0 and
                                    ' updates record 0. The second gets 1 and updates record 1.
                                    ' The third gets 2, and since 2 - 1 = 1 < 2 a new record is
                                    ' created.
                                    If ApproveInvoiceCollectionList.Count - 1 < SameUpdatingAzureAccountCount Then
                                        If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      ApproveInvoiceCount < SameAzureAccountNameCount, CreateNewApprovalStatus"))
                                        'nieuwe regel toevoegen
                                        Me.CreateNewApprovalStatus(ApprovalStatusRow, KingConfiguration, MessageBoxService, SplashScreenService)
                                    Else
                                        Dim TempApproveInvoiceCollectionList As New List(Of WorkflowApproveInvoice)
                                        ' Only the record at the run position is wrapped in a
                                        ' list, because UpdateApprovalStatus takes a list and
                                        ' would otherwise update every record found.
                                        TempApproveInvoiceCollectionList.Add(ApproveInvoiceCollectionList(SameUpdatingAzureAccountCount))

                                        If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Same amount of approvers as on portal, UpdateApprovalStatus"))
                                        Me.UpdateApprovalStatus(TempApproveInvoiceCollectionList, ApprovalStatusRow, SyncResult, KingConfiguration, MessageBoxService, SplashScreenService)
                                    End If
                                Else
                                    If Logging.IsLoggingEnabled Then _logger.Info(String.Format($"      Found one ApproveInvoice results"))
                                    ' Only this row carries its ApprovalGUID in the batch, so
                                    ' every local record found for the invoice and account is
                                    ' updated from it.
                                    Me.UpdateApprovalStatus(ApproveInvoiceCollectionList, ApprovalStatusRow, SyncResult, KingConfiguration, MessageBoxService, SplashScreenService)
                                End If

                            End If
                        End If

                    Next

                    ' The sync time is saved once the whole batch is processed. The stored value
                    ' is the latest LastUpdated in the batch, as the sort order above is not by time.
                    KingConfig.SaveLastInvoicePortalSync(KingConfiguration.ID, SyncResult.InvoiceStatusCollection.Max(Function(x) x.LastUpdated))

                End If

                ' Success is returned after the loop finishes. Neither the save above nor the
                ' per-row calls change this result.
                Dim SyncInvoiceResult As New SyncInvoiceResult
                SyncInvoiceResult.Success = True
                Return SyncInvoiceResult
            End If
            End Using

        Catch ex As TaskCanceledException
            ' HttpClient reports an expired timeout as a cancelled task. Exceptions other than the
            ' two caught here, such as a JSON parse error, propagate to the caller.
            Dim res As New SyncInvoiceResult
            res.Success = False
            res.ErrorMessage = "Time-out bij maken verbinding"
            Return res

        Catch ex As HttpRequestException
            ' Raised for transport failures such as an unreachable host, not for HTTP error status
            ' codes, whose bodies are read above.
            Dim res As New SyncInvoiceResult
            res.Success = False
            res.ErrorMessage = "Verbindingsfout bij maken verbinding"
            Return res

        End Try

    End Function

End Class
