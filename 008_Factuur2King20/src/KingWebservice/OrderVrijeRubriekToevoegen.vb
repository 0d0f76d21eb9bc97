' Message contracts for a call that adds a labelled free-field value to an order. The request
' holds an order number, a label and a value as wrapped body elements in sequence 0 to 2. The
' response mirrors the order-adding response with a DataSet and an integer sqlcode.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.ServiceModel

Namespace KingWebservice

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderVrijeRubriekToevoegen", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Partial Public Class OrderVrijeRubriekToevoegenRequest
        
        ''' <summary>
        ''' Here the order number is a non-nullable Decimal that is always sent.
        ''' OrderToevoegenRequest carries it as a String, so callers linking the two calls must
        ''' convert it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrkNummer As Decimal
        
        ''' <summary>
        ''' VrLabel is a nullable string, so Nothing goes out as a nil element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public VrLabel As String
        
        ''' <summary>
        ''' Veldwaarde is sent as text whatever the field holds, so numbers or dates must be
        ''' formatted by the caller.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Veldwaarde As String
        
        ''' <summary>
        ''' Leaves VrLabel and Veldwaarde Nothing and OrkNummer 0 until they are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument order matches the Order values, and Me. is needed because each parameter
        ''' shadows its field.
        ''' </summary>
        Public Sub New(ByVal OrkNummer As Decimal, ByVal VrLabel As String, ByVal Veldwaarde As String)
            MyBase.New
            Me.OrkNummer = OrkNummer
            Me.VrLabel = VrLabel
            Me.Veldwaarde = Veldwaarde
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OrderVrijeRubriekToevoegenResponse", WrapperNamespace:="http://localhost:8080/DemoFin", IsWrapped:=true)>  _
    Partial Public Class OrderVrijeRubriekToevoegenResponse
        
        ''' <summary>
        ''' The result DataSet and sqlcode follow the same two-member layout as
        ''' OrderToevoegenResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=0)>  _
        Public OrderVrijeRubriekToevoegenResult As DataSet
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://localhost:8080/DemoFin", Order:=1)>  _
        Public sqlcode As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies both arguments into their fields unchanged.
        ''' </summary>
        Public Sub New(ByVal OrderVrijeRubriekToevoegenResult As DataSet, ByVal sqlcode As Integer)
            MyBase.New
            Me.OrderVrijeRubriekToevoegenResult = OrderVrijeRubriekToevoegenResult
            Me.sqlcode = sqlcode
        End Sub
    End Class
End Namespace
