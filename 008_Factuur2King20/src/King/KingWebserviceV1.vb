Imports System.ServiceModel
Imports DevExpress.Mvvm
Imports Factuur2King20.KingWebservice
Imports log4net
Imports SELVINIA.Common
Imports SELVINIA.Helpers

Namespace Global.SELVINIA.King
    ''' <summary>
    ''' King Webservices 1, through the generated proxy (KingWebservice/): the service of an
    ''' administration at http://&lt;KingWebserviceLocation&gt;/&lt;AdministratieCode&gt;, the location being
    ''' "server:port". It has no access codes and can only block and unblock open items: comments,
    ''' invoice updates and removing journal entries need King Webservices 2. Every operation
    ''' answers (done, succeeded); on a failure the user is asked whether to try again, and "done"
    ''' is False when he wants to, so the callers' loops send it again.
    ''' </summary>
    Public Class KingWebserviceV1
        Implements Global.SELVINIA.Model.IWebservice

        Protected Shared _logger As ILog = LogManager.GetLogger(GetType(KingWebserviceV1).ToString)

        Protected Overridable Function Address(settings As WebserviceSettings) As String
            Return $"http://{settings.KingWebserviceLocation}/{settings.AdministratieCode}"
        End Function

        ''' <summary>
        ''' Runs one call on a new connection to the administration's service.
        ''' </summary>
        Protected Overridable Function CallKing(Of T)(settings As WebserviceSettings, Operation As Func(Of KingWebservicesSoapPort, T)) As T
            Dim Client As New KingWebservicesSoapPortClient(Binding(settings), New EndpointAddress(Address(settings)))
            Try
                Return Operation(Client)
            Finally
                Client.Abort()
            End Try
        End Function

        Protected Function Binding(settings As WebserviceSettings) As BasicHttpBinding
            Return New BasicHttpBinding(If(Address(settings).StartsWith("https:", StringComparison.OrdinalIgnoreCase), BasicHttpSecurityMode.Transport, BasicHttpSecurityMode.None))
        End Function

        ''' <summary>
        ''' Empty when the service answers its test call (with settings.AccessCode: the test code,
        ''' or the open-item code PasswordOsp that the workflow dashboard unblocks with), else the
        ''' message for the user.
        ''' </summary>
        Public Function IsWebServiceValid(settings As WebserviceSettings, PasswordOsp As String, PasswordRemoveInvoice As String, WorkflowEnabled As Boolean) As String Implements Global.SELVINIA.Model.IWebservice.IsWebServiceValid
            Try
                Dim sqlcode = CallKing(settings, Function(King) TestCall(King, settings.AccessCode = PasswordOsp))
                If sqlcode <> 0 Then Return $"De King Webservice {Address(settings)} weigert de testopdracht (sqlcode {sqlcode})."
                Return MissingAccessCodes(PasswordOsp, PasswordRemoveInvoice, WorkflowEnabled)
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error("IsWebServiceValid", ex)
                Return $"De King Webservice {Address(settings)} kan niet worden bereikt: {ex.Message}"
            End Try
        End Function

        ''' <summary>
        ''' King's test call, LocksVerwijderen; its sqlcode.
        ''' </summary>
        Protected Overridable Function TestCall(King As KingWebservicesSoapPort, WithOpenItemCode As Boolean) As Integer
            Return King.LocksVerwijderen(New LocksVerwijderenRequest).sqlcode
        End Function

        Protected Overridable Function MissingAccessCodes(PasswordOsp As String, PasswordRemoveInvoice As String, WorkflowEnabled As Boolean) As String
            Return ""
        End Function

        ''' <summary>
        ''' Blocks the open item (settings.CreditorNumber, ExternalInvoiceID, in the book year of
        ''' InvoiceDate), unless settings.BlockInvoiceInKing says it must not be blocked.
        ''' </summary>
        Public Function BlockInvoiceInKing(settings As WebserviceSettings) As Tuple(Of Boolean, Boolean) Implements Global.SELVINIA.Model.IWebservice.BlockInvoiceInKing
            If Not settings.BlockInvoiceInKing Then Return Tuple.Create(True, True)
            Return SetBlocked(settings, True)
        End Function

        ''' <summary>
        ''' Unblocks the open item, unless settings.BlockInvoiceInKing keeps it blocked (the
        ''' administration keeps approved invoices blocked).
        ''' </summary>
        Public Function UnblockInvoiceInKing(settings As WebserviceSettings) As Tuple(Of Boolean, Boolean) Implements Global.SELVINIA.Model.IWebservice.UnblockInvoiceInKing
            If settings.BlockInvoiceInKing Then Return Tuple.Create(True, True)
            Return SetBlocked(settings, False)
        End Function

        ''' <summary>
        ''' Gives the open item the block state settings.BlockInvoiceInKing asks for; King
        ''' Webservices 1 cannot take the comment itself.
        ''' </summary>
        Public Overridable Function UpdateCommentInKing(settings As WebserviceSettings, InvoiceID As Long, OriginalApprovalStatus As String, ApprovalStatus As String, InvoiceComments As String, UserHasOverWritten As Boolean) As Tuple(Of Boolean, Boolean) Implements Global.SELVINIA.Model.IWebservice.UpdateCommentInKing
            Return SetBlocked(settings, settings.BlockInvoiceInKing)
        End Function

        Public Overridable Function UpdateInvoiceInKing(settings As WebserviceSettings, Comment As String, JournalBookYearDate As String) As Tuple(Of Boolean, Boolean) Implements Global.SELVINIA.Model.IWebservice.UpdateInvoiceInKing
            Return NotAvailable("UpdateInvoiceInKing")
        End Function

        Public Overridable Function DeleteInvoiceInKing(settings As WebserviceSettings, JournalBookYearDate As String, BookingNumber As String, JournalPostNumber As String) As Tuple(Of Boolean, Boolean) Implements Global.SELVINIA.Model.IWebservice.DeleteInvoiceInKing
            Return NotAvailable("DeleteInvoiceInKing")
        End Function

        Private Function NotAvailable(Operation As String) As Tuple(Of Boolean, Boolean)
            If Logging.IsLoggingEnabled Then _logger.Info($"     {Operation} needs King Webservices 2")
            Return Tuple.Create(True, False)
        End Function

        Private Function SetBlocked(settings As WebserviceSettings, Blocked As Boolean) As Tuple(Of Boolean, Boolean)
            Return Answer(settings, If(Blocked, "blokkeren", "deblokkeren"),
                          Function(King) King.OpenstaandePostWijzigen(New OpenstaandePostWijzigenRequest(BoekjaarCode(settings.InvoiceDate), settings.CreditorNumber, settings.ExternalInvoiceID, If(Blocked, 1S, 0S))).sqlcode)
        End Function

        ''' <summary>
        ''' Runs a call that answers a sqlcode (0: done) for the open item of settings.
        ''' </summary>
        Protected Function Answer(settings As WebserviceSettings, Action As String, Operation As Func(Of KingWebservicesSoapPort, Integer)) As Tuple(Of Boolean, Boolean)
            Dim Message As String
            Try
                Dim sqlcode = CallKing(settings, Operation)
                If sqlcode = 0 Then Return Tuple.Create(True, True)
                Message = $"Het {Action} van factuur {settings.ExternalInvoiceID} van {settings.CreditorNumber} is mislukt: King kent deze post niet (sqlcode {sqlcode})."
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled Then _logger.Error(Action, ex)
                Message = $"Het {Action} van factuur {settings.ExternalInvoiceID} van {settings.CreditorNumber} in King is mislukt: {ex.Message}"
            End Try
            If settings.MessageBoxService Is Nothing Then Return Tuple.Create(True, False)
            settings.SplashScreenService?.HideSplashScreen()
            Dim Retry = settings.MessageBoxService.ShowMessage($"{Message}{Environment.NewLine}{Environment.NewLine}Nogmaals proberen?", "Fout bij King Webservice", MessageButton.YesNo, MessageIcon.Error, MessageResult.Yes) = MessageResult.Yes
            Return Tuple.Create(Not Retry, False)
        End Function

        ''' <summary>
        ''' The code of King's book year that holds the date.
        ''' </summary>
        Protected Shared Function BoekjaarCode(Value As Date) As String
            Return KingDatabase.GetBookYearList().FirstOrDefault(Function(x) CDate(x.StartDate).Date <= Value.Date AndAlso Value.Date <= CDate(x.EndDate).Date)?.Code
        End Function

    End Class
End Namespace
