' Downloads the invoices waiting for a go2UBL account from the portal web API and stores each file
' through SavePDFFile or SaveUBLFile. GetGo2UBLInvoicesAsync only forwards to
' FetchGo2UBLInvoicesAsync. That method first gets an Azure AD token, then posts a JSON sync
' request and reads the reply as a multipart body. In that body each PDF or XML file part must
' come before the JSON part that describes it, because the loop holds the last file stream until
' its metadata arrives. Failures come back as a SyncInvoiceResult with Success False, and only
' TaskCanceledException and HttpRequestException are caught.
Imports SELVINIA.Common
Imports System.Security.Cryptography
Imports System.Net
Imports System.Threading.Tasks
Imports System.Net.Http
Imports DevExpress.Mvvm

Partial Public Class InvoicePortalSync
    ''' <summary>
    ''' Callers get exactly what FetchGo2UBLInvoicesAsync returns.
    ''' </summary>
    Public Async Function GetGo2UBLInvoicesAsync(ByVal Go2UBLAzureAccount As String, Go2UBLAzurePassword As String, SaveUBLLocation As String, KingAdministratieCode As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of PortalModel.SyncInvoiceResult)
        Dim result = Await FetchGo2UBLInvoicesAsync(Go2UBLAzureAccount, Go2UBLAzurePassword, SaveUBLLocation, KingAdministratieCode, MessageBoxService, SplashScreenService)
        Return result
    End Function
    Public Async Function FetchGo2UBLInvoicesAsync(ByVal Go2UBLAzureAccount As String, Go2UBLAzurePassword As String, SaveUBLLocation As String, KingAdministratieCode As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of PortalModel.SyncInvoiceResult)
        ' A Nothing token skips all HTTP work and falls through to the wrong-credentials result at
        ' the end of the method.
        Dim authenticationResult = AcquireAzureADToken(Go2UBLAzureAccount, Go2UBLAzurePassword, MessageBoxService, SplashScreenService, False, True)
        If Not IsNothing(authenticationResult) Then
            Try
                Using client = New HttpClient()
                ' HttpClientTimeout bounds each request, and when it runs out the call throws the
                ' TaskCanceledException that is caught below.
                client.Timeout = HttpClientTimeout
                client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue(authenticationResult.AccessTokenType, authenticationResult.AccessToken)
                Dim requestUri = New Uri(WebAPIUri, "api/InvoicesUBLWebservices/DownloadUBLInvoices")
                ' This is checked only after a token was acquired, and an empty account gives the
                ' "account name not filled" result.
                If Not String.IsNullOrWhiteSpace(Go2UBLAzureAccount) Then
                    Dim syncRequest = New PortalModel.SyncRequest With {.AzureAccountID = Go2UBLAzureAccount, .PostedBy = "GO2UBL", .SELVINIAVersion = SELVINIAVersionNumber}

                    Dim contentString = Newtonsoft.Json.JsonConvert.SerializeObject(syncRequest)
                    Dim multiPart = New MultipartFormDataContent()
                    ' The serialized request is sent as the single, unnamed part of a multipart
                    ' form.
                    multiPart.Add(New StringContent(contentString))
                    Using message = Await client.PostAsync(requestUri, multiPart)
                    ' The body is read as text first, blocking on Result, so the error branch
                    ' below can deserialize it, while the success branch reads the same content
                    ' again as multipart.
                    Dim result = message.Content.ReadAsStringAsync().Result
                    If message.IsSuccessStatusCode Then
                        Dim provider = Await message.Content.ReadAsMultipartAsync()
                        Dim FileName As String = Nothing
                        Dim fileStream As Object = Nothing
                        Dim DocumentCount As Int32 = 0
                        Dim strGUID As String = ""
                        Dim strCheckGUID As String = ""
                        Dim strDatePrefix As String = ""

                        'Get All files
                        For Each webserviceContent In provider.Contents
                            ' Only the media type is compared, so header parameters such as
                            ' charset do not stop a part from counting as a file. A second file
                            ' part that arrives before any metadata replaces the first.
                            If webserviceContent.Headers.ContentType.MediaType = Headers.MediaTypeHeaderValue.Parse("application/pdf").ToString Or
                            webserviceContent.Headers.ContentType.MediaType = Headers.MediaTypeHeaderValue.Parse("application/xml").ToString Then
                                fileStream = Await webserviceContent.ReadAsStreamAsync()
                                FileName = webserviceContent.Headers.ContentDisposition.FileName
                            Else
                                Dim strJson As String
                                strJson = Await webserviceContent.ReadAsStringAsync()
                                ' Any part that is not a PDF or XML file is taken as the metadata
                                ' of the file part just before it.
                                Dim UBLWebserviceInvoice = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PortalModel.UBLWebserviceInvoice)(strJson)
                                ' Metadata with no pending file is ignored.
                                If Not fileStream Is Nothing Then
                                    ' The saved name comes from the metadata's OriginalName, not
                                    ' from the Content-Disposition name read above, and loses any
                                    ' folder path.
                                    FileName = GetPortalLeafFileName(UBLWebserviceInvoice.OriginalName)
                                    Dim InvoiceGUID = UBLWebserviceInvoice.InvoiceGUID
                                    SplashScreenService.ShowSplashScreen()
                                    If UBLWebserviceInvoice.FileType = "PDF" Then
                                        SplashScreenService.SetSplashScreenState($"Downloaden PDF bestand {FileName}")
                                        ' Consecutive parts with the same InvoiceGUID reuse the
                                        ' prefix, so a PDF and its XML share one timestamp, while
                                        ' a new GUID gets a fresh stamp. For example, a.pdf
                                        ' becomes 14 digits, an underscore, then a.pdf.
                                        If strCheckGUID = InvoiceGUID Then
                                            strDatePrefix = strDatePrefix
                                        Else
                                            strDatePrefix = DateTime.Now.ToString("ddMMyyyyHHmmss_")
                                        End If
                                        Dim newFileName = strDatePrefix + FileName
                                        Dim result_savePDFFile As Boolean = Await SavePDFFile(CType(fileStream, IO.Stream), newFileName, SaveUBLLocation, InvoiceGUID, MessageBoxService, SplashScreenService, Go2UBLAzureAccount, Go2UBLAzurePassword, 4)
                                        ' A failed save stops the whole sync at once, with Success
                                        ' False and no ErrorMessage, and files saved earlier in
                                        ' the loop are not undone here.
                                        If Not result_savePDFFile Then
                                            Dim SyncResult = New PortalModel.SyncInvoiceResult
                                            SyncResult.Success = False
                                            Return SyncResult
                                        End If
                                        strCheckGUID = InvoiceGUID
                                    ElseIf UBLWebserviceInvoice.FileType = "XML" Then
                                        SplashScreenService.SetSplashScreenState($"Downloaden UBL bestand {FileName}")
                                        If strCheckGUID = InvoiceGUID Then
                                            strDatePrefix = strDatePrefix
                                        Else
                                            strDatePrefix = DateTime.Now.ToString("ddMMyyyyHHmmss_")
                                        End If
                                        Dim newFileName = strDatePrefix + FileName
                                        Dim result_saveUBLFile As Boolean = Await SaveUBLFile(CType(fileStream, IO.Stream), newFileName, SaveUBLLocation, InvoiceGUID, MessageBoxService, SplashScreenService, Go2UBLAzureAccount, Go2UBLAzurePassword)
                                        If Not result_saveUBLFile Then
                                            Dim SyncResult = New PortalModel.SyncInvoiceResult
                                            SyncResult.Success = False
                                            Return SyncResult
                                        End If
                                        strCheckGUID = InvoiceGUID
                                        ' Only XML files add to DocumentCount, so PDFs are saved
                                        ' but not counted.
                                        DocumentCount = DocumentCount + 1
                                    End If
                                    ' Clearing both values makes the next file part start a fresh
                                    ' pair. Metadata whose FileType is neither PDF nor XML also
                                    ' drops the pending stream without saving it.
                                    FileName = Nothing
                                    fileStream = Nothing
                                End If
                            End If
                        Next
                        'Return Result
                        Dim SyncResult2 = New PortalModel.SyncInvoiceResult
                        SyncResult2.Success = True
                        SyncResult2.DocumentCount = DocumentCount
                        Return SyncResult2
                    End If
                    'Deserialize error message
                    Try
                        ' A non-success reply is expected to carry a serialized SyncInvoiceResult,
                        ' and an empty or unparsable body becomes "Onbekende fout".
                        Dim SyncResult = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PortalModel.SyncInvoiceResult)(result)
                        If SyncResult Is Nothing Then
                            SyncResult = New PortalModel.SyncInvoiceResult
                            SyncResult.Success = False
                            SyncResult.ErrorMessage = "Onbekende fout"
                        End If
                        Return SyncResult
                    Catch ex As Exception
                        Dim SyncResult = New PortalModel.SyncInvoiceResult
                        SyncResult.Success = False
                        SyncResult.ErrorMessage = "Onbekende fout"
                        Return SyncResult
                    End Try
                    End Using
                Else
                    Dim SyncResult = New PortalModel.SyncInvoiceResult
                    SyncResult.Success = False
                    SyncResult.ErrorMessage = "go2UBL webservice accountnaam niet ingevuld"
                    Return SyncResult
                End If
                End Using

            Catch ex As TaskCanceledException
                Dim SyncResult = New PortalModel.SyncInvoiceResult
                SyncResult.Success = False
                SyncResult.ErrorMessage = "Time-out bij communicatie go2UBL webservice"
                Return SyncResult
            Catch ex As HttpRequestException
                Dim SyncResult = New PortalModel.SyncInvoiceResult
                SyncResult.Success = False
                SyncResult.ErrorMessage = "Time-out bij communicatie go2UBL webservice"
                Return SyncResult
            End Try
        End If
        ' Reached only when token acquisition returned Nothing, because every path inside the If
        ' either returns or throws.
        Dim SyncResult3 = New PortalModel.SyncInvoiceResult
        SyncResult3.Success = False
        SyncResult3.ErrorMessage = "go2UBL webservice gebruikersnaam en/of wachtwoord niet correct"
        Return SyncResult3
    End Function

    Private Shared Function GetPortalLeafFileName(ByVal name As String) As String
        If name Is Nothing Then Return Nothing
        ' LastIndexOfAny gives -1 when there is no separator, so adding 1 keeps the whole name,
        ' and "in\sub/a.xml" gives "a.xml".
        Return name.Substring(name.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function


End Class
