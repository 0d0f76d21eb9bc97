' Gets a token for the invoice portal and fills a multipart upload with one invoice: its PDF, a
' PNG thumbnail of the first page, and a JSON description. AddPDFToContent returns the uploaded
' file name, and AddPNGToContent derives the thumbnail name from it, so the PDF must be added
' first. After the portal answers, ProcessSyncResult writes the returned GUIDs and timestamps back
' to the local approval records. The shared tz field converts the portal's UTC times to local
' time. Token failures and invoice-build failures are reported to the user and return Nothing or
' False; they are not rethrown.
Imports SELVINIA.Common
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO
Imports System.Reflection
Imports Newtonsoft.Json
Imports System.Windows
Imports PortalModel
Imports DevExpress.Pdf
Imports System.Drawing
Imports System.Drawing.Imaging
Imports log4net
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports DevExpress.Mvvm
Imports Microsoft.IdentityModel.Clients.ActiveDirectory

Partial Public Class InvoicePortalSync
    ''' <summary>
    ''' One shared logger for the class, named after its full type name. All Info calls below are
    ''' additionally gated by Logging.IsLoggingEnabled.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(InvoicePortalSync).ToString())
    Private Shared _invoice As New Invoice
    ''' <summary>
    ''' Looks up the machine's local zone by its own Id. ProcessSyncResult uses it to turn portal
    ''' UTC timestamps into local times.
    ''' </summary>
    Private Shared tz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(TimeZoneInfo.Local.Id)

    Private redirectUri As Uri = New Uri("https://client.example/") 'Blind ClientID
    ''' <summary>
    ''' Resource identifier passed to AcquireToken; the token is requested for this resource.
    ''' </summary>
    Private resource As String = "https://invoiceportalwebapi.example/" 'BlindWebApiAppID
    ''' <summary>
    ''' The portal's base address. The environment variable ZALRADEX_PORTAL_URI (host[:port]) is
    ''' read each time this runs, as the licence client reads ZALRADEX_KLS_URI.
    ''' </summary>
    Private ReadOnly Property WebAPIUri As Uri
        Get
            Return ServiceUri("ZALRADEX_PORTAL_URI", "https://invoiceportalwebapi.example/")
        End Get
    End Property

    ''' <summary>
    ''' https://host[:port]/ from the environment variable, or the fixed address when it is unset.
    ''' An unusable value throws instead of falling back to the fixed address.
    ''' </summary>
    Public Shared Function ServiceUri(EnvironmentVariable As String, FixedUri As String) As Uri
        Dim custom = Environment.GetEnvironmentVariable(EnvironmentVariable)
        ' An unset, empty or whitespace-only variable counts as absent, and the fixed address is
        ' used.
        If String.IsNullOrWhiteSpace(custom) Then Return New Uri(FixedUri)
        Dim customUri As Uri = Nothing
        If Uri.TryCreate($"https://{custom}/", UriKind.Absolute, customUri) Then Return customUri
        Throw New ArgumentException($"The value in env variable {EnvironmentVariable} is not a valid hostname")
    End Function
    ''' <summary>
    ''' 360 seconds, which is six minutes.
    ''' </summary>
    Private HttpClientTimeout As New TimeSpan(0, 0, 360)
    'Common resources
    Private Const authority As String = "https://login.windows.net/YOUR_TENANT_ID/"
    ''' <summary>
    ''' Created once per instance against the fixed authority; AcquireAzureADToken reuses it for
    ''' every token request.
    ''' </summary>
    Private authContext As New AuthenticationContext(authority)

    ''' <summary>
    ''' Reads the file version of the running assembly and sends it to the portal as
    ''' SELVINIAVersion.
    ''' </summary>
    Private Shared ReadOnly Property SELVINIAVersionNumber As Version
        Get
            Dim thisApp As Assembly = Assembly.GetExecutingAssembly()
            Dim appInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(thisApp.Location)
            Dim vNumber As New Version
            Version.TryParse(appInfo.FileVersion, vNumber)
            Return vNumber
        End Get
    End Property

    ''' <summary>
    ''' Returns an AuthenticationResult on success, or Nothing after any failure, so callers must
    ''' check for Nothing. isUBLWebservice changes only the wording and titles of the messages; both
    ''' branches request the same resource with the same client ID. When DoNotShowError is True,
    ''' failures are silent and the splash screen is left as it is.
    ''' </summary>
    Private Function AcquireAzureADToken(AppAzureAccount As String, AppAzurePassword As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService, DoNotShowError As Boolean, isUBLWebservice As Boolean) As AuthenticationResult
        Dim result As AuthenticationResult = Nothing
        If Not isUBLWebservice Then
            Try
                ' Uses ADAL's username/password grant, so no login window appears. Rejections
                ' arrive as AdalException, and ErrorCode selects the message shown.
                result = authContext.AcquireToken(resource, SELVINIAVersion.Instance.AzureADApplicationClientID, New UserCredential(AppAzureAccount, AppAzurePassword))
            Catch ex As AdalException
                If ex.ErrorCode = "user_password_expired" Then
                    If Not DoNotShowError Then
                        ' The splash screen is hidden before each message box so the box is not
                        ' covered by it.
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Wachtwoord verlopen. Stel een nieuw wachtwoord in voor Factuur2King nadat u via https://jalvitor.nl bent ingelogd met uw gebruiker.", "Ophalen nieuwe facturen mislukt", MessageButton.OK, MessageIcon.Error)
                    End If
                ElseIf ex.ErrorCode = "invalid_grant" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Onbekende gebruikersnaam en/of wachtwoord voor het factuurportal,{Environment.NewLine}controleer de configuratie of neem contact op met de helpdesk van King.", "Geen toegang tot factuurportal", MessageButton.OK, MessageIcon.Error)
                    End If
                ElseIf ex.ErrorCode = "unauthorized_client" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Deze applicatie heeft geen toegang tot het factuurportal.{Environment.NewLine}Neem contact op met de helpdesk van King.", "Geen toegang tot factuurportal", MessageButton.OK, MessageIcon.Error)
                    End If
                ElseIf ex.ErrorCode = "user_realm_discovery_failed" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Er kan geen verbinding worden gemaakt met de factuurportal inlogserver.{Environment.NewLine}Probeer het nog een keer of neem contact op met de helpdesk van King.", "Geen verbinding met inlogserver", MessageButton.OK, MessageIcon.Error)
                    End If
                Else
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Onbekende foutmelding: {ex.ErrorCode}{Environment.NewLine}{Environment.NewLine}Details:{Environment.NewLine}{ex.InnerException}")
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                If Not DoNotShowError Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage("Onbekende foutmelding: " & If(ex.InnerException, ex).ToString(), "Onbekende fout bij verbinding met factuurportal", MessageButton.OK, MessageIcon.Error)
                End If
                Return Nothing
            End Try
        Else
            Try
                result = authContext.AcquireToken(resource, SELVINIAVersion.Instance.AzureADApplicationClientID, New UserCredential(AppAzureAccount, AppAzurePassword))
            Catch ex As AdalException
                If ex.ErrorCode = "user_password_expired" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Wachtwoord verlopen. Stel een nieuw wachtwoord in voor Factuur2King nadat u via https://jalvitor.nl bent ingelogd met uw gebruiker.", "Geen toegang tot go2UBL webservice", MessageButton.OK, MessageIcon.Error)
                    End If
                ElseIf ex.ErrorCode = "invalid_grant" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Onbekende gebruikersnaam en/of wachtwoord voor de go2UBL webservice,{Environment.NewLine}controleer de configuratie of neem contact op met de helpdesk van King.", "Geen toegang tot go2UBL webservice", MessageButton.OK, MessageIcon.Error)
                    End If
                ElseIf ex.ErrorCode = "unauthorized_client" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Deze applicatie heeft geen toegang tot de go2UBL webservice.{Environment.NewLine}Neem contact op met de helpdesk van King.", "Geen toegang tot go2UBL webservice", MessageButton.OK, MessageIcon.Error)
                    End If
                ElseIf ex.ErrorCode = "user_realm_discovery_failed" Then
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Er kan geen verbinding worden gemaakt met de go2UBL webservice.{Environment.NewLine}Probeer het nog een keer of neem contact op met de helpdesk van King.", "Geen verbinding met go2UBL webservice", MessageButton.OK, MessageIcon.Error)
                    End If
                Else
                    If Not DoNotShowError Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.ShowMessage($"Onbekende foutmelding: {ex.ErrorCode}{Environment.NewLine}{Environment.NewLine}Details:{Environment.NewLine}{ex.InnerException}")
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                If Not DoNotShowError Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage("Onbekende foutmelding: " & If(ex.InnerException, ex).ToString(), "Onbekende fout bij verbinding met go2UBL webservice", MessageButton.OK, MessageIcon.Error)
                End If
                Return Nothing
            End Try
        End If
        ' Only reached when AcquireToken returned without throwing.
        Return result
    End Function
    ''' <summary>
    ''' Returns the ID of the F2KADMIN approver for the given configuration and creates that
    ''' approver on first use. The created record is inactive, has group 0 and user 0, and is tied
    ''' to KingConfigID. A second call then finds it instead of creating another one.
    ''' </summary>
    Public Function GetSELVINIAAdminID(KingConfigID As Integer) As Long
        Dim approver = WorkflowApprover.GetF2KADMINApproverByKingConfigID(KingConfigID).FirstOrDefault
        Dim approverid As Long
        If approver IsNot Nothing Then
            approverid = approver.ID
        Else
            Dim approverF2KADMIN As New WorkflowApprover With {.WorkflowApproverName = "F2KADMIN", .isActive = False, .WorkflowApproverApproverGroup = 0, .UserID = 0, .WorkflowApproverEmail = "factuur2king", .KingConfigID = KingConfigID}
            approverF2KADMIN.SaveWorkflowApprover(approverF2KADMIN)
            ' The ID is read back by querying again rather than from approverF2KADMIN. This relies
            ' on SaveWorkflowApprover having stored the record under the same KingConfigID.
            approverid = WorkflowApprover.GetF2KADMINApproverByKingConfigID(KingConfigID).FirstOrDefault.ID
        End If
        Return approverid
    End Function
    ''' <summary>
    ''' Returns ApproveOrder divided by MatchingRules, rounded to two decimals. For example, 1 of 3
    ''' gives 0.33 and 2 of 3 gives 0.67.
    ''' </summary>
    Public Shared Function CalculateApprovalOrder(ApproveOrder As Integer, MatchingRules As Integer) As Double
        ' VB's / on integers yields a Double, so a zero divisor would give Infinity or NaN. This
        ' guard returns 0 instead, and it also returns 0 when ApproveOrder is 0.
        If ApproveOrder = 0 OrElse MatchingRules = 0 Then
            Return 0
        Else
            Dim percentage As Double = (ApproveOrder / MatchingRules)
            Return Math.Round(percentage, 2)
        End If
    End Function
    ''' <summary>
    ''' Reads the whole PDF into memory and adds it as a part whose form name is the account name.
    ''' The file name is ExternalInvoiceID, an underscore and the original file name; for example,
    ''' 1234 and C:\in\fac.pdf give 1234_fac.pdf. An empty file adds nothing and returns an empty
    ''' string. A missing file makes OpenRead throw to the caller.
    ''' </summary>
    Public Shared Function AddPDFToContent(ByRef content As MultipartFormDataContent, invoice As Invoice, AppAzureAccount As String) As String
        Dim newuniquefilename As String = ""
        Dim fileinfo As New FileInfo(invoice.KingPDFLocation)
        Using fs As FileStream = fileinfo.OpenRead()
        Dim numBytesToRead As Long = fs.Length
        If numBytesToRead > 0 Then
            ' VB array bounds are upper indexes, so length minus one gives exactly fs.Length
            ' elements.
            Dim bytearr(numBytesToRead - 1) As Byte
            fs.Read(bytearr, 0, numBytesToRead)
            fs.Close()
            Dim fileContent As New ByteArrayContent(bytearr)
            fileContent.Headers.ContentType = MediaTypeHeaderValue.Parse("application/pdf")
            newuniquefilename = $"{invoice.ExternalInvoiceID}_{Path.GetFileName(invoice.KingPDFLocation)}"
            content.Add(fileContent, AppAzureAccount, newuniquefilename)
        End If
        End Using
        Return newuniquefilename
    End Function
    ''' <summary>
    ''' Renders a thumbnail of the PDF and adds it as an image/png part. Its name is uniquefilename
    ''' (the value returned by AddPDFToContent) with .pdf or .PDF removed and _thumb.png appended,
    ''' so 1234_fac.pdf becomes 1234_fac_thumb.png.
    ''' </summary>
    Public Shared Function AddPNGToContent(ByRef content As MultipartFormDataContent, invoice As Invoice, AppAzureAccount As String, uniquefilename As String) As String
        Dim newuniquefilename As String = ""
        Dim fileinfo As New FileInfo(invoice.KingPDFLocation)
        If fileinfo IsNot Nothing Then
            Using pdfStream As FileStream = fileinfo.OpenRead()
            Using pdfDoc As New PdfDocumentProcessor()
                pdfDoc.LoadDocument(pdfStream)

                ' Limits the size of the processor's image cache while the page is rendered.
                pdfDoc.ImageCacheSize = 100

                ' Renders page 1 (page numbers start at 1) so that its longest edge is 100 pixels.
                Using bmp As Bitmap = pdfDoc.CreateBitmap(1, 100)
                    Using mstream As New MemoryStream
                        bmp.Save(mstream, ImageFormat.Png)
                        ' Save leaves the stream positioned at its end. Rewinding is needed, or
                        ' the Read below copies no bytes.
                        mstream.Position = 0
                        Dim numBytesToRead As Long = mstream.Length
                        If numBytesToRead > 0 Then
                            Dim bytearr(numBytesToRead - 1) As Byte
                            mstream.Read(bytearr, 0, numBytesToRead)
                            mstream.Close()
                            Dim fileContent As New ByteArrayContent(bytearr)
                            fileContent.Headers.ContentType = MediaTypeHeaderValue.Parse("image/png")
                            newuniquefilename = $"{uniquefilename.Replace(".pdf", "").Replace(".PDF", "")}{"_thumb.png"}"
                            content.Add(fileContent, "appuser", newuniquefilename)
                        End If
                    End Using
                End Using
            End Using
            End Using
        End If
        Return newuniquefilename
    End Function
    ''' <summary>
    ''' Builds the portal's JSON view of the invoice from ledger and VAT lookups plus its split
    ''' rows, and adds it as an unnamed text part. Returns True when the part was added. Any
    ''' exception, including a failed lookup, shows a message box and returns False, and no part is
    ''' added.
    ''' </summary>
    Public Shared Function AddInvoiceToContent(ByRef content As MultipartFormDataContent, invoice As Invoice, KingConfiguration As KingConfig, AppAzureAccount As String, ApproverCollection As List(Of PortalModel.PortalApprover)) As Boolean
        Try
            'Retrieve ledger info (Tbbedrfs3) for filtering
            Dim ledgerlist = KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
            Dim vatcodelist = KingDatabase.LoadKingVATCodes(Enums.ImportProcessType.ApproveInvoice)

            'Handle SplitInvoice
            Dim splitrow As New SplitInvoiceRow
            Dim splitrowlist As New List(Of SplitInvoiceRow)
            ' The split rows are copied into a list so their count decides whether split-row data
            ' and the marker text are used.
            For Each splitinvoicerow In splitrow.GetSplitInvoicesByInvoiceID(invoice.ID, False, False, True)
                splitrowlist.Add(splitinvoicerow)
            Next

            Dim portalsplitrowcollection As New List(Of PortalModel.PortalSplitRow)
            If splitrowlist.Count > 0 Then
                For Each splititem In splitrowlist
                    ' Each split row's VAT code is looked up in the list loaded for the
                    ' ApproveInvoice process type.
                    Dim vatcode = vatcodelist.FirstOrDefault(Function(v) v.vatcode = splititem.LineKingVATCode)
                    Dim VATCodeDescription As String = ""
                    ' The description is split on hyphens. If it contains NVT, the second segment
                    ' is used; otherwise the third. For example, X - Y - Z gives Z, and
                    ' VATDescription becomes the percentage followed by "% - Z". A description
                    ' with too few segments throws and ends up in the Catch.
                    If vatcode.description.Contains("NVT") Then
                        VATCodeDescription = vatcode.description.Split("-")(1).Trim
                    Else
                        VATCodeDescription = vatcode.description.Split("-")(2).Trim
                    End If
                    Dim ledgerdescription As String = ""

                    If ledgerlist.FirstOrDefault(Function(v) v.rksnummer = splititem.LineLedgerNumber) Is Nothing Then
                        ledgerdescription = splititem.RowDescription 'If combined ledger no longer exists return description
                    Else
                        ledgerdescription = (ledgerlist.FirstOrDefault(Function(v) v.rksnummer = splititem.LineLedgerNumber)).combined
                    End If

                    ' Row dates are sent as dd-MM-yyyy text. Row amounts are copied unchanged,
                    ' while the invoice totals below are formatted.
                    portalsplitrowcollection.Add(New PortalModel.PortalSplitRow With {.LineInvoiceReference = splititem.LineInvoiceReference,
                                                                                  .LedgerDescription = ledgerdescription,
                                                                                  .LineCurrencyCode = splititem.LineCurrencyCode,
                                                                                  .LineTotal = splititem.LineTotal,
                                                                                  .LineVATTotal = splititem.LineVATTotal,
                                                                                  .RowBookingDate = splititem.RowBookingDate.ToString("dd-MM-yyyy"),
                                                                                  .RowDescription = splititem.RowDescription,
                                                                                  .VATDescription = $"{vatcode.vatpercentage}% - {VATCodeDescription}",
                                                                                  .VATIncluded = splititem.VATIncluded})
                Next
            End If

            ' An invoice VAT code that is not in the list leaves vatcodeselected as Nothing.
            Dim vatcodeselected = vatcodelist.FirstOrDefault(Function(c) c.vatcode = invoice.KingVATCode)

            Dim ledgerdescr As String = ""
            ' A ledger number containing o.a. gets the fixed marker text instead of a lookup.
            ' Otherwise ?. yields Nothing when the ledger is not in the list.
            If Not invoice.LedgerNumber.Contains("o.a.") Then
                ledgerdescr = ledgerlist.FirstOrDefault(Function(l) l.rksnummer = invoice.LedgerNumber)?.combined
            Else
                ledgerdescr = "<< zie verdeelregels"
            End If

            Dim vatdescription As String = ""
            ' With split rows present, VAT is described per row, and the invoice level only
            ' carries the marker text.
            If portalsplitrowcollection.Count > 0 Then
                vatdescription = "<< zie verdeelregels"
            Else
                ' When vatcodeselected is Nothing, the condition is not True, so the Else branch
                ' runs. There the whole ?. chain yields Nothing, and the result is "% - ".
                If vatcodeselected?.description.Contains("NVT") Then
                    vatdescription = vatcodeselected?.description.Split("-")(1).Trim
                Else
                    vatdescription = $"{vatcodeselected?.vatpercentage}% - {vatcodeselected?.description.Split("-")(2).Trim}"
                End If
            End If

            ' InvoiceGUID is sent empty and status as 0; the portal assigns the GUID that
            ' ProcessSyncResult later requires. Missing totals become 0, and N2 uses the current
            ' culture, so 1234.5 becomes 1,234.50 under en-US and 1.234,50 under nl-NL.
            Dim invoicetoSync As New PortalModel.PortalInvoice With {.CreditorNumber = invoice.CreditorNumber,
                                              .CreditorName = invoice.CustomerName,
                                          .VATDescription = vatdescription,
                                          .CurrencyCode = invoice.CurrencyCode,
                                          .DAIngelezen = invoice.DAingelezen,
                                          .ExternalCustomerID = invoice.ExternalCustomerID,
                                          .ExternalInvoiceID = invoice.ExternalInvoiceID,
                                          .FAIngelezen = invoice.FAingelezen,
                                          .InvoiceBookingDate = invoice.InvoiceBookingDate.ToString("dd-MM-yyyy"),
                                          .InvoiceCostBookingDate = invoice.InvoiceCostBookingDate.ToString("dd-MM-yyyy"),
                                          .InvoiceDate = invoice.InvoiceDate.ToString("dd-MM-yyyy"),
                                          .InvoiceDueDate = invoice.InvoiceDueDate.ToString("dd-MM-yyyy"),
                                          .InvoiceDescription = invoice.InvoiceDescription,
                                          .InvoiceTotal = invoice.InvoiceTotal.GetValueOrDefault(0).ToString("N2"),
                                          .InvoiceVATTotal = invoice.InvoiceVATTotal.GetValueOrDefault(0).ToString("N2"),
                                          .JournalRowDescription = invoice.JournalRowDescription,
                                          .KingAdministratieCode = KingConfiguration.AdministratieCode,
                                          .KingPDFLocation = invoice.KingPDFLocation,
                                          .LedgerDescription = ledgerdescr,
                                          .InvoiceGUID = "",
                                          .PaymentDescription = invoice.PaymentDescription,
                                          .InvoiceStatus = 0,
                                          .AzureAccountName = AppAzureAccount,
                                          .ProcessorQuestion = invoice.ProcessorQuestion,
                                          .Approvercollection = ApproverCollection,
                                          .SplitRowCollection = portalsplitrowcollection,
                                          .DirectDebitInvoice = invoice.DirectDebitInvoice,
                                          .SELVINIAVersion = SELVINIAVersionNumber}

            ' Serialized with Newtonsoft's default settings. StringContent without arguments is
            ' sent as text/plain in UTF-8.
            Dim json As String = JsonConvert.SerializeObject(invoicetoSync)
            content.Add(New StringContent(json))
            Return True
        Catch ex As Exception
            ' This is the WPF MessageBox imported from System.Windows, not MessageBoxService, so
            ' it appears regardless of any DoNotShowError setting used elsewhere.
            MessageBox.Show($"Fout bij laden factuur {invoice?.ExternalInvoiceID}: {ex.ToString()}")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Without an InvoiceGUID from the portal, nothing is written and a failed result with a
    ''' message is returned. Otherwise, each approver entry from the portal is matched to a local
    ''' record by SELVINIAApproveInvoiceID and given its GUIDs and timestamps. The returned
    ''' LastUpdated is the value passed for the last matched record.
    ''' </summary>
    Public Shared Function ProcessSyncResult(syncresult As PortalModel.SyncInvoiceResult, approveinvoiceList As List(Of WorkflowApproveInvoice), invoice As Invoice) As PortalModel.SyncInvoiceResult
        If Logging.IsLoggingEnabled Then _logger.Info($"   PROCESS PORTAL SYNC RESULT")

        'Update approve invoice record with InvoiceGUID and ApprovalGUID
        If Not String.IsNullOrWhiteSpace(syncresult.InvoiceGUID) Then
            ' If no entry matches, this stays at DateTime's default value and is returned as such.
            Dim setLastUpdatedDate As DateTime
            For Each approver In syncresult.ApproverGUIDCollection
                'Retrieve the correct approve invoice record
                Dim approveinvoice = approveinvoiceList.FirstOrDefault(Function(a) a.ID = approver.SELVINIAApproveInvoiceID)
                If approveinvoice IsNot Nothing Then 'Null check needed when approver has been deleted in Online Portal
                    If Logging.IsLoggingEnabled Then _logger.Info($"      Original lastupdate time: {approveinvoice.LastUpdated}")
                    ' Seeded with the record's current time, so an archived record is saved with
                    ' its existing LastUpdated.
                    setLastUpdatedDate = approveinvoice.LastUpdated
                    approveinvoice.ApproveInvoiceGUID = approver.InvoiceGUID
                    approveinvoice.PortalApprovalGUID = approver.ApprovalGUID
                    If approveinvoice.Archived = False Then 'Update lastupdated and portallastupdated only if not archived
                        ' Non-archived records take the portal time converted from UTC. For
                        ' example, 10:00 UTC becomes 12:00 in a zone two hours ahead of UTC.
                        approveinvoice.LastUpdated = TimeZoneInfo.ConvertTimeFromUtc(approver.LastUpdated, tz)
                        setLastUpdatedDate = TimeZoneInfo.ConvertTimeFromUtc(approver.LastUpdated, tz)

                        If Logging.IsLoggingEnabled Then _logger.Info($"      Portal lastupdate time: {approver.LastUpdated}")
                        If Logging.IsLoggingEnabled Then _logger.Info($"      Converted to local time: {setLastUpdatedDate}")
                    End If
                    ' Both portal fields keep the unconverted portal time and are set whether or
                    ' not the record is archived.
                    approveinvoice.InvoicePortalLastUpdated = approver.LastUpdated
                    approveinvoice.InvoicePortalAddedDate = approver.LastUpdated

                    ' setLastUpdatedDate is passed separately from the record, and for this record
                    ' it equals its LastUpdated.
                    WorkflowApproveInvoice.UpdateApproveInvoice(approveinvoice, setLastUpdatedDate)

                    If Logging.IsLoggingEnabled Then
                        _logger.Info($"      InvoiceLastUpdated: {approveinvoice.LastUpdated}")
                        _logger.Info($"      ApproveInvoiceGUID: {approveinvoice.ApproveInvoiceGUID}")
                        _logger.Info($"      PortalApprovalGUID: {approveinvoice.PortalApprovalGUID}")
                        _logger.Info($"      Archived: {approveinvoice.Archived}")
                        _logger.Info($"      LastUpdated: {approveinvoice.LastUpdated}")
                        _logger.Info($"      InvoicePortalLastUpdated: {approveinvoice.InvoicePortalLastUpdated}")
                        _logger.Info($"      InvoicePortalAddedDate: {approveinvoice.InvoicePortalAddedDate}")
                    End If
                End If

            Next
            Return New PortalModel.SyncInvoiceResult With {.Success = True, .LastUpdated = setLastUpdatedDate}
        Else
            Return New PortalModel.SyncInvoiceResult With {.Success = False, .ErrorMessage = "Geen factuur GUID ontvangen van portal"}
        End If
    End Function

End Class
