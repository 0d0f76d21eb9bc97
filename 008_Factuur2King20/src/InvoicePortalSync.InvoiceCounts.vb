' Counts invoices waiting on the web portal and saves downloaded invoice PDFs to a local folder.
' Both count methods follow the same path: get an Azure AD token, create an HttpClient carrying a
' bearer header, post a serialized SyncRequest as multipart form data, and read the DocumentCount
' from the SyncInvoiceResult that comes back. They share one set of negative return codes: -2
' means the reply did not deserialize, -3 means an empty Azure account, -4 means a timeout or HTTP
' failure, and -5 means no token was obtained. SavePDFFile writes a PDF to disk and then reports
' receipt to the portal, using a different call for UBL files and for other files.
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Enums
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.Mvvm
Imports PortalModel
Imports SELVINIA.License

Imports System.IO
Imports System.Windows
Imports DevExpress.Pdf
Imports System.Diagnostics.CodeAnalysis
Imports System.Threading.Tasks


Partial Public Class InvoicePortalSync


    ''' <summary>
    ''' Sums the uploaded-invoice counts over every portal user whose
    ''' PortalCustomerKingAdministratieCode matches. If no user matches, it returns 0. The first
    ''' user without an Azure account returns -3, and the first unsuccessful reply returns that
    ''' reply's DocumentCount, so the sum is dropped and the caller cannot tell a partial total from
    ''' a full one.
    ''' </summary>
    Public Async Function FetchGetUploadedInvoicesCountAsync(AppAzureAccount As String, AppAzurePassword As String, KingAdministratieCode As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of Integer)

        ' When the token cannot be acquired, the whole Try block is skipped and the method falls
        ' through to -5.
        Dim authResult = AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, True, False)

        If authResult IsNot Nothing Then

            ' The client is declared outside Try so that Finally can dispose it even if the
            ' constructor or a request throws.
            Dim newHttpClient As HttpClient = Nothing
            Dim requestUri As Uri

            Try
                newHttpClient = New HttpClient()
                newHttpClient.Timeout = HttpClientTimeout

                newHttpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(authResult.AccessTokenType, authResult.AccessToken)

                requestUri = New Uri(WebAPIUri, "api/InvoicesUploaded/CountInvoicesUploaded")

                Dim totalCount As Integer = 0

                ' One client and token serve every user, and the requests go out one after
                ' another, each awaited before the next starts.
                For Each portalUser As User In From u In User.GetUsers() Where u.PortalCustomerKingAdministratieCode = KingAdministratieCode

                    If Not String.IsNullOrWhiteSpace(portalUser.AzureADAccount) Then

                        'Get User invoices
                        Dim request As New SyncRequest With {.AzureAccountID = portalUser.AzureADAccount, .SELVINIAVersion = SELVINIAVersionNumber}

                        Dim serializedString As String = JsonConvert.SerializeObject(request)

                        Dim jsonString As String

                        Using formData As New MultipartFormDataContent()
                            formData.Add(New StringContent(serializedString))

                            Using r1 As HttpResponseMessage = Await newHttpClient.PostAsync(requestUri, formData)
                                ' The body is read with a blocking Result call inside the Using,
                                ' so the read finishes before the response is disposed.
                                jsonString = r1.Content.ReadAsStringAsync().Result
                            End Using
                        End Using
                        Dim syncResult As SyncInvoiceResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(jsonString)

                        If syncResult IsNot Nothing Then

                            If syncResult.Success Then
                                ' Example: two matching users whose replies report 3 and 5
                                ' documents give a return value of 8.
                                totalCount += syncResult.DocumentCount
                            Else
                                Return syncResult.DocumentCount
                            End If

                        Else
                            Return -2
                        End If

                    Else
                        Return -3
                    End If

                Next

                Return totalCount

            Catch ex1 As System.Threading.Tasks.TaskCanceledException
                ' A TaskCanceledException is what HttpClient raises when HttpClientTimeout is
                ' exceeded, so a timeout and a network failure share the code -4.
                Return -4
            Catch ex2 As System.Net.Http.HttpRequestException
                Return -4
            Finally
                If newHttpClient IsNot Nothing Then newHttpClient.Dispose()
            End Try

        End If

        Return -5

    End Function

    Public Async Function GetGo2UBLInvoicesCountAsync(Go2UBLAzureAccount As String, Go2UBLAzurePassword As String, KingAdministratieCode As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of Integer)

        ' Forwards its arguments unchanged to FetchGetGo2UBLInvoicesCountAsync.
        Return Await FetchGetGo2UBLInvoicesCountAsync(Go2UBLAzureAccount, Go2UBLAzurePassword, KingAdministratieCode, MessageBoxService, SplashScreenService)

    End Function

    ''' <summary>
    ''' Counts invoices for a single Go2UBL account rather than for each user. Unlike the method
    ''' above, an unsuccessful reply gives 0 instead of the reply's own count. The call to
    ''' AcquireAzureADToken differs from the first method only in its last flag.
    ''' </summary>
    Public Async Function FetchGetGo2UBLInvoicesCountAsync(Go2UBLAzureAccount As String, Go2UBLAzurePassword As String, KingAdministratieCode As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of Integer)

        Dim authResult = AcquireAzureADToken(Go2UBLAzureAccount, Go2UBLAzurePassword, MessageBoxService, SplashScreenService, True, True)

        If authResult IsNot Nothing Then

            Dim newHttpClient As HttpClient = Nothing
            Dim requestUri As Uri

            Try
                newHttpClient = New HttpClient()
                newHttpClient.Timeout = HttpClientTimeout

                newHttpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(authResult.AccessTokenType, authResult.AccessToken)

                requestUri = New Uri(WebAPIUri, "api/InvoicesUBLWebservices/CountGo2UBLInvoices")

                ' The token is already acquired and the client already built before the
                ' empty-account check, so -3 still costs a token request.
                If Not String.IsNullOrWhiteSpace(Go2UBLAzureAccount) Then

                    'Get User invoices
                    Dim request As New SyncRequest With {.AzureAccountID = Go2UBLAzureAccount, .SELVINIAVersion = SELVINIAVersionNumber}

                    Dim serializedString As String = JsonConvert.SerializeObject(request)

                    Dim jsonString As String

                    Using formData As New MultipartFormDataContent()
                        formData.Add(New StringContent(serializedString))

                        Using r1 As HttpResponseMessage = Await newHttpClient.PostAsync(requestUri, formData)
                            jsonString = r1.Content.ReadAsStringAsync().Result
                        End Using
                    End Using
                    Dim syncResult As SyncInvoiceResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(jsonString)

                    If syncResult IsNot Nothing Then

                        If syncResult.Success Then
                            Return syncResult.DocumentCount
                        Else
                            Return 0
                        End If

                    Else
                        Return -2
                    End If

                Else
                    Return -3
                End If

            Catch ex1 As System.Threading.Tasks.TaskCanceledException
                Return -4
            Catch ex2 As System.Net.Http.HttpRequestException
                Return -4
            Finally
                If newHttpClient IsNot Nothing Then newHttpClient.Dispose()
            End Try

        End If

        Return -5

    End Function

    ''' <summary>
    ''' Buffers the incoming stream, checks the target folder, loads the PDF and saves it under
    ''' SavePDFLocation followed by the file name. The path is plain concatenation, so
    ''' SavePDFLocation must end with a path separator. After saving, the portal is told the invoice
    ''' was received, and that call's result becomes the method's result.
    ''' </summary>
    Private Async Function SavePDFFile(pdf As Stream,
                                       uniquefilename As String,
                                       SavePDFLocation As String,
                                       InvoiceGUID As String,
                                       MessageBoxService As IMessageBoxService,
                                       SplashScreenService As ISplashScreenService,
                                       AppAzureAccount As String,
                                       AppAzurePassword As String,
                                       InvoiceType As Integer) As Task(Of Boolean)

        Using pdfms As New MemoryStream

            ' Copying into memory and rewinding means the processor reads from position 0,
            ' whatever state the caller left the source stream in.
            pdf.CopyTo(pdfms)
            pdfms.Position = 0

            Try

                Dim kingConfiguration As New LoadKingConfiguration(MessageBoxService, SplashScreenService)

                ' A missing directory returns False without notifying the portal.
                If Not kingConfiguration.CheckIfDirectoryExists(SavePDFLocation, False) Then
                    Return False
                End If

                Using p As New PdfDocumentProcessor()

                    p.LoadDocument(pdfms)

                    If InvoiceType <> FileTypeEnum.FileTypeUBL Then

                        ' For non-UBL files a name collision is resolved by renaming. Spaces
                        ' become underscores and a ddMMyyyyHHmmss_ prefix is added, so an existing
                        ' "a b.pdf" becomes "ddMMyyyyHHmmss_a_b.pdf". If that name exists too, the
                        ' loop adds a further prefix to the already-prefixed name.
                        While File.Exists(String.Format("{0}{1}", SavePDFLocation, uniquefilename))
                            uniquefilename = Date.Now.ToString("ddMMyyyyHHmmss_") & uniquefilename.Replace(" ", "_")
                        End While

                    End If

                    If InvoiceType = FileTypeEnum.FileTypeUBL Then

                        ' UBL files are never renamed; an existing file stops processing, and the
                        ' portal is not notified.
                        If File.Exists(String.Format("{0}{1}", SavePDFLocation, uniquefilename)) Then

                            ' The splash screen is hidden first so the error box is not covered by
                            ' it.
                            SplashScreenService.HideSplashScreen()

                            MessageBoxService.Show($"PDF bestand ""{uniquefilename}"" bestaat al.",
                                                   "PDF bestand verwerken mislukt",
                                                   MessageBoxButton.OK,
                                                   MessageBoxImage.Error)

                            Return False

                        End If

                    End If

                    ' Saving from the processor writes its loaded document rather than copying the
                    ' original stream's bytes.
                    p.SaveDocument(String.Format("{0}{1}", SavePDFLocation, uniquefilename))

                End Using

                'File has been saved, update portal

                If InvoiceType <> FileTypeEnum.FileTypeUBL Then
                    ' The portal is only notified after SaveDocument succeeds, so a failed save
                    ' never marks the invoice as received.
                    Dim SendCustomerInvoiceReceivedResult As Boolean = Await SendCustomerInvoiceReceivedAsync(AppAzureAccount, AppAzurePassword, InvoiceGUID, MessageBoxService, SplashScreenService)
                    Return SendCustomerInvoiceReceivedResult
                ElseIf InvoiceType = FileTypeEnum.FileTypeUBL Then

                    ' The "PDF" argument tells the UBL receipt call which kind of file was saved.
                    Dim SendUBLInvoiceReceivedResult As Boolean = Await SendUBLInvoiceReceivedAsync(AppAzureAccount, AppAzurePassword, InvoiceGUID, "PDF", MessageBoxService, SplashScreenService)
                    Return SendUBLInvoiceReceivedResult

                End If

            Catch ex As Exception
                ' Any exception is caught here, including those from loading, saving or the portal
                ' notification calls; it is shown to the user and turned into False.
                SplashScreenService.HideSplashScreen()

                MessageBoxService.Show($"Onbekende fout bij het verwerken van het factuurbestand ""{uniquefilename}"".{Environment.NewLine}De foutmelding is: {ex.Message}.",
                                       "Factuurbestand verwerken mislukt",
                                       MessageBoxButton.OK,
                                       MessageBoxImage.Error)
                Return False
            End Try

        End Using

        Return False

    End Function
End Class
