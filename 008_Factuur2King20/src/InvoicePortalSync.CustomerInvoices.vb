Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Threading
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Core
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports Newtonsoft.Json
Imports PortalModel

Partial Public Class InvoicePortalSync

#Region " Main Methods "

    ''' <summary>
    ''' Downloads the documents that portal customers of one administration uploaded, and saves each
    ''' one through the handler for InvoiceType (1 and 2 go to SavePDFFile, 3 to
    ''' SaveInternetBankingFile). Success is False when no token is obtained, a user lacks an
    ''' account, a save fails, or the connection times out or fails.
    ''' </summary>
    Public Async Function FetchCustomerInvoicesAsync(AppAzureAccount As String, AppAzurePassword As String, SavePDFLocation As String, KingAdministratieCode As String, InvoiceType As Integer, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of PortalModel.SyncInvoiceResult)

        ' A Nothing token skips everything and falls through to the failure result at the end.
        Dim TokenResult = AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)

        If TokenResult IsNot Nothing Then

            Try

                ' The Timeout turns a slow request into TaskCanceledException, caught below. The
                ' Using disposes the client on every Return inside the loop as well.
                Using applicationHttpClient = New HttpClient() With {.Timeout = HttpClientTimeout}

                'Prepare application (=website) client authentication to API
                applicationHttpClient.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue(TokenResult.AccessTokenType, TokenResult.AccessToken)

                'Prepare API call arguments
                Dim applicationUri As New Uri(WebAPIUri, "api/InvoicesUploaded/DownloadInvoicesUploaded")

                ' Only users flagged as PortalCustomer are asked here, while the count in
                ' FetchGetUploadedInvoicesCountAsync takes every user with this administration
                ' code.
                For Each User In SELVINIA.Common.Model.User.GetUsers.Where(Function(x) x.PortalCustomer = True AndAlso x.PortalCustomerKingAdministratieCode = KingAdministratieCode)

                    ' The first matching user without a portal account ends the whole fetch with a
                    ' failure, so later users are not asked.
                    If Not String.IsNullOrWhiteSpace(User.AzureADAccount) Then

                        'Create the web component request class
                        Dim InvoicesView = New PortalModel.SyncRequest With {.AzureAccountID = User.AzureADAccount, .InvoiceType = InvoiceType, .SELVINIAVersion = SELVINIAVersionNumber}

                        'Serialize the object
                        Dim InvoicesViewString As String = JsonConvert.SerializeObject(InvoicesView)

                        'Create a multipart formaat POST
                        Dim multipartContent = New System.Net.Http.MultipartFormDataContent()
                        ' The request JSON goes as a single unnamed string part, the same form the
                        ' other portal calls use.
                        multipartContent.Add(New StringContent(InvoicesViewString))

                        'Channel invoices
                        Dim applicationResponse = Await applicationHttpClient.PostAsync(applicationUri, multipartContent)

                        ' A non-success status code moves on to the next user without a message.
                        ' If no user gets a successful reply, the method ends in the failure
                        ' result at the end.
                        If applicationResponse.IsSuccessStatusCode Then

                            'Read the multipart content, which are invoices in original file format
                            Dim filesContents As MultipartMemoryStreamProvider = Await applicationResponse.Content.ReadAsMultipartAsync()

                            ' These hold one pending document between parts. A PDF or zip part
                            ' sets them, and the JSON part that follows supplies its GUID and name
                            ' and triggers the save.
                            Dim originalFileName As String = Nothing
                            Dim originalStream As Stream = Nothing
                            ' Counts only documents whose handler returned True. It starts at zero
                            ' for each user's reply.
                            Dim DocumentsSaved As Integer = 0

                            For Each Content In filesContents.Contents

                                ' Any part that is not PDF or zip is read as the JSON description
                                ' of the document part before it.
                                If Content.Headers.ContentType.MediaType = System.Net.Http.Headers.MediaTypeHeaderValue.Parse("application/pdf").ToString Or Content.Headers.ContentType.MediaType = System.Net.Http.Headers.MediaTypeHeaderValue.Parse("application/zip").ToString Then

                                    Dim InvoiceStream = Await Content.ReadAsStreamAsync()
                                    originalStream = InvoiceStream
                                    ' This disposition name is only provisional, because the JSON
                                    ' part replaces it with OriginalName before saving.
                                    originalFileName = Content.Headers.ContentDisposition.FileName

                                Else

                                    'Zie of er een mail contact object verstuurd is dat afkomstig is van de verzender
                                    Dim strJsonInvoiccUploaded As String = Await Content.ReadAsStringAsync
                                    ' A JSON part that arrives with no pending document is read
                                    ' and then ignored.
                                    Dim ContactFromPortal As InvoiceUploaded = JsonConvert.DeserializeObject(Of InvoiceUploaded)(strJsonInvoiccUploaded)

                                    If originalStream IsNot Nothing Then

                                        ' The portal's OriginalName becomes the file name that
                                        ' SavePDFFile makes unique, so it overrides the
                                        ' disposition name.
                                        originalFileName = ContactFromPortal.OriginalName
                                        Dim strPortalInvoiceGUID = ContactFromPortal.InvoiceGUID

                                        ' The splash screen is shown again for each document,
                                        ' because the save handlers hide it before showing their
                                        ' messages.
                                        SplashScreenService.ShowSplashScreen()

                                        ' Only types 1, 2 and 3 are handled. For any other
                                        ' InvoiceType the pending document is cleared below
                                        ' without being saved or counted.
                                        If InvoiceType = 1 Then

                                            SplashScreenService.SetSplashScreenState($"Verwerken inkoopfactuur {originalFileName}")
                                            Dim blnResult As Boolean = Await SavePDFFile(originalStream, originalFileName, SavePDFLocation, strPortalInvoiceGUID, MessageBoxService, SplashScreenService, AppAzureAccount, AppAzurePassword, InvoiceType)
                                            ' One failed save stops the whole fetch. Files saved
                                            ' before it stay on disk, but their count is not
                                            ' returned.
                                            If blnResult = False Then Return New SyncInvoiceResult With {.Success = False}

                                            DocumentsSaved += 1

                                        ElseIf InvoiceType = 2 Then

                                            SplashScreenService.SetSplashScreenState($"Verwerken verkoopfactuur {originalFileName}")
                                            Dim blnResult As Boolean = Await SavePDFFile(originalStream, originalFileName, SavePDFLocation, strPortalInvoiceGUID, MessageBoxService, SplashScreenService, AppAzureAccount, AppAzurePassword, InvoiceType)
                                            If blnResult = False Then Return New SyncInvoiceResult With {.Success = False}

                                            DocumentsSaved += 1

                                        ElseIf InvoiceType = 3 Then

                                            SplashScreenService.SetSplashScreenState($"Verwerken internetbankieren bestand {originalFileName}")
                                            Dim blnResult As Boolean = Await SaveInternetBankingFile(originalStream, originalFileName, SavePDFLocation, strPortalInvoiceGUID, MessageBoxService, SplashScreenService, AppAzureAccount, AppAzurePassword)
                                            If blnResult = False Then Return New SyncInvoiceResult With {.Success = False}

                                            DocumentsSaved += 1

                                        End If

                                        ' Clearing the pair makes sure a later JSON part cannot
                                        ' save the same stream a second time.
                                        originalFileName = Nothing
                                        originalStream = Nothing

                                    End If

                                End If

                            Next

                            ' Returning here means the result, and DocumentCount, cover only the
                            ' first user whose request succeeded.
                            Return New SyncInvoiceResult With {.Success = True, .DocumentCount = DocumentsSaved}

                        End If

                    Else

                        ' The splash screen is hidden first so the error message is not covered.
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"De klant ""{User.UserName}"" is gekoppeld aan deze administratie, maar er is geen factuurportal account ingevuld.{Environment.NewLine}Hierdoor kunnen er geen door de klant verzonden facturen worden opgehaald.{Environment.NewLine}{Environment.NewLine}Voeg een factuurportal account toe in de gebruikersconfiguratie en probeer het opnieuw.",
                                               "Geen factuurportal account gekoppeld", MessageButton.OK, MessageIcon.Error)

                        Return New SyncInvoiceResult With {.Success = False}

                    End If

                Next
                End Using

            Catch ex As TaskCanceledException

                ' A timeout gets the same message and caption as a connection failure.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.ShowMessage($"De taak voor het ophalen van klantfacturen kan niet worden voltooid.{Environment.NewLine}{Environment.NewLine}" &
                                              $"Probeer het nog een keer of neem contact op met de King helpdesk.",
                                              "Time-out bij communicatie factuurportal", MessageButton.OK, MessageIcon.Error)
                Return New SyncInvoiceResult With {.Success = False}

            Catch ex As HttpRequestException

                ' HttpRequestException covers failures such as an unreachable portal. It is shown
                ' under the same time-out caption.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.ShowMessage($"De taak voor het ophalen van klantfacturen kan niet worden voltooid.{Environment.NewLine}{Environment.NewLine}" &
                                              $"Probeer het nog een keer of neem contact op met de King helpdesk.",
                                              "Time-out bij communicatie factuurportal", MessageButton.OK, MessageIcon.Error)

                Return New SyncInvoiceResult With {.Success = False}

            End Try

        End If

        ' Reached when no token was obtained, or when no user returned a successful reply.
        Return New SyncInvoiceResult With {.Success = False}

    End Function

    ''' <summary>
    ''' Passes the uploaded count through unchanged, so callers also receive its negative status
    ''' codes (-2 to -5) instead of a count.
    ''' </summary>
    Public Async Function GetUploadedInvoicesCountAsync(AppAzureAccount As String, AppAzurePassword As String, KingAdministratieCode As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of Integer)

        Dim UploadedInvoices As Integer = Await FetchGetUploadedInvoicesCountAsync(AppAzureAccount, AppAzurePassword, KingAdministratieCode, MessageBoxService, SplashScreenService)

        Return UploadedInvoices

    End Function

#End Region

End Class
