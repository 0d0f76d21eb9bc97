' Message contracts for an order-adding service call. The request carries the order header fields
' as one wrapped body, and the response returns a DataSet plus an integer sqlcode. Body members
' are written inside a wrapper element in the declared namespace, in the sequence given by each
' Order value. XmlElement attributes control how null strings and dates appear. Both classes are
' Partial, so more members can be declared elsewhere.
Option Strict On
Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports SELVINIA.Common
Imports SELVINIA.Common.Errors
Imports System.Data

Namespace KingWebservice

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Partial Public Class OrderToevoegenRequest
        
        ''' <summary>
        ''' Order fixes this element's position in the wrapper; renumbering any member changes the
        ''' message layout the service reads. With IsNullable true, a Nothing string is sent as an
        ''' explicit nil element rather than left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkExternId As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public NawFilNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public RelNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkValNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkReferentie As String
        
        ''' <summary>
        ''' DataType "date" serialises only the calendar date as xs:date, so any time of day is
        ''' dropped. Being a value type, it is always sent, and an unset field goes out as
        ''' 0001-01-01.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public OrkDatum As Date
        
        ''' <summary>
        ''' The same xs:date rule applies, so a delivery moment of 14:30 on a given day reaches the
        ''' service as that day only.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public OrkLeverdatum As Date
        
        ''' <summary>
        ''' This is a non-nullable Integer, so it is always present in the message and defaults to 0
        ''' when not set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=8)>  _
        Public OrkIsInkoopCombinatie As Integer

        ''' <summary>
        ''' Orders 9 to 11 sit between OrkIsInkoopCombinatie and OrkFactuurAdres. Callers building
        ''' the message by position must keep that sequence.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=9),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
        Public NawFilNummerFactuur As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=10),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
        Public NawFilNummerOmzet As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=11),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
        Public NawFilNummerPrijzen As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=12),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkFactuurAdres As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=13),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
        Public OrkVerzendAdres As String

        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=14),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public AdrCode As String
        
        ''' <summary>
        ''' A Short value is always sent. Its default of 0 is indistinguishable from an explicit 0
        ''' at the service side.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=15)>  _
        Public OrkInclBtw As Short

        ''' <summary>
        ''' This Decimal is always sent, with a default of 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=16)>  _
        Public OerPerc As Decimal
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=17),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkBtcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=18),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrkLvcNummer As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=19),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public OrdOpmOpmerking As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=20),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public VrvNaam As String
        
        ''' <summary>
        ''' The parameterless form leaves every string Nothing (sent as nil) and every value field
        ''' at its default. Callers then set fields one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The parameters appear in the same sequence as the Order values 0 to 20, so positional
        ''' calls line up with the message layout.
        ''' </summary>
        Public Sub New(ByVal OrkNummer As String, ByVal OrkExternId As String, ByVal NawFilNummer As String, ByVal RelNummer As String, ByVal OrkValNummer As String, ByVal OrkReferentie As String, ByVal OrkDatum As Date, ByVal OrkLeverdatum As Date, ByVal OrkIsInkoopCombinatie As Integer, ByVal NawFilNummerFactuur As String, ByVal NawFilNummerOmzet As String, ByVal NawFilNummerPrijzen As String, ByVal OrkFactuurAdres As String, ByVal OrkVerzendAdres As String, ByVal AdrCode As String, ByVal OrkInclBtw As Short, ByVal OerPerc As Decimal, ByVal OrkBtcNummer As String, ByVal OrkLvcNummer As String, ByVal OrdOpmOpmerking As String, ByVal VrvNaam As String)
            MyBase.New
            ' Each parameter shares its field's name and shadows it, so the Me. qualifier is what
            ' makes these assignments reach the fields.
            Me.OrkNummer = OrkNummer
            Me.OrkExternId = OrkExternId
            Me.NawFilNummer = NawFilNummer
            Me.RelNummer = RelNummer
            Me.OrkValNummer = OrkValNummer
            Me.OrkReferentie = OrkReferentie
            Me.OrkDatum = OrkDatum
            Me.OrkLeverdatum = OrkLeverdatum
            Me.OrkIsInkoopCombinatie = OrkIsInkoopCombinatie
            Me.NawFilNummerFactuur = NawFilNummerFactuur
            Me.NawFilNummerOmzet = NawFilNummerOmzet
            Me.NawFilNummerPrijzen = NawFilNummerPrijzen
            Me.OrkFactuurAdres = OrkFactuurAdres
            Me.OrkVerzendAdres = OrkVerzendAdres
            Me.AdrCode = AdrCode
            Me.OrkInclBtw = OrkInclBtw
            Me.OerPerc = OerPerc
            Me.OrkBtcNummer = OrkBtcNummer
            Me.OrkLvcNummer = OrkLvcNummer
            Me.OrdOpmOpmerking = OrdOpmOpmerking
            Me.VrvNaam = VrvNaam
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Partial Public Class OrderToevoegenResponse
        
        ''' <summary>
        ''' The service's result set comes back as a DataSet in the first body position.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrderToevoegenResult As DataSet
        
        ''' <summary>
        ''' The integer sqlcode is returned as a separate body member after the DataSet. Callers
        ''' read it from here rather than from the DataSet.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        ''' <summary>
        ''' Used when a response is built empty, which leaves the DataSet Nothing and sqlcode 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Both arguments are copied straight into the same-named fields.
        ''' </summary>
        Public Sub New(ByVal OrderToevoegenResult As DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.OrderToevoegenResult = OrderToevoegenResult
            Me.sqlcode = sqlcode
        End Sub

    End Class
End Namespace
