' Defines paired request and response message contracts for six service operations:
' OrderRegelToevoegen, OrderColloToevoegen, OpenstaandePostWijzigen, LocksVerwijderen,
' JournaalregelToevoegen and JournaalpostToevoegen. Each request class holds its inputs as public
' fields. WCF writes these fields, in the sequence set by their Order values, inside a wrapper
' element named after the operation. Each response class holds a DataSet at Order 0 and an Integer
' sqlcode at Order 1, wrapped in an element named after the operation plus "Response". The classes
' have no logic and share no state: a request is filled through its full constructor or field by
' field, and response fields are set from the reply. Field names, types and Order values make up
' the wire format, so changing any of them changes what the service receives.
Namespace KingWebservice
    
    ''' <summary>
    ''' Message contract for OrderRegelToevoegen. IsWrapped makes the fourteen body fields below
    ''' child elements of one OrderRegelToevoegen wrapper element, instead of separate children of
    ''' the SOAP body. DebuggerStepThrough makes the debugger step over its constructors.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderRegelToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class OrderRegelToevoegenRequest
        
        ''' <summary>
        ''' Order 0 puts this element first. The values 0 to 13 fix the element sequence, so
        ''' renumbering a field or inserting one changes the message. As a Decimal this field can't
        ''' be Nothing, so an unset value is sent as 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrkNummer As Decimal
        
        ''' <summary>
        ''' When XmlSerializer writes this contract, IsNullable makes a Nothing string come out as
        ''' an explicit nil element rather than being left out. Every element in the sequence is
        ''' therefore present in the message.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrrExternId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrrRegelsoort As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Artcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrrTekstOpFactuur As String
        
        ''' <summary>
        ''' This quantity, the next two quantities, the price and both discounts are plain Decimals
        ''' with no XML attribute. Each is written even when the caller never set it, and then
        ''' carries 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5)>  _
        Public OrrAantalBesteld As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6)>  _
        Public OrrAantalLevering As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7)>  _
        Public OrrAantalDezeFacturering As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8)>  _
        Public OrrBrutoVerkoopPrijs As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9)>  _
        Public OrrRegelKorting1 As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10)>  _
        Public OrrRegelKorting2 As Decimal
        
        ''' <summary>
        ''' DataType date has XmlSerializer write only the calendar part. A value whose time of day
        ''' is 14:30 goes out with the time dropped. An unset Date is the type's default value, and
        ''' that default is sent rather than omitted, because a Date can't be Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public OrrLeverDatum As Date
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrrEdiBuffer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrrBtwCode As String
        
        ''' <summary>
        ''' Leaves every field at its type default: Nothing for strings, 0 for numbers and the
        ''' default Date. Fields not filled afterwards are sent with those values, as described on
        ''' each field.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes one argument per body field, in the same sequence as the Order values, so a
        ''' positional call lines up with the wire order. Each parameter has the same name as its
        ''' field. The Me. prefix is what targets the field; without it, the parameter would be
        ''' assigned to itself and the field would stay at its default.
        ''' </summary>
        Public Sub New(ByVal OrkNummer As Decimal, ByVal OrrExternId As String, ByVal OrrRegelsoort As String, ByVal Artcode As String, ByVal OrrTekstOpFactuur As String, ByVal OrrAantalBesteld As Decimal, ByVal OrrAantalLevering As Decimal, ByVal OrrAantalDezeFacturering As Decimal, ByVal OrrBrutoVerkoopPrijs As Decimal, ByVal OrrRegelKorting1 As Decimal, ByVal OrrRegelKorting2 As Decimal, ByVal OrrLeverDatum As Date, ByVal OrrEdiBuffer As String, ByVal OrrBtwCode As String)
            MyBase.New
            Me.OrkNummer = OrkNummer
            Me.OrrExternId = OrrExternId
            Me.OrrRegelsoort = OrrRegelsoort
            Me.Artcode = Artcode
            Me.OrrTekstOpFactuur = OrrTekstOpFactuur
            Me.OrrAantalBesteld = OrrAantalBesteld
            Me.OrrAantalLevering = OrrAantalLevering
            Me.OrrAantalDezeFacturering = OrrAantalDezeFacturering
            Me.OrrBrutoVerkoopPrijs = OrrBrutoVerkoopPrijs
            Me.OrrRegelKorting1 = OrrRegelKorting1
            Me.OrrRegelKorting2 = OrrRegelKorting2
            Me.OrrLeverDatum = OrrLeverDatum
            Me.OrrEdiBuffer = OrrEdiBuffer
            Me.OrrBtwCode = OrrBtwCode
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to OrderRegelToevoegen, read from an OrderRegelToevoegenResponse wrapper. Every
    ''' response class here has the same two members, so code that reads one response reads the
    ''' others the same way.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderRegelToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class OrderRegelToevoegenResponse
        
        ''' <summary>
        ''' No tables or columns are declared here. The DataSet gets its schema and rows from what
        ''' arrives in the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrderRegelToevoegenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Integer second body member. Unlike the DataSet it can't be Nothing, so when no value is
        ''' read from the reply it stays 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Leaves the DataSet as Nothing and sqlcode as 0 until they are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Both assignments use Me. because the parameters shadow the fields of the same names.
        ''' </summary>
        Public Sub New(ByVal OrderRegelToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.OrderRegelToevoegenResult = OrderRegelToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract for OrderColloToevoegen, with twelve body fields at Order 0 to 11 inside an
    ''' OrderColloToevoegen wrapper. OrkNummer is declared with the same name and Decimal type as in
    ''' OrderRegelToevoegenRequest.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderColloToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class OrderColloToevoegenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrkNummer As Decimal
        
        ''' <summary>
        ''' A Short is a 16-bit integer, so it holds only -32768 to 32767. A caller converting a
        ''' wider value, such as CShort on an Integer of 40000, gets an OverflowException before the
        ''' request is built.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public OrclRegelNr As Short
        
        ''' <summary>
        ''' Nullable string, so Nothing is sent as a nil element rather than being dropped.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public ColtCode As String
        
        ''' <summary>
        ''' This field and the five measurements after it, through OrclDiepte, are Decimals. Value
        ''' types have no null form, so each is written as 0 when unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3)>  _
        Public OrclAantal As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4)>  _
        Public OrclGewicht As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5)>  _
        Public OrclVolume As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6)>  _
        Public OrclHoogte As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7)>  _
        Public OrclBreedte As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8)>  _
        Public OrclDiepte As Decimal
        
        ''' <summary>
        ''' The three trailing strings are nullable elements. A Nothing value in any of them goes
        ''' out as an explicit nil element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrclTrackTraceCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrclTrackTraceUrl As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrclOpmerking As String
        
        ''' <summary>
        ''' Starts with every field at its default, so any field the caller skips is sent as 0, as
        ''' the default Date, or as nil.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Twelve parameters in Order sequence. OrclRegelNr must already be a Short at the call
        ''' site, so under Option Strict an Integer argument needs an explicit narrowing conversion.
        ''' </summary>
        Public Sub New(ByVal OrkNummer As Decimal, ByVal OrclRegelNr As Short, ByVal ColtCode As String, ByVal OrclAantal As Decimal, ByVal OrclGewicht As Decimal, ByVal OrclVolume As Decimal, ByVal OrclHoogte As Decimal, ByVal OrclBreedte As Decimal, ByVal OrclDiepte As Decimal, ByVal OrclTrackTraceCode As String, ByVal OrclTrackTraceUrl As String, ByVal OrclOpmerking As String)
            MyBase.New
            Me.OrkNummer = OrkNummer
            Me.OrclRegelNr = OrclRegelNr
            Me.ColtCode = ColtCode
            Me.OrclAantal = OrclAantal
            Me.OrclGewicht = OrclGewicht
            Me.OrclVolume = OrclVolume
            Me.OrclHoogte = OrclHoogte
            Me.OrclBreedte = OrclBreedte
            Me.OrclDiepte = OrclDiepte
            Me.OrclTrackTraceCode = OrclTrackTraceCode
            Me.OrclTrackTraceUrl = OrclTrackTraceUrl
            Me.OrclOpmerking = OrclOpmerking
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to OrderColloToevoegen, with the same DataSet and sqlcode pair read from an
    ''' OrderColloToevoegenResponse wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderColloToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class OrderColloToevoegenResponse
        
        ''' <summary>
        ''' Stays Nothing when the reply carries no DataSet, so reading its Tables needs a Nothing
        ''' check first.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrderColloToevoegenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Stays 0 if no value is read for it, because an Integer has no null form.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal OrderColloToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.OrderColloToevoegenResult = OrderColloToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract for OpenstaandePostWijzigen: three nullable strings at Order 0 to 2 and a
    ''' Short at Order 3, inside an OpenstaandePostWijzigen wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OpenstaandePostWijzigen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class OpenstaandePostWijzigenRequest
        
        ''' <summary>
        ''' BoekjaarCode appears here with the same String type and Order 0 as in both journal
        ''' requests below.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekjaarCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OspRksInvoer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OspFactuurNummer As String
        
        ''' <summary>
        ''' A Short, not a Boolean, so it is serialized as a number. Which numbers the service
        ''' accepts is decided by the service, not here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3)>  _
        Public OspIsGeblokkeerd As Short
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets all four fields. Unlike the parameterless form, nothing stays at its default unless
        ''' the caller passes Nothing for a string.
        ''' </summary>
        Public Sub New(ByVal BoekjaarCode As String, ByVal OspRksInvoer As String, ByVal OspFactuurNummer As String, ByVal OspIsGeblokkeerd As Short)
            MyBase.New
            Me.BoekjaarCode = BoekjaarCode
            Me.OspRksInvoer = OspRksInvoer
            Me.OspFactuurNummer = OspFactuurNummer
            Me.OspIsGeblokkeerd = OspIsGeblokkeerd
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to OpenstaandePostWijzigen, with the shared DataSet and sqlcode pair.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OpenstaandePostWijzigenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class OpenstaandePostWijzigenResponse
        
        ''' <summary>
        ''' Nothing until assigned from the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OpenstaandePostWijzigenResult As Global.System.Data.DataSet
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal OpenstaandePostWijzigenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.OpenstaandePostWijzigenResult = OpenstaandePostWijzigenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract for LocksVerwijderen with no body members. The request serializes to an
    ''' empty LocksVerwijderen wrapper element, so the operation name alone tells the service what
    ''' to do.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="LocksVerwijderen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class LocksVerwijderenRequest
        
        ''' <summary>
        ''' The only constructor, since there are no fields to fill.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' The request carries nothing, yet this reply has the same DataSet and sqlcode members as
    ''' every other response here.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="LocksVerwijderenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class LocksVerwijderenResponse
        
        ''' <summary>
        ''' Nothing until assigned from the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public LocksVerwijderenResult As Global.System.Data.DataSet
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal LocksVerwijderenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.LocksVerwijderenResult = LocksVerwijderenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract for JournaalregelToevoegen, the largest here with twenty-two body fields at
    ''' Order 0 to 21 inside a JournaalregelToevoegen wrapper. Two groups have parallel members:
    ''' JrRksInvoer, IsCreditBoeking, JrValNummer and JrValutaBedrag, and HulpRekRksInvoer,
    ''' HulpRekIsCredit, HulpRekValNummer and HulpRekValutaBedrag. The types match pair by pair:
    ''' String, Short, String, Decimal.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="JournaalregelToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class JournaalregelToevoegenRequest
        
        ''' <summary>
        ''' BoekjaarCode at Order 0 and BoekGangNummer at Order 1 have the same names and types as
        ''' the first two fields of JournaalpostToevoegenRequest.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekjaarCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public BoekGangNummer As Decimal
        
        ''' <summary>
        ''' A Decimal, so an unset value is sent as 0 rather than left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2)>  _
        Public JpNummer As Decimal
        
        ''' <summary>
        ''' The element name comes from the field as spelled, JrNummmer with three m's. Renaming the
        ''' field renames the element on the wire.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrNummmer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrRksInvoer As String
        
        ''' <summary>
        ''' JrBoekdatum, JrFactuurDatum and JrVervalDatum all use DataType date, so each is sent
        ''' without its time of day. A Date can't be Nothing, so a caller with no value still sends
        ''' the default Date.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public JrBoekdatum As Date
        
        ''' <summary>
        ''' Sent as a number because it is a Short. HulpRekIsCredit at Order 19 has the same type
        ''' for the HulpRek group.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6)>  _
        Public IsCreditBoeking As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrValNummer As String
        
        ''' <summary>
        ''' Decimal keeps an amount such as 1234.56 exact to both places, where a Double could carry
        ''' a binary rounding error. The same holds for HulpRekValutaBedrag at Order 21.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8)>  _
        Public JrValutaBedrag As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OmsJournaalRegel As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrReferentie As String
        
        ''' <summary>
        ''' Same date-only treatment as JrBoekdatum, placed after JrReferentie in the sequence.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public JrFactuurDatum As Date
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public JrVervalDatum As Date
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrBetalingsKenmerk As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrArchiefStukNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JrArchiefStukExternId As String
        
        ''' <summary>
        ''' The HulpRek fields at Order 16 to 21 sit in the same wrapper as the Jr fields. Left
        ''' unset, they are still sent: as nil strings, a 0 Short and a 0 Decimal.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public HulpRekSoort As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public HulpRekBtwCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public HulpRekRksInvoer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=19)>  _
        Public HulpRekIsCredit As Short
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=20),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public HulpRekValNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=21)>  _
        Public HulpRekValutaBedrag As Decimal
        
        ''' <summary>
        ''' Leaves all twenty-two fields at their defaults, which are then sent as nil strings,
        ''' zeros and default Dates unless filled.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Twenty-two parameters in Order sequence. Type checking can't catch two swapped arguments
        ''' of the same type, such as the six adjacent strings from JrBetalingsKenmerk to
        ''' HulpRekRksInvoer, or JrFactuurDatum and JrVervalDatum. Named arguments make such a call
        ''' easier to check.
        ''' </summary>
        Public Sub New(ByVal BoekjaarCode As String, ByVal BoekGangNummer As Decimal, ByVal JpNummer As Decimal, ByVal JrNummmer As String, ByVal JrRksInvoer As String, ByVal JrBoekdatum As Date, ByVal IsCreditBoeking As Short, ByVal JrValNummer As String, ByVal JrValutaBedrag As Decimal, ByVal OmsJournaalRegel As String, ByVal JrReferentie As String, ByVal JrFactuurDatum As Date, ByVal JrVervalDatum As Date, ByVal JrBetalingsKenmerk As String, ByVal JrArchiefStukNummer As String, ByVal JrArchiefStukExternId As String, ByVal HulpRekSoort As String, ByVal HulpRekBtwCode As String, ByVal HulpRekRksInvoer As String, ByVal HulpRekIsCredit As Short, ByVal HulpRekValNummer As String, ByVal HulpRekValutaBedrag As Decimal)
            MyBase.New
            Me.BoekjaarCode = BoekjaarCode
            Me.BoekGangNummer = BoekGangNummer
            Me.JpNummer = JpNummer
            Me.JrNummmer = JrNummmer
            Me.JrRksInvoer = JrRksInvoer
            Me.JrBoekdatum = JrBoekdatum
            Me.IsCreditBoeking = IsCreditBoeking
            Me.JrValNummer = JrValNummer
            Me.JrValutaBedrag = JrValutaBedrag
            Me.OmsJournaalRegel = OmsJournaalRegel
            Me.JrReferentie = JrReferentie
            Me.JrFactuurDatum = JrFactuurDatum
            Me.JrVervalDatum = JrVervalDatum
            Me.JrBetalingsKenmerk = JrBetalingsKenmerk
            Me.JrArchiefStukNummer = JrArchiefStukNummer
            Me.JrArchiefStukExternId = JrArchiefStukExternId
            Me.HulpRekSoort = HulpRekSoort
            Me.HulpRekBtwCode = HulpRekBtwCode
            Me.HulpRekRksInvoer = HulpRekRksInvoer
            Me.HulpRekIsCredit = HulpRekIsCredit
            Me.HulpRekValNummer = HulpRekValNummer
            Me.HulpRekValutaBedrag = HulpRekValutaBedrag
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to JournaalregelToevoegen, with the shared DataSet and sqlcode pair read from a
    ''' JournaalregelToevoegenResponse wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="JournaalregelToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class JournaalregelToevoegenResponse
        
        ''' <summary>
        ''' Nothing until assigned from the reply, so a Nothing check comes before reading its
        ''' tables.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public JournaalregelToevoegenResult As Global.System.Data.DataSet
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal JournaalregelToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.JournaalregelToevoegenResult = JournaalregelToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract for JournaalpostToevoegen, with six body fields at Order 0 to 5 inside a
    ''' JournaalpostToevoegen wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="JournaalpostToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class JournaalpostToevoegenRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekjaarCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public BoekGangNummer As Decimal
        
        ''' <summary>
        ''' Nullable string, so Nothing is sent as a nil element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public JpDgbCode As String
        
        ''' <summary>
        ''' Has no prefix, but gets the same DataType date treatment as the Jr dates, so only its
        ''' date part is sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Boekdatum As Date
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekstukNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OmsJournaalPost As String
        
        ''' <summary>
        ''' Leaves the strings Nothing, BoekGangNummer 0 and Boekdatum at the default Date until
        ''' they are filled.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Six parameters in Order sequence. BoekstukNummer and OmsJournaalPost are adjacent
        ''' strings, so swapping them still type-checks.
        ''' </summary>
        Public Sub New(ByVal BoekjaarCode As String, ByVal BoekGangNummer As Decimal, ByVal JpDgbCode As String, ByVal Boekdatum As Date, ByVal BoekstukNummer As String, ByVal OmsJournaalPost As String)
            MyBase.New
            Me.BoekjaarCode = BoekjaarCode
            Me.BoekGangNummer = BoekGangNummer
            Me.JpDgbCode = JpDgbCode
            Me.Boekdatum = Boekdatum
            Me.BoekstukNummer = BoekstukNummer
            Me.OmsJournaalPost = OmsJournaalPost
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to JournaalpostToevoegen, with the shared DataSet and sqlcode pair read from a
    ''' JournaalpostToevoegenResponse wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="JournaalpostToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Public Class JournaalpostToevoegenResponse
        
        ''' <summary>
        ''' Nothing until assigned from the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public JournaalpostToevoegenResult As Global.System.Data.DataSet
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Both assignments use Me. because the parameters shadow the fields of the same names.
        ''' </summary>
        Public Sub New(ByVal JournaalpostToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.JournaalpostToevoegenResult = JournaalpostToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
End Namespace
