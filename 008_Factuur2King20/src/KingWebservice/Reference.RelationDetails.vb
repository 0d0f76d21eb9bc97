' Six pairs of classes define the request and response messages for a SOAP service client: adding
' and closing a booking run, adding and removing a bank account, and adding and changing an
' address. Each request class holds the operation's input fields in a fixed order. Each response
' class pairs a DataSet result with an integer sqlcode. The classes hold no logic, and nothing is
' shared between them. A caller fills a request through its full constructor or by setting its
' public fields, sends it, and reads both members of the matching response.
Option Strict On
Option Explicit On


Namespace KingWebservice
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BoekingsgangToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BoekingsgangToevoegenRequest
        
        ''' <summary>
        ''' The MessageContract attribute on this class wraps the body in an element named after the
        ''' operation, in the service namespace. Each field below becomes one child element, placed
        ''' by its Order value. IsNullable on string parts marks the element as nillable, so under
        ''' XML serialization a Nothing string is written as an explicitly nil element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekjaarCode As String
        
        ''' <summary>
        ''' Order fixes where this element sits in the wrapper: 0 is BoekjaarCode, then 1 here.
        ''' Renumbering or swapping Order values changes the element sequence on the wire, and that
        ''' sequence must match what the service expects.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekGangGebruikersnaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BronOms As String
        
        ''' <summary>
        ''' Short is a value type and cannot be Nothing, so this part has no IsNullable flag and is
        ''' sent as 0 when left unset. Under Option Strict On, an Integer variable must be converted
        ''' with CShort before it is assigned here. An in-range constant such as 1 is accepted
        ''' directly.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3)>  _
         Public IsBoekGangDefinitief As Short
        
        ''' <summary>
        ''' Leaves every field at its default: Nothing for the three strings and 0 for
        ''' IsBoekGangDefinitief. Fields can then be set one by one before the message is sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters have the same names as the fields, so the Me qualifier is what directs
        ''' each value to the field and not back to the parameter. Parameter order follows the Order
        ''' values 0 to 3.
        ''' </summary>
        Public Sub New(ByVal BoekjaarCode As String, ByVal BoekGangGebruikersnaam As String, ByVal BronOms As String, ByVal IsBoekGangDefinitief As Short)
            MyBase.New
            Me.BoekjaarCode = BoekjaarCode
            Me.BoekGangGebruikersnaam = BoekGangGebruikersnaam
            Me.BronOms = BronOms
            Me.IsBoekGangDefinitief = IsBoekGangDefinitief
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BoekingsgangToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BoekingsgangToevoegenResponse
        
        ''' <summary>
        ''' First body part of the wrapped response. The result arrives as a DataSet, so callers
        ''' read its tables and rows rather than typed fields.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public BoekingsgangToevoegenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Second body part, read beside the DataSet from the same response. Being an Integer, it
        ''' is 0 whenever the element sets no other value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Both members start out as Nothing and 0 until they are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets both body parts in their Order sequence: the DataSet first, then sqlcode.
        ''' </summary>
        Public Sub New(ByVal BoekingsgangToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.BoekingsgangToevoegenResult = BoekingsgangToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BoekingsgangAfsluiten", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BoekingsgangAfsluitenRequest
        
        ''' <summary>
        ''' Request for closing a booking run: it carries only the year code and the run number. Its
        ''' wrapper element is named BoekingsgangAfsluiten.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public BoekjaarCode As String
        
        ''' <summary>
        ''' Decimal is a value type, so there is no nillable flag, and it defaults to 0 when not
        ''' set. Under Option Strict On, an Integer or Long converts to Decimal implicitly. A Double
        ''' needs CDec, because that conversion narrows.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public BoekGangNummer As Decimal
        
        ''' <summary>
        ''' Leaves BoekjaarCode as Nothing and BoekGangNummer as 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the year code and the run number in the same order as their body parts, 0 then
        ''' 1.
        ''' </summary>
        Public Sub New(ByVal BoekjaarCode As String, ByVal BoekGangNummer As Decimal)
            MyBase.New
            Me.BoekjaarCode = BoekjaarCode
            Me.BoekGangNummer = BoekGangNummer
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BoekingsgangAfsluitenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BoekingsgangAfsluitenResponse
        
        ''' <summary>
        ''' Same response shape as the other operations: a DataSet at Order 0 and sqlcode at Order
        ''' 1, inside a wrapper named BoekingsgangAfsluitenResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public BoekingsgangAfsluitenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Integer part, so it reads 0 whenever the element sets no other value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Both members start out as Nothing and 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies both values into the fields of the same names.
        ''' </summary>
        Public Sub New(ByVal BoekingsgangAfsluitenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.BoekingsgangAfsluitenResult = BoekingsgangAfsluitenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BankrekeningVerwijderen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BankrekeningVerwijderenRequest
        
        ''' <summary>
        ''' Request for removing a bank account: three nillable strings in the order 0 to 2. A
        ''' Nothing in any of them is sent as a nil element rather than left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        ''' <summary>
        ''' Second element of the wrapper. It uses the same name and Order position as the matching
        ''' field in the other NawFil requests below.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        ''' <summary>
        ''' Third and last body part of this request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankRekening As String
        
        ''' <summary>
        ''' All three fields start as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Three String parameters of the same type sit side by side. Passing them in the wrong
        ''' order still compiles and simply sends the values under the wrong elements. Named
        ''' arguments guard against this.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal NawRekBankRekening As String)
            MyBase.New
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.NawRekBankRekening = NawRekBankRekening
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BankrekeningVerwijderenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BankrekeningVerwijderenResponse
        
        ''' <summary>
        ''' The DataSet result of removing an account sits at Order 0 in the
        ''' BankrekeningVerwijderenResponse wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public BankrekeningVerwijderenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Integer returned beside the DataSet.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Both members start out as Nothing and 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets the result and sqlcode in body order.
        ''' </summary>
        Public Sub New(ByVal BankrekeningVerwijderenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.BankrekeningVerwijderenResult = BankrekeningVerwijderenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BankrekeningToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BankrekeningToevoegenRequest
        
        ''' <summary>
        ''' Request for adding a bank account, with seventeen body parts numbered 0 to 16. The first
        ''' three match the removal request. The rest describe the bank and then the account holder.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        ''' <summary>
        ''' Order 1, the same position as in the removal request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        ''' <summary>
        ''' Order 2. The elements from Order 3 onward add the bank details.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankRekening As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankNaam As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankAdres As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankPostcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankPlaats As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankLandCode As String
        
        ''' <summary>
        ''' Order 8 is a string part. It comes just before the only non-string part of this request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekSoort As String
        
        ''' <summary>
        ''' The only value-typed part among the seventeen. It takes no IsNullable flag and is sent
        ''' as 0 when left unset. It sits between two strings, at Order 9. Like the other Short
        ''' fields, under Option Strict On an Integer variable needs CShort.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9)>  _
        Public NawRekIsZuiver As Short
        
        ''' <summary>
        ''' Order 10. The count restarts with strings after the Short at 9.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekBankBIC As String
        
        ''' <summary>
        ''' Orders 11 to 15 hold the account holder's name, address, postcode, place and country
        ''' code, in that sequence.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekNaamRekHouder As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekAdresRekHouder As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekPostcodeRekHouder As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekPlaatsRekHouder As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekLandCodeRekHouder As String
        
        ''' <summary>
        ''' Last body part, Order 16. Adding a new part would need the next free Order value to keep
        ''' the sequence unambiguous.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawRekOpmerking As String
        
        ''' <summary>
        ''' Leaves all sixteen strings as Nothing and NawRekIsZuiver as 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters follow the Order values exactly: position 1 maps to Order 0, and so on up
        ''' to position 17 for Order 16. NawRekIsZuiver, at position 10, is the one Short. With
        ''' sixteen adjacent String parameters, a misplaced argument still compiles and lands in the
        ''' wrong element, so named arguments are the practical way to call this.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal NawRekBankRekening As String, ByVal NawRekBankNaam As String, ByVal NawRekBankAdres As String, ByVal NawRekBankPostcode As String, ByVal NawRekBankPlaats As String, ByVal NawRekBankLandCode As String, ByVal NawRekSoort As String, ByVal NawRekIsZuiver As Short, ByVal NawRekBankBIC As String, ByVal NawRekNaamRekHouder As String, ByVal NawRekAdresRekHouder As String, ByVal NawRekPostcodeRekHouder As String, ByVal NawRekPlaatsRekHouder As String, ByVal NawRekLandCodeRekHouder As String, ByVal NawRekOpmerking As String)
            MyBase.New
            ' Each assignment uses Me because every parameter shadows the field of the same name.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.NawRekBankRekening = NawRekBankRekening
            Me.NawRekBankNaam = NawRekBankNaam
            Me.NawRekBankAdres = NawRekBankAdres
            Me.NawRekBankPostcode = NawRekBankPostcode
            Me.NawRekBankPlaats = NawRekBankPlaats
            Me.NawRekBankLandCode = NawRekBankLandCode
            Me.NawRekSoort = NawRekSoort
            Me.NawRekIsZuiver = NawRekIsZuiver
            Me.NawRekBankBIC = NawRekBankBIC
            Me.NawRekNaamRekHouder = NawRekNaamRekHouder
            Me.NawRekAdresRekHouder = NawRekAdresRekHouder
            Me.NawRekPostcodeRekHouder = NawRekPostcodeRekHouder
            Me.NawRekPlaatsRekHouder = NawRekPlaatsRekHouder
            Me.NawRekLandCodeRekHouder = NawRekLandCodeRekHouder
            Me.NawRekOpmerking = NawRekOpmerking
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="BankrekeningToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class BankrekeningToevoegenResponse
        
        ''' <summary>
        ''' Response for adding a bank account: the DataSet at Order 0, inside a wrapper named
        ''' BankrekeningToevoegenResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public BankrekeningToevoegenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Integer part, 0 unless the response carries another value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Both members start out as Nothing and 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies the two values in body order.
        ''' </summary>
        Public Sub New(ByVal BankrekeningToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.BankrekeningToevoegenResult = BankrekeningToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="AdresWijzigen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class AdresWijzigenRequest
        
        ''' <summary>
        ''' Request for changing an address. It has the same sixteen string fields, in the same
        ''' order, as AdresToevoegenRequest. Only the wrapper name tells the two operations apart,
        ''' so a change to one field list usually has to be mirrored in the other.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        ''' <summary>
        ''' From Order 2 onward, the address fields follow the two NawFil identifiers.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrOms As String
        
        ''' <summary>
        ''' Orders 4 and 5 are two separate name lines.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrStraat As String
        
        ''' <summary>
        ''' The house number is a string, so values with letters or suffixes can be passed
        ''' unchanged.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrHuisnummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPostcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPlaats As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEmail As String
        
        ''' <summary>
        ''' This field has no Adr prefix, unlike its neighbours, but it is still an ordinary body
        ''' part at Order 11. The field name is what links it to the constructor parameter of the
        ''' same name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Landcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefax As String
        
        ''' <summary>
        ''' Last body part, Order 15.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEanCode As String
        
        ''' <summary>
        ''' All sixteen fields start as Nothing, and each is sent as a nil element unless it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sixteen String parameters in Order sequence from 0 to 15. The list is identical to the
        ''' AdresToevoegenRequest constructor, so one call written for either class compiles against
        ''' the other.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal AdrCode As String, ByVal AdrOms As String, ByVal AdrNaam1 As String, ByVal AdrNaam2 As String, ByVal AdrStraat As String, ByVal AdrHuisnummer As String, ByVal AdrPostcode As String, ByVal AdrPlaats As String, ByVal AdrEmail As String, ByVal Landcode As String, ByVal AdrTelefoon As String, ByVal AdrTelefoon2 As String, ByVal AdrTelefax As String, ByVal AdrEanCode As String)
            MyBase.New
            ' Me separates each field from the parameter that shadows it.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.AdrCode = AdrCode
            Me.AdrOms = AdrOms
            Me.AdrNaam1 = AdrNaam1
            Me.AdrNaam2 = AdrNaam2
            Me.AdrStraat = AdrStraat
            Me.AdrHuisnummer = AdrHuisnummer
            Me.AdrPostcode = AdrPostcode
            Me.AdrPlaats = AdrPlaats
            Me.AdrEmail = AdrEmail
            Me.Landcode = Landcode
            Me.AdrTelefoon = AdrTelefoon
            Me.AdrTelefoon2 = AdrTelefoon2
            Me.AdrTelefax = AdrTelefax
            Me.AdrEanCode = AdrEanCode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="AdresWijzigenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class AdresWijzigenResponse
        
        ''' <summary>
        ''' Response for changing an address: a DataSet at Order 0 in the AdresWijzigenResponse
        ''' wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public AdresWijzigenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Integer part returned beside the DataSet.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Both members start out as Nothing and 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets both members in body order.
        ''' </summary>
        Public Sub New(ByVal AdresWijzigenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.AdresWijzigenResult = AdresWijzigenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="AdresToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class AdresToevoegenRequest
        
        ''' <summary>
        ''' Request for adding an address. It mirrors AdresWijzigenRequest field for field and Order
        ''' for Order. Only the wrapper element, AdresToevoegen, differs.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilFonId As String
        
        ''' <summary>
        ''' Order 2, the first of the address elements.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrOms As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrNaam2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrStraat As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrHuisnummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPostcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrPlaats As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEmail As String
        
        ''' <summary>
        ''' The name has no Adr prefix, but Order 11 places it between the email and the first phone
        ''' element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Landcode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefoon2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrTelefax As String
        
        ''' <summary>
        ''' Last body part, Order 15.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrEanCode As String
        
        ''' <summary>
        ''' All sixteen fields start as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameter sequence matches the Order values from 0 to 15, the same as in the
        ''' address-change constructor.
        ''' </summary>
        Public Sub New(ByVal NawFilNummer As String, ByVal NawFilFonId As String, ByVal AdrCode As String, ByVal AdrOms As String, ByVal AdrNaam1 As String, ByVal AdrNaam2 As String, ByVal AdrStraat As String, ByVal AdrHuisnummer As String, ByVal AdrPostcode As String, ByVal AdrPlaats As String, ByVal AdrEmail As String, ByVal Landcode As String, ByVal AdrTelefoon As String, ByVal AdrTelefoon2 As String, ByVal AdrTelefax As String, ByVal AdrEanCode As String)
            MyBase.New
            ' Me directs each value to the field rather than to the parameter that shares its
            ' name.
            Me.NawFilNummer = NawFilNummer
            Me.NawFilFonId = NawFilFonId
            Me.AdrCode = AdrCode
            Me.AdrOms = AdrOms
            Me.AdrNaam1 = AdrNaam1
            Me.AdrNaam2 = AdrNaam2
            Me.AdrStraat = AdrStraat
            Me.AdrHuisnummer = AdrHuisnummer
            Me.AdrPostcode = AdrPostcode
            Me.AdrPlaats = AdrPlaats
            Me.AdrEmail = AdrEmail
            Me.Landcode = Landcode
            Me.AdrTelefoon = AdrTelefoon
            Me.AdrTelefoon2 = AdrTelefoon2
            Me.AdrTelefax = AdrTelefax
            Me.AdrEanCode = AdrEanCode
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=true, WrapperName:="AdresToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin")>  _
    Partial Public Class AdresToevoegenResponse
        
        ''' <summary>
        ''' Response for adding an address: a DataSet at Order 0 in the AdresToevoegenResponse
        ''' wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public AdresToevoegenResult As Global.System.Data.DataSet
        
        ''' <summary>
        ''' Integer part, read from the same response as the DataSet.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Both members start out as Nothing and 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the result and sqlcode in body order, like every other response constructor
        ''' here.
        ''' </summary>
        Public Sub New(ByVal AdresToevoegenResult As Global.System.Data.DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.AdresToevoegenResult = AdresToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
End Namespace
