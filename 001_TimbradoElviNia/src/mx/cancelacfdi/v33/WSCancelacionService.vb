' Client proxy that sends SOAP document/literal requests to a cancellation web service and turns
' the replies into typed response objects. Each remote operation has three entry points: a
' blocking function that calls Invoke and casts the first result, an Async overload that passes
' Nothing as the user state, and an Async overload that calls InvokeAsync with a cached callback.
' That callback raises the matching Completed event only when handlers are attached. The
' constructor reads the endpoint from application settings, and the shadowed Url and
' UseDefaultCredentials properties share one flag: default credentials switched on for a local
' endpoint are dropped when the address moves to a non-local one, unless a caller set them.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace mx.cancelacfdi.v33
    
    ''' <summary>
    ''' The binding attribute names the port binding and target namespace that every operation below
    ''' serializes against. The XmlInclude entries make the serializer aware of the three listed
    ''' types, so they can be read or written wherever a message carries them in place of a declared
    ''' type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WSCancelacionPortBinding", [Namespace]:="http://wservicios/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ConsultaRelacionados))>  _
    Public Class WSCancelacionService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds the completion delegate for the asynchronous status query. It is created on first
        ''' use by the Async overload and then reused, so repeated calls do not allocate a new
        ''' delegate. Each operation below has its own field of this kind.
        ''' </summary>
        Private ConsultarEstatusCFDI_2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarCFDIRelacionado_1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarCFDIRelacionado_2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private BuzonPeticionesCancelacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarEstatusCFDI_1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private AceptarRechazarSolicitudCancelacion_1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private AceptarRechazarSolicitudCancelacion_2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by a caller (True) or only turned on
        ''' because the endpoint was local (False). The Url setter reads it to decide whether it may
        ''' clear the credentials flag.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the endpoint from the application settings entry and then fixes the credential
        ''' state according to whether that endpoint counts as local.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url property below, so its credential rule
            ' applies here as well.
            Me.Url = Global.TimbradoElviNia.My.MySettings.Default.TimbradoElviNia_mx_cancelacfdi_v33_WSCancelacionService
            ' For a localhost endpoint on port 1024 or above, default credentials are turned on
            ' automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' This must come after the property assignment above, because the shadowed
                ' UseDefaultCredentials setter has just set the flag to True. Resetting it marks
                ' the credentials as automatic, so a later move to a remote Url can drop them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint, the flag is set to True so that later Url changes
                ' never touch UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that changing the endpoint can also adjust credentials.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, the credentials were
                ' set automatically, and the new URL is not local. For example, moving from
                ' localhost:8080 to a remote host clears the credentials, while moving from
                ' localhost:8080 to localhost:9090 keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is written directly so the explicit-set flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hides the base property so that any caller assignment is remembered as explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once this is True, the Url setter leaves the credential choice alone for the
                ' rest of the object's life.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised on the captured synchronization context when ConsultarEstatusCFDI_2Async
        ''' finishes. Each other Completed event below follows the same pattern for its own
        ''' operation.
        ''' </summary>
        Public Event ConsultarEstatusCFDI_2Completed As ConsultarEstatusCFDI_2CompletedEventHandler
        
        Public Event ConsultarCFDIRelacionado_1Completed As ConsultarCFDIRelacionado_1CompletedEventHandler
        
        Public Event ConsultarCFDIRelacionado_2Completed As ConsultarCFDIRelacionado_2CompletedEventHandler
        
        Public Event BuzonPeticionesCancelacionCompleted As BuzonPeticionesCancelacionCompletedEventHandler
        
        Public Event ConsultarEstatusCFDI_1Completed As ConsultarEstatusCFDI_1CompletedEventHandler
        
        Public Event AceptarRechazarSolicitudCancelacion_1Completed As AceptarRechazarSolicitudCancelacion_1CompletedEventHandler
        
        Public Event AceptarRechazarSolicitudCancelacion_2Completed As AceptarRechazarSolicitudCancelacion_2CompletedEventHandler
        
        ''' <summary>
        ''' An empty SOAP action, literal use and wrapped style mean the parameters travel as
        ''' unqualified child elements inside one element named after the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstatusCFDI_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal totalCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal selloCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarEstatusCFDIResponse
            ' Invoke finds the operation's metadata by this method-name string and serializes the
            ' array positionally. The string must match the Function's name, and the array order
            ' must match the parameter order, or the request will not be built correctly.
            Dim results() As Object = Me.Invoke("ConsultarEstatusCFDI_2", New Object() {rfcEmisor, rfcReceptor, totalCFDI, uuid, selloCFDI, accesos})
            ' With wrapped style, element 0 holds the deserialized "return" element; the cast
            ' yields the typed response.
            Return CType(results(0),wsConsultarEstatusCFDIResponse)
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as the user state, so the Completed handler
        ''' receives no caller token.
        ''' </summary>
        Public Overloads Sub ConsultarEstatusCFDI_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos)
            Me.ConsultarEstatusCFDI_2Async(rfcEmisor, rfcReceptor, totalCFDI, uuid, selloCFDI, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' Takes the same six values as the blocking call, plus a user state that comes back in the
        ''' Completed event args and can also be passed to CancelAsync.
        ''' </summary>
        Public Overloads Sub ConsultarEstatusCFDI_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos, ByVal userState As Object)
            ' The delegate is created lazily only once; later calls reuse the stored instance.
            If (Me.ConsultarEstatusCFDI_2OperationCompleted Is Nothing) Then
                Me.ConsultarEstatusCFDI_2OperationCompleted = AddressOf Me.OnConsultarEstatusCFDI_2OperationCompleted
            End If
            ' Returns at once; the base class sends the request and later calls the stored
            ' delegate with an InvokeCompletedEventArgs.
            Me.InvokeAsync("ConsultarEstatusCFDI_2", New Object() {rfcEmisor, rfcReceptor, totalCFDI, uuid, selloCFDI, accesos}, Me.ConsultarEstatusCFDI_2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Bridges the base-class completion callback to the public typed event.
        ''' </summary>
        Private Sub OnConsultarEstatusCFDI_2OperationCompleted(ByVal arg As Object)
            ' The event's implicit backing field is Nothing when no handler is attached. In that
            ' case the result, error and cancel state are silently discarded.
            If (Not (Me.ConsultarEstatusCFDI_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies the results array, any exception, the cancelled flag and the user state
                ' into the typed args, so handlers can tell failure or cancellation apart from
                ' success.
                RaiseEvent ConsultarEstatusCFDI_2Completed(Me, New ConsultarEstatusCFDI_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The publicKey and privateKey parameters are sent as base64Binary. Because they are
        ''' nillable, a Nothing array is written as a nil element rather than being omitted.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCFDIRelacionado_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarCFDIRelacionadoResponse
            ' The seven values are sent in signature order: the two RFC strings, the uuid, both
            ' key byte arrays, the password and accesos.
            Dim results() As Object = Me.Invoke("ConsultarCFDIRelacionado_1", New Object() {rfcEmisor, rfcReceptor, uuid, publicKey, privateKey, password, accesos})
            Return CType(results(0),wsConsultarCFDIRelacionadoResponse)
        End Function
        
        Public Overloads Sub ConsultarCFDIRelacionado_1Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
            Me.ConsultarCFDIRelacionado_1Async(rfcEmisor, rfcReceptor, uuid, publicKey, privateKey, password, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback and InvokeAsync pattern as the status query, carrying the key
        ''' material and password in the request.
        ''' </summary>
        Public Overloads Sub ConsultarCFDIRelacionado_1Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.ConsultarCFDIRelacionado_1OperationCompleted Is Nothing) Then
                Me.ConsultarCFDIRelacionado_1OperationCompleted = AddressOf Me.OnConsultarCFDIRelacionado_1OperationCompleted
            End If
            Me.InvokeAsync("ConsultarCFDIRelacionado_1", New Object() {rfcEmisor, rfcReceptor, uuid, publicKey, privateKey, password, accesos}, Me.ConsultarCFDIRelacionado_1OperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarCFDIRelacionado_1OperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarCFDIRelacionado_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarCFDIRelacionado_1Completed(Me, New ConsultarCFDIRelacionado_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This variant replaces the key bytes and password of ConsultarCFDIRelacionado_1 with a
        ''' single SignatureType value, but returns the same response type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCFDIRelacionado_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarCFDIRelacionadoResponse
            ' The five values are serialized positionally, so the signatureType argument must stay
            ' fourth.
            Dim results() As Object = Me.Invoke("ConsultarCFDIRelacionado_2", New Object() {rfcEmisor, rfcReceptor, uuid, signatureType, accesos})
            Return CType(results(0),wsConsultarCFDIRelacionadoResponse)
        End Function
        
        Public Overloads Sub ConsultarCFDIRelacionado_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
            Me.ConsultarCFDIRelacionado_2Async(rfcEmisor, rfcReceptor, uuid, signatureType, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' Asynchronous form of the SignatureType variant; its completion goes through its own
        ''' cached callback and event.
        ''' </summary>
        Public Overloads Sub ConsultarCFDIRelacionado_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.ConsultarCFDIRelacionado_2OperationCompleted Is Nothing) Then
                Me.ConsultarCFDIRelacionado_2OperationCompleted = AddressOf Me.OnConsultarCFDIRelacionado_2OperationCompleted
            End If
            Me.InvokeAsync("ConsultarCFDIRelacionado_2", New Object() {rfcEmisor, rfcReceptor, uuid, signatureType, accesos}, Me.ConsultarCFDIRelacionado_2OperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarCFDIRelacionado_2OperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarCFDIRelacionado_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarCFDIRelacionado_2Completed(Me, New ConsultarCFDIRelacionado_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This operation takes only the receiver RFC and the access object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BuzonPeticionesCancelacion(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsBuzonPeticionesCancelacionResponse
            ' The request has two elements, and the reply is cast to the mailbox response type.
            Dim results() As Object = Me.Invoke("BuzonPeticionesCancelacion", New Object() {rfcReceptor, accesos})
            Return CType(results(0),wsBuzonPeticionesCancelacionResponse)
        End Function
        
        Public Overloads Sub BuzonPeticionesCancelacionAsync(ByVal rfcReceptor As String, ByVal accesos As accesos)
            Me.BuzonPeticionesCancelacionAsync(rfcReceptor, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' The user state lets a caller match this completion to its request or cancel it through
        ''' CancelAsync.
        ''' </summary>
        Public Overloads Sub BuzonPeticionesCancelacionAsync(ByVal rfcReceptor As String, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.BuzonPeticionesCancelacionOperationCompleted Is Nothing) Then
                Me.BuzonPeticionesCancelacionOperationCompleted = AddressOf Me.OnBuzonPeticionesCancelacionOperationCompleted
            End If
            Me.InvokeAsync("BuzonPeticionesCancelacion", New Object() {rfcReceptor, accesos}, Me.BuzonPeticionesCancelacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnBuzonPeticionesCancelacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.BuzonPeticionesCancelacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BuzonPeticionesCancelacionCompleted(Me, New BuzonPeticionesCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike ConsultarEstatusCFDI_2, which takes the issuer, receiver, total, uuid and seal as
        ''' separate fields, this variant sends the whole xmlCFDI string. Both variants return the
        ''' same response type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstatusCFDI_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal xmlCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarEstatusCFDIResponse
            ' The xmlCFDI text is sent as an ordinary string element, so the serializer escapes
            ' any markup characters inside it.
            Dim results() As Object = Me.Invoke("ConsultarEstatusCFDI_1", New Object() {xmlCFDI, accesos})
            Return CType(results(0),wsConsultarEstatusCFDIResponse)
        End Function
        
        Public Overloads Sub ConsultarEstatusCFDI_1Async(ByVal xmlCFDI As String, ByVal accesos As accesos)
            Me.ConsultarEstatusCFDI_1Async(xmlCFDI, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' The asynchronous status query by document text gets its own callback field, so its
        ''' completions never reach the ConsultarEstatusCFDI_2Completed handlers.
        ''' </summary>
        Public Overloads Sub ConsultarEstatusCFDI_1Async(ByVal xmlCFDI As String, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.ConsultarEstatusCFDI_1OperationCompleted Is Nothing) Then
                Me.ConsultarEstatusCFDI_1OperationCompleted = AddressOf Me.OnConsultarEstatusCFDI_1OperationCompleted
            End If
            Me.InvokeAsync("ConsultarEstatusCFDI_1", New Object() {xmlCFDI, accesos}, Me.ConsultarEstatusCFDI_1OperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarEstatusCFDI_1OperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarEstatusCFDI_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarEstatusCFDI_1Completed(Me, New ConsultarEstatusCFDI_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Because folios carries an element attribute, the array is written as repeated sibling
        ''' "folios" elements with no wrapper. An empty array produces no folios elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AceptarRechazarSolicitudCancelacion_1(<System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As wsFolioSolicitud, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsSolicitudAceptacionRechazoResponse
            ' The array is sent first, then the date string, the receiver, the key pair, the
            ' password and the access object.
            Dim results() As Object = Me.Invoke("AceptarRechazarSolicitudCancelacion_1", New Object() {folios, fecha, rfcReceptor, publicKey, privateKey, password, accesos})
            Return CType(results(0),wsSolicitudAceptacionRechazoResponse)
        End Function
        
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_1Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
            Me.AceptarRechazarSolicitudCancelacion_1Async(folios, fecha, rfcReceptor, publicKey, privateKey, password, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' Asynchronous accept-or-reject call using explicit key bytes and a password.
        ''' </summary>
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_1Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.AceptarRechazarSolicitudCancelacion_1OperationCompleted Is Nothing) Then
                Me.AceptarRechazarSolicitudCancelacion_1OperationCompleted = AddressOf Me.OnAceptarRechazarSolicitudCancelacion_1OperationCompleted
            End If
            Me.InvokeAsync("AceptarRechazarSolicitudCancelacion_1", New Object() {folios, fecha, rfcReceptor, publicKey, privateKey, password, accesos}, Me.AceptarRechazarSolicitudCancelacion_1OperationCompleted, userState)
        End Sub
        
        Private Sub OnAceptarRechazarSolicitudCancelacion_1OperationCompleted(ByVal arg As Object)
            If (Not (Me.AceptarRechazarSolicitudCancelacion_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AceptarRechazarSolicitudCancelacion_1Completed(Me, New AceptarRechazarSolicitudCancelacion_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' SignatureType counterpart of AceptarRechazarSolicitudCancelacion_1: the same folios,
        ''' fecha and rfcReceptor, with no key material.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AceptarRechazarSolicitudCancelacion_2(<System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As wsFolioSolicitud, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsSolicitudAceptacionRechazoResponse
            ' The reply is cast to the same acceptance/rejection response type as in the key-based
            ' variant.
            Dim results() As Object = Me.Invoke("AceptarRechazarSolicitudCancelacion_2", New Object() {folios, fecha, rfcReceptor, signatureType, accesos})
            Return CType(results(0),wsSolicitudAceptacionRechazoResponse)
        End Function
        
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_2Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
            Me.AceptarRechazarSolicitudCancelacion_2Async(folios, fecha, rfcReceptor, signatureType, accesos, Nothing)
        End Sub
        
        ''' <summary>
        ''' Completion of this variant is delivered only through
        ''' AceptarRechazarSolicitudCancelacion_2Completed.
        ''' </summary>
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_2Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.AceptarRechazarSolicitudCancelacion_2OperationCompleted Is Nothing) Then
                Me.AceptarRechazarSolicitudCancelacion_2OperationCompleted = AddressOf Me.OnAceptarRechazarSolicitudCancelacion_2OperationCompleted
            End If
            Me.InvokeAsync("AceptarRechazarSolicitudCancelacion_2", New Object() {folios, fecha, rfcReceptor, signatureType, accesos}, Me.AceptarRechazarSolicitudCancelacion_2OperationCompleted, userState)
        End Sub
        
        Private Sub OnAceptarRechazarSolicitudCancelacion_2OperationCompleted(ByVal arg As Object)
            If (Not (Me.AceptarRechazarSolicitudCancelacion_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AceptarRechazarSolicitudCancelacion_2Completed(Me, New AceptarRechazarSolicitudCancelacion_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending asynchronous call registered under this user state. Its Completed
        ''' event, if handled, then arrives with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Serves as the single test for "local" used by both the constructor and the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Returning early for Nothing or String.Empty keeps the Uri constructor from being
            ' called on a missing address.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' An address that is not absolute and well formed makes this constructor throw, and
            ' the exception reaches whoever set Url.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
