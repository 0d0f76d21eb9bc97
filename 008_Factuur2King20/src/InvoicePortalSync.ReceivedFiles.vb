' Saves an incoming internet-banking ZIP or UBL stream to a configured folder and then tells the
' portal web API at WebAPIUri that the invoice was received. Each Save method buffers the input in
' memory, checks the target folder through LoadKingConfiguration, and writes the file. It then
' returns the Boolean from the matching Send...ReceivedAsync method. Those methods get an Azure AD
' token and post a JSON model as multipart content, using the shared HttpClientTimeout. Failures
' are shown through the passed message box service after the splash screen is hidden, and the
' caller gets False.
Imports System.IO.Compression
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports System.Threading
Imports System.Windows
Imports DevExpress.Mvvm
Imports Factuur2King20.AnalyzePDF
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports Newtonsoft.Json
Imports SELVINIA_XMLSerializer
Imports SELVINIA_Licensing
Imports SELVINIA_Logger.SELVINIA_Logger

Partial Public Class InvoicePortalSync

#Region "File processing in AutoProcess folder"

    ''' <summary>
    ''' Writes the ZIP to SaveZIPLocation plus uniquefilename, extracts it into a sibling folder and
    ''' deletes the ZIP. It then returns the portal confirmation result. The paths are joined by
    ''' plain concatenation, so SaveZIPLocation must already end with a path separator.
    ''' </summary>
    Private Async Function SaveInternetBankingFile(zip As Stream, uniquefilename As String, SaveZIPLocation As String, InvoiceGUID As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService, AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)

        Using zipMemStream As New MemoryStream()
            ' Copies the input from its current position into memory, so the bytes can be rewound
            ' and written out after the folder checks.
            zip.CopyTo(zipMemStream)
            zipMemStream.Position = 0

            Try
                ' Joining with a space and then trimming it leaves a folder path with a trailing
                ' separator. For example, "C:\Z\" gives GetDirectoryName "C:\Z", then "C:\Z\ ",
                ' then "C:\Z\".
                Dim rootFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(SaveZIPLocation), " ").TrimEnd()
                Dim loadKingConfig As New LoadKingConfiguration(MessageBoxService, SplashScreenService)

                ' When the configuration check fails, no file is written and the portal is not
                ' notified.
                If Not loadKingConfig.CheckIfDirectoryExists(rootFolder, False) Then
                    Return False
                End If

                ' If the folder still does not exist, nothing is written and execution falls
                ' through to the final Return False.
                If IO.Directory.Exists(rootFolder) Then

                    ' Each pass adds another ddMMyyyyHHmmss_ prefix and turns spaces into
                    ' underscores, so the name keeps growing until it is free. Two clashes within
                    ' the same second give two stacked prefixes.
                    While IO.File.Exists(String.Format("{0}{1}", SaveZIPLocation, uniquefilename))
                        uniquefilename = DateTime.Now.ToString("ddMMyyyyHHmmss_") & uniquefilename.Replace(" ", "_")
                    End While


                    ' Write ZIP file to correct location
                    Dim zipLocationToStoreSet As String = String.Format("{0}{1}", SaveZIPLocation, uniquefilename)

                    ' FileMode.Create would overwrite, but the loop above has already made the
                    ' name unused.
                    Using stream As New FileStream(zipLocationToStoreSet, FileMode.Create)
                        zipMemStream.Seek(0, SeekOrigin.Begin)
                        zipMemStream.CopyTo(stream)
                    End Using

                    ' Extract files to temp folder 
                    Dim extractPath = IO.Path.GetDirectoryName(String.Format("{0}{1}", SaveZIPLocation, uniquefilename.Replace(".zip", "" & Chr(92))))

                    ' The extraction folder is the file name with ".zip" swapped for a backslash;
                    ' GetDirectoryName then drops that trailing backslash. For example, "C:\Z\"
                    ' and "set.zip" give "C:\Z\set\", then "C:\Z\set". On a clash, a timestamp
                    ' prefix is tried, built from the unchanged uniquefilename.
                    While IO.Directory.Exists(extractPath)
                        extractPath = IO.Path.GetDirectoryName(String.Format("{0}{1}", SaveZIPLocation, (DateTime.Now.ToString("ddMMyyyyHHmmss_") & uniquefilename.Replace(".zip", "" & Chr(92)))))
                    End While

                    ' Extracts from the file just written, not from the memory stream. An
                    ' exception here is handled by the outer Catch, which leaves the ZIP on disk.
                    ZipFile.ExtractToDirectory(zipLocationToStoreSet, extractPath)

                    ' Failing to delete the ZIP does not affect the result, because the extracted
                    ' files are already in place.
                    Try

                        ' Delete zip file
                        IO.File.Delete(zipLocationToStoreSet)

                    Catch ex As Exception
                        ' Do nothing, error handling has already completed prior to archiving
                    End Try


                    ' The method succeeds only when the portal accepts the received status. A
                    ' failed notification returns False even though the files are already saved.
                    Return Await SendCustomerInvoiceReceivedAsync(AppAzureAccount, AppAzurePassword, InvoiceGUID, MessageBoxService, SplashScreenService)

                Else
                    ' Do nothing as message is shown by LoadKingConfiguration
                End If

            Catch ex As Exception
                ' Catches IO and extraction errors, plus any exception from the awaited call that
                ' SendCustomerInvoiceReceivedAsync does not handle itself.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show(String.Format("Onbekende fout bij het verwerken van internetbankieren bestand ""{0}"".{1}De foutmelding is: {2}.", uniquefilename, Environment.NewLine, ex.Message), "Internetbankieren bestand verwerken mislukt",
                                        MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End Try
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Saves a UBL document directly into SaveUBLLocation, which must end with a separator. Unlike
    ''' the ZIP path, it does not rename on a name clash: an existing file is reported as an error.
    ''' </summary>
    Private Async Function SaveUBLFile(ubl As Stream, uniquefilename As String, SaveUBLLocation As String, InvoiceGUID As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService, Go2UBLAzureAccount As String, Go2UBLAzurePassword As String) As Task(Of Boolean)

        Using UBLMemStream As New MemoryStream()

            ubl.CopyTo(UBLMemStream)
            UBLMemStream.Position = 0

            Try
                Dim loadKingConfig As New LoadKingConfiguration(MessageBoxService, SplashScreenService)

                ' SaveUBLLocation itself is checked here, not its parent folder as in the ZIP
                ' method.
                If Not loadKingConfig.CheckIfDirectoryExists(SaveUBLLocation, False) Then
                    Return False
                End If

                If IO.Directory.Exists(SaveUBLLocation) Then

                    ' A duplicate name stops processing before any portal call, so the invoice
                    ' stays unconfirmed.
                    If IO.File.Exists(String.Format("{0}{1}", SaveUBLLocation, uniquefilename)) Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("UBL bestand ""{0}"" bestaat al.", uniquefilename), "UBL bestand verwerken mislukt",
                                                   MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    Else

                        ' Write UBL file to correct location
                        Dim UBLLocationToStoreSet As String = String.Format("{0}{1}", SaveUBLLocation, uniquefilename)

                        ' The memory stream is rewound because CopyTo left its position at the
                        ' end.
                        Using stream As New FileStream(UBLLocationToStoreSet, FileMode.Create)
                            UBLMemStream.Seek(0, SeekOrigin.Begin)
                            UBLMemStream.CopyTo(stream)
                        End Using

                    End If

                    ' Mark them as processed so Go2UBL_WebService does not download invoices that are found in the AutoProcess folder
                    Return Await SendUBLInvoiceReceivedAsync(Go2UBLAzureAccount, Go2UBLAzurePassword, InvoiceGUID, "XML", MessageBoxService, SplashScreenService)
                Else
                    ' Do nothing as message is shown by LoadKingConfiguration 
                End If

            Catch ex As Exception
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show(String.Format("Onbekende fout bij het verwerken van het UBL bestand ""{0}"".{1}De foutmelding is: {2}.", uniquefilename, Environment.NewLine, ex.Message), "UBL bestand verwerken mislukt",
                                        MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End Try
        End Using

        Return False

    End Function

#End Region

#Region "FileUploading"

    ''' <summary>
    ''' Marks an uploaded customer invoice as received, with status "1", by posting an
    ''' InvoiceUploaded model. Returns False on a missing token, a non-success status, a timeout or
    ''' an HttpRequestException. Other exceptions propagate to the caller.
    ''' </summary>
    Public Async Function SendCustomerInvoiceReceivedAsync(AppAzureAccount As String, AppAzurePassword As String, InvoiceGUID As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of Boolean)

        ' Passing Nothing back means the token request failed, and the call stops with False.
        Dim result = AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)

        If result Is Nothing Then
            ' Auth aquiring failed
            Return False
        End If

        Try


            Using client As New HttpClient()

                ' When this timeout elapses, PostAsync throws TaskCanceledException, which the
                ' first Catch handles.
                client.Timeout = Me.HttpClientTimeout

                ' Setup auth header
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(result.AccessTokenType, result.AccessToken)

                Dim postUri As Uri = New Uri(WebAPIUri, "api/InvoicesUploaded/UpdateInvoicesUploadedReceivedStatus")

                Dim multipartContent = New MultipartFormDataContent()

                Dim invoiceUploaded As PortalModel.InvoiceUploaded = New PortalModel.InvoiceUploaded
                invoiceUploaded.AzureAccountName = AppAzureAccount
                invoiceUploaded.InvoiceGUID = InvoiceGUID
                invoiceUploaded.InvoiceStatus = "1" ' Internet banking

                Dim invoiceJsonString As String = JsonConvert.SerializeObject(invoiceUploaded)
                ' The JSON is sent as a single unnamed string part of the multipart body.
                multipartContent.Add(New StringContent(invoiceJsonString))

                ' Make the call
                Dim response As HttpResponseMessage = Await client.PostAsync(postUri, multipartContent)

                ' A non-success status gives False without any message to the user.
                If response.IsSuccessStatusCode Then
                    Return True
                Else
                    Return False
                End If

            End Using

        Catch ex As TaskCanceledException
            ' Hides the splash screen first so the timeout message is not left behind it.
            SplashScreenService.HideSplashScreen()
            MessageBoxService.ShowMessage(String.Format("De taak voor bevestiging van ontvangst van klantfacturen kan niet worden voltooid.{0}{0}Probeer het nog een keer of neem contact op met de King helpdesk.", Environment.NewLine),
                                          "Time-out bij communicatie factuurportal", MessageButton.OK, MessageIcon.Error)
            Return False
        Catch ex2 As HttpRequestException
            ' Network failures return False silently; any message is left to the caller.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same flow as SendCustomerInvoiceReceivedAsync, but with a different endpoint, a
    ''' UBLWebserviceInvoice body and True as the last token argument. The model carries the file
    ''' type and the application version number.
    ''' </summary>
    Public Async Function SendUBLInvoiceReceivedAsync(Go2UBLAzureAccount As String, Go2UBLAzurePassword As String, InvoiceGUID As String, FileType As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of Boolean)

        Dim result = AcquireAzureADToken(Go2UBLAzureAccount, Go2UBLAzurePassword, MessageBoxService, SplashScreenService, False, True)

        If result Is Nothing Then
            ' Auth aquiring failed
            Return False
        End If

        Try

            Using client As New HttpClient()

                client.Timeout = Me.HttpClientTimeout

                ' Setup auth header
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(result.AccessTokenType, result.AccessToken)

                Dim postUri As Uri = New Uri(WebAPIUri, "api/InvoicesUBLWebservices/UpdateUBLInvoiceReceivedStatus")

                Dim multipartContent = New MultipartFormDataContent()

                Dim ublInvoice As PortalModel.UBLWebserviceInvoice = New PortalModel.UBLWebserviceInvoice
                ublInvoice.InvoiceGUID = InvoiceGUID
                ' Processed is always True here; this method only reports completed files.
                ublInvoice.Processed = True
                ublInvoice.FileType = FileType
                ublInvoice.SELVINIAVersion = SELVINIAVersionNumber


                Dim invoiceJsonString As String = JsonConvert.SerializeObject(ublInvoice)

                multipartContent.Add(New StringContent(invoiceJsonString))

                ' Make the call
                Dim response As HttpResponseMessage = Await client.PostAsync(postUri, multipartContent)

                If response.IsSuccessStatusCode Then
                    Return True
                Else
                    Return False
                End If

            End Using

        Catch ex As TaskCanceledException
            SplashScreenService.HideSplashScreen()
            MessageBoxService.ShowMessage(String.Format("De taak voor bevestiging van ontvangst van klantfacturen kan niet worden voltooid.{0}{0}Probeer het nog een keer of neem contact op met de King helpdesk.", Environment.NewLine),
                                          "Time-out bij communicatie factuurportal", MessageButton.OK, MessageIcon.Error)
            Return False
        Catch ex2 As HttpRequestException
            Return False
        End Try

    End Function

#End Region

End Class
