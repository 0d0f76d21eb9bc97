' Gives the program a client proxy for the KingWebservicesSoapPort SOAP contract. Each operation
' hands its request object unchanged to the WCF channel that ClientBase builds, and returns
' whatever that channel returns. The constructors only decide how that channel finds its endpoint
' (named configuration, an explicit address or a Binding object) and pass those choices straight
' to ClientBase. Every operation exists as a blocking method and a Task-returning twin, and both
' go through the same MyBase.Channel, so they share one channel, its binding, its timeouts and its
' state. Nothing here checks, copies or changes requests or responses, and callers should Close
' the client when done, or Abort it once it has faulted.
Option Strict On
Option Explicit On

Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace KingWebservice
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these one-line forwarders, so stepping into
    ''' a call lands past them; to inspect traffic, break on the caller side or enable WCF message
    ''' tracing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class KingWebservicesSoapPortClient
        Inherits System.ServiceModel.ClientBase(Of Factuur2King20.KingWebservice.KingWebservicesSoapPort)
        Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort
        
        ''' <summary>
        ''' With no arguments ClientBase searches the application configuration for a client
        ''' endpoint whose contract matches; it throws InvalidOperationException when there is none,
        ''' or when more than one matches and none is chosen by name.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The name must equal the name attribute of a client endpoint element in configuration; a
        ''' name that matches nothing throws when the client is constructed, not at the first call.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Binding and behaviors still come from the named configuration entry, but the configured
        ''' address is replaced by this string, which is turned into an EndpointAddress, so a
        ''' malformed URI fails here.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but an already built EndpointAddress can also carry
        ''' identity and address headers that a plain string cannot express.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' No configuration file is read on this path; the binding alone decides message version,
        ''' encoding, security and timeouts, so it must match what the service expects because
        ''' nothing fills in gaps.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The response object comes back as the channel produced it; a SOAP fault returned by the
        ''' service is raised here as a FaultException, so callers that must continue after a
        ''' rejected request need their own Try block.
        ''' </summary>
        Public Function OrderVrijeRubriekToevoegen(ByVal request As Factuur2King20.KingWebservice.OrderVrijeRubriekToevoegenRequest) As Factuur2King20.KingWebservice.OrderVrijeRubriekToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderVrijeRubriekToevoegen
            Return MyBase.Channel.OrderVrijeRubriekToevoegen(request)
        End Function
        
        ''' <summary>
        ''' Returns a Task straight away instead of blocking; the Task completes with the response,
        ''' and a fault or communication error is rethrown when the Task is awaited or its Result is
        ''' read.
        ''' </summary>
        Public Function OrderVrijeRubriekToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.OrderVrijeRubriekToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.OrderVrijeRubriekToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderVrijeRubriekToevoegenAsync
            Return MyBase.Channel.OrderVrijeRubriekToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' The first access to MyBase.Channel on a new client creates and opens the channel
        ''' implicitly, so the first operation called, whichever it is, also pays the connection
        ''' setup cost.
        ''' </summary>
        Public Function OrderToevoegen(ByVal request As Factuur2King20.KingWebservice.OrderToevoegenRequest) As Factuur2King20.KingWebservice.OrderToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderToevoegen
            Return MyBase.Channel.OrderToevoegen(request)
        End Function
        
        ''' <summary>
        ''' The blocking variant holds the calling thread until the reply arrives or the binding's
        ''' SendTimeout passes; this variant frees the thread, but the same timeout still ends the
        ''' Task with a TimeoutException.
        ''' </summary>
        Public Function OrderToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.OrderToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.OrderToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderToevoegenAsync
            Return MyBase.Channel.OrderToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' Each call is one separate round trip; this class neither batches nor links calls, so any
        ''' relation between records must be expressed in the request fields that the caller fills
        ''' in.
        ''' </summary>
        Public Function OrderRegelToevoegen(ByVal request As Factuur2King20.KingWebservice.OrderRegelToevoegenRequest) As Factuur2King20.KingWebservice.OrderRegelToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderRegelToevoegen
            Return MyBase.Channel.OrderRegelToevoegen(request)
        End Function
        
        ''' <summary>
        ''' Awaiting the returned Task resumes on the captured synchronization context by default,
        ''' so a caller that blocks on Result from that same context can deadlock.
        ''' </summary>
        Public Function OrderRegelToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.OrderRegelToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.OrderRegelToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderRegelToevoegenAsync
            Return MyBase.Channel.OrderRegelToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' A request of Nothing is not caught here; it goes straight to the channel, so the outcome
        ''' depends on serialization and on the service rather than on this method.
        ''' </summary>
        Public Function OrderColloToevoegen(ByVal request As Factuur2King20.KingWebservice.OrderColloToevoegenRequest) As Factuur2King20.KingWebservice.OrderColloToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderColloToevoegen
            Return MyBase.Channel.OrderColloToevoegen(request)
        End Function
        
        ''' <summary>
        ''' Forwards to the channel's own asynchronous operation rather than wrapping the blocking
        ''' one, so no extra thread is held while waiting for the reply.
        ''' </summary>
        Public Function OrderColloToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.OrderColloToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.OrderColloToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OrderColloToevoegenAsync
            Return MyBase.Channel.OrderColloToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' The blocking and the Task variant target the same service action; calling both for one
        ''' change sends the request twice.
        ''' </summary>
        Public Function OpenstaandePostWijzigen(ByVal request As Factuur2King20.KingWebservice.OpenstaandePostWijzigenRequest) As Factuur2King20.KingWebservice.OpenstaandePostWijzigenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OpenstaandePostWijzigen
            Return MyBase.Channel.OpenstaandePostWijzigen(request)
        End Function
        
        ''' <summary>
        ''' Starting several Task calls before awaiting them puts them all on the one shared
        ''' channel; whether they actually run in parallel depends on the binding and the service,
        ''' not on this class.
        ''' </summary>
        Public Function OpenstaandePostWijzigenAsync(ByVal request As Factuur2King20.KingWebservice.OpenstaandePostWijzigenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.OpenstaandePostWijzigenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.OpenstaandePostWijzigenAsync
            Return MyBase.Channel.OpenstaandePostWijzigenAsync(request)
        End Function
        
        ''' <summary>
        ''' A transport failure raises CommunicationException and can leave the channel Faulted;
        ''' from then on every operation of this client fails, and the instance has to be Aborted
        ''' and replaced rather than reused.
        ''' </summary>
        Public Function LocksVerwijderen(ByVal request As Factuur2King20.KingWebservice.LocksVerwijderenRequest) As Factuur2King20.KingWebservice.LocksVerwijderenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.LocksVerwijderen
            Return MyBase.Channel.LocksVerwijderen(request)
        End Function
        
        ''' <summary>
        ''' An exception is stored in the returned Task instead of being thrown to the caller, so a
        ''' Task that is never awaited hides the failure completely.
        ''' </summary>
        Public Function LocksVerwijderenAsync(ByVal request As Factuur2King20.KingWebservice.LocksVerwijderenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.LocksVerwijderenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.LocksVerwijderenAsync
            Return MyBase.Channel.LocksVerwijderenAsync(request)
        End Function
        
        ''' <summary>
        ''' Exceptions are neither caught nor translated here, so callers receive the raw WCF
        ''' exception types: FaultException, CommunicationException or TimeoutException.
        ''' </summary>
        Public Function JournaalregelToevoegen(ByVal request As Factuur2King20.KingWebservice.JournaalregelToevoegenRequest) As Factuur2King20.KingWebservice.JournaalregelToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.JournaalregelToevoegen
            Return MyBase.Channel.JournaalregelToevoegen(request)
        End Function
        
        ''' <summary>
        ''' Cancelling is not possible through this signature; to stop waiting early, the caller has
        ''' to Abort the whole client, which fails every call outstanding on it.
        ''' </summary>
        Public Function JournaalregelToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.JournaalregelToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.JournaalregelToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.JournaalregelToevoegenAsync
            Return MyBase.Channel.JournaalregelToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' The response object is built by the channel from the reply message; this method only
        ''' passes it on and keeps no reference, so the caller owns it.
        ''' </summary>
        Public Function JournaalpostToevoegen(ByVal request As Factuur2King20.KingWebservice.JournaalpostToevoegenRequest) As Factuur2King20.KingWebservice.JournaalpostToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.JournaalpostToevoegen
            Return MyBase.Channel.JournaalpostToevoegen(request)
        End Function
        
        ''' <summary>
        ''' Awaiting this Task yields the same response type as the blocking variant, so code can
        ''' switch between the two without changing how it reads results.
        ''' </summary>
        Public Function JournaalpostToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.JournaalpostToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.JournaalpostToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.JournaalpostToevoegenAsync
            Return MyBase.Channel.JournaalpostToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' Like every method here it is a single line that returns the channel's result; any retry,
        ''' logging or field validation has to be added by the caller.
        ''' </summary>
        Public Function DebiteurWijzigen(ByVal request As Factuur2King20.KingWebservice.DebiteurWijzigenRequest) As Factuur2King20.KingWebservice.DebiteurWijzigenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.DebiteurWijzigen
            Return MyBase.Channel.DebiteurWijzigen(request)
        End Function
        
        Public Function DebiteurWijzigenAsync(ByVal request As Factuur2King20.KingWebservice.DebiteurWijzigenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.DebiteurWijzigenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.DebiteurWijzigenAsync
            Return MyBase.Channel.DebiteurWijzigenAsync(request)
        End Function
        
        ''' <summary>
        ''' Because the request is handed on by reference without copying, changing the request
        ''' object from another thread while the call runs can change what gets serialized.
        ''' </summary>
        Public Function DebiteurToevoegen(ByVal request As Factuur2King20.KingWebservice.DebiteurToevoegenRequest) As Factuur2King20.KingWebservice.DebiteurToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.DebiteurToevoegen
            Return MyBase.Channel.DebiteurToevoegen(request)
        End Function
        
        Public Function DebiteurToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.DebiteurToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.DebiteurToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.DebiteurToevoegenAsync
            Return MyBase.Channel.DebiteurToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' Each blocking call leaves the client's state unchanged on success, so the same instance
        ''' can serve any number of operations in sequence until it is closed.
        ''' </summary>
        Public Function CrediteurWijzigen(ByVal request As Factuur2King20.KingWebservice.CrediteurWijzigenRequest) As Factuur2King20.KingWebservice.CrediteurWijzigenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.CrediteurWijzigen
            Return MyBase.Channel.CrediteurWijzigen(request)
        End Function
        
        Public Function CrediteurWijzigenAsync(ByVal request As Factuur2King20.KingWebservice.CrediteurWijzigenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.CrediteurWijzigenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.CrediteurWijzigenAsync
            Return MyBase.Channel.CrediteurWijzigenAsync(request)
        End Function
        
        ''' <summary>
        ''' The request type determines the SOAP action and the message layout; passing a request
        ''' built for another operation is rejected by the compiler under Option Strict.
        ''' </summary>
        Public Function CrediteurToevoegen(ByVal request As Factuur2King20.KingWebservice.CrediteurToevoegenRequest) As Factuur2King20.KingWebservice.CrediteurToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.CrediteurToevoegen
            Return MyBase.Channel.CrediteurToevoegen(request)
        End Function
        
        Public Function CrediteurToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.CrediteurToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.CrediteurToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.CrediteurToevoegenAsync
            Return MyBase.Channel.CrediteurToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' Once Close or Abort has been called, reading MyBase.Channel fails, so any operation
        ''' attempted afterwards throws instead of reaching the service.
        ''' </summary>
        Public Function ContactpersoonWijzigen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonWijzigenRequest) As Factuur2King20.KingWebservice.ContactpersoonWijzigenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonWijzigen
            Return MyBase.Channel.ContactpersoonWijzigen(request)
        End Function
        
        Public Function ContactpersoonWijzigenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonWijzigenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonWijzigenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonWijzigenAsync
            Return MyBase.Channel.ContactpersoonWijzigenAsync(request)
        End Function
        
        ''' <summary>
        ''' The return value is whatever the service placed in its reply; this method does not check
        ''' it, so callers must inspect the response fields themselves.
        ''' </summary>
        Public Function ContactpersoonVrijeRubriekWijzigen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonVrijeRubriekWijzigenRequest) As Factuur2King20.KingWebservice.ContactpersoonVrijeRubriekWijzigenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonVrijeRubriekWijzigen
            Return MyBase.Channel.ContactpersoonVrijeRubriekWijzigen(request)
        End Function
        
        Public Function ContactpersoonVrijeRubriekWijzigenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonVrijeRubriekWijzigenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonVrijeRubriekWijzigenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonVrijeRubriekWijzigenAsync
            Return MyBase.Channel.ContactpersoonVrijeRubriekWijzigenAsync(request)
        End Function
        
        ''' <summary>
        ''' A reply that does not fit the expected response layout fails during deserialization
        ''' inside the channel, and the exception surfaces here as if the call itself had failed.
        ''' </summary>
        Public Function ContactpersoonToevoegen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonToevoegenRequest) As Factuur2King20.KingWebservice.ContactpersoonToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonToevoegen
            Return MyBase.Channel.ContactpersoonToevoegen(request)
        End Function
        
        Public Function ContactpersoonToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonToevoegenAsync
            Return MyBase.Channel.ContactpersoonToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' Nothing here makes the call idempotent; if a timeout occurs after the service has acted,
        ''' repeating the call may apply the change a second time.
        ''' </summary>
        Public Function ContactpersoonSelectiecodeVerwijderen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonSelectiecodeVerwijderenRequest) As Factuur2King20.KingWebservice.ContactpersoonSelectiecodeVerwijderenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonSelectiecodeVerwijderen
            Return MyBase.Channel.ContactpersoonSelectiecodeVerwijderen(request)
        End Function
        
        Public Function ContactpersoonSelectiecodeVerwijderenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonSelectiecodeVerwijderenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonSelectiecodeVerwijderenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonSelectiecodeVerwijderenAsync
            Return MyBase.Channel.ContactpersoonSelectiecodeVerwijderenAsync(request)
        End Function
        
        ''' <summary>
        ''' Operation timeouts come from the binding in use and cannot be set per call here; a
        ''' longer limit for one operation means changing the binding or the client's endpoint
        ''' settings.
        ''' </summary>
        Public Function ContactpersoonSelectiecodeToewijzen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonSelectiecodeToewijzenRequest) As Factuur2King20.KingWebservice.ContactpersoonSelectiecodeToewijzenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonSelectiecodeToewijzen
            Return MyBase.Channel.ContactpersoonSelectiecodeToewijzen(request)
        End Function
        
        Public Function ContactpersoonSelectiecodeToewijzenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonSelectiecodeToewijzenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonSelectiecodeToewijzenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonSelectiecodeToewijzenAsync
            Return MyBase.Channel.ContactpersoonSelectiecodeToewijzenAsync(request)
        End Function
        
        ''' <summary>
        ''' Faults declared by the service contract arrive as typed FaultException variants, while
        ''' undeclared ones arrive as plain FaultException; both pass through this method untouched.
        ''' </summary>
        Public Function ContactpersoonFunctieVerwijderen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonFunctieVerwijderenRequest) As Factuur2King20.KingWebservice.ContactpersoonFunctieVerwijderenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonFunctieVerwijderen
            Return MyBase.Channel.ContactpersoonFunctieVerwijderen(request)
        End Function
        
        Public Function ContactpersoonFunctieVerwijderenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonFunctieVerwijderenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonFunctieVerwijderenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonFunctieVerwijderenAsync
            Return MyBase.Channel.ContactpersoonFunctieVerwijderenAsync(request)
        End Function
        
        ''' <summary>
        ''' Credentials and message headers come from the client's endpoint and ClientCredentials,
        ''' which must be set before the first call because the channel is opened then.
        ''' </summary>
        Public Function ContactpersoonFunctieToewijzen(ByVal request As Factuur2King20.KingWebservice.ContactpersoonFunctieToewijzenRequest) As Factuur2King20.KingWebservice.ContactpersoonFunctieToewijzenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonFunctieToewijzen
            Return MyBase.Channel.ContactpersoonFunctieToewijzen(request)
        End Function
        
        Public Function ContactpersoonFunctieToewijzenAsync(ByVal request As Factuur2King20.KingWebservice.ContactpersoonFunctieToewijzenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.ContactpersoonFunctieToewijzenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.ContactpersoonFunctieToewijzenAsync
            Return MyBase.Channel.ContactpersoonFunctieToewijzenAsync(request)
        End Function
        
        ''' <summary>
        ''' The client imposes no order between operations; any sequence the service requires
        ''' between related calls has to be kept by the calling code.
        ''' </summary>
        Public Function BoekingsgangToevoegen(ByVal request As Factuur2King20.KingWebservice.BoekingsgangToevoegenRequest) As Factuur2King20.KingWebservice.BoekingsgangToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BoekingsgangToevoegen
            Return MyBase.Channel.BoekingsgangToevoegen(request)
        End Function
        
        Public Function BoekingsgangToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.BoekingsgangToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.BoekingsgangToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BoekingsgangToevoegenAsync
            Return MyBase.Channel.BoekingsgangToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' The blocking result is returned only after the full reply has been read, so a large
        ''' response holds the calling thread until the whole message has been received.
        ''' </summary>
        Public Function BoekingsgangAfsluiten(ByVal request As Factuur2King20.KingWebservice.BoekingsgangAfsluitenRequest) As Factuur2King20.KingWebservice.BoekingsgangAfsluitenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BoekingsgangAfsluiten
            Return MyBase.Channel.BoekingsgangAfsluiten(request)
        End Function
        
        Public Function BoekingsgangAfsluitenAsync(ByVal request As Factuur2King20.KingWebservice.BoekingsgangAfsluitenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.BoekingsgangAfsluitenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BoekingsgangAfsluitenAsync
            Return MyBase.Channel.BoekingsgangAfsluitenAsync(request)
        End Function
        
        ''' <summary>
        ''' With Option Strict On the signature accepts only this request type, so mistakes in
        ''' building the call are caught at compile time rather than at the service.
        ''' </summary>
        Public Function BankrekeningVerwijderen(ByVal request As Factuur2King20.KingWebservice.BankrekeningVerwijderenRequest) As Factuur2King20.KingWebservice.BankrekeningVerwijderenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BankrekeningVerwijderen
            Return MyBase.Channel.BankrekeningVerwijderen(request)
        End Function
        
        Public Function BankrekeningVerwijderenAsync(ByVal request As Factuur2King20.KingWebservice.BankrekeningVerwijderenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.BankrekeningVerwijderenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BankrekeningVerwijderenAsync
            Return MyBase.Channel.BankrekeningVerwijderenAsync(request)
        End Function
        
        ''' <summary>
        ''' A failed call does not roll back earlier calls made through this client; every operation
        ''' stands alone as far as this proxy is concerned.
        ''' </summary>
        Public Function BankrekeningToevoegen(ByVal request As Factuur2King20.KingWebservice.BankrekeningToevoegenRequest) As Factuur2King20.KingWebservice.BankrekeningToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BankrekeningToevoegen
            Return MyBase.Channel.BankrekeningToevoegen(request)
        End Function
        
        Public Function BankrekeningToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.BankrekeningToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.BankrekeningToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.BankrekeningToevoegenAsync
            Return MyBase.Channel.BankrekeningToevoegenAsync(request)
        End Function
        
        ''' <summary>
        ''' Forwarding through MyBase.Channel means a test that replaces the channel factory or
        ''' endpoint changes the behavior of every operation here at once.
        ''' </summary>
        Public Function AdresWijzigen(ByVal request As Factuur2King20.KingWebservice.AdresWijzigenRequest) As Factuur2King20.KingWebservice.AdresWijzigenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.AdresWijzigen
            Return MyBase.Channel.AdresWijzigen(request)
        End Function
        
        Public Function AdresWijzigenAsync(ByVal request As Factuur2King20.KingWebservice.AdresWijzigenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.AdresWijzigenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.AdresWijzigenAsync
            Return MyBase.Channel.AdresWijzigenAsync(request)
        End Function
        
        ''' <summary>
        ''' The blocking call returns only after the service has answered, so the response can be
        ''' read directly without further synchronization.
        ''' </summary>
        Public Function AdresToevoegen(ByVal request As Factuur2King20.KingWebservice.AdresToevoegenRequest) As Factuur2King20.KingWebservice.AdresToevoegenResponse Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.AdresToevoegen
            Return MyBase.Channel.AdresToevoegen(request)
        End Function
        
        ''' <summary>
        ''' Like the other Task variants this shares the single channel; disposing or closing the
        ''' client while this Task is still running ends it with an exception.
        ''' </summary>
        Public Function AdresToevoegenAsync(ByVal request As Factuur2King20.KingWebservice.AdresToevoegenRequest) As System.Threading.Tasks.Task(Of Factuur2King20.KingWebservice.AdresToevoegenResponse) Implements Factuur2King20.KingWebservice.KingWebservicesSoapPort.AdresToevoegenAsync
            Return MyBase.Channel.AdresToevoegenAsync(request)
        End Function
    End Class
End Namespace
