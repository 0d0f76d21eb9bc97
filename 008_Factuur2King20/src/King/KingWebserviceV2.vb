Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports Factuur2King20.KingWebservice
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers

Namespace Global.SELVINIA.King
    ''' <summary>
    ''' King Webservices 2: the operations of version 1 plus the comment of an open item and the
    ''' removal of a journal entry. The location holds the protocol ("https://server:port"), and
    ''' every call carries an access code (settings.AccessCode: the test, open item or removal code
    ''' of the configuration, as the caller chose it) in the SOAP header Toegangscode.
    ''' </summary>
    Public Class KingWebserviceV2
        Inherits KingWebserviceV1

        Private Const KingNamespace = "http://localhost:8080/DemoFin"

        <ServiceContract(Namespace:=KingNamespace)>
        Public Interface KingWebservicesV2SoapPort
            Inherits KingWebservicesSoapPort

            <OperationContract(Action:=KingNamespace & "/OpenstaandePostOpmerkingWijzigen"), XmlSerializerFormat>
            Function OpenstaandePostOpmerkingWijzigen(BoekjaarCode As String, OspRksInvoer As String, OspFactuurNummer As String, OspOpmerking As String) As <MessageParameter(Name:="sqlcode")> Integer

            <OperationContract(Action:=KingNamespace & "/JournaalpostVerwijderen"), XmlSerializerFormat>
            Function JournaalpostVerwijderen(BoekjaarCode As String, BoekGangNummer As String, JpNummer As String) As <MessageParameter(Name:="sqlcode")> Integer
        End Interface

        Protected Overrides Function Address(settings As WebserviceSettings) As String
            Return $"{settings.KingWebserviceLocation}/{settings.AdministratieCode}"
        End Function

        Protected Overrides Function CallKing(Of T)(settings As WebserviceSettings, Operation As Func(Of KingWebservicesSoapPort, T)) As T
            Dim Factory As New ChannelFactory(Of KingWebservicesV2SoapPort)(Binding(settings), New EndpointAddress(Address(settings)))
            Try
                Dim King = Factory.CreateChannel()
                Using New OperationContextScope(DirectCast(King, IContextChannel))
                    OperationContext.Current.OutgoingMessageHeaders.Add(MessageHeader.CreateHeader("Toegangscode", KingNamespace, settings.AccessCode))
                    Return Operation(King)
                End Using
            Finally
                Factory.Abort()
            End Try
        End Function

        ''' <summary>
        ''' The test code opens LocksVerwijderen only; with the open-item code the test is the
        ''' comment of no open item, which King answers with sqlcode 100 (no such post).
        ''' </summary>
        Protected Overrides Function TestCall(King As KingWebservicesSoapPort, WithOpenItemCode As Boolean) As Integer
            If Not WithOpenItemCode Then Return MyBase.TestCall(King, False)
            Dim sqlcode = DirectCast(King, KingWebservicesV2SoapPort).OpenstaandePostOpmerkingWijzigen("", "", "", "")
            Return If(sqlcode = 100, 0, sqlcode)
        End Function

        Protected Overrides Function MissingAccessCodes(PasswordOsp As String, PasswordRemoveInvoice As String, WorkflowEnabled As Boolean) As String
            If WorkflowEnabled AndAlso (String.IsNullOrWhiteSpace(PasswordOsp) OrElse String.IsNullOrWhiteSpace(PasswordRemoveInvoice)) Then
                Return "Vul in de configuratie de toegangscodes van King Webservices 2.0 in voor openstaande posten en voor het verwijderen van facturen, die de fiattering gebruikt."
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Gives the open item its block state (as version 1) and then the comment: InvoiceComments,
        ''' or else the invoice's approval state with each approver's status and comment. Without
        ''' either (an invoice without approvals) the open item keeps its comment.
        ''' </summary>
        Public Overrides Function UpdateCommentInKing(settings As WebserviceSettings, InvoiceID As Long, OriginalApprovalStatus As String, ApprovalStatus As String, InvoiceComments As String, UserHasOverWritten As Boolean) As Tuple(Of Boolean, Boolean)
            Dim Result = MyBase.UpdateCommentInKing(settings, InvoiceID, OriginalApprovalStatus, ApprovalStatus, InvoiceComments, UserHasOverWritten)
            If Not Result.Item2 Then Return Result
            Dim Comment = If(InvoiceComments, ApprovalComment(settings, InvoiceID, ApprovalStatus, UserHasOverWritten))
            If Comment Is Nothing Then Return Result
            Return SetComment(settings, Comment, settings.InvoiceDate)
        End Function

        Public Overrides Function UpdateInvoiceInKing(settings As WebserviceSettings, Comment As String, JournalBookYearDate As String) As Tuple(Of Boolean, Boolean)
            Return SetComment(settings, Comment, CDate(JournalBookYearDate))
        End Function

        ''' <summary>
        ''' Removes the journal entry BookingNumber (boekingsgang) / JournalPostNumber from the
        ''' book year of JournalBookYearDate.
        ''' </summary>
        Public Overrides Function DeleteInvoiceInKing(settings As WebserviceSettings, JournalBookYearDate As String, BookingNumber As String, JournalPostNumber As String) As Tuple(Of Boolean, Boolean)
            Return Answer(settings, "verwijderen van journaalpost " & BookingNumber,
                          Function(King) DirectCast(King, KingWebservicesV2SoapPort).JournaalpostVerwijderen(BoekjaarCode(CDate(JournalBookYearDate)), BookingNumber, JournalPostNumber))
        End Function

        Private Function SetComment(settings As WebserviceSettings, Comment As String, BookYearDate As Date) As Tuple(Of Boolean, Boolean)
            Return Answer(settings, "bijwerken van de opmerking",
                          Function(King) DirectCast(King, KingWebservicesV2SoapPort).OpenstaandePostOpmerkingWijzigen(BoekjaarCode(BookYearDate), settings.CreditorNumber, settings.ExternalInvoiceID, If(Comment, "").Left(255)))
        End Function

        Private Shared Function ApprovalComment(settings As WebserviceSettings, InvoiceID As Long, ApprovalStatus As String, UserHasOverWritten As Boolean) As String
            If settings.DeletedInvoiceInSELVINIA Then Return "Verwijderd uit de fiattering"
            Dim Approvals = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceID, True, True, 0, False).Where(Function(x) x.ApprovalStatus <> ApproveInvoiceStatus.Geannuleerd).ToList
            If Approvals.Count = 0 Then Return Nothing
            Dim Comment = "Fiattering" & If(String.IsNullOrWhiteSpace(ApprovalStatus), "", ": " & ApprovalStatus) & If(UserHasOverWritten, " (handmatig)", "")
            For Each Approval In Approvals
                Comment &= $"; {Approval.ApproverName} {Approval.ApprovalStatus}" & If(String.IsNullOrWhiteSpace(Approval.Comments), "", ": " & Approval.Comments)
            Next
            Return Comment
        End Function

    End Class
End Namespace
