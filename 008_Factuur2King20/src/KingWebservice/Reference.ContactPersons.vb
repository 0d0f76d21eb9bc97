' Holds WCF message contracts for seven contact-person operations. Each operation has a request
' class and a matching response class. A caller fills a request, either through its constructor or
' by setting the public fields. The channel then writes the fields in ascending Order inside one
' wrapper element named after the operation, and the reply is read back into the paired response
' class. Every request begins with NawFilNummer, NawFilFonId and RelNummer at Order 0 to 2, and
' every response carries a DataSet result followed by an Integer sqlcode.
Namespace KingWebservice
    
    ''' <summary>
    ''' IsWrapped true writes all twenty body members as children of a single ContactpersoonWijzigen
    ''' element instead of as separate body parts. The wrapper name and namespace are what set this
    ''' message apart from ContactpersoonToevoegenRequest, which has exactly the same fields.
    ''' DebuggerStepThrough makes the debugger step over this class's constructors rather than into
    ''' them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonWijzigen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonWijzigenRequest
        
        ''' <summary>
        ''' No ElementName is given, so the XML element takes the field's own name, and renaming the
        ''' field renames the element on the wire. IsNullable true makes XmlSerializer write a field
        ''' left as Nothing as an element marked xsi:nil, rather than leaving the element out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        ''' <summary>
        ''' Order 1 places this element right after NawFilNummer. Changing an Order value changes
        ''' the element sequence in the body, not just the position of the field in this class.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        ''' <summary>
        ''' RelNummer sits at Order 2 in every request class in this file, so the first three
        ''' elements of each request body line up across all seven operations.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        ''' <summary>
        ''' RelAchternaam through RelAchtervoegsel occupy Order 3 to 8 as separate elements, and
        ''' nothing here joins or checks them. Each one is sent exactly as the caller sets it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelAchternaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVoorvoegsel As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVoorletters As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVoornaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTitel As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelAchtervoegsel As String
        
        ''' <summary>
        ''' Nothing in this class builds RelVolledigeNaam from the name parts at Order 3 to 8. If
        ''' the caller leaves it as Nothing, it goes out as a nil element even when those parts are
        ''' filled.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVolledigeNaam As String
        
        ''' <summary>
        ''' Sent as free text. No set of allowed values is enforced here, so whatever string the
        ''' caller supplies is serialized unchanged.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelGeslacht As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTelefoon As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTelefoon2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTelefax As String
        
        ''' <summary>
        ''' No format check happens on the client side. An empty string is written as an empty
        ''' element, while Nothing is written as a nil element, and the two reach the service
        ''' differently.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelEmail As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelContributieCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNaamInAdres As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNaamInAanhef As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNaamInBrief As String
        
        ''' <summary>
        ''' Last body member at Order 19, matching the last parameter of the full constructor below.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=19),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelOpmOpmerking As String
        
        ''' <summary>
        ''' Leaves every field Nothing. The serializer needs this parameterless constructor to
        ''' create an instance before filling fields. A request built this way and sent without
        ''' setting fields produces twenty nil elements.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the same sequence as the Order values 0 to 19. Because every parameter
        ''' is a String, swapping two arguments still compiles. For example, a first name passed in
        ''' the sixth slot lands in RelVoorletters and is sent at Order 5.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal RelAchternaam As String, ByVal RelVoorvoegsel As String, ByVal RelVoorletters As String, ByVal RelVoornaam As String, ByVal RelTitel As String, ByVal RelAchtervoegsel As String, ByVal RelVolledigeNaam As String, ByVal RelGeslacht As String, ByVal RelTelefoon As String, ByVal RelTelefoon2 As String, ByVal RelTelefax As String, ByVal RelEmail As String, ByVal RelContributieCode As String, ByVal RelNaamInAdres As String, ByVal RelNaamInAanhef As String, ByVal RelNaamInBrief As String, ByVal RelOpmOpmerking As String)
            MyBase.New
            ' Me. is required because each parameter shadows the field of the same name. Without
            ' it the line would assign the parameter to itself and the field would stay Nothing.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.RelAchternaam = RelAchternaam
            Me.RelVoorvoegsel = RelVoorvoegsel
            Me.RelVoorletters = RelVoorletters
            Me.RelVoornaam = RelVoornaam
            Me.RelTitel = RelTitel
            Me.RelAchtervoegsel = RelAchtervoegsel
            Me.RelVolledigeNaam = RelVolledigeNaam
            Me.RelGeslacht = RelGeslacht
            Me.RelTelefoon = RelTelefoon
            Me.RelTelefoon2 = RelTelefoon2
            Me.RelTelefax = RelTelefax
            Me.RelEmail = RelEmail
            Me.RelContributieCode = RelContributieCode
            Me.RelNaamInAdres = RelNaamInAdres
            Me.RelNaamInAanhef = RelNaamInAanhef
            Me.RelNaamInBrief = RelNaamInBrief
            Me.RelOpmOpmerking = RelOpmOpmerking
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for ContactpersoonWijzigen, wrapped in an element whose name adds Response to the
    ''' request's wrapper name. It has two body members, read in Order 0 and then 1.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonWijzigenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonWijzigenResponse
        
        ''' <summary>
        ''' The operation's result comes back as a DataSet. Its tables and columns are whatever the
        ''' reply contains, and this class imposes no schema on them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonWijzigenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Integer is a value type, so a reply without this element leaves it at its default of 0.
        ''' A missing sqlcode therefore cannot be told apart from an explicit 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Used by the serializer to create the response before it reads the reply elements into
        ''' the two fields.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets a response be built directly from values, for example a DataSet and a sqlcode of 0,
        ''' without going through the serializer.
        ''' </summary>
        Public Sub New(ByVal ContactpersoonWijzigenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonWijzigenResult = ContactpersoonWijzigenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Five body members: the three shared key fields, then VrLabel at Order 3 and Veldwaarde at
    ''' Order 4. Only one label and value pair fits per request, so several pairs take several
    ''' calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonVrijeRubriekWijzigen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonVrijeRubriekWijzigenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        ''' <summary>
        ''' Sent as given, with no lookup or validation against a list of labels here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public VrLabel As String
        
        ''' <summary>
        ''' Carried as a String whatever kind of data it holds. A number or date must be turned into
        ''' text by the caller before sending.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Veldwaarde As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map in order onto Order 0 to 4. Passing the value in the label position, or
        ''' the reverse, still compiles, because both are String.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal VrLabel As String, ByVal Veldwaarde As String)
            MyBase.New
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.VrLabel = VrLabel
            Me.Veldwaarde = Veldwaarde
        End Sub
    End Class
    
    ''' <summary>
    ''' Same two-member shape as the other responses: a DataSet at Order 0 and sqlcode at Order 1,
    ''' under a wrapper named ContactpersoonVrijeRubriekWijzigenResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonVrijeRubriekWijzigenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonVrijeRubriekWijzigenResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonVrijeRubriekWijzigenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Left at 0 when the reply omits the element, just like every other sqlcode field in this
        ''' file.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns both fields, and nothing else; the DataSet reference passed in is stored as is.
        ''' </summary>
        Public Sub New(ByVal ContactpersoonVrijeRubriekWijzigenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonVrijeRubriekWijzigenResult = ContactpersoonVrijeRubriekWijzigenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Field for field the same as ContactpersoonWijzigenRequest, with the same names, types, Order
    ''' values and nullability. Only the wrapper name differs. The two are unrelated types, so
    ''' moving data from one to the other means copying all twenty fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonToevoegenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        ''' <summary>
        ''' The same RelNummer element as in the change request. Whether the value must be new or
        ''' can be left as Nothing is not decided by this class.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelAchternaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVoorvoegsel As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVoorletters As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVoornaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTitel As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelAchtervoegsel As String
        
        ''' <summary>
        ''' Like its counterpart in the change request, it is not derived from the name parts and
        ''' must be set explicitly.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelVolledigeNaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelGeslacht As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTelefoon As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTelefoon2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelTelefax As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelEmail As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelContributieCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNaamInAdres As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNaamInAanhef As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNaamInBrief As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=19),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelOpmOpmerking As String
        
        ''' <summary>
        ''' Leaves all twenty fields as Nothing, which the serializer writes as nil elements.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Same twenty-parameter order as the change request's constructor, so a call written for
        ''' one class lines up with the other.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal RelAchternaam As String, ByVal RelVoorvoegsel As String, ByVal RelVoorletters As String, ByVal RelVoornaam As String, ByVal RelTitel As String, ByVal RelAchtervoegsel As String, ByVal RelVolledigeNaam As String, ByVal RelGeslacht As String, ByVal RelTelefoon As String, ByVal RelTelefoon2 As String, ByVal RelTelefax As String, ByVal RelEmail As String, ByVal RelContributieCode As String, ByVal RelNaamInAdres As String, ByVal RelNaamInAanhef As String, ByVal RelNaamInBrief As String, ByVal RelOpmOpmerking As String)
            MyBase.New
            ' Each Me. assignment copies one parameter into the field of the same name. Dropping
            ' the Me. would leave that field Nothing without any error.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.RelAchternaam = RelAchternaam
            Me.RelVoorvoegsel = RelVoorvoegsel
            Me.RelVoorletters = RelVoorletters
            Me.RelVoornaam = RelVoornaam
            Me.RelTitel = RelTitel
            Me.RelAchtervoegsel = RelAchtervoegsel
            Me.RelVolledigeNaam = RelVolledigeNaam
            Me.RelGeslacht = RelGeslacht
            Me.RelTelefoon = RelTelefoon
            Me.RelTelefoon2 = RelTelefoon2
            Me.RelTelefax = RelTelefax
            Me.RelEmail = RelEmail
            Me.RelContributieCode = RelContributieCode
            Me.RelNaamInAdres = RelNaamInAdres
            Me.RelNaamInAanhef = RelNaamInAanhef
            Me.RelNaamInBrief = RelNaamInBrief
            Me.RelOpmOpmerking = RelOpmOpmerking
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for ContactpersoonToevoegen. It follows the same DataSet then sqlcode order as every
    ''' other response here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonToevoegenResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonToevoegenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Defaults to 0 when the element is absent in the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ContactpersoonToevoegenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonToevoegenResult = ContactpersoonToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Four body members: the three shared key fields and SlcCode at Order 3. Its shape matches
    ''' ContactpersoonSelectiecodeToewijzenRequest exactly, and only the wrapper name tells the two
    ''' messages apart on the wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonSelectiecodeVerwijderen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonSelectiecodeVerwijderenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        ''' <summary>
        ''' One code per request. Removing several codes takes one call each.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public SlcCode As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments fill Order 0 to 3 in sequence.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal SlcCode As String)
            MyBase.New
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.SlcCode = SlcCode
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for ContactpersoonSelectiecodeVerwijderen, holding the DataSet result and the sqlcode.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonSelectiecodeVerwijderenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonSelectiecodeVerwijderenResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonSelectiecodeVerwijderenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Stays 0 if the reply has no sqlcode element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ContactpersoonSelectiecodeVerwijderenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonSelectiecodeVerwijderenResult = ContactpersoonSelectiecodeVerwijderenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Same four members as the removal request above, under the
    ''' ContactpersoonSelectiecodeToewijzen wrapper. Choosing the wrong class changes which
    ''' operation the body names, even though the fields are the same.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonSelectiecodeToewijzen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonSelectiecodeToewijzenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        ''' <summary>
        ''' Nothing marks it as required. Left as Nothing, it is sent as a nil element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public SlcCode As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Same argument order as the removal request's constructor: three key fields, then
        ''' SlcCode.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal SlcCode As String)
            MyBase.New
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.SlcCode = SlcCode
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for ContactpersoonSelectiecodeToewijzen.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonSelectiecodeToewijzenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonSelectiecodeToewijzenResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonSelectiecodeToewijzenResult As System.Data.DataSet
        
        ''' <summary>
        ''' An Integer, so it reads 0 both when the reply sends 0 and when the element is missing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ContactpersoonSelectiecodeToewijzenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonSelectiecodeToewijzenResult = ContactpersoonSelectiecodeToewijzenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Four body members ending with FnCode at Order 3. Unlike the assignment request that follows,
    ''' it carries no IsBelangrijkste member.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonFunctieVerwijderen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonFunctieVerwijderenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        ''' <summary>
        ''' Sent as a plain String with nil for Nothing, like the other string members in this file.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public FnCode As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments fill Order 0 to 3.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal FnCode As String)
            MyBase.New
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.FnCode = FnCode
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for ContactpersoonFunctieVerwijderen, with the result DataSet at Order 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonFunctieVerwijderenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonFunctieVerwijderenResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonFunctieVerwijderenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Reads 0 when the reply omits it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ContactpersoonFunctieVerwijderenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonFunctieVerwijderenResult = ContactpersoonFunctieVerwijderenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' The only request here with a non-string member: IsBelangrijkste at Order 4 follows the same
    ''' four fields that the function removal request uses.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonFunctieToewijzen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonFunctieToewijzenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        ''' <summary>
        ''' Same position and handling as FnCode in the removal request, so the first four elements
        ''' match between the two messages.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public FnCode As String
        
        ''' <summary>
        ''' Has no IsNullable setting because an Integer can't be Nothing, so the element is always
        ''' sent. For example, after New() and setting only FnCode, the body still carries
        ''' IsBelangrijkste as 0. No meaning is given to particular values here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4)>  _
        Public IsBelangrijkste As Integer
        
        ''' <summary>
        ''' Leaves the four strings as Nothing and IsBelangrijkste as 0, and all five are sent in
        ''' that state unless set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The fifth argument is the only Integer, so the compiler catches swapping it with a
        ''' string argument. Swapping two of the string arguments is not caught.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal RelNummer As String, ByVal FnCode As String, ByVal IsBelangrijkste As Integer)
            MyBase.New
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.RelNummer = RelNummer
            Me.FnCode = FnCode
            Me.IsBelangrijkste = IsBelangrijkste
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for ContactpersoonFunctieToewijzen. It closes the set of seven request and response
    ''' pairs, all with the same response layout.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ContactpersoonFunctieToewijzenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class ContactpersoonFunctieToewijzenResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public ContactpersoonFunctieToewijzenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Defaults to 0 when absent, as in every response class above.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the given DataSet and sqlcode unchanged.
        ''' </summary>
        Public Sub New(ByVal ContactpersoonFunctieToewijzenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.ContactpersoonFunctieToewijzenResult = ContactpersoonFunctieToewijzenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
End Namespace
