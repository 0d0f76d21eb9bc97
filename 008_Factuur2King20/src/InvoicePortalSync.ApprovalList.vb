' Sends an invoice's approval list to a web API, and passes customer-invoice retrieval on to
' another routine. The upload gets an Azure AD token and maps each workflow approval record to a
' PortalApprover. It then wraps the list in an UpdateApprovalList, serializes it to JSON and posts
' it as multipart form data. The server's reply is returned as a SyncInvoiceResult. Bad
' credentials, an empty reply, a timeout and connection errors all come back as a failed
' SyncInvoiceResult rather than an exception.
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports PortalModel
Imports Newtonsoft.Json

Partial Public Class InvoicePortalSync

    Public Async Function SetInvoiceApprovalStatusAsync(AppAzureAccount As String, AppAzurePassword As String, workflowapproveinvoicelist As List(Of SELVINIA.Common.Model.WorkflowApproveInvoice), InvoiceGUID As String, MessageBoxService As DevExpress.Mvvm.IMessageBoxService, SplashScreenService As DevExpress.Mvvm.ISplashScreenService) As Task(Of SyncInvoiceResult)

        Dim result As AuthenticationResult = Me.AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)

        ' A missing token is treated as bad credentials, and the method returns before any network
        ' call is made.
        If result Is Nothing Then
            Dim tmpresult = New SyncInvoiceResult
            tmpresult.Success = False
            tmpresult.ErrorMessage = "Gebruikersnaam en/of wachtwoord onjuist"
            Return tmpresult
        End If

        Dim syncInvoiceResult = New SyncInvoiceResult()

        Try

            ' A request that runs past HttpClientTimeout ends in the TaskCanceledException handled
            ' below.
            Using httpClient As HttpClient = New HttpClient() With {
                                        .Timeout = HttpClientTimeout
                                    }

                ' The header scheme comes from the token's own type, so the token is sent exactly
                ' as it was issued.
                httpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(result.AccessTokenType, result.AccessToken)

                ' The relative path is resolved against the WebAPIUri base under normal Uri rules,
                ' so that base needs a trailing slash to keep its last segment.
                Dim webApiUri = New Uri(Me.WebAPIUri, "api/invoices/UpdateApprovalList")

                Dim updateApprovalListData = New UpdateApprovalList()

                Using formData As MultipartFormDataContent = New MultipartFormDataContent

                    Dim approves = New List(Of PortalApprover)

                    ' An empty list is still posted, which sends an empty ApprovalList for the
                    ' invoice.
                    For Each approve In workflowapproveinvoicelist

                        Dim approver = New PortalApprover

                        ' Only the date is kept here, while AddedDate and LastUpdated below keep
                        ' milliseconds and carry no time zone offset.
                        approver.ApproveBeforeDate = approve.ApproveBeforeDate.ToString("yyyy-MM-dd")
                        approver.AzureAccountName = approve.ApproverGUID
                        approver.Name = approve.ApproverName
                        approver.EmailAddress = approve.ApproverEmail
                        approver.ApproveOrder = approve.ApproveOrder
                        approver.ApproveGroup = approve.ApproverGroup
                        approver.ApproveGroupOrder = approve.ApproverGroupOrder
                        approver.MinimumApprovers = approve.MinimumApprovers
                        approver.ApprovalGUID = approve.PortalApprovalGUID
                        approver.Archived = approve.Archived
                        approver.AddedDate = approve.AddedDate.ToString("yyyy-MM-ddTHH:mm:ss.fff")
                        approver.LastUpdated = approve.LastUpdated.ToString("yyyy-MM-ddTHH:mm:ss.fff")
                        ' Every approver gets the invoice GUID passed to this method, not a value
                        ' read from the workflow record.
                        approver.InvoiceGUID = InvoiceGUID
                        approver.Comments = approve.Comments
                        approver.SELVINIAApproveInvoiceID = approve.ID
                        ' The enum is sent as its numeric value in text, so a status whose value
                        ' is 2 becomes "2".
                        approver.ApprovalStatus = CInt(approve.ApprovalStatus).ToString
                        approves.Add(approver)

                    Next

                    updateApprovalListData.ApprovalList = approves
                    updateApprovalListData.AzureAccountID = AppAzureAccount
                    updateApprovalListData.InvoiceGUID = InvoiceGUID
                    updateApprovalListData.SELVINIAVersion = SELVINIAVersionNumber

                    Dim json As String = JsonConvert.SerializeObject(updateApprovalListData)

                    ' The whole payload travels as a single unnamed string part of the multipart
                    ' body.
                    formData.Add(New StringContent(json))

                    Dim httpResponseMessage As HttpResponseMessage = Await httpClient.PostAsync(webApiUri, formData)
                    ' The body is read whatever the HTTP status, so error responses are parsed the
                    ' same way as success responses.
                    Dim value = httpResponseMessage.Content.ReadAsStringAsync().Result
                    Dim uploadResult As SyncInvoiceResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(value)

                    ' Deserialization gives Nothing when the body is empty or the JSON literal
                    ' null, and that case is reported as an unknown error.
                    If uploadResult IsNot Nothing Then
                        Return uploadResult
                    Else
                        Dim tmpresult As SyncInvoiceResult = New SyncInvoiceResult
                        tmpresult.Success = False
                        tmpresult.ErrorMessage = "Onbekende fout"
                        Return tmpresult
                    End If

                End Using

            End Using

        Catch e As TaskCanceledException
            Dim tmpresult As SyncInvoiceResult = New SyncInvoiceResult
            tmpresult.Success = False
            tmpresult.ErrorMessage = "Time-out bij maken verbinding"
            Return tmpresult
        Catch e As HttpRequestException
            ' Exceptions other than these two, such as malformed JSON in the reply, are not caught
            ' here and reach the caller.
            Dim tmpresult As SyncInvoiceResult = New SyncInvoiceResult
            tmpresult.Success = False
            tmpresult.ErrorMessage = "Verbindingsfout bij maken verbinding"
            Return tmpresult
        End Try

    End Function

    Public Async Function GetCustomerInvoicesAsync(AppAzureAccount As String, AppAzurePassword As String, SavePDFLocation As String, KingAdministratieCode As String, InvoiceType As Integer, MessageBoxService As DevExpress.Mvvm.IMessageBoxService, SplashScreenService As DevExpress.Mvvm.ISplashScreenService) As Task(Of SyncInvoiceResult)

        ' All arguments are passed through unchanged, and the fetched result is returned as is.
        Dim result = Await FetchCustomerInvoicesAsync(AppAzureAccount, AppAzurePassword, SavePDFLocation, KingAdministratieCode, InvoiceType, MessageBoxService, SplashScreenService)

        Return result

    End Function

End Class
