Option Strict Off
Option Explicit On

Namespace ServiceProduccion
    
    ''' <summary>
    ''' SOAP client for three operations. Each public function puts its arguments into an object
    ''' array and passes it to the inherited Invoke, which writes the wrapped request, posts it to
    ''' Url and reads the reply back as the declared return type. Url, timeout and cookies belong to
    ''' each instance, so changing Url on one client leaves the others alone.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WSForcogsaPortBinding", [Namespace]:="http://wservicios/")>  _
    Public Class WSForcogsaService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The endpoint is read from application settings when the object is built, so pointing
            ' at another server is a settings change. Assigning Url after construction overrides
            ' it for this instance only.
            Me.Url = Global.TimbradoElviNia.My.MySettings.Default.TimbradoElviNia_ServiceProduccion_WSForcogsaService
        End Sub
        
        ''' <summary>
        ''' Document/literal, wrapped style: the call goes out as one element named Autenticar in
        ''' the request namespace, with usuario and password as unqualified child elements. The
        ''' reply's child element named return is read back as a wsAutenticarResponse.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Autenticar(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsAutenticarResponse
            ' The array must list values in parameter order, because Invoke matches entries to the
            ' method's parameters by position. A SOAP fault from the server comes out of this call
            ' as a SoapException instead of a return value.
            Dim results() As Object = Me.Invoke("Autenticar", New Object() {usuario, password})
            ' Invoke puts the return value in slot 0, followed by any out parameters. None are
            ' declared, so only slot 0 is read, and the cast only changes its static type.
            Return CType(results(0),wsAutenticarResponse)
        End Function
        
        ''' <summary>
        ''' Same wrapped, literal layout as Autenticar, with cfdi and token as the two child
        ''' elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Timbrar(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal cfdi As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsTimbradoResponse
            ' cfdi travels as a plain string element, so any XML it contains is escaped as text,
            ' not embedded as markup.
            Dim results() As Object = Me.Invoke("Timbrar", New Object() {cfdi, token})
            Return CType(results(0),wsTimbradoResponse)
        End Function
        
        ''' <summary>
        ''' folios has an element name and no array wrapper, so each string in the array becomes its
        ''' own folios element. publicKey and privateKey are written as base64 text. Because both
        ''' are nullable, Nothing is sent as an empty element marked nil instead of being left out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cancelacion_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsCancelacionResponse
            ' Seven entries in the same order as the seven parameters. Reordering either list
            ' would put values under the wrong element names.
            Dim results() As Object = Me.Invoke("Cancelacion_1", New Object() {rfcEmisor, fecha, folios, publicKey, privateKey, password, token})
            Return CType(results(0),wsCancelacionResponse)
        End Function
        
    End Class
    
    ''' <summary>
    ''' Reply to Autenticar: one token string, read from an unqualified token element. The
    ''' serializer skips any elements this type does not declare.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsAutenticarResponse
        
        Private tokenField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property token() As String
            Get
                Return Me.tokenField
            End Get
            Set
                Me.tokenField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply to Timbrar, with cfdi and mensaje. Each is Nothing when its element is missing from
    ''' the reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsTimbradoResponse
        
        Private cfdiField As String
        
        Private mensajeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property cfdi() As String
            Get
                Return Me.cfdiField
            End Get
            Set
                Me.cfdiField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply to Cancelacion_1. It holds only acuse and mensaje. The type of the same name in the
    ''' dev40 namespace also has codEstatus and folios; this one lacks them, so those elements would
    ''' be dropped if the server sent them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsCancelacionResponse
        
        Private acuseField As String
        
        Private mensajeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property acuse() As String
            Get
                Return Me.acuseField
            End Get
            Set
                Me.acuseField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
    End Class
    
End Namespace
