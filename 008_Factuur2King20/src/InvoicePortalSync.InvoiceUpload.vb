' Sends invoices and approval-status changes to a web portal over HTTP, authenticating each call
' with an Azure AD token from AcquireAzureADToken. GenerateInvoiceForPortalAsync first checks that
' the invoice PDF exists. It then builds one multipart form holding the PDF, a PNG and the invoice
' with its approvers, posts it, and turns the JSON reply into a SyncInvoiceResult.
' UpdatePortalApprovalStatusAsync posts a single JSON status record instead. Each method creates
' its own HttpClient per call, using the shared HttpClientTimeout and WebAPIUri members. The
' upload reports failures to the user through the message box service, while the status update
' only returns them as ErrorMessage text.
Imports System.Net.Http
Imports System.Threading
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.Net
Imports log4net
Imports System.IO
Imports Newtonsoft.Json
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports System.Net.Http.Headers
Imports System.Security.Principal
Imports System.Linq.Expressions
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports PortalModel


Partial Public Class InvoicePortalSync


    ''' <summary>
    ''' StopSync is set to True when the caller should stop sending further invoices: on a time-out,
    ''' a connection error, a failed token request, or when no invoice content was built. A missing
    ''' file or an error reported by the portal leaves StopSync unset, so those results differ from
    ''' the batch-stopping ones.
    ''' </summary>
    Public Async Function GenerateInvoiceForPortalAsync(AppAzureAccount As String, AppAzurePassword As String, invoice As SELVINIA.Common.Model.Invoice, KingConfiguration As SELVINIA.Common.Model.KingConfig, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of SyncInvoiceResult)

        ' The PDF at KingPDFLocation must exist before any token or network work starts. If it is
        ' missing, the user is told and a plain failure is returned.
        If Not File.Exists(invoice.KingPDFLocation) Then

            SplashScreenService.HideSplashScreen()

            MessageBoxService.ShowMessage(
                        String.Format("Het doorsturen van factuur ""{1}"" naar het factuurportal is mislukt, het factuurbestand ontbreekt.{0}{0}Probeer het nog een keer (via het Facturen Dashboard) of neem contact op met de King helpdesk.", Environment.NewLine, invoice.ExternalInvoiceID),
                        "Factuurbestand niet gevonden", MessageButton.OK, MessageIcon.Error)

            Dim retval = New SyncInvoiceResult()
            retval.Success = False
            Return retval

        End If

        Dim response As HttpResponseMessage

        ' A Nothing result means no token was obtained. The whole Try block is then skipped, and
        ' the method falls through to the StopSync result at the end.
        Dim AuthResult As AuthenticationResult = Me.AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)

        If Not AuthResult Is Nothing Then

            ' These are declared outside the Try so that the Finally block can dispose them on
            ' every path.
            Dim HttpContent As New MultipartFormDataContent()
            Dim PDFGUID As String = ""
            Dim InvoiceAdded As Boolean = False
            Dim HttpClient As HttpClient = Nothing

            Try
              HttpClient = New HttpClient()
            HttpClient.Timeout = Me.HttpClientTimeout
            HttpClient.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue(AuthResult.AccessTokenType, AuthResult.AccessToken)

            Dim PDFName As String = AddPDFToContent(HttpContent, invoice, AppAzureAccount)
            ' An empty name means the PDF part was not added, so the PNG is only attached after a
            ' PDF. Any PNG failure is swallowed and the upload continues without it.
            If PDFName <> "" Then
                Try
                    PDFGUID = AddPNGToContent(HttpContent, invoice, AppAzureAccount, PDFName)
                Catch ex As Exception

                End Try
            End If

            Dim SELVINIAAdminID As Long = Me.GetSELVINIAAdminID(CInt(KingConfiguration.ID))

            Dim allWorkflowApproveInvoices As List(Of SELVINIA.Common.Model.WorkflowApproveInvoice) = SELVINIA.Common.Model.WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(invoice.ID, True, False, SELVINIAAdminID, False)


            ' Approvers named "F2KADMIN" are never sent to the portal. This filtered list is also
            ' the one handed to ProcessSyncResult.
            Dim WorkflowApproveInvoices As List(Of SELVINIA.Common.Model.WorkflowApproveInvoice) = allWorkflowApproveInvoices.Where(
            Function(x As SELVINIA.Common.Model.WorkflowApproveInvoice) x.ApproverName <> "F2KADMIN").ToList()

            ' With no remaining approvers, InvoiceAdded stays False and nothing is posted. The
            ' method then ends with the StopSync result below.
            If WorkflowApproveInvoices.Count > 0 Then

                Dim PortalApprovers As New List(Of PortalApprover)

                ' Approvals with status Geannuleerd are dropped only here. They still count in the
                ' check above and are still passed to ProcessSyncResult.
                For Each invoiceApprover As SELVINIA.Common.Model.WorkflowApproveInvoice In WorkflowApproveInvoices.Where(Function(x) x.ApprovalStatus <> SELVINIA.Enums.Enums.ApproveInvoiceStatus.Geannuleerd)

                    Dim PortapApprover As New PortalApprover

                    ' Dates go to the portal as strings in fixed patterns: date only here, and
                    ' date and time with milliseconds for LastUpdated.
                    PortapApprover.ApproveBeforeDate = invoiceApprover.ApproveBeforeDate.ToString("yyyy-MM-dd")
                    PortapApprover.AzureAccountName = invoiceApprover.ApproverGUID
                    PortapApprover.Name = invoiceApprover.ApproverName
                    PortapApprover.EmailAddress = invoiceApprover.ApproverEmail
                    PortapApprover.ApproveOrder = invoiceApprover.ApproveOrder
                    PortapApprover.ApproveGroup = invoiceApprover.ApproverGroup
                    PortapApprover.ApproveGroupOrder = invoiceApprover.ApproverGroupOrder
                    PortapApprover.MinimumApprovers = invoiceApprover.MinimumApprovers
                    PortapApprover.SELVINIAApproveInvoiceID = invoiceApprover.ID
                    PortapApprover.Archived = invoiceApprover.Archived
                    PortapApprover.LastUpdated = invoiceApprover.LastUpdated.ToString("yyyy-MM-ddTHH:mm:ss.fff")
                    PortapApprover.Comments = invoiceApprover.Comments
                    PortapApprover.LockForwarding = invoiceApprover.LockForwarding
                    ' The forward target and the creator are resolved by ID to their approver
                    ' GUIDs, which the portal receives in the ApproverName fields. This costs two
                    ' lookups per approver.
                    PortapApprover.ForwardToApproverName = SELVINIA.Common.Model.WorkflowApprover.GetWorkflowApproverByID(invoiceApprover.ForwardToApproverID).ApproverGUID
                    PortapApprover.ForwardedByApproverName = SELVINIA.Common.Model.WorkflowApprover.GetWorkflowApproverByID(invoiceApprover.CreatedByApproverID).ApproverGUID
                    PortapApprover.CreatedByApproverComment = invoiceApprover.CreatedByApproverComment
                    PortapApprover.ApproverCommentForNextApprover = invoiceApprover.ApproverCommentForNextApprover
                    ' The status is sent as the enum's numeric value in text, so a member with
                    ' value 2 becomes "2".
                    PortapApprover.ApprovalStatus = CType(invoiceApprover.ApprovalStatus, Integer).ToString

                    PortalApprovers.Add(PortapApprover)

                Next

                InvoiceAdded = AddInvoiceToContent(HttpContent, invoice, KingConfiguration, AppAzureAccount, PortalApprovers)

            End If

            If InvoiceAdded = True Then

                ' The path is resolved against WebAPIUri by standard Uri rules. Unless the base
                ' ends in "/", its last path segment is replaced by this path.
                Dim postUri As New Uri(WebAPIUri, "api/invoices/InvoicesUploadedFromSELVINIA")

                response = Await HttpClient.PostAsync(postUri, HttpContent)

                ' The body is read whatever the HTTP status code is. Only a parsable
                ' SyncInvoiceResult with Success True counts as a successful upload.
                Dim syncInvoiceResultString As String = response.Content.ReadAsStringAsync().Result

                Dim syncInvoiceResult As SyncInvoiceResult = Nothing
                Try
                    ' Invalid JSON leaves syncInvoiceResult as Nothing, which leads to the
                    ' unknown-error branch below.
                    syncInvoiceResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(syncInvoiceResultString)
                Catch ex As JsonException
                End Try

                If Not syncInvoiceResult Is Nothing Then

                    If syncInvoiceResult.Success = True Then

                      ' On success, the portal's result is handed on with the filtered approver
                      ' list and the invoice, and whatever ProcessSyncResult returns becomes this
                      ' method's result.
                      Return ProcessSyncResult(syncInvoiceResult, WorkflowApproveInvoices, invoice)


                    Else

                        SplashScreenService.HideSplashScreen()

                        MessageBoxService.ShowMessage(
                            String.Format("Er was een fout bij het doorsturen van factuur ""{2}"" van ""{3}"" naar het factuurportal:{0}{1}.{0}{0}Maak de benodigde wijzigingen en probeer het nog een keer.{0}Ontbrekende facturen kunnen opnieuw worden gestuurd via het Fiattering dashboard.", Environment.NewLine, syncInvoiceResult.ErrorMessage, invoice.ExternalInvoiceID, invoice.CustomerName),
                            "Fout bij doorsturen factuur naar factuurportal", MessageButton.OK, MessageIcon.Error)

                        Dim retval = New SyncInvoiceResult()
                        retval.Success = False
                        Return retval

                    End If

                Else

                    SplashScreenService.HideSplashScreen()

                    MessageBoxService.ShowMessage(
                        String.Format("Er was een onbekende fout bij het doorsturen van factuur ""{1}"" van ""{2}"" naar het factuurportal.{0}{0}Ontbrekende facturen kunnen opnieuw worden gestuurd via het Fiattering dashboard.", Environment.NewLine, invoice.ExternalInvoiceID, invoice.CustomerName),
                        "Onbekende fout bij doorsturen factuur naar factuurportal", MessageButton.OK, MessageIcon.Error)

                    Dim retval = New SyncInvoiceResult()
                    retval.Success = False
                    Return retval

                End If

            End If

            Catch ex As System.Threading.Tasks.TaskCanceledException

              ' No cancellation token is used, so this exception comes from the post exceeding
              ' HttpClientTimeout. The dialog title treats it as a time-out, and StopSync tells
              ' the caller to stop the batch.
              SplashScreenService.HideSplashScreen()

              MessageBoxService.ShowMessage(
                  String.Format("De taak voor doorsturen van facturen naar het factuurportal kan niet worden voltooid.{0}{0}Ontbrekende facturen kunnen opnieuw worden gestuurd via het Fiattering dashboard.", Environment.NewLine),
                  "Time-out bij communicatie met factuurportal", MessageButton.OK, MessageIcon.Error)

              Dim retval = New SyncInvoiceResult()
              retval.Success = False
              retval.StopSync = True
              Return retval

            Catch ex As HttpRequestException

              SplashScreenService.HideSplashScreen()

              MessageBoxService.ShowMessage(
                  String.Format("De taak voor doorsturen van facturen naar het factuurportal kan niet worden voltooid.{0}{0}Ontbrekende facturen kunnen opnieuw worden gestuurd via het Fiattering dashboard.", Environment.NewLine),
                  "Verbindingsfout bij maken verbinding met factuurportal", MessageButton.OK, MessageIcon.Error)

              Dim retval = New SyncInvoiceResult()
              retval.Success = False
              retval.StopSync = True
              Return retval

            Finally

              ' response stays Nothing unless the post completed, so it is checked before
              ' disposal. HttpClient is checked likewise in case its construction failed.
              If response IsNot Nothing Then response.Dispose()
              HttpContent.Dispose()
              If HttpClient IsNot Nothing Then HttpClient.Dispose()

            End Try

        End If

        Dim retval3 = New SyncInvoiceResult()
        retval3.Success = False
        retval3.StopSync = True
        Return retval3


    End Function


    ''' <summary>
    ''' Unlike the invoice upload, this method shows no dialog. Every failure comes back as Success
    ''' False with an ErrorMessage for the caller to display, and a parsed portal reply is returned
    ''' as is, including its own Success value.
    ''' </summary>
    Public Async Function UpdatePortalApprovalStatusAsync(AppAzureAccount As String, AppAzurePassword As String, ApproveInvoiceGUID As String, ApprovalStatus As Integer, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of SyncInvoiceResult)

        Dim AuthResult As AuthenticationResult = Me.AcquireAzureADToken(AppAzureAccount, AppAzurePassword, MessageBoxService, SplashScreenService, False, False)

        ' A missing token is reported as a credentials error, and no request is made.
        If AuthResult Is Nothing Then

            Dim retval = New SyncInvoiceResult()
            retval.Success = False
            retval.ErrorMessage = "Gebruikersnaam en/of wachtwoord onjuist"
            Return retval

        End If

        Dim HttpResult As New SyncInvoiceResult

        Try

            Dim HttpClient As New HttpClient()
            HttpClient.Timeout = Me.HttpClientTimeout
            HttpClient.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue(AuthResult.AccessTokenType, AuthResult.AccessToken)

            Dim postUri As New Uri(WebAPIUri, "api/invoices/updateapprovalstatus")

            Dim FormContent As New MultipartFormDataContent()

            ' Besides the invoice GUID and the numeric status, the record carries the account name
            ' and SELVINIAVersionNumber.
            Dim UpdateApprovalStatusData As New UpdateInvoiceStatus
            UpdateApprovalStatusData.AzureAccountID = AppAzureAccount
            UpdateApprovalStatusData.InvoiceGUID = ApproveInvoiceGUID
            UpdateApprovalStatusData.ApprovalStatus = ApprovalStatus
            UpdateApprovalStatusData.SELVINIAVersion = SELVINIAVersionNumber

            Dim stringPayload As String = JsonConvert.SerializeObject(UpdateApprovalStatusData)
            ' The serialized JSON is the form's only part and is added without a field name.
            FormContent.Add(New StringContent(stringPayload))

            Try

                ' An HttpRequestException from this post first passes through the inner Finally,
                ' which disposes the form and the client. It then reaches the outer Catch.
                Dim response As HttpResponseMessage = Await HttpClient.PostAsync(postUri, FormContent)

                Dim syncInvoiceResultString As String = response.Content.ReadAsStringAsync().Result

                Dim syncInvoiceResult As SyncInvoiceResult = Nothing
                Try
                    syncInvoiceResult = JsonConvert.DeserializeObject(Of SyncInvoiceResult)(syncInvoiceResultString)
                Catch ex As JsonException
                End Try

                If Not syncInvoiceResult Is Nothing Then

                    Return syncInvoiceResult

                End If

                ' This point is reached when the body is empty or not valid JSON, so no
                ' SyncInvoiceResult could be read from it.
                Dim unknownResult = New SyncInvoiceResult()
                unknownResult.Success = False
                unknownResult.ErrorMessage = "Onbekende fout"

                Return unknownResult

            Catch ex As TaskCanceledException

                ' No cancellation token is passed, so this exception signals that
                ' HttpClientTimeout elapsed during the post.
                Dim timeoutResult = New SyncInvoiceResult()
                timeoutResult.Success = False
                timeoutResult.ErrorMessage = "Time-out bij maken verbinding"

                Return timeoutResult

            Finally

                FormContent.Dispose()
                HttpClient.Dispose()

            End Try

        Catch ex As HttpRequestException

            Dim connectionResult = New SyncInvoiceResult()
            connectionResult.Success = False
            connectionResult.ErrorMessage = "Verbindingsfout bij maken verbinding"

            Return connectionResult

        End Try

    End Function

End Class
