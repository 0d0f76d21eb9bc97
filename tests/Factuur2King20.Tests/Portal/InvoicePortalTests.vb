Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports PortalModel
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Workflow
Imports UglyToad.PdfPig.Writer
Imports Xunit

Namespace Portal
    ''' <summary>
    ''' The invoice portal and e-invoicing service stand-in (stubs/InvoicePortal) on 127.0.0.1, with
    ''' the program pointed at it through ZALRADEX_PORTAL_URI and ZALRADEX_INVOICESHARING_URI. Its
    ''' certificate is self-signed, so this test process accepts that one certificate (by its
    ''' thumbprint), as the licence tests do. The flags a valid MU licence with the portal and UBL
    ''' modules sets are set here; no key is made.
    ''' </summary>
    Public NotInheritable Class PortalStandIn
        Implements IDisposable
        ''' <summary>
        ''' The same account and password are handed to the token request in Post and to every
        ''' InvoicePortalSync call, so the token and the sync calls speak for one portal account.
        ''' </summary>
        Public Const Account As String = "f2k@portal.example", Password As String = "geheim"
        ''' <summary>
        ''' Kept with a trailing slash, so New Uri(Address, "admin/state") and the other relative
        ''' paths are appended to it rather than replacing its last segment.
        ''' </summary>
        Public ReadOnly Address As Uri
        ''' <summary>
        ''' Held so that Dispose can kill the server process this fixture started.
        ''' </summary>
        Private ReadOnly Server As Process

        ''' <summary>
        ''' As an xUnit class fixture this runs once for all tests of InvoicePortalTests, and
        ''' everything it sets on process-wide state (environment, certificate callback, licence
        ''' singletons) is undone in Dispose.
        ''' </summary>
        Public Sub New()
            Dim Root = AppDomain.CurrentDomain.BaseDirectory
            ' Walks up from the test output folder until a folder holding stubs/InvoicePortal is
            ' found; there is no stop at the filesystem root, so that folder must lie somewhere
            ' above the output.
            While Not Directory.Exists(Path.Combine(Root, "stubs", "InvoicePortal"))
                ' BaseDirectory ends in a separator, and GetDirectoryName of "/a/b/bin/" would
                ' give "/a/b/bin" again; trimming first makes each pass go up one level,
                ' "/a/b/bin/" to "/a/b".
                Root = Path.GetDirectoryName(Root.TrimEnd("/"c, "\"c))
            End While
            ' The script path is quoted so a path with spaces stays one argument, and the trailing
            ' 0 is the script's argument; standard output is redirected, which requires
            ' UseShellExecute to be False, so the first line can be read below.
            Server = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Root, "stubs", "InvoicePortal", "server.py") & """ 0") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' ReadLine blocks until the server prints its first line, split on spaces into the
            ' port (index 0) and the certificate hash (index 1) that the callback below compares
            ' against.
            Dim Started = Server.StandardOutput.ReadLine().Split(" "c)
            ' Both services get the same host and port, given without a scheme; the e-invoicing
            ' fetch in the last test reads its variable back through InvoicePortalSync.ServiceUri.
            Environment.SetEnvironmentVariable("ZALRADEX_PORTAL_URI", "127.0.0.1:" & Started(0))
            Environment.SetEnvironmentVariable("ZALRADEX_INVOICESHARING_URI", "127.0.0.1:" & Started(0))
            Address = New Uri($"https://127.0.0.1:{Started(0)}/")
            ' Under Mono the TLS settings object is reached by reflection; on another runtime
            ' Type.GetType returns Nothing and both null-conditional calls are skipped.
            Dim MonoTls = Type.GetType("Mono.Security.Interface.MonoTlsSettings, Mono.Security")?.GetProperty("DefaultSettings").GetValue(Nothing)
            ' Tells Mono's TLS layer to consult the ServicePointManager callback set on the next
            ' line.
            MonoTls?.GetType().GetProperty("UseServicePointManagerCallback").SetValue(MonoTls, True)
            ' Only a certificate whose hash string equals the one the server printed is accepted,
            ' whatever policy errors are reported; a missing certificate or any other hash is
            ' refused.
            ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) certificate IsNot Nothing AndAlso certificate.GetCertHashString() = Started(1)
            ' These singletons are shared by the whole test process, so Dispose sets them back to
            ' SU and False.
            SELVINIAVersion.Instance.Type = SELVINIAType.MU
            SELVINIALicense.Instance.InvoicePortalLicense = True
            SELVINIALicense.Instance.UBLInvoiceLicense = True
        End Sub

        ''' <summary>
        ''' Seeds the stand-in or plays the approver (POST /admin/...).
        ''' </summary>
        Public Function Admin(Action As String, Data As Object) As String
            ' Sends Data serialized as JSON to admin/{Action}, blocks on the result, and returns
            ' the answer's InvoiceGUID field; every admin action must answer with that field, even
            ' where the caller discards it, or ToString on the missing value fails.
            Using Client As New HttpClient
                Return JObject.Parse(Client.PostAsync(New Uri(Address, "admin/" & Action), New StringContent(JsonConvert.SerializeObject(Data))).Result.Content.ReadAsStringAsync().Result)("InvoiceGUID").ToString
            End Using
        End Function

        ''' <summary>
        ''' Returns the server's whole admin/state snapshot; tests index into it by "Invoices" and
        ''' then by an approve-invoice GUID.
        ''' </summary>
        Public Function State() As JObject
            Using Client As New HttpClient
                Return JObject.Parse(Client.GetStringAsync(New Uri(Address, "admin/state")).Result)
            End Using
        End Function

        ''' <summary>
        ''' A portal call as InvoicePortalSync makes it: the sign-in stand-in's Bearer token and a
        ''' multipart form with the JSON part (and the given parts before it).
        ''' </summary>
        Public Async Function Post(Action As String, Request As Object, ParamArray Parts As HttpContent()) As Task(Of HttpResponseMessage)
            ' A token is requested on every call with the account credentials; its type and value
            ' become the Authorization header below.
            Dim Token = New AuthenticationContext("https://login.example/").AcquireToken("https://invoiceportalwebapi.example/", "client", New UserCredential(Account, Password))
            ' The client and form are disposed when the call returns; the response is not, and
            ' PostAsync's default completion reads the body before returning, so callers can still
            ' read it.
            Using Client As New HttpClient, Content As New MultipartFormDataContent
                Client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue(Token.AccessTokenType, Token.AccessToken)
                ' The given parts are added first and the JSON part last, so the server sees the
                ' file parts before the JSON that describes them.
                For Each Part In Parts
                    Content.Add(Part)
                Next
                Content.Add(New StringContent(JsonConvert.SerializeObject(Request)))
                Return Await Client.PostAsync(New Uri(Address, Action), Content)
            End Using
        End Function

        ''' <summary>
        ''' Undoes each change the constructor made to process-wide state, then ends the server
        ''' process.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            Environment.SetEnvironmentVariable("ZALRADEX_PORTAL_URI", Nothing)
            Environment.SetEnvironmentVariable("ZALRADEX_INVOICESHARING_URI", Nothing)
            SELVINIALicense.Instance.InvoicePortalLicense = False
            SELVINIALicense.Instance.UBLInvoiceLicense = False
            SELVINIAVersion.Instance.Type = SELVINIAType.SU
            Server.Kill()
            Server.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' The portal sync jobs through InvoicePortalSync as the view models call it, with the portal
    ''' account they read from the registry. Steps whose methods name WPF types (AddInvoiceToContent,
    ''' SavePDFFile / SaveInternetBankingFile / SaveUBLFile with LoadKingConfiguration.CheckIfDirectoryExists,
    ''' StartScreenViewModel) do not run under Mono: the tests make their calls as they are written
    ''' and run the program's steps before and after them.
    ''' </summary>
    Public Class InvoicePortalTests
        Implements IClassFixture(Of PortalStandIn)
        ''' <summary>
        ''' xUnit builds a new instance of this class for every test, so Data, Splash, Sync and
        ''' AnnaID start fresh in each test, while Portal is the one shared fixture.
        ''' </summary>
        Private ReadOnly Portal As PortalStandIn
        Private ReadOnly Data As New King.KingTestData
        Private ReadOnly Splash As New King.Splash
        Private ReadOnly Sync As New InvoicePortalSync

        Public Sub New(Portal As PortalStandIn)
            Me.Portal = Portal
        End Sub

        ''' <summary>
        ''' A one-page empty A4 PDF (595 by 842 points), built once and shared by every test as
        ''' upload data and as the expected bytes and length.
        ''' </summary>
        Private Shared ReadOnly Pdf As Byte() = NewPdf()

        Private Shared Function NewPdf() As Byte()
            Dim Builder As New PdfDocumentBuilder
            Builder.AddPage(595, 842)
            Return Builder.Build()
        End Function

        ''' <summary>
        ''' A purchase invoice exported as KingFeedbackViewModel leaves it (Geexporteerd: in approval)
        ''' with an approval row of approver Anna.
        ''' </summary>
        Private Function InApproval(Number As String, Total As Decimal, VAT As Decimal) As Invoice
            ' The invoice is exported first; its type and status are then set and written back,
            ' leaving a purchase invoice in the exported state.
            Dim Invoice = Data.Invoice(Number, Total, VAT)
            Data.Export(Invoice)
            Invoice.InvoiceType = "CRED"
            Invoice.FactuurStatus = SELVINIA.Enums.Enums.InvoiceStatus.Geexporteerd
            Invoice.UpdateInvoice(Invoice, True, False, False, Nothing)
            ' The approver is created only on the first call in a test, so a second invoice (P-300
            ' in the refresh test) reuses the same approver; Single requires that the
            ' configuration has exactly one approver.
            If AnnaID = 0 Then
                Dim UserID = User.SaveUser(New User With {.UserName = "Anna", .UserEmail = "anna@example.nl", .Password = "", .WorkflowUser = True}, True)
                Call New WorkflowApprover().SaveWorkflowApprover(New WorkflowApprover With {.WorkflowApproverName = "Anna", .WorkflowApproverEmail = "anna@example.nl", .UserID = UserID, .isActive = True, .KingConfigID = Data.Config.ID, .ApproverGUID = "anna-guid"})
                AnnaID = WorkflowApprover.GetWorkflowApproversByKingConfigID(CInt(Data.Config.ID)).Single.ID
            End If
            ' One approval row per invoice: status Nieuw, first in order, for the approver created
            ' above.
            MatchApproversToInvoice.SaveOrUpdateWorkflowApproveInvoice(New WorkflowApproveInvoice With {.InvoiceID = Invoice.ID, .ApproverID = AnnaID, .ApprovalStatus = ApproveInvoiceStatus.Nieuw, .ApproveOrder = 1, .MatchingRules = 1})
            Return Invoice
        End Function
        Private AnnaID As Long

        ''' <summary>
        ''' An invoice in approval (by default P-200) sent for approval as GenerateInvoiceForPortalAsync
        ''' sends it (the JSON part with the fields AddInvoiceToContent fills that the portal files it
        ''' under), its result handled by ProcessSyncResult.
        ''' </summary>
        Private Async Function SendForApproval(Optional Invoice As Invoice = Nothing) As Task(Of WorkflowApproveInvoice)
            ' With no invoice given, P-200 with total 121 and VAT 21 is set up in approval.
            Invoice = If(Invoice, InApproval("P-200", 121D, 21D))
            ' The admin row (named F2KADMIN) is left out, so only the approver's row is sent;
            ' Rows.Single at the end relies on there being exactly one such row.
            Dim Rows = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(Invoice.ID, True, False, Sync.GetSELVINIAAdminID(CInt(Data.Config.ID)), False).Where(Function(x) x.ApproverName <> "F2KADMIN").ToList
            Dim Content As New MultipartFormDataContent
            ' The PDF part is built in its own form, and Content.ToArray passes its parts on to
            ' Post, which places them before the JSON part.
            InvoicePortalSync.AddPDFToContent(Content, Invoice, PortalStandIn.Account)
            ' Each approval row becomes one portal approver, its ApproverGUID used as the account
            ' name and its status enum sent as the integer text.
            Dim Response = Await Portal.Post("api/invoices/InvoicesUploadedFromSELVINIA",
                New PortalInvoice With {.ExternalInvoiceID = Invoice.ExternalInvoiceID, .CreditorNumber = Invoice.CreditorNumber, .KingAdministratieCode = Data.Config.AdministratieCode, .AzureAccountName = PortalStandIn.Account,
                                        .Approvercollection = Rows.Select(Function(x) New PortalApprover With {.AzureAccountName = x.ApproverGUID, .Name = x.ApproverName, .ApproveOrder = x.ApproveOrder, .SELVINIAApproveInvoiceID = x.ID, .ApprovalStatus = CInt(x.ApprovalStatus).ToString}).ToList},
                Content.ToArray)
            ' The portal's answer is handed to ProcessSyncResult as the program does, and the row
            ' is then read back so that it carries the GUIDs that call stored.
            Dim Result = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(Await Response.Content.ReadAsStringAsync())
            Assert.True(InvoicePortalSync.ProcessSyncResult(Result, Rows, Invoice).Success)
            Return WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(Rows.Single.ID)
        End Function

        <Fact>
        Public Async Function AnInvoiceSentForApprovalGetsItsPortalGuidsOnItsApprovalRows() As Task
            Dim Row = Await SendForApproval()

            ' The portal files the invoice under the approve-invoice GUID stored on the row.
            Dim OnPortal = Portal.State()("Invoices")(Row.ApproveInvoiceGUID)
            Assert.Equal("P-200", OnPortal.Value(Of String)("ExternalInvoiceID"))
            ' Only the end of the file name is fixed, "_P-200.pdf"; the part before the underscore
            ' comes from AddPDFToContent.
            Assert.EndsWith("_P-200.pdf", OnPortal("Files").Single.ToString)
            ' The one approval on the portal carries the same GUID as the row, and that GUID finds
            ' the row back in the database.
            Assert.Equal(Row.PortalApprovalGUID, OnPortal("Approvals").Single.Value(Of String)("ApprovalGUID"))
            Assert.Equal(Row.ID, WorkflowApproveInvoice.GetApproveInvoiceByApprovalGUID(Row.PortalApprovalGUID).Single.ID)
        End Function

        <Fact>
        Public Async Function TheApproversDecisionComesBackAndTheProgramsChangesReachThePortal() As Task
            Dim Row = Await SendForApproval()
            ' Re-reads the last sync time on every call, so each status sync starts from the time
            ' the previous one stored.
            Dim StatusSync = Function() Sync.GetInvoiceApprovalStatusAsync(PortalStandIn.Account, PortalStandIn.Password, Data.Config, New KingConfig().GetLastInvoicePortalSync(Data.Config.ID), Data.Messages, Splash)
            Using Data.StartWebservice("V2")
                ' The approver approves on the portal, in the numbers the program sends (ApproveInvoiceStatus).
                Portal.Admin("approval", New With {.ApprovalGUID = Row.PortalApprovalGUID, .ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd, .Comments = "akkoord"})

                Assert.True((Await StatusSync()).Success)

                Row = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(Row.ID)
                Assert.Equal((ApproveInvoiceStatus.Goedgekeurd, "akkoord"), (Row.ApprovalStatus, Row.Comments))
                ' After a sync, the stored last-sync time equals the row's last portal update, the
                ' change just read.
                Assert.Equal(Row.InvoicePortalLastUpdated.Value, New KingConfig().GetLastInvoicePortalSync(Data.Config.ID))
                ' The approval decision is written as a comment on the King invoice of creditor
                ' 1001, number P-200, joining the step name, the approver, the status and the
                ' comment text.
                Assert.Equal("Fiattering; Anna Goedgekeurd: akkoord", KingDatabase.GetKingInvoiceComments("1001", "P-200"))

                ' The approval list (WorkflowStatusViewModel) sends the row as it stands; the next
                ' sync (past the second the program skips) reads it back approved.
                Dim Listed = Await Sync.SetInvoiceApprovalStatusAsync(PortalStandIn.Account, PortalStandIn.Password, {Row}.ToList, Row.ApproveInvoiceGUID, Data.Messages, Splash)
                ' The answer hands back the approval GUID for the row that was sent.
                Assert.Equal(Row.PortalApprovalGUID, Listed.ApproverGUIDCollection.Single.ApprovalGUID)
                ' 1100 ms rather than 1000 gives a margin, so the next sync falls in a later
                ' second than the stored sync time.
                Await Task.Delay(1100)
                Assert.True((Await StatusSync()).Success)
                Assert.Equal(ApproveInvoiceStatus.Goedgekeurd, WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(Row.ID).ApprovalStatus)

                ' A comment with braces, synced with the file log on, is logged as it stands.
                Await Task.Delay(1100)
                ' "{1}" is a format placeholder with no argument behind it, so a log line built
                ' with String.Format over the comment would throw; the last check shows the
                ' comment is stored unchanged.
                Portal.Admin("approval", New With {.ApprovalGUID = Row.PortalApprovalGUID, .ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd, .Comments = "akkoord {1}"})
                ' File logging is on only for this one sync; Finally turns it off even when the
                ' assertion fails, so later tests do not log to file.
                SELVINIA.Helpers.Logging.EnableFileLogging(Path.Combine(Path.GetTempPath(), "Factuur2King20.Tests.Logging"))
                Try
                    Assert.True((Await StatusSync()).Success)
                Finally
                    SELVINIA.Helpers.Logging.DisableFileLogging()
                End Try
                Assert.Equal("akkoord {1}", WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(Row.ID).Comments)
            End Using

            ' Removing the approver (status 99) and finishing the invoice (status 50).
            Assert.True((Await Sync.UpdateApprovalStatusAsync(PortalStandIn.Account, PortalStandIn.Password, Row.PortalApprovalGUID, 99, Row.ApproveInvoiceGUID, Row.ApproverGUID, Data.Messages, Splash)).Success)
            Assert.True((Await Sync.UpdatePortalApprovalStatusAsync(PortalStandIn.Account, PortalStandIn.Password, Row.ApproveInvoiceGUID, 50, Data.Messages, Splash)).Success)

            Dim OnPortal = Portal.State()("Invoices")(Row.ApproveInvoiceGUID)
            ' Both statuses reached the portal, and the removed approval is marked archived there.
            Assert.Equal((50, 99, True), (OnPortal.Value(Of Integer)("InvoiceStatus"), OnPortal("Approvals").Single.Value(Of Integer)("ApprovalStatus"), OnPortal("Approvals").Single.Value(Of Boolean)("Archived")))
        End Function

        <Fact>
        Public Async Function AnInvoiceWhoseUploadFailedIsSentOnTheNextRefreshAndAFinishedOneIsNot() As Task
            ' P-200 went to the portal and was finished (WorkflowStatusViewModel's unblock); the upload of P-300 failed.
            Dim Finished = Await SendForApproval()
            ' Marking P-200 unblocked in King makes it finished, which keeps it out of the list of
            ' invoices still to send.
            Call New Invoice().UpdateInvoiceStatus(Finished.InvoiceID, SELVINIA.Enums.Enums.InvoiceStatus.GedeblokkeerdInKing)
            ' P-300 is set up in approval but never posted, the state a failed upload leaves.
            InApproval("P-300", 242D, 42D)

            ' The dashboard's refresh (SendMissingInvoicesToPortal) picks P-300 with what the upload sends.
            Dim Missing = Function() New WorkflowApproveInvoice().GetNotSyncedInvoiceIDsByKingConfigID(Data.Config.ID, Sync.GetSELVINIAAdminID(CInt(Data.Config.ID)))
            ' Single: only P-300 comes back, since P-200 was finished; its total and VAT must
            ' match what the upload sends.
            Dim Failed = Missing().Single
            Assert.Equal(("P-300", 242D, 42D), (Failed.ExternalInvoiceID, Failed.InvoiceTotal.GetValueOrDefault, Failed.InvoiceVATTotal.GetValueOrDefault))
            ' The returned invoice must carry a FAingelezen value, which InApproval's export step
            ' sets.
            Assert.False(String.IsNullOrWhiteSpace(Failed.FAingelezen))
            ' Sent as the query returned it; once the upload succeeds, the query finds nothing
            ' more to send.
            Await SendForApproval(Failed)
            Assert.Empty(Missing())
        End Function

        <Fact>
        Public Async Function AnApproverChangeThatCouldNotBeSentIsSentOnTheNextRefresh() As Task
            Dim Row = Await SendForApproval()
            ' SaveApproverRowCommand_Execute stored the change marked for the portal; sending it failed.
            Row.Comments = "graag voor vrijdag"
            ' SyncToPortal marks the change as not yet sent; the query below finds rows by this
            ' mark.
            Row.SyncToPortal = True
            WorkflowApproveInvoice.UpdateApproveInvoice(Row, Row.LastUpdated)

            ' The dashboard's refresh (SendMissingUpdatedStatusSetToPortal, PrepareAndSendUpdatedApproveInvoiceToPortalAsync).
            Dim Pending = New WorkflowApproveInvoice().GetUpdatedInvoiceIDsByKingConfigID(CInt(Data.Config.ID)).Single
            ' Archived rows are left out, so only live approvals go to the portal.
            Dim Rows = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(Pending.InvoiceID, True, True, Sync.GetSELVINIAAdminID(CInt(Data.Config.ID)), False).Where(Function(x) Not x.Archived).ToList
            Assert.True((Await Sync.SetInvoiceApprovalStatusAsync(PortalStandIn.Account, PortalStandIn.Password, Rows, Pending.ApproveInvoiceGUID, Data.Messages, Splash)).Success)
            ' The comment changed locally reached the portal's one approval for this invoice.
            Assert.Equal("graag voor vrijdag", Portal.State()("Invoices")(Row.ApproveInvoiceGUID)("Approvals").Single.Value(Of String)("Comments"))
        End Function

        ''' <summary>
        ''' A download as FetchCustomerInvoicesAsync / FetchGo2UBLInvoicesAsync reads it (each file
        ''' part followed by its JSON part), each file written into the folder as the savers write
        ''' it: a PDF through the PDF processor, others as they came. Returns the JSON parts.
        ''' </summary>
        Private Async Function Download(Action As String, Request As SyncRequest, Folder As String) As Task(Of List(Of JObject))
            ' Folder must end in a separator, since each target is built by plain concatenation
            ' with the original file name.
            Directory.CreateDirectory(Folder)
            Dim Parts = Await (Await Portal.Post(Action, Request)).Content.ReadAsMultipartAsync()
            Dim Described As New List(Of JObject)
            ' The answer holds pairs, a file part at each even index followed by its JSON part, so
            ' it must have an even number of parts; an empty answer skips the loop and returns an
            ' empty list.
            For Part = 0 To Parts.Contents.Count - 1 Step 2
                Dim File = JObject.Parse(Await Parts.Contents(Part + 1).ReadAsStringAsync())
                Dim Target = Folder & File.Value(Of String)("OriginalName")
                ' A PDF is loaded and saved again by the DevExpress processor; any other type is
                ' written byte for byte.
                If Parts.Contents(Part).Headers.ContentType.MediaType = "application/pdf" Then
                    Using Processor As New DevExpress.Pdf.PdfDocumentProcessor
                        Processor.LoadDocument(Await Parts.Contents(Part).ReadAsStreamAsync())
                        Processor.SaveDocument(Target)
                    End Using
                Else
                    IO.File.WriteAllBytes(Target, Await Parts.Contents(Part).ReadAsByteArrayAsync())
                End If
                Described.Add(File)
            Next
            Return Described
        End Function

        <Fact>
        Public Async Function CustomerUploadsAreCountedDownloadedByInvoiceTypeAndMarkedReceived() As Task
            Dim Customer = "klant@portal.example"
            ' The customer user links the uploading portal account to this configuration's
            ' administration code.
            User.SaveUser(New User With {.UserName = "Klant", .UserEmail = "klant@example.nl", .Password = "", .PortalCustomer = True, .PortalCustomerKingAdministratieCode = Data.Config.AdministratieCode, .AzureADAccount = Customer}, True)
            ' Two uploads of different invoice types, 1 for purchase and 2 for sales; the count
            ' below covers both.
            Portal.Admin("uploaded", New With {.AzureAccountID = Customer, .InvoiceType = 1, .OriginalName = "inkoop 1.pdf", .ContentType = "application/pdf", .Data = Pdf})
            Portal.Admin("uploaded", New With {.AzureAccountID = Customer, .InvoiceType = 2, .OriginalName = "verkoop 1.pdf", .ContentType = "application/pdf", .Data = Pdf})

            Assert.Equal(2, Await Sync.GetUploadedInvoicesCountAsync(PortalStandIn.Account, PortalStandIn.Password, Data.Config.AdministratieCode, Data.Messages, Splash))

            ' The purchase invoices (type 1) into the purchase hot folder (StartScreenViewModel.SyncPortalUploadsCommand_Execute).
            Dim HotFolder = Path.Combine(Data.Folder, "inkoop") & Path.DirectorySeparatorChar
            ' Single: only the type 1 upload comes down, saved under its original name, "inkoop
            ' 1.pdf".
            Dim Purchase = (Await Download("api/InvoicesUploaded/DownloadInvoicesUploaded", New SyncRequest With {.AzureAccountID = Customer, .InvoiceType = 1}, HotFolder)).Single
            Assert.Equal(Pdf.Length, New FileInfo(HotFolder & "inkoop 1.pdf").Length)
            ' The GUID from the file's JSON part marks it received; the count then drops from 2 to
            ' 1, the sales upload still waiting.
            Assert.True(Await Sync.SendCustomerInvoiceReceivedAsync(PortalStandIn.Account, PortalStandIn.Password, Purchase.Value(Of String)("InvoiceGUID"), Data.Messages, Splash))

            Assert.Equal(1, Await Sync.GetUploadedInvoicesCountAsync(PortalStandIn.Account, PortalStandIn.Password, Data.Config.AdministratieCode, Data.Messages, Splash))
            ' A second download with no purchase invoice waiting ends quietly: no new invoices.
            Dim Again = Await Sync.GetCustomerInvoicesAsync(PortalStandIn.Account, PortalStandIn.Password, HotFolder, Data.Config.AdministratieCode, 1, Data.Messages, Splash)
            ' With no type 1 upload left, the download returns no success and shows no message.
            Assert.Equal((False, 0), (Again.Success, Data.Messages.Shown.Count))
        End Function

        <Fact>
        Public Async Function Go2UBLInvoicesAreCountedDownloadedIntoTheUBLFolderAndMarkedProcessed() As Task
            Dim Go2UBL = "go2ubl@portal.example"
            ' The first call creates the invoice and returns its GUID; the XML is then added under
            ' that same GUID, so the count below is one invoice with two files.
            Dim InvoiceGUID = Portal.Admin("go2ubl", New With {.AzureAccountID = Go2UBL, .FileType = "PDF", .OriginalName = "ubl 7.pdf", .ContentType = "application/pdf", .Data = Pdf})
            Portal.Admin("go2ubl", New With {.AzureAccountID = Go2UBL, InvoiceGUID, .FileType = "XML", .OriginalName = "ubl 7.xml", .ContentType = "application/xml", .Data = Text.Encoding.UTF8.GetBytes("<Invoice/>")})

            ' Here the account and password are given directly rather than the fixture's
            ' constants.
            Assert.Equal(1, Await Sync.GetGo2UBLInvoicesCountAsync(Go2UBL, "geheim", Data.Config.AdministratieCode, Data.Messages, Splash))

            Dim UBLFolder = Path.Combine(Data.Folder, "UBL") & Path.DirectorySeparatorChar
            Dim Files = Await Download("api/InvoicesUBLWebservices/DownloadUBLInvoices", New SyncRequest With {.AzureAccountID = Go2UBL, .PostedBy = "GO2UBL"}, UBLFolder)
            ' The files come down in the order they were added, PDF then XML.
            Assert.Equal({"PDF", "XML"}, Files.Select(Function(x) x.Value(Of String)("FileType")))
            Assert.Equal("<Invoice/>", File.ReadAllText(UBLFolder & "ubl 7.xml"))
            ' Received is sent once per file type, both under the same invoice GUID, after which
            ' nothing is counted as waiting.
            For Each Downloaded In Files
                Assert.True(Await Sync.SendUBLInvoiceReceivedAsync(Go2UBL, "geheim", InvoiceGUID, Downloaded.Value(Of String)("FileType"), Data.Messages, Splash))
            Next

            Assert.Equal(0, Await Sync.GetGo2UBLInvoicesCountAsync(Go2UBL, "geheim", Data.Config.AdministratieCode, Data.Messages, Splash))
            ' A second download with nothing waiting: no error message, StartScreenViewModel's "no new invoices".
            Dim Again = Await Sync.GetGo2UBLInvoicesAsync(Go2UBL, "geheim", UBLFolder, Data.Config.AdministratieCode, Data.Messages, Splash)
            ' A second download with nothing waiting returns no success, an empty error message
            ' and no shown message.
            Assert.Equal((False, True, 0), (Again.Success, String.IsNullOrWhiteSpace(Again.ErrorMessage), Data.Messages.Shown.Count))
        End Function

        <Fact>
        Public Sub TheWaitingEInvoicesAreFetchedOneByOneWithTheirPDF()
            ' The Invoice root has no namespace; only the attachment elements use the UBL
            ' namespaces, and the lookups below use the same names.
            Dim cac As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
            Dim cbc As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
            Dim Ubl As New XElement("Invoice", New XElement(cac + "AdditionalDocumentReference", New XElement(cac + "Attachment",
                                    New XElement(cbc + "EmbeddedDocumentBinaryObject", New XAttribute("filename", "factuur 9.pdf"), Convert.ToBase64String(Pdf)))))
            ' These three values must equal the key, user and password seeded on the next line.
            With Data.Config
                .InvoiceSharingApiKey = "sleutel-1"
                .InvoiceSharingUser = "f2k"
                .InvoiceSharingPassword = "geheim"
            End With
            Portal.Admin("einvoicing", New With {.api_key = "sleutel-1", .User = "f2k", .Password = "geheim", .Document = Ubl.ToString})

            ' GetInvoiceSharingInvoices' request, repeated by SyncUBLServicesCommand_Execute until an empty answer.
            Dim Fetched As New List(Of String)
            ' Loop Until checks after each fetch, so at least one request is made; with one
            ' document waiting, the first answer is the document and the second is empty.
            Do
                ' ServiceUri is given the variable set in the constructor and a fallback address;
                ' the API key travels in the query string.
                Dim Request = WebRequest.Create(New Uri(InvoicePortalSync.ServiceUri("ZALRADEX_INVOICESHARING_URI", "https://secure.invoicesharing.com/"), String.Format("api/sharing/auto/invoice/get/new/next/purchase/UBL?api_key={0}", Data.Config.InvoiceSharingApiKey)))
                ' Basic authentication: user and password joined by a colon, encoded with the
                ' default encoding and then in Base64.
                Request.Headers("Authorization") = "Basic " + Convert.ToBase64String(Text.Encoding.Default.GetBytes(String.Format("{0}:{1}", Data.Config.InvoiceSharingUser, Data.Config.InvoiceSharingPassword)))
                Using Response = Request.GetResponse(), Reader As New StreamReader(Response.GetResponseStream())
                    Fetched.Add(Reader.ReadToEnd())
                End Using
            Loop Until String.IsNullOrWhiteSpace(Fetched.Last)

            ' SaveUBLPDF's attachment: the PDF by its file name.
            Dim Attachment = XDocument.Parse(Fetched.First).Root.Element(cac + "AdditionalDocumentReference").Element(cac + "Attachment").Element(cbc + "EmbeddedDocumentBinaryObject")
            ' Two fetches (the document and the empty answer), and the attachment keeps its file
            ' name.
            Assert.Equal((2, "factuur 9.pdf"), (Fetched.Count, Attachment.Attribute("filename").Value))
            ' The Base64 content decodes back to exactly the PDF that was seeded.
            Assert.Equal(Pdf, Convert.FromBase64String(Attachment.Value))
        End Sub
    End Class
End Namespace
