' Defines the request and response message contracts for four WCF operations: DebiteurWijzigen,
' DebiteurToevoegen, CrediteurWijzigen and CrediteurToevoegen. The caller fills each Request class
' and the reply fills each Response class. Every class is wrapped, so its public fields travel as
' child elements of one element named after the operation, ordered by each MessageBodyMember Order
' value. Each Toevoegen request holds every field of the matching Wijzigen request plus twelve
' address and contact fields placed after NawFilBtwCode. All four responses pair a DataSet result
' with an Integer sqlcode, and no class holds logic or shared state.
Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace KingWebservice
    
    ''' <summary>
    ''' Request body for DebiteurWijzigen. IsWrapped makes its 19 fields, Order 0 to 18, children of
    ''' one DebiteurWijzigen element in the wrapper namespace. The wrapper name, namespace and field
    ''' order must match what the service expects, so renaming a field or changing an Order value
    ''' changes the message on the wire. DebuggerStepThrough makes the debugger step over these
    ''' constructors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="DebiteurWijzigen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class DebiteurWijzigenRequest
        
        ''' <summary>
        ''' Order fixes the element's position in the body, independent of the field's place in the
        ''' source. Every string field here also sets IsNullable to true, so when XmlSerializer
        ''' writes the message, a Nothing value becomes an element marked xsi:nil rather than being
        ''' left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilZoekcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilValNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilLvcNummer As String
        
        ''' <summary>
        ''' A Double cannot be Nothing, so this element is always written. An object built with the
        ''' parameterless constructor and never assigned sends 0 here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5)>  _
        Public NawFilKredLimiet As Double
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtwCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public TaalCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawBtwNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawAanmaningsType As String
        
        ''' <summary>
        ''' Short fields are plain 16-bit values, limited to -32768 through 32767, and always
        ''' present in the body. This class puts no rule on which values are allowed; the service
        ''' decides their meaning.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10)>  _
        Public NawFacturerenInclBtw As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11)>  _
        Public NawAparteFacturen As Short
        
        ''' <summary>
        ''' Integer field with no IsNullable setting, because a value type has no null state. It
        ''' defaults to 0 when left unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12)>  _
        Public NawAantalKopieFacturen As Integer
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13)>  _
        Public NawOrderKorting As Double
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawVertegenwCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFactuurAdres As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16)>  _
        Public NawBlokOrderInvoer As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17)>  _
        Public NawFilWebNaw As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawKvkNummer As String
        
        ''' <summary>
        ''' The parameterless constructor leaves every string as Nothing and every numeric field as
        ''' 0. A serializer can create the object this way and then set fields one by one, and a
        ''' caller can use it to fill only some fields before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters follow the same sequence as the Order values, 0 to 18, so a positional
        ''' call fills each field with the value meant for it. Swapping two arguments of the same
        ''' type, for example two Shorts, still compiles but puts each value in the wrong element.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilZoekcode As String, ByVal NawFilValNummer As String, ByVal NawFilBtcNummer As String, ByVal NawFilLvcNummer As String, ByVal NawFilKredLimiet As Double, ByVal NawFilBtwCode As String, ByVal TaalCode As String, ByVal NawBtwNummer As String, ByVal NawAanmaningsType As String, ByVal NawFacturerenInclBtw As Short, ByVal NawAparteFacturen As Short, ByVal NawAantalKopieFacturen As Integer, ByVal NawOrderKorting As Double, ByVal NawVertegenwCode As String, ByVal NawFactuurAdres As String, ByVal NawBlokOrderInvoer As Short, ByVal NawFilWebNaw As Short, ByVal NawKvkNummer As String)
            MyBase.New
            ' The parameters share their names with the fields, so the Me qualifier is what makes
            ' each line assign the field. Without it, each line would assign the parameter to
            ' itself and leave the field at its default.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilZoekcode = NawFilZoekcode
            Me.NawFilValNummer = NawFilValNummer
            Me.NawFilBtcNummer = NawFilBtcNummer
            Me.NawFilLvcNummer = NawFilLvcNummer
            Me.NawFilKredLimiet = NawFilKredLimiet
            Me.NawFilBtwCode = NawFilBtwCode
            Me.TaalCode = TaalCode
            Me.NawBtwNummer = NawBtwNummer
            Me.NawAanmaningsType = NawAanmaningsType
            Me.NawFacturerenInclBtw = NawFacturerenInclBtw
            Me.NawAparteFacturen = NawAparteFacturen
            Me.NawAantalKopieFacturen = NawAantalKopieFacturen
            Me.NawOrderKorting = NawOrderKorting
            Me.NawVertegenwCode = NawVertegenwCode
            Me.NawFactuurAdres = NawFactuurAdres
            Me.NawBlokOrderInvoer = NawBlokOrderInvoer
            Me.NawFilWebNaw = NawFilWebNaw
            Me.NawKvkNummer = NawKvkNummer
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for DebiteurWijzigen, read from a DebiteurWijzigenResponse wrapper element. It has two
    ''' body parts in a fixed order: the DataSet result first, then sqlcode.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="DebiteurWijzigenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class DebiteurWijzigenResponse
        
        ''' <summary>
        ''' The DataSet is carried as XML through its own serialization, which includes its schema,
        ''' so the tables and columns a caller finds come from the service reply, not from this
        ''' class. No IsNullable setting is given, so callers should check for Nothing before
        ''' reading tables.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public DebiteurWijzigenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Integer returned next to the DataSet at Order 1. It is a value type, so it reads 0 if
        ''' the reply sets no other value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Empty constructor, used when the reply is read into a new instance and its two fields
        ''' are then assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets both response parts directly. The argument order matches the Order values, 0 then
        ''' 1.
        ''' </summary>
        Public Sub New(ByVal DebiteurWijzigenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.DebiteurWijzigenResult = DebiteurWijzigenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for DebiteurToevoegen, 31 fields with Order 0 to 30. The first seven and the
    ''' last twelve have the same names and types as in DebiteurWijzigenRequest. The twelve fields
    ''' from AdrNaam1 to AdrTelefax sit between them at Order 7 to 18.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="DebiteurToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class DebiteurToevoegenRequest
        
        ''' <summary>
        ''' Orders 0 to 6 match DebiteurWijzigenRequest field for field, so code that builds both
        ''' requests can set these seven the same way.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilZoekcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilValNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilLvcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5)>  _
        Public NawFilKredLimiet As Double
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtwCode As String
        
        ''' <summary>
        ''' The inserted block starts here at Order 7, the position TaalCode holds in the Wijzigen
        ''' request. Every later field moves up by twelve.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrStraat As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrHuisnummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPostcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPlaats As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEanCode As String
        
        ''' <summary>
        ''' Landcode has no Adr prefix, unlike its neighbours, but it is still part of the inserted
        ''' block at Order 14. The name stands exactly as the wire element name, so it must not be
        ''' changed to match.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Landcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEmail As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefax As String
        
        ''' <summary>
        ''' Worked shift: TaalCode is Order 7 in DebiteurWijzigenRequest, and the twelve inserted
        ''' fields at Orders 7 to 18 push it to 7 + 12 = 19 here. NawKvkNummer moves the same way,
        ''' from 18 to 30.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=19),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public TaalCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=20),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawBtwNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=21),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawAanmaningsType As String
        
        ''' <summary>
        ''' Same Short field as at Order 10 in the Wijzigen request. Only its position differs, 10 +
        ''' 12 = 22.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=22)>  _
        Public NawFacturerenInclBtw As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=23)>  _
        Public NawAparteFacturen As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=24)>  _
        Public NawAantalKopieFacturen As Integer
        
        ''' <summary>
        ''' Double, always serialized. It is 0 unless assigned, like NawFilKredLimiet at Order 5.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=25)>  _
        Public NawOrderKorting As Double
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=26),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawVertegenwCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=27),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFactuurAdres As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=28)>  _
        Public NawBlokOrderInvoer As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=29)>  _
        Public NawFilWebNaw As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=30),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawKvkNummer As String
        
        ''' <summary>
        ''' Leaves all 24 string fields as Nothing and the seven numeric fields at 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes all 31 values positionally in Order sequence 0 to 30. The twelve address and
        ''' contact strings come in a run of String parameters between NawFilBtwCode and TaalCode,
        ''' so a missing or extra argument there shifts values into the wrong elements without any
        ''' compile error.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilZoekcode As String, ByVal NawFilValNummer As String, ByVal NawFilBtcNummer As String, ByVal NawFilLvcNummer As String, ByVal NawFilKredLimiet As Double, ByVal NawFilBtwCode As String, ByVal AdrNaam1 As String, ByVal AdrNaam2 As String, ByVal AdrStraat As String, ByVal AdrHuisnummer As String, ByVal AdrPostcode As String, ByVal AdrPlaats As String, ByVal AdrEanCode As String, ByVal Landcode As String, ByVal AdrEmail As String, ByVal AdrTelefoon As String, ByVal AdrTelefoon2 As String, ByVal AdrTelefax As String, ByVal TaalCode As String, ByVal NawBtwNummer As String, ByVal NawAanmaningsType As String, ByVal NawFacturerenInclBtw As Short, ByVal NawAparteFacturen As Short, ByVal NawAantalKopieFacturen As Integer, ByVal NawOrderKorting As Double, ByVal NawVertegenwCode As String, ByVal NawFactuurAdres As String, ByVal NawBlokOrderInvoer As Short, ByVal NawFilWebNaw As Short, ByVal NawKvkNummer As String)
            MyBase.New
            ' As in the other constructors, Me is required here because each parameter hides the
            ' field of the same name.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilZoekcode = NawFilZoekcode
            Me.NawFilValNummer = NawFilValNummer
            Me.NawFilBtcNummer = NawFilBtcNummer
            Me.NawFilLvcNummer = NawFilLvcNummer
            Me.NawFilKredLimiet = NawFilKredLimiet
            Me.NawFilBtwCode = NawFilBtwCode
            Me.AdrNaam1 = AdrNaam1
            Me.AdrNaam2 = AdrNaam2
            Me.AdrStraat = AdrStraat
            Me.AdrHuisnummer = AdrHuisnummer
            Me.AdrPostcode = AdrPostcode
            Me.AdrPlaats = AdrPlaats
            Me.AdrEanCode = AdrEanCode
            Me.Landcode = Landcode
            Me.AdrEmail = AdrEmail
            Me.AdrTelefoon = AdrTelefoon
            Me.AdrTelefoon2 = AdrTelefoon2
            Me.AdrTelefax = AdrTelefax
            Me.TaalCode = TaalCode
            Me.NawBtwNummer = NawBtwNummer
            Me.NawAanmaningsType = NawAanmaningsType
            Me.NawFacturerenInclBtw = NawFacturerenInclBtw
            Me.NawAparteFacturen = NawAparteFacturen
            Me.NawAantalKopieFacturen = NawAantalKopieFacturen
            Me.NawOrderKorting = NawOrderKorting
            Me.NawVertegenwCode = NawVertegenwCode
            Me.NawFactuurAdres = NawFactuurAdres
            Me.NawBlokOrderInvoer = NawBlokOrderInvoer
            Me.NawFilWebNaw = NawFilWebNaw
            Me.NawKvkNummer = NawKvkNummer
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for DebiteurToevoegen. It has the same two-part shape as DebiteurWijzigenResponse;
    ''' only the wrapper element and the result field name differ.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="DebiteurToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class DebiteurToevoegenResponse
        
        ''' <summary>
        ''' The DataSet returned for the add call, read from the first body element after the
        ''' wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public DebiteurToevoegenResult As System.Data.DataSet
        
        ''' <summary>
        ''' The sqlcode element, at Order 1 after the DataSet, as in every response in this
        ''' namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies both reply parts into the fields. The Me qualifier separates each field from its
        ''' parameter.
        ''' </summary>
        Public Sub New(ByVal DebiteurToevoegenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.DebiteurToevoegenResult = DebiteurToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for CrediteurWijzigen, ten fields with Order 0 to 9. It keeps the first seven
    ''' fields of DebiteurWijzigenRequest and then only TaalCode, NawBtwNummer and NawKvkNummer. The
    ''' debtor fields from NawAanmaningsType to NawFilWebNaw are not part of this message.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="CrediteurWijzigen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class CrediteurWijzigenRequest
        
        ''' <summary>
        ''' Orders 0 to 6 have the same names, types and positions as in both debtor requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilZoekcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilValNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilLvcNummer As String
        
        ''' <summary>
        ''' The only numeric field in this request. It is always sent, and it is 0 if not set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5)>  _
        Public NawFilKredLimiet As Double
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtwCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public TaalCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawBtwNummer As String
        
        ''' <summary>
        ''' NawKvkNummer is Order 9 here but Order 18 in DebiteurWijzigenRequest, because nine
        ''' debtor-only fields are absent. Code that copies between the two classes must match
        ''' fields by name, not by position.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawKvkNummer As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Ten parameters in Order sequence. NawFilKredLimiet is the only non-String one, at
        ''' position six.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilZoekcode As String, ByVal NawFilValNummer As String, ByVal NawFilBtcNummer As String, ByVal NawFilLvcNummer As String, ByVal NawFilKredLimiet As Double, ByVal NawFilBtwCode As String, ByVal TaalCode As String, ByVal NawBtwNummer As String, ByVal NawKvkNummer As String)
            MyBase.New
            ' Each line copies one argument into the field of the same name, from Order 0 through
            ' Order 9 at the end.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilZoekcode = NawFilZoekcode
            Me.NawFilValNummer = NawFilValNummer
            Me.NawFilBtcNummer = NawFilBtcNummer
            Me.NawFilLvcNummer = NawFilLvcNummer
            Me.NawFilKredLimiet = NawFilKredLimiet
            Me.NawFilBtwCode = NawFilBtwCode
            Me.TaalCode = TaalCode
            Me.NawBtwNummer = NawBtwNummer
            Me.NawKvkNummer = NawKvkNummer
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for CrediteurWijzigen, with the same DataSet-then-sqlcode layout as the debtor
    ''' responses.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="CrediteurWijzigenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class CrediteurWijzigenResponse
        
        ''' <summary>
        ''' The result DataSet. Its content is defined by the reply, and it may be Nothing if the
        ''' element is empty.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public CrediteurWijzigenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Integer sent after the result. It defaults to 0 in an instance built without arguments.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal CrediteurWijzigenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.CrediteurWijzigenResult = CrediteurWijzigenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for CrediteurToevoegen, 22 fields with Order 0 to 21. It is
    ''' CrediteurWijzigenRequest with the same twelve address and contact fields used in
    ''' DebiteurToevoegenRequest inserted at Order 7 to 18.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="CrediteurToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class CrediteurToevoegenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilZoekcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilValNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilLvcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5)>  _
        Public NawFilKredLimiet As Double
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilBtwCode As String
        
        ''' <summary>
        ''' The inserted block begins at Order 7 with the same field names and positions as in
        ''' DebiteurToevoegenRequest, so the two add requests agree up to Order 19.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrStraat As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrHuisnummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPostcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPlaats As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEanCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Landcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEmail As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefax As String
        
        ''' <summary>
        ''' TaalCode moves from Order 7 in CrediteurWijzigenRequest to 7 + 12 = 19 here, the same as
        ''' in DebiteurToevoegenRequest.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=19),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public TaalCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=20),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawBtwNummer As String
        
        ''' <summary>
        ''' Last field, Order 21. It is 9 + 12, following the twelve-field shift from the Wijzigen
        ''' request. It is not 30 as in the debtor add request, because the debtor-only fields are
        ''' absent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=21),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawKvkNummer As String
        
        ''' <summary>
        ''' Leaves all 21 strings as Nothing and NawFilKredLimiet at 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' 22 positional parameters in Order sequence. All are String except NawFilKredLimiet, so
        ''' most argument mix-ups compile without error.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilZoekcode As String, ByVal NawFilValNummer As String, ByVal NawFilBtcNummer As String, ByVal NawFilLvcNummer As String, ByVal NawFilKredLimiet As Double, ByVal NawFilBtwCode As String, ByVal AdrNaam1 As String, ByVal AdrNaam2 As String, ByVal AdrStraat As String, ByVal AdrHuisnummer As String, ByVal AdrPostcode As String, ByVal AdrPlaats As String, ByVal AdrEanCode As String, ByVal Landcode As String, ByVal AdrEmail As String, ByVal AdrTelefoon As String, ByVal AdrTelefoon2 As String, ByVal AdrTelefax As String, ByVal TaalCode As String, ByVal NawBtwNummer As String, ByVal NawKvkNummer As String)
            MyBase.New
            ' Field assignments follow the same order as the parameters and the Order values.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilZoekcode = NawFilZoekcode
            Me.NawFilValNummer = NawFilValNummer
            Me.NawFilBtcNummer = NawFilBtcNummer
            Me.NawFilLvcNummer = NawFilLvcNummer
            Me.NawFilKredLimiet = NawFilKredLimiet
            Me.NawFilBtwCode = NawFilBtwCode
            Me.AdrNaam1 = AdrNaam1
            Me.AdrNaam2 = AdrNaam2
            Me.AdrStraat = AdrStraat
            Me.AdrHuisnummer = AdrHuisnummer
            Me.AdrPostcode = AdrPostcode
            Me.AdrPlaats = AdrPlaats
            Me.AdrEanCode = AdrEanCode
            Me.Landcode = Landcode
            Me.AdrEmail = AdrEmail
            Me.AdrTelefoon = AdrTelefoon
            Me.AdrTelefoon2 = AdrTelefoon2
            Me.AdrTelefax = AdrTelefax
            Me.TaalCode = TaalCode
            Me.NawBtwNummer = NawBtwNummer
            Me.NawKvkNummer = NawKvkNummer
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for CrediteurToevoegen, the fourth response with the DataSet-then-sqlcode layout in
    ''' the shared namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="CrediteurToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Public Class CrediteurToevoegenResponse
        
        ''' <summary>
        ''' DataSet result of the add call, read from the first element inside the
        ''' CrediteurToevoegenResponse wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public CrediteurToevoegenResult As System.Data.DataSet
        
        ''' <summary>
        ''' Integer at Order 1. It is 0 unless the reply or a caller sets it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets the result and sqlcode. The parameter order matches Order 0 and 1.
        ''' </summary>
        Public Sub New(ByVal CrediteurToevoegenResult As System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.CrediteurToevoegenResult = CrediteurToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
End Namespace
