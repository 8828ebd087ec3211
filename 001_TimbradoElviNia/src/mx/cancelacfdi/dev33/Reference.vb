Option Strict Off
Option Explicit On

Namespace mx.cancelacfdi.dev33
    
    ''' <summary>
    ''' Credential pair sent as usuario and password elements. It is a separate .NET type from the
    ''' accesos class in the dev40 namespace, so an instance of one cannot be passed where the other
    ''' is expected, even though both produce the same XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class accesos
        
        Private passwordField As String
        
        Private usuarioField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property usuario() As String
            Get
                Return Me.usuarioField
            End Get
            Set
                Me.usuarioField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Has no members. When a reply contains this element, the serializer creates an empty instance
    ''' and skips everything inside it, so none of that content reaches the caller. Its XML
    ''' namespace differs from the wservicios types, so the element is matched only under its own
    ''' namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcuseAceptacionRechazo
    End Class
    
    ''' <summary>
    ''' Also has no members. Its inner data is lost on reading, and writing an instance produces
    ''' just the bare element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcusePeticionesPendientes
    End Class
    
    ''' <summary>
    ''' Member-less like the two types above, so an instance only records that the element was
    ''' present.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class ConsultaRelacionados
    End Class
    
    ''' <summary>
    ''' Bound to the XML digital signature namespace but declares nothing. A signature element is
    ''' therefore accepted and its content discarded, not kept for checking.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class SignatureType
    End Class
    
    ''' <summary>
    ''' Empty type in the same namespace as the response types. Because it has no properties,
    ''' serializing an instance produces an element with no children.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsFolioSolicitud
    End Class
    
    ''' <summary>
    ''' Empty response type. BuzonPeticionesCancelacionCompletedEventArgs.Result returns an instance
    ''' of it, and that instance carries no values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsBuzonPeticionesCancelacionResponse
    End Class
    
    ''' <summary>
    ''' Empty response type. Both ConsultarCFDIRelacionado completion classes below return it as
    ''' their Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarCFDIRelacionadoResponse
    End Class
    
    ''' <summary>
    ''' Empty response type, shared by the two AceptarRechazarSolicitudCancelacion completion
    ''' classes below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponse
    End Class
    
    ''' <summary>
    ''' The only response type in this namespace with content. It has four strings, each filled from
    ''' an unqualified child element of the same name and left Nothing when that element is missing.
    ''' Its property names match the fields of ClsEstado one for one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarEstatusCFDIResponse
        
        ''' <summary>
        ''' Backing store for codigoEstatus. The other three fields below follow the same
        ''' one-field-per-property pattern.
        ''' </summary>
        Private codigoEstatusField As String
        
        Private esCancelableField As String
        
        Private estadoField As String
        
        Private estatusCancelacionField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property codigoEstatus() As String
            Get
                Return Me.codigoEstatusField
            End Get
            Set
                Me.codigoEstatusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property esCancelable() As String
            Get
                Return Me.esCancelableField
            End Get
            Set
                Me.esCancelableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property estatusCancelacion() As String
            Get
                Return Me.estatusCancelacionField
            End Get
            Set
                Me.estatusCancelacionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous status call. The base class carries Error, Cancelled and
    ''' the caller's UserState; this class adds the raw result array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarEstatusCFDI_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array exactly as received; slot 0 is the operation's return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Declared Friend, so only code in this assembly can create one. The constructor stores a
        ''' reference to the caller's array, not a copy of it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarEstatusCFDIResponse
            Get
                ' Runs before the array is touched. If Error is set, it throws a
                ' TargetInvocationException wrapping that error. Otherwise, if Cancelled is set,
                ' it throws an InvalidOperationException. A failed or cancelled call therefore
                ' never reaches the cast below.
                Me.RaiseExceptionIfNecessary
                ' Casts slot 0 to the response type. Each read of Result repeats both the check
                ' and the cast on the same stored array.
                Return CType(Me.results(0),wsConsultarEstatusCFDIResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as the status completion class above, but typed for
    ''' wsConsultarCFDIRelacionadoResponse, which has no members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarCFDIRelacionado_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw result array; only slot 0 is read, through Result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarCFDIRelacionadoResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsConsultarCFDIRelacionadoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Twin of the _1 class above, with the same result type. The two differ only in name, so each
    ''' needs its own handler delegate.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarCFDIRelacionado_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw result array; only slot 0 is read, through Result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarCFDIRelacionadoResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsConsultarCFDIRelacionadoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data whose Result is a wsBuzonPeticionesCancelacionResponse. Like the other
    ''' classes here, it throws from Result when the call failed or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BuzonPeticionesCancelacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsBuzonPeticionesCancelacionResponse
            Get
                ' Same check as in the status class: an error or cancellation throws here, before
                ' slot 0 is cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsBuzonPeticionesCancelacionResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Behaves the same as ConsultarEstatusCFDI_2CompletedEventArgs; both return a
    ''' wsConsultarEstatusCFDIResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarEstatusCFDI_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarEstatusCFDIResponse
            Get
                ' Error is checked first, then Cancelled, so a call that both failed and was
                ' cancelled reports the failure.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsConsultarEstatusCFDIResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for the _1 variant of AceptarRechazarSolicitudCancelacion. Its Result is a
    ''' wsSolicitudAceptacionRechazoResponse, which has no members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AceptarRechazarSolicitudCancelacion_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsSolicitudAceptacionRechazoResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsSolicitudAceptacionRechazoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same as the _1 class above, for the _2 variant.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AceptarRechazarSolicitudCancelacion_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsSolicitudAceptacionRechazoResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsSolicitudAceptacionRechazoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature that receives the sender and the completion data. A handler must check
    ''' e.Error and e.Cancelled before reading e.Result, or be ready to catch what Result throws.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarEstatusCFDI_2CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstatusCFDI_2CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for ConsultarCFDIRelacionado_1 completion data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarCFDIRelacionado_1CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCFDIRelacionado_1CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for ConsultarCFDIRelacionado_2 completion data. It is a different delegate
    ''' type from the _1 one even though the arguments have the same shape.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarCFDIRelacionado_2CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCFDIRelacionado_2CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for BuzonPeticionesCancelacion completion data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub BuzonPeticionesCancelacionCompletedEventHandler(ByVal sender As Object, ByVal e As BuzonPeticionesCancelacionCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for ConsultarEstatusCFDI_1 completion data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarEstatusCFDI_1CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstatusCFDI_1CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for AceptarRechazarSolicitudCancelacion_1 completion data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AceptarRechazarSolicitudCancelacion_1CompletedEventHandler(ByVal sender As Object, ByVal e As AceptarRechazarSolicitudCancelacion_1CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for AceptarRechazarSolicitudCancelacion_2 completion data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AceptarRechazarSolicitudCancelacion_2CompletedEventHandler(ByVal sender As Object, ByVal e As AceptarRechazarSolicitudCancelacion_2CompletedEventArgs)
    
End Namespace
