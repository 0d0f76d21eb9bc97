' Sends one approval-status change for an invoice to the portal web API and returns the outcome as
' a SyncInvoiceResult. It first gets an Azure AD token through AcquireAzureADToken. It then posts
' the serialized UpdateApprovalStatus as a multipart form part, with an authorization header built
' from that token. When the reply body deserializes, the server's own result is returned; a
' missing token, an unreadable reply, a timeout or a connection error each map to a fixed Dutch
' error message.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports PortalModel
Imports Newtonsoft.Json
Imports DevExpress.Mvvm

Partial Public Class InvoicePortalSync

    Public Async Function UpdateApprovalStatusAsync(ByVal AppAzureAccount As String, ByVal AppAzurePassword As String, ByVal ApprovalGUID As String, ByVal ApprovalStatus As Integer, ByVal InvoiceGUID As String, ByVal AzureAccountName As String, ByVal MessageBoxService As IMessageBoxService, ByVal SplashScreenService As ISplashScreenService) As Task(Of SyncInvoiceResult)

        ' The two False flags are passed through unchanged. A Nothing result is treated as wrong
        ' credentials, and the API is never contacted in that case.
        Dim AuthResult As AuthenticationResult = AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)

        If AuthResult Is Nothing Then
            '-- Fout: terugmelden dat ophalen auth-token niet is gelukt
            Dim ReturnResult = New SyncInvoiceResult
            ReturnResult.Success = False
            ReturnResult.ErrorMessage = "Gebruikersnaam en/of wachtwoord onjuist"
            Return ReturnResult

        End If


        Dim SyncInvoiceResult = New SyncInvoiceResult


        Try
            Using httpClient As New HttpClient
            ' When this timeout elapses, PostAsync throws TaskCanceledException, which the inner
            ' Catch handles.
            httpClient.Timeout = HttpClientTimeout
            httpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(
                AuthResult.AccessTokenType, AuthResult.AccessToken)

            ' The relative path is resolved against WebAPIUri, so the base must end with a slash
            ' for the path to be appended rather than replace its last segment.
            Dim url = New Uri(WebAPIUri, "api/invoices/setapprovalstatus")

            '-- JSON data aanmaken met JSON.NET
            Using reqContent As New MultipartFormDataContent

            Dim updatesApprovalStatus = New UpdateApprovalStatus
            updatesApprovalStatus.AzureAccountID = AppAzureAccount
            updatesApprovalStatus.ApprovalGUID = ApprovalGUID
            updatesApprovalStatus.ApprovalStatus = ApprovalStatus
            updatesApprovalStatus.InvoiceGUID = InvoiceGUID
            updatesApprovalStatus.AzureAccountName = AzureAccountName
            updatesApprovalStatus.SELVINIAVersion = SELVINIAVersionNumber

            Dim jsonData As String = JsonConvert.SerializeObject(updatesApprovalStatus)
            ' The JSON is sent as a single unnamed string part of the multipart body, not as an
            ' application/json request body.
            reqContent.Add(New StringContent(jsonData))

            Try
                Dim HttpResponseMessage As HttpResponseMessage

                HttpResponseMessage = Await httpClient.PostAsync(url, reqContent)
                Using HttpResponseMessage

                ' The body is read whatever the status code is, so an error reply that carries
                ' SyncInvoiceResult JSON is passed straight back to the caller.
                Dim HttpRespons = HttpResponseMessage.Content.ReadAsStringAsync().Result

                Dim invoiceUploadResult As SyncInvoiceResult

                ' An empty body, or one that is not JSON, is reported as an unknown error.
                Try
                    invoiceUploadResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(HttpRespons)
                Catch ex As JsonException
                End Try

                ' A literal JSON null body also deserializes to Nothing and ends up in the Else
                ' branch.
                If Not invoiceUploadResult Is Nothing Then
                    Return invoiceUploadResult
                Else

                    Dim ReturnResult = New SyncInvoiceResult
                    ReturnResult.Success = False
                    ReturnResult.ErrorMessage = "Onbekende fout"
                    Return ReturnResult

                End If
                End Using


            Catch ex As TaskCanceledException

                Dim ReturnResult = New SyncInvoiceResult
                ReturnResult.Success = False
                ReturnResult.ErrorMessage = "Time-out bij maken verbinding"
                Return ReturnResult

            End Try
            End Using
            End Using

        Catch ex As HttpRequestException

            ' Connection failures raised by PostAsync, such as DNS errors or refused connections,
            ' reach this outer Catch after the Using blocks have disposed the client and the
            ' content.
            Dim ReturnResult = New SyncInvoiceResult
            ReturnResult.Success = False
            ReturnResult.ErrorMessage = "Verbindingsfout bij maken verbinding"
            Return ReturnResult

        End Try

    End Function

End Class
