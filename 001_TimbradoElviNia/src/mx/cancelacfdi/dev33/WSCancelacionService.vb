' Wraps a SOAP endpoint for querying and answering cancellation requests, so callers make plain
' method calls instead of building messages. Each remote operation has three parts: a blocking
' function that calls Invoke and casts the first result, two Async subs that start the same
' operation through InvokeAsync, and a private handler that turns the completion into a typed
' event. Each callback field is created on the first async call of its operation and reused after
' that. The Url and UseDefaultCredentials properties share one flag. Default credentials switched
' on for a local endpoint are switched off again when the address moves elsewhere, unless the
' caller chose them.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace mx.cancelacfdi.dev33
    
    ''' <summary>
    ''' The binding name ties the class to the port binding that the service describes. The
    ''' XmlInclude entries let the serializer recognize the three listed types even where no method
    ''' signature names them. The debugger attribute makes stepping pass over these members.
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
        ''' Callback handed to InvokeAsync for this operation. It stays Nothing until the first
        ''' async call, then holds a delegate to the matching completion handler, and later calls
        ''' reuse it. The other six callback fields follow the same pattern, one per operation.
        ''' </summary>
        Private ConsultarEstatusCFDI_2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarCFDIRelacionado_2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private BuzonPeticionesCancelacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AceptarRechazarSolicitudCancelacion_1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private AceptarRechazarSolicitudCancelacion_2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarCFDIRelacionado_1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarEstatusCFDI_1OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the constructor found a
        ''' non-local address. The Url setter reads it to decide whether it may turn default
        ''' credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor must run first so that the inherited Url and credential
            ' properties exist before they are touched below.
            MyBase.New
            ' The address comes from application settings. It is assigned through the shadowed Url
            ' setter rather than the base property, so the local-address logic already applies to
            ' this first assignment.
            Me.Url = Global.TimbradoElviNia.My.MySettings.Default.TimbradoElviNia_mx_cancelacfdi_dev33_WSCancelacionService
            ' For a local endpoint (host "localhost" at port 1024 or above), the current security
            ' context's default credentials are sent automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed setter below, which also sets the explicit flag
                ' to True as a side effect.
                Me.UseDefaultCredentials = true
                ' This must come after the previous line, which just flagged the value as chosen
                ' by the caller. Clearing the flag marks it as a constructor default that the Url
                ' setter may later undo.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local address the credentials are left as they are. The flag is set so
                ' that a later change of address never alters them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that each address change can first adjust credentials. Code
        ''' holding a reference typed as the base class bypasses this logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Handles only one case: leaving a local address for a non-local one while
                ' credentials are still at the constructor default. Example: built with a local
                ' address on port 8080, default credentials on and flag False. Setting an address
                ' on another host turns them off. Setting another local address, or any address
                ' after UseDefaultCredentials was assigned, changes nothing. Because of AndAlso,
                ' the new value is parsed only when the first two tests hold.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is written directly so the explicit flag stays False. A
                    ' later return to a local address therefore does not switch credentials back
                    ' on.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base address is assigned only after the check, since the check needs the old
                ' value still in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment, True or False, records that the caller
        ''' made the choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on the Url setter leaves credentials alone, whatever address follows.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event ConsultarEstatusCFDI_2Completed As ConsultarEstatusCFDI_2CompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarCFDIRelacionado_2Completed As ConsultarCFDIRelacionado_2CompletedEventHandler
        
        '''<remarks/>
        Public Event BuzonPeticionesCancelacionCompleted As BuzonPeticionesCancelacionCompletedEventHandler
        
        '''<remarks/>
        Public Event AceptarRechazarSolicitudCancelacion_1Completed As AceptarRechazarSolicitudCancelacion_1CompletedEventHandler
        
        '''<remarks/>
        Public Event AceptarRechazarSolicitudCancelacion_2Completed As AceptarRechazarSolicitudCancelacion_2CompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarCFDIRelacionado_1Completed As ConsultarCFDIRelacionado_1CompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarEstatusCFDI_1Completed As ConsultarEstatusCFDI_1CompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstatusCFDI_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal totalCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal selloCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarEstatusCFDIResponse
            ' Invoke looks up this method by the name given and reads its SOAP attributes, then
            ' serializes the array as the wrapped request body. So the string must stay equal to
            ' the method name, and the array must list the arguments in the signature's order.
            Dim results() As Object = Me.Invoke("ConsultarEstatusCFDI_2", New Object() {rfcEmisor, rfcReceptor, totalCFDI, uuid, selloCFDI, accesos})
            ' The wrapped response has a single return part, named "return", so index 0 is the
            ' result. A SOAP fault comes out of Invoke as an exception and never reaches this
            ' cast.
            Return CType(results(0),wsConsultarEstatusCFDIResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarEstatusCFDI_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos)
            ' Passes Nothing as user state, so a completed event cannot tell this call apart from
            ' others started the same way.
            Me.ConsultarEstatusCFDI_2Async(rfcEmisor, rfcReceptor, totalCFDI, uuid, selloCFDI, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarEstatusCFDI_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos, ByVal userState As Object)
            ' The delegate is built on the first async call and cached, so repeated calls reuse
            ' one instance.
            If (Me.ConsultarEstatusCFDI_2OperationCompleted Is Nothing) Then
                Me.ConsultarEstatusCFDI_2OperationCompleted = AddressOf Me.OnConsultarEstatusCFDI_2OperationCompleted
            End If
            ' Returns at once while the request runs in the background. On completion the cached
            ' callback receives the results, any error, the cancelled flag and this userState.
            Me.InvokeAsync("ConsultarEstatusCFDI_2", New Object() {rfcEmisor, rfcReceptor, totalCFDI, uuid, selloCFDI, accesos}, Me.ConsultarEstatusCFDI_2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the background call ends. The base class passes an InvokeCompletedEventArgs as
        ''' arg.
        ''' </summary>
        Private Sub OnConsultarEstatusCFDI_2OperationCompleted(ByVal arg As Object)
            ' The event's hidden backing field is Nothing when no handler is attached. In that
            ' case the result, and any error it carries, is dropped without notice.
            If (Not (Me.ConsultarEstatusCFDI_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array, error, cancelled flag and user state are handed on unchanged
                ' to the typed event arguments.
                RaiseEvent ConsultarEstatusCFDI_2Completed(Me, New ConsultarEstatusCFDI_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCFDIRelacionado_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarCFDIRelacionadoResponse
            ' Variant that sends a SignatureType value instead of key bytes and a password. The
            ' five values go in signature order under the same operation name as the method.
            Dim results() As Object = Me.Invoke("ConsultarCFDIRelacionado_2", New Object() {rfcEmisor, rfcReceptor, uuid, signatureType, accesos})
            Return CType(results(0),wsConsultarCFDIRelacionadoResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarCFDIRelacionado_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
            ' Same as the fuller overload, with no user state to identify the call on completion.
            Me.ConsultarCFDIRelacionado_2Async(rfcEmisor, rfcReceptor, uuid, signatureType, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarCFDIRelacionado_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
            ' Builds the cached completion delegate on first use, as the other operations do.
            If (Me.ConsultarCFDIRelacionado_2OperationCompleted Is Nothing) Then
                Me.ConsultarCFDIRelacionado_2OperationCompleted = AddressOf Me.OnConsultarCFDIRelacionado_2OperationCompleted
            End If
            ' The argument array mirrors the blocking call, so both paths send identical requests.
            Me.InvokeAsync("ConsultarCFDIRelacionado_2", New Object() {rfcEmisor, rfcReceptor, uuid, signatureType, accesos}, Me.ConsultarCFDIRelacionado_2OperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarCFDIRelacionado_2OperationCompleted(ByVal arg As Object)
            ' Raises the typed event only when a handler is attached; otherwise the completion is
            ' ignored.
            If (Not (Me.ConsultarCFDIRelacionado_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarCFDIRelacionado_2Completed(Me, New ConsultarCFDIRelacionado_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BuzonPeticionesCancelacion(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsBuzonPeticionesCancelacionResponse
            ' Sends only the receiver identifier and access data. The first result is cast to the
            ' mailbox response type.
            Dim results() As Object = Me.Invoke("BuzonPeticionesCancelacion", New Object() {rfcReceptor, accesos})
            Return CType(results(0),wsBuzonPeticionesCancelacionResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub BuzonPeticionesCancelacionAsync(ByVal rfcReceptor As String, ByVal accesos As accesos)
            ' Delegates to the overload with a user state of Nothing.
            Me.BuzonPeticionesCancelacionAsync(rfcReceptor, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub BuzonPeticionesCancelacionAsync(ByVal rfcReceptor As String, ByVal accesos As accesos, ByVal userState As Object)
            ' The cached delegate avoids creating a new callback for each call.
            If (Me.BuzonPeticionesCancelacionOperationCompleted Is Nothing) Then
                Me.BuzonPeticionesCancelacionOperationCompleted = AddressOf Me.OnBuzonPeticionesCancelacionOperationCompleted
            End If
            ' Two values go in this array, matching the two parameters of the blocking call.
            Me.InvokeAsync("BuzonPeticionesCancelacion", New Object() {rfcReceptor, accesos}, Me.BuzonPeticionesCancelacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnBuzonPeticionesCancelacionOperationCompleted(ByVal arg As Object)
            ' A missing handler means the finished call produces no visible effect.
            If (Not (Me.BuzonPeticionesCancelacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BuzonPeticionesCancelacionCompleted(Me, New BuzonPeticionesCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AceptarRechazarSolicitudCancelacion_1(<System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As wsFolioSolicitud, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsSolicitudAceptacionRechazoResponse
            ' Key bytes are declared base64Binary and nillable. They travel as base64 text, and a
            ' Nothing array is written as a nil element rather than left out. The password is
            ' written as element text inside the body.
            Dim results() As Object = Me.Invoke("AceptarRechazarSolicitudCancelacion_1", New Object() {folios, fecha, rfcReceptor, publicKey, privateKey, password, accesos})
            Return CType(results(0),wsSolicitudAceptacionRechazoResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_1Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
            ' Forwards all seven arguments plus a Nothing user state.
            Me.AceptarRechazarSolicitudCancelacion_1Async(folios, fecha, rfcReceptor, publicKey, privateKey, password, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_1Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
            ' The delegate is created once per instance for this operation.
            If (Me.AceptarRechazarSolicitudCancelacion_1OperationCompleted Is Nothing) Then
                Me.AceptarRechazarSolicitudCancelacion_1OperationCompleted = AddressOf Me.OnAceptarRechazarSolicitudCancelacion_1OperationCompleted
            End If
            ' The array order must match the blocking function's parameters, because the base
            ' class serializes by the method's declared layout.
            Me.InvokeAsync("AceptarRechazarSolicitudCancelacion_1", New Object() {folios, fecha, rfcReceptor, publicKey, privateKey, password, accesos}, Me.AceptarRechazarSolicitudCancelacion_1OperationCompleted, userState)
        End Sub
        
        Private Sub OnAceptarRechazarSolicitudCancelacion_1OperationCompleted(ByVal arg As Object)
            ' Only raises the event when someone has subscribed.
            If (Not (Me.AceptarRechazarSolicitudCancelacion_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AceptarRechazarSolicitudCancelacion_1Completed(Me, New AceptarRechazarSolicitudCancelacion_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AceptarRechazarSolicitudCancelacion_2(<System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As wsFolioSolicitud, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsSolicitudAceptacionRechazoResponse
            ' Returns the same response type as the _1 variant, but signing is chosen through
            ' SignatureType instead of key material and a password.
            Dim results() As Object = Me.Invoke("AceptarRechazarSolicitudCancelacion_2", New Object() {folios, fecha, rfcReceptor, signatureType, accesos})
            Return CType(results(0),wsSolicitudAceptacionRechazoResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_2Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
            ' Passes Nothing as user state.
            Me.AceptarRechazarSolicitudCancelacion_2Async(folios, fecha, rfcReceptor, signatureType, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_2Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.AceptarRechazarSolicitudCancelacion_2OperationCompleted Is Nothing) Then
                Me.AceptarRechazarSolicitudCancelacion_2OperationCompleted = AddressOf Me.OnAceptarRechazarSolicitudCancelacion_2OperationCompleted
            End If
            ' Five arguments, in the same order as the blocking call.
            Me.InvokeAsync("AceptarRechazarSolicitudCancelacion_2", New Object() {folios, fecha, rfcReceptor, signatureType, accesos}, Me.AceptarRechazarSolicitudCancelacion_2OperationCompleted, userState)
        End Sub
        
        Private Sub OnAceptarRechazarSolicitudCancelacion_2OperationCompleted(ByVal arg As Object)
            ' No subscribers means the outcome is discarded.
            If (Not (Me.AceptarRechazarSolicitudCancelacion_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AceptarRechazarSolicitudCancelacion_2Completed(Me, New AceptarRechazarSolicitudCancelacion_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCFDIRelacionado_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarCFDIRelacionadoResponse
            ' Takes key bytes and a password, like AceptarRechazarSolicitudCancelacion_1, and
            ' returns the same response type as the _2 variant of this query.
            Dim results() As Object = Me.Invoke("ConsultarCFDIRelacionado_1", New Object() {rfcEmisor, rfcReceptor, uuid, publicKey, privateKey, password, accesos})
            Return CType(results(0),wsConsultarCFDIRelacionadoResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarCFDIRelacionado_1Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
            ' Forwards to the overload that takes a user state.
            Me.ConsultarCFDIRelacionado_1Async(rfcEmisor, rfcReceptor, uuid, publicKey, privateKey, password, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarCFDIRelacionado_1Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.ConsultarCFDIRelacionado_1OperationCompleted Is Nothing) Then
                Me.ConsultarCFDIRelacionado_1OperationCompleted = AddressOf Me.OnConsultarCFDIRelacionado_1OperationCompleted
            End If
            ' Seven arguments in signature order, with the cached callback and the caller's state.
            Me.InvokeAsync("ConsultarCFDIRelacionado_1", New Object() {rfcEmisor, rfcReceptor, uuid, publicKey, privateKey, password, accesos}, Me.ConsultarCFDIRelacionado_1OperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarCFDIRelacionado_1OperationCompleted(ByVal arg As Object)
            ' The event is skipped when nothing is attached.
            If (Not (Me.ConsultarCFDIRelacionado_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarCFDIRelacionado_1Completed(Me, New ConsultarCFDIRelacionado_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstatusCFDI_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal xmlCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarEstatusCFDIResponse
            ' Takes the whole document as one string instead of the separate identifying fields of
            ' the _2 variant. Both variants return the same response type.
            Dim results() As Object = Me.Invoke("ConsultarEstatusCFDI_1", New Object() {xmlCFDI, accesos})
            Return CType(results(0),wsConsultarEstatusCFDIResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarEstatusCFDI_1Async(ByVal xmlCFDI As String, ByVal accesos As accesos)
            ' Starts the call without a user state.
            Me.ConsultarEstatusCFDI_1Async(xmlCFDI, accesos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarEstatusCFDI_1Async(ByVal xmlCFDI As String, ByVal accesos As accesos, ByVal userState As Object)
            If (Me.ConsultarEstatusCFDI_1OperationCompleted Is Nothing) Then
                Me.ConsultarEstatusCFDI_1OperationCompleted = AddressOf Me.OnConsultarEstatusCFDI_1OperationCompleted
            End If
            ' Two values go in this array, matching the blocking call.
            Me.InvokeAsync("ConsultarEstatusCFDI_1", New Object() {xmlCFDI, accesos}, Me.ConsultarEstatusCFDI_1OperationCompleted, userState)
        End Sub
        
        Private Sub OnConsultarEstatusCFDI_1OperationCompleted(ByVal arg As Object)
            ' Raises the completed event only when a handler exists.
            If (Not (Me.ConsultarEstatusCFDI_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarEstatusCFDI_1Completed(Me, New ConsultarEstatusCFDI_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passes userState to the base class, which cancels the pending call started with that
            ' same state object. Its completion then arrives with the cancelled flag set.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address points to this machine at a port of 1024 or above. The
        ''' constructor and the Url setter both rely on it.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Returns False before any parsing when there is no address.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed address. The
            ' exception propagates to the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Any other host, or a lower port, counts as not local.
            Return false
        End Function
    End Class
    
End Namespace
