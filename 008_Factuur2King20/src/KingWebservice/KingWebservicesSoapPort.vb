Namespace KingWebservice
    
    ''' <summary>
    ''' Client contract for the accounting web service. Namespace is the XML namespace of every
    ''' message and the prefix of every Action below, so it must match the service.
    ''' ConfigurationName is the name that the endpoint's contract attribute in the app
    ''' configuration has to use.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://localhost:8080/DemoFin", ConfigurationName:="KingWebservice.KingWebservicesSoapPort")>  _
    Public Interface KingWebservicesSoapPort
        
        ''' <summary>
        ''' Every operation follows this pattern. A service fault whose detail element is named
        ''' error arrives as FaultException(Of String) carrying the message text; any other fault
        ''' arrives as a plain FaultException. SupportFaults makes the XmlSerializer read that fault
        ''' detail as well as the request and response. ReplyAction "*" accepts a reply whatever
        ''' action it carries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderVrijeRubriekToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/OrderVrijeRubriekToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function OrderVrijeRubriekToevoegen(ByVal request As OrderVrijeRubriekToevoegenRequest) As OrderVrijeRubriekToevoegenResponse
        
        ''' <summary>
        ''' WCF pairs this task-based method by name with OrderVrijeRubriekToevoegen as one
        ''' operation. Both must carry the same Action, or loading the contract throws
        ''' InvalidOperationException. The same rule binds every Async method below to its
        ''' synchronous partner.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderVrijeRubriekToevoegen", ReplyAction:="*")>  _
        Function OrderVrijeRubriekToevoegenAsync(ByVal request As OrderVrijeRubriekToevoegenRequest) As System.Threading.Tasks.Task(Of OrderVrijeRubriekToevoegenResponse)
        
        ''' <summary>
        ''' The Action is the contract namespace followed by /OrderToevoegen. Apart from its Async
        ''' partner, no other operation here may reuse it, because WCF rejects two operations with
        ''' one Action when it builds the contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/OrderToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function OrderToevoegen(ByVal request As OrderToevoegenRequest) As OrderToevoegenResponse
        
        ''' <summary>
        ''' Returns a task at once without blocking the caller. A fault or timeout on the reply
        ''' comes out of the task, so code that never awaits or inspects the task will not see the
        ''' failure.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderToevoegen", ReplyAction:="*")>  _
        Function OrderToevoegenAsync(ByVal request As OrderToevoegenRequest) As System.Threading.Tasks.Task(Of OrderToevoegenResponse)
        
        ''' <summary>
        ''' FaultException(Of String) derives from FaultException, which derives from
        ''' CommunicationException, so handlers must catch them in that order. The service's error
        ''' text is in the Detail property.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderRegelToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/OrderRegelToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function OrderRegelToevoegen(ByVal request As OrderRegelToevoegenRequest) As OrderRegelToevoegenResponse
        
        ''' <summary>
        ''' Blocking on Result or Wait waits just as OrderRegelToevoegen does but wraps any
        ''' exception in an AggregateException, whereas Await rethrows the FaultException itself.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderRegelToevoegen", ReplyAction:="*")>  _
        Function OrderRegelToevoegenAsync(ByVal request As OrderRegelToevoegenRequest) As System.Threading.Tasks.Task(Of OrderRegelToevoegenResponse)
        
        ''' <summary>
        ''' Under XmlSerializerFormat the request and response are written and read by
        ''' XmlSerializer. Only public read-write fields and properties travel, and each type needs
        ''' a public parameterless constructor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderColloToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/OrderColloToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function OrderColloToevoegen(ByVal request As OrderColloToevoegenRequest) As OrderColloToevoegenResponse
        
        ''' <summary>
        ''' Awaiting it yields the same OrderColloToevoegenResponse type as the synchronous call, so
        ''' callers can switch between the two without changing how they read the reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OrderColloToevoegen", ReplyAction:="*")>  _
        Function OrderColloToevoegenAsync(ByVal request As OrderColloToevoegenRequest) As System.Threading.Tasks.Task(Of OrderColloToevoegenResponse)
        
        ''' <summary>
        ''' Blocks the calling thread until a reply or a failure arrives. If none comes within the
        ''' binding's send timeout, a TimeoutException is thrown, which a handler for service faults
        ''' alone will miss.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OpenstaandePostWijzigen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/OpenstaandePostWijzigen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function OpenstaandePostWijzigen(ByVal request As OpenstaandePostWijzigenRequest) As OpenstaandePostWijzigenResponse
        
        ''' <summary>
        ''' Takes no CancellationToken, so a started call ends only by reply, fault, timeout or
        ''' aborting the channel it runs on.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/OpenstaandePostWijzigen", ReplyAction:="*")>  _
        Function OpenstaandePostWijzigenAsync(ByVal request As OpenstaandePostWijzigenRequest) As System.Threading.Tasks.Task(Of OpenstaandePostWijzigenResponse)
        
        ''' <summary>
        ''' A FaultException leaves the client channel usable, but most other communication errors
        ''' put it in the Faulted state. After that the channel must be aborted and replaced before
        ''' the next call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/LocksVerwijderen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/LocksVerwijderen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function LocksVerwijderen(ByVal request As LocksVerwijderenRequest) As LocksVerwijderenResponse
        
        ''' <summary>
        ''' Sends the same Action as LocksVerwijderen, so the service gets the same message
        ''' whichever form the client used. The two differ only in how the caller waits.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/LocksVerwijderen", ReplyAction:="*")>  _
        Function LocksVerwijderenAsync(ByVal request As LocksVerwijderenRequest) As System.Threading.Tasks.Task(Of LocksVerwijderenResponse)
        
        ''' <summary>
        ''' OperationContract sets no Name, so the operation name is the method name itself.
        ''' Renaming this method changes that name while the Action stays as written.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/JournaalregelToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/JournaalregelToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function JournaalregelToevoegen(ByVal request As JournaalregelToevoegenRequest) As JournaalregelToevoegenResponse
        
        ''' <summary>
        ''' Pairing strips the Async suffix: JournaalregelToevoegenAsync less Async gives
        ''' JournaalregelToevoegen, which is declared above, so the two make one operation rather
        ''' than two.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/JournaalregelToevoegen", ReplyAction:="*")>  _
        Function JournaalregelToevoegenAsync(ByVal request As JournaalregelToevoegenRequest) As System.Threading.Tasks.Task(Of JournaalregelToevoegenResponse)
        
        ''' <summary>
        ''' FaultContract gives no Namespace, so the error detail element is expected in the
        ''' contract namespace. An error element in another namespace does not match and arrives as
        ''' a plain FaultException.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/JournaalpostToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/JournaalpostToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function JournaalpostToevoegen(ByVal request As JournaalpostToevoegenRequest) As JournaalpostToevoegenResponse
        
        ''' <summary>
        ''' Awaiting raises the same exception types as the synchronous call: FaultException(Of
        ''' String), FaultException, TimeoutException and other CommunicationException types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/JournaalpostToevoegen", ReplyAction:="*")>  _
        Function JournaalpostToevoegenAsync(ByVal request As JournaalpostToevoegenRequest) As System.Threading.Tasks.Task(Of JournaalpostToevoegenResponse)
        
        ''' <summary>
        ''' Each call is one request and one reply, and nothing in this contract joins two calls
        ''' into one unit. Code that pairs this call with another must handle the case where only
        ''' the first succeeded.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/DebiteurWijzigen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/DebiteurWijzigen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DebiteurWijzigen(ByVal request As DebiteurWijzigenRequest) As DebiteurWijzigenResponse
        
        ''' <summary>
        ''' Starting several Async calls before awaiting any of them gives no order among their
        ''' replies. A call that needs an earlier result must await that result first.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/DebiteurWijzigen", ReplyAction:="*")>  _
        Function DebiteurWijzigenAsync(ByVal request As DebiteurWijzigenRequest) As System.Threading.Tasks.Task(Of DebiteurWijzigenResponse)
        
        ''' <summary>
        ''' A TimeoutException does not show whether the service processed the request, so retrying
        ''' this call after a timeout may deliver the same request twice.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/DebiteurToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/DebiteurToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DebiteurToevoegen(ByVal request As DebiteurToevoegenRequest) As DebiteurToevoegenResponse
        
        ''' <summary>
        ''' The task comes from the WCF channel, so no Task.Run is needed. Wrapping
        ''' DebiteurToevoegen in Task.Run instead would hold a thread pool thread for the whole
        ''' wait.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/DebiteurToevoegen", ReplyAction:="*")>  _
        Function DebiteurToevoegenAsync(ByVal request As DebiteurToevoegenRequest) As System.Threading.Tasks.Task(Of DebiteurToevoegenResponse)
        
        ''' <summary>
        ''' If XmlSerializer cannot write the request, the exception is raised on the client before
        ''' sending. The service then receives nothing and no fault is involved.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/CrediteurWijzigen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/CrediteurWijzigen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CrediteurWijzigen(ByVal request As CrediteurWijzigenRequest) As CrediteurWijzigenResponse
        
        ''' <summary>
        ''' Awaiting with ConfigureAwait(False) lets the code after the await run off the caller's
        ''' synchronization context, which suits code that does not touch the UI afterwards.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/CrediteurWijzigen", ReplyAction:="*")>  _
        Function CrediteurWijzigenAsync(ByVal request As CrediteurWijzigenRequest) As System.Threading.Tasks.Task(Of CrediteurWijzigenResponse)
        
        ''' <summary>
        ''' If the reply cannot be read into CrediteurToevoegenResponse, the call fails on the
        ''' client even though the service may already have done the work.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/CrediteurToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/CrediteurToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CrediteurToevoegen(ByVal request As CrediteurToevoegenRequest) As CrediteurToevoegenResponse
        
        ''' <summary>
        ''' Its request and response types belong to this operation alone; no other method here
        ''' takes CrediteurToevoegenRequest or returns CrediteurToevoegenResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/CrediteurToevoegen", ReplyAction:="*")>  _
        Function CrediteurToevoegenAsync(ByVal request As CrediteurToevoegenRequest) As System.Threading.Tasks.Task(Of CrediteurToevoegenResponse)
        
        ''' <summary>
        ''' Actions are written out in full rather than derived from the contract Namespace.
        ''' Changing that Namespace alone leaves this Action, and every other one here, unchanged.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonWijzigen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonWijzigen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonWijzigen(ByVal request As ContactpersoonWijzigenRequest) As ContactpersoonWijzigenResponse
        
        ''' <summary>
        ''' Calling it from synchronous code through Result blocks just as ContactpersoonWijzigen
        ''' would. The Async form helps only when the caller awaits.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonWijzigen", ReplyAction:="*")>  _
        Function ContactpersoonWijzigenAsync(ByVal request As ContactpersoonWijzigenRequest) As System.Threading.Tasks.Task(Of ContactpersoonWijzigenResponse)
        
        ''' <summary>
        ''' The fault is declared with the request's own Action, so a fault reply for this operation
        ''' is expected under that action string rather than under a separate fault action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonVrijeRubriekWijzigen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonVrijeRubriekWijzigen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonVrijeRubriekWijzigen(ByVal request As ContactpersoonVrijeRubriekWijzigenRequest) As ContactpersoonVrijeRubriekWijzigenResponse
        
        ''' <summary>
        ''' Any edit to the Action above must be copied here character for character. The comparison
        ''' is exact, so a change of case or a trailing slash makes it a different Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonVrijeRubriekWijzigen", ReplyAction:="*")>  _
        Function ContactpersoonVrijeRubriekWijzigenAsync(ByVal request As ContactpersoonVrijeRubriekWijzigenRequest) As System.Threading.Tasks.Task(Of ContactpersoonVrijeRubriekWijzigenResponse)
        
        ''' <summary>
        ''' IsOneWay is not set, so the call waits for a reply even when the caller ignores the
        ''' response object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonToevoegen(ByVal request As ContactpersoonToevoegenRequest) As ContactpersoonToevoegenResponse
        
        ''' <summary>
        ''' The returned task is already running when the method returns, so awaiting it later, or
        ''' not at all, does not delay sending the request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonToevoegen", ReplyAction:="*")>  _
        Function ContactpersoonToevoegenAsync(ByVal request As ContactpersoonToevoegenRequest) As System.Threading.Tasks.Task(Of ContactpersoonToevoegenResponse)
        
        ''' <summary>
        ''' ProtectionLevel is not set on the contract or the operation, so signing and encryption
        ''' of these messages depend only on the binding.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonSelectiecodeVerwijderen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonSelectiecodeVerwijderen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonSelectiecodeVerwijderen(ByVal request As ContactpersoonSelectiecodeVerwijderenRequest) As ContactpersoonSelectiecodeVerwijderenResponse
        
        ''' <summary>
        ''' On a channel that is already Faulted or closed, this call fails without sending
        ''' anything, so the service never sees the request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonSelectiecodeVerwijderen", ReplyAction:="*")>  _
        Function ContactpersoonSelectiecodeVerwijderenAsync(ByVal request As ContactpersoonSelectiecodeVerwijderenRequest) As System.Threading.Tasks.Task(Of ContactpersoonSelectiecodeVerwijderenResponse)
        
        ''' <summary>
        ''' A channel created for this interface, for example by ChannelFactory(Of
        ''' KingWebservicesSoapPort), implements every method here. Each operation can therefore be
        ''' called without a generated client class.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonSelectiecodeToewijzen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonSelectiecodeToewijzen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonSelectiecodeToewijzen(ByVal request As ContactpersoonSelectiecodeToewijzenRequest) As ContactpersoonSelectiecodeToewijzenResponse
        
        ''' <summary>
        ''' Awaiting inside a loop over many records sends one request at a time. Starting all the
        ''' tasks and awaiting Task.WhenAll sends them together but gives up any order among them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonSelectiecodeToewijzen", ReplyAction:="*")>  _
        Function ContactpersoonSelectiecodeToewijzenAsync(ByVal request As ContactpersoonSelectiecodeToewijzenRequest) As System.Threading.Tasks.Task(Of ContactpersoonSelectiecodeToewijzenResponse)
        
        ''' <summary>
        ''' When the error element has no text, Detail is an empty string while the call still fails
        ''' with FaultException(Of String).
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonFunctieVerwijderen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonFunctieVerwijderen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonFunctieVerwijderen(ByVal request As ContactpersoonFunctieVerwijderenRequest) As ContactpersoonFunctieVerwijderenResponse
        
        ''' <summary>
        ''' Because it returns a Task, callers must await it or keep it. If the task is discarded,
        ''' its exceptions go unobserved instead of being thrown.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonFunctieVerwijderen", ReplyAction:="*")>  _
        Function ContactpersoonFunctieVerwijderenAsync(ByVal request As ContactpersoonFunctieVerwijderenRequest) As System.Threading.Tasks.Task(Of ContactpersoonFunctieVerwijderenResponse)
        
        ''' <summary>
        ''' Everything the service needs travels inside the single request argument. The operation
        ''' has no other parameters and no out parameters, so all results come back in
        ''' ContactpersoonFunctieToewijzenResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonFunctieToewijzen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/ContactpersoonFunctieToewijzen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ContactpersoonFunctieToewijzen(ByVal request As ContactpersoonFunctieToewijzenRequest) As ContactpersoonFunctieToewijzenResponse
        
        ''' <summary>
        ''' Exceptions surface at the await, not at this call, so a Try block must enclose the Await
        ''' and not only the statement that started the task.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/ContactpersoonFunctieToewijzen", ReplyAction:="*")>  _
        Function ContactpersoonFunctieToewijzenAsync(ByVal request As ContactpersoonFunctieToewijzenRequest) As System.Threading.Tasks.Task(Of ContactpersoonFunctieToewijzenResponse)
        
        ''' <summary>
        ''' The first use of an operation makes XmlSerializer build serializers for its message
        ''' types, so the first call is usually slower than later ones.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BoekingsgangToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/BoekingsgangToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BoekingsgangToevoegen(ByVal request As BoekingsgangToevoegenRequest) As BoekingsgangToevoegenResponse
        
        ''' <summary>
        ''' The task result is the BoekingsgangToevoegenResponse itself. A service error never
        ''' appears as a response object, only as an exception from the task.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BoekingsgangToevoegen", ReplyAction:="*")>  _
        Function BoekingsgangToevoegenAsync(ByVal request As BoekingsgangToevoegenRequest) As System.Threading.Tasks.Task(Of BoekingsgangToevoegenResponse)
        
        ''' <summary>
        ''' A blocking call like this one ties up the calling thread for the whole round trip. On a
        ''' UI thread it freezes the interface until the reply or the timeout.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BoekingsgangAfsluiten", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/BoekingsgangAfsluiten", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BoekingsgangAfsluiten(ByVal request As BoekingsgangAfsluitenRequest) As BoekingsgangAfsluitenResponse
        
        ''' <summary>
        ''' Awaiting from a UI thread resumes there by default, so the code after the await may
        ''' update controls directly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BoekingsgangAfsluiten", ReplyAction:="*")>  _
        Function BoekingsgangAfsluitenAsync(ByVal request As BoekingsgangAfsluitenRequest) As System.Threading.Tasks.Task(Of BoekingsgangAfsluitenResponse)
        
        ''' <summary>
        ''' Message holds the fault reason, which may differ from Detail. Reading Detail from
        ''' FaultException(Of String) is how the service's error text reaches the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BankrekeningVerwijderen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/BankrekeningVerwijderen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BankrekeningVerwijderen(ByVal request As BankrekeningVerwijderenRequest) As BankrekeningVerwijderenResponse
        
        ''' <summary>
        ''' Its only argument is a BankrekeningVerwijderenRequest. Passing a request type meant for
        ''' another operation does not compile, since each method takes its own type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BankrekeningVerwijderen", ReplyAction:="*")>  _
        Function BankrekeningVerwijderenAsync(ByVal request As BankrekeningVerwijderenRequest) As System.Threading.Tasks.Task(Of BankrekeningVerwijderenResponse)
        
        ''' <summary>
        ''' A CommunicationException that is neither a FaultException nor a timeout, such as a
        ''' refused connection, means the request may never have reached the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BankrekeningToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/BankrekeningToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BankrekeningToevoegen(ByVal request As BankrekeningToevoegenRequest) As BankrekeningToevoegenResponse
        
        ''' <summary>
        ''' Reading Result after the task has completed does not block, and awaiting a task that has
        ''' already completed continues at once.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/BankrekeningToevoegen", ReplyAction:="*")>  _
        Function BankrekeningToevoegenAsync(ByVal request As BankrekeningToevoegenRequest) As System.Threading.Tasks.Task(Of BankrekeningToevoegenResponse)
        
        ''' <summary>
        ''' The order of declarations in this interface has no effect on the messages sent. On the
        ''' wire each call is identified only by its Action and body.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/AdresWijzigen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/AdresWijzigen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function AdresWijzigen(ByVal request As AdresWijzigenRequest) As AdresWijzigenResponse
        
        ''' <summary>
        ''' AdresWijzigenAsync and AdresWijzigen send identical messages for the same request, so
        ''' switching between them needs no change on the service side.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/AdresWijzigen", ReplyAction:="*")>  _
        Function AdresWijzigenAsync(ByVal request As AdresWijzigenRequest) As System.Threading.Tasks.Task(Of AdresWijzigenResponse)
        
        ''' <summary>
        ''' Like every synchronous method here, it throws FaultException(Of String) for an error
        ''' fault. A caller that catches only Exception still gets the text by casting and reading
        ''' Detail.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/AdresToevoegen", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(String), Action:="http://localhost:8080/DemoFin/AdresToevoegen", Name:="error"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function AdresToevoegen(ByVal request As AdresToevoegenRequest) As AdresToevoegenResponse
        
        ''' <summary>
        ''' This is the last operation in the contract. A new operation added below needs its own
        ''' unique Action, plus a matching Async declaration if task-based calls are wanted.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost:8080/DemoFin/AdresToevoegen", ReplyAction:="*")>  _
        Function AdresToevoegenAsync(ByVal request As AdresToevoegenRequest) As System.Threading.Tasks.Task(Of AdresToevoegenResponse)
        
    End Interface
    
End Namespace
