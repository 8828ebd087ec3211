Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace mx.cancelacfdi.v33
    
    ''' <summary>
    ''' Holds the two credentials as child elements of one object. The type declares an XML
    ''' namespace, but neither property uses it, because both are marked unqualified.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class accesos
        
        ''' <summary>
        ''' Backing field for password. The value is written exactly as set, with only the escaping
        ''' that XmlSerializer applies to element text.
        ''' </summary>
        Private passwordField As String
        
        Private usuarioField As String
        
        ''' <summary>
        ''' Unqualified form puts the password element in no namespace, even though the enclosing
        ''' type declares one. On read it is matched as a bare password element with an empty
        ''' namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same unqualified rule as password. A Nothing value leaves the usuario element out on
        ''' write instead of writing an empty element.
        ''' </summary>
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
    ''' The XmlInclude lets XmlSerializer accept an xsi:type naming
    ''' wsSolicitudAceptacionRechazoResponse where this base type is declared. Without it such
    ''' payloads fail to deserialize.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsSolicitudAceptacionRechazoResponse)),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcuseAceptacionRechazo
        
        ''' <summary>
        ''' Backing array for Folios. It has no initializer, so a freshly constructed object reports
        ''' Nothing, not an empty array, until something assigns it.
        ''' </summary>
        Private foliosField() As AcuseAceptacionRechazoFolios
        
        ''' <summary>
        ''' Holds the parsed signature object. SignatureType declares no members, so a non-Nothing
        ''' value shows only that a Signature element was present and keeps none of its content.
        ''' </summary>
        Private signatureField As SignatureType
        
        ''' <summary>
        ''' RfcReceptor, RfcPac and CodEstatus are kept as raw attribute text. A missing attribute
        ''' leaves the field Nothing, and a Nothing value is omitted on write.
        ''' </summary>
        Private rfcReceptorField As String
        
        Private rfcPacField As String
        
        Private codEstatusField As String
        
        ''' <summary>
        ''' Date is a value type. When the Fecha attribute is absent, the field keeps Date's default
        ''' value instead of Nothing. On write the attribute is always emitted, because there is no
        ''' companion Specified flag to suppress it.
        ''' </summary>
        Private fechaField As Date
        
        ''' <summary>
        ''' Naming the array element flattens it. Each item is a repeated Folios element directly
        ''' under the parent, with no wrapper element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Folios")>  _
        Public Property Folios() As AcuseAceptacionRechazoFolios()
            Get
                Return Me.foliosField
            End Get
            Set
                Me.foliosField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The Signature element is matched by the XML-DSig namespace URI. With any other namespace
        ''' the element is skipped on read and Signature stays Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
        Public Property Signature() As SignatureType
            Get
                Return Me.signatureField
            End Get
            Set
                Me.signatureField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No format check happens here. Any attribute text, an empty string included, is stored as
        ''' given.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RfcPac() As String
            Get
                Return Me.rfcPacField
            End Get
            Set
                Me.rfcPacField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Kept as text and parsed nowhere here, so leading zeros or surrounding spaces in the
        ''' attribute reach the property unchanged.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CodEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' As a Date attribute, the text must be in xs:dateTime form. Any other format makes
        ''' XmlSerializer throw, and the whole response fails to deserialize.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Fecha() As Date
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' AnonymousType:=true maps this class to the unnamed type nested in each Folios element, so it
    ''' has no type name of its own on the wire. UUID and EstatusUUID are child elements, and
    ''' Respuesta is an attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcuseAceptacionRechazoFolios
        
        ''' <summary>
        ''' Every per-folio value is a string. Nothing here checks that UUID has GUID form or that
        ''' Respuesta holds one of a fixed set of codes.
        ''' </summary>
        Private uUIDField As String
        
        Private estatusUUIDField As String
        
        Private respuestaField As String
        
        ''' <summary>
        ''' UUID and EstatusUUID have no XmlElement attribute. Each is written as a child element
        ''' named after its property, in this type's namespace.
        ''' </summary>
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set
                Me.uUIDField = value
            End Set
        End Property
        
        Public Property EstatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set
                Me.estatusUUIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' As an attribute, Respuesta sits on the Folios element itself. Attributes default to no
        ''' namespace, so the namespace of this type does not apply to it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set
                Me.respuestaField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Models a key-value block in the XML-DSig namespace: zero or more RSAKeyValue children, with
    ''' text nodes between them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class KeyValueType
        
        ''' <summary>
        ''' Flattened like Folios, so each RSAKeyValue element becomes one array item.
        ''' RSAKeyValueType has no members, so each item shows only that an element was present.
        ''' </summary>
        Private rSAKeyValueField() As RSAKeyValueType
        
        Private textField() As String
        
        <System.Xml.Serialization.XmlElementAttribute("RSAKeyValue")>  _
        Public Property RSAKeyValue() As RSAKeyValueType()
            Get
                Return Me.rSAKeyValueField
            End Get
            Set
                Me.rSAKeyValueField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlText on a String array collects the character data mixed in around the RSAKeyValue
        ''' elements, kept apart from those elements.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Text() As String()
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs an issuer-serial reference with the raw certificate. Both are optional children and
    ''' stay Nothing when absent from the input.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class X509DataType
        
        ''' <summary>
        ''' X509IssuerSerialType declares no members, so this child is read as an empty object and
        ''' the values inside it are not kept.
        ''' </summary>
        Private x509IssuerSerialField As X509IssuerSerialType
        
        Private x509CertificateField() As Byte
        
        Public Property X509IssuerSerial() As X509IssuerSerialType
            Get
                Return Me.x509IssuerSerialField
            End Get
            Set
                Me.x509IssuerSerialField = value
            End Set
        End Property
        
        ''' <summary>
        ''' As base64Binary, the element text is decoded to raw certificate bytes on read and
        ''' encoded back on write. The array never holds the Base64 text.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property X509Certificate() As Byte()
            Get
                Return Me.x509CertificateField
            End Get
            Set
                Me.x509CertificateField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' VB names are case-insensitive, so folios, rfcReceptor, rfcPac, codEstatus and fecha below
    ''' hide the base members Folios, RfcReceptor, RfcPac, CodEstatus and Fecha. They do not add to
    ''' them. The value a caller gets depends on the declared type of the reference. Through an
    ''' AcuseAceptacionRechazo variable the base XML attributes are read. Through this type the
    ''' unqualified elements are read. XmlSerializer maps the two sets separately, so they need not
    ''' agree.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponse
        Inherits AcuseAceptacionRechazo
        
        ''' <summary>
        ''' mensaje is new to this type. The fields after it shadow base members of the same name,
        ''' case aside, and are stored apart from the base's private fields.
        ''' </summary>
        Private mensajeField As String
        
        ''' <summary>
        ''' Separate storage from the base class's Folios array, with a different item type. Filling
        ''' one leaves the other as it was, so reading through the base type can give Nothing while
        ''' folios here holds items.
        ''' </summary>
        Private foliosField() As wsSolicitudAceptacionRechazoResponseFolios
        
        ''' <summary>
        ''' The acuse element is held as one string. Nothing here parses it into the typed members
        ''' of the base class, so the base Folios, Signature and attributes are set only if the
        ''' response carries them directly.
        ''' </summary>
        Private acuseField As String
        
        Private rfcReceptorField As String
        
        Private rfcPacField As String
        
        Private codEstatusField As String
        
        ''' <summary>
        ''' Unlike the base Fecha, which is Date, this keeps the element text unparsed. Converting
        ''' it is left to the caller, so a badly formatted value fails there rather than during
        ''' deserialization.
        ''' </summary>
        Private fechaField As String
        
        ''' <summary>
        ''' Unqualified, like every element this class adds, so it matches a mensaje element in no
        ''' namespace. The inherited base members keep the namespaces they were declared with.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With IsNullable:=true, a folios element marked xsi:nil becomes a Nothing entry in the
        ''' array. Code looping over folios must allow null items.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)>  _
        Public Property folios() As wsSolicitudAceptacionRechazoResponseFolios()
            Get
                Return Me.foliosField
            End Get
            Set
                Me.foliosField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing acuse is omitted on write, while an empty acuse element reads back as an empty
        ''' string. Callers checking for an acknowledgement should allow for both.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property acuse() As String
            Get
                Return Me.acuseField
            End Get
            Set
                Me.acuseField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Element counterpart of the base RfcReceptor attribute. A response that carries only the
        ''' attribute leaves this Nothing, and the reverse also holds.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property rfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same split as rfcReceptor: this reads an rfcPac element, and the base RfcPac reads an
        ''' attribute. Each is set only from its own form in the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property rfcPac() As String
            Get
                Return Me.rfcPacField
            End Get
            Set
                Me.rfcPacField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Kept as text. The base CodEstatus attribute with the same name, case aside, is stored
        ''' separately and can hold a different value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property codEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the element text exactly as received, with any time zone suffix. No conversion
        ''' to Date happens on get or set.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property fecha() As String
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Same three members as AcuseAceptacionRechazoFolios, but in the service namespace. The two
    ''' types are unrelated, so an array of one cannot be assigned to a property typed with the
    ''' other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponseFolios
        
        Private uUIDField As String
        
        Private estatusUUIDField As String
        
        Private respuestaField As String
        
        ''' <summary>
        ''' No Form is set, so UUID and EstatusUUID take this type's namespace. The parent's folios
        ''' element, by contrast, is unqualified.
        ''' </summary>
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set
                Me.uUIDField = value
            End Set
        End Property
        
        Public Property EstatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set
                Me.estatusUUIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Attributes default to no namespace, so Respuesta has the same name on both folio types
        ''' even though the types sit in different namespaces.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set
                Me.respuestaField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs one UUID with its respuesta as two unqualified elements. Unlike the folio types above,
    ''' respuesta is a child element here, not an attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsFolioSolicitud
        
        Private respuestaField As String
        
        Private uUIDField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set
                Me.respuestaField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set
                Me.uUIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The XmlInclude lets a wsBuzonPeticionesCancelacionResponse payload be read where this base
    ''' type is declared.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsBuzonPeticionesCancelacionResponse)),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcusePeticionesPendientes
        
        Private uUIDField() As String
        
        ''' <summary>
        ''' The status code is an attribute of the mailbox result, kept as text. It is Nothing when
        ''' the attribute is absent.
        ''' </summary>
        Private codEstatusField As String
        
        ''' <summary>
        ''' These are repeated UUID elements with no wrapper. The field has no initializer, so it is
        ''' Nothing until assigned and must be checked before iterating.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("UUID")>  _
        Public Property UUID() As String()
            Get
                Return Me.uUIDField
            End Get
            Set
                Me.uUIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' As an attribute, CodEstatus is in no namespace. The UUID elements, by contrast, belong
        ''' to this type's namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CodEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds only mensaje. UUID and CodEstatus come from AcusePeticionesPendientes unchanged, so,
    ''' unlike the acceptance response, base and derived references read the same values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsBuzonPeticionesCancelacionResponse
        Inherits AcusePeticionesPendientes
        
        ''' <summary>
        ''' mensaje is unqualified, while the inherited UUID elements keep the namespace of the type
        ''' that declares them. One response can therefore mix qualified and unqualified children.
        ''' </summary>
        Private mensajeField As String
        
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
    ''' UuidRelacionado and UuidPadre have the same three fields but are separate types. Their type
    ''' names decide the item element names inside ConsultaRelacionados, so they cannot be merged
    ''' without changing the wire format.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class UuidRelacionado
        
        Private uuidField As String
        
        Private rfcEmisorField As String
        
        Private rfcReceptorField As String
        
        ''' <summary>
        ''' Uuid, RfcEmisor and RfcReceptor have no XmlElement attributes, so each maps to a child
        ''' element named after its property, in this type's namespace.
        ''' </summary>
        Public Property Uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
            End Set
        End Property
        
        Public Property RfcEmisor() As String
            Get
                Return Me.rfcEmisorField
            End Get
            Set
                Me.rfcEmisorField = value
            End Set
        End Property
        
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class UuidPadre
        
        Private uuidField As String
        
        Private rfcEmisorField As String
        
        Private rfcReceptorField As String
        
        ''' <summary>
        ''' The member names match UuidRelacionado exactly. Only the item element name differs, and
        ''' that is how parent entries are told apart from child entries in the XML.
        ''' </summary>
        Public Property Uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
            End Set
        End Property
        
        Public Property RfcEmisor() As String
            Get
                Return Me.rfcEmisorField
            End Get
            Set
                Me.rfcEmisorField = value
            End Set
        End Property
        
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The XmlInclude lets a wsConsultarCFDIRelacionadoResponse payload be read where this base
    ''' type is declared.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsConsultarCFDIRelacionadoResponse)),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class ConsultaRelacionados
        
        ''' <summary>
        ''' Both scalar members are plain text elements. UuidConsultado is not compared here with
        ''' any UUID a caller supplied.
        ''' </summary>
        Private uuidConsultadoField As String
        
        Private resultadoField As String
        
        ''' <summary>
        ''' No initializer. When a response has no UuidsRelacionadosPadres wrapper element, the
        ''' property stays Nothing, so check it before looping. The same holds for the children
        ''' array below.
        ''' </summary>
        Private uuidsRelacionadosPadresField() As UuidPadre
        
        Private uuidsRelacionadosHijosField() As UuidRelacionado
        
        Public Property UuidConsultado() As String
            Get
                Return Me.uuidConsultadoField
            End Get
            Set
                Me.uuidConsultadoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The result text of the lookup, kept unparsed. Any status meaning must be read from the
        ''' string by the caller.
        ''' </summary>
        Public Property Resultado() As String
            Get
                Return Me.resultadoField
            End Get
            Set
                Me.resultadoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no XmlArray or XmlArrayItem attributes, this uses a wrapper element named
        ''' UuidsRelacionadosPadres whose items are UuidPadre elements. UuidsRelacionadosHijos
        ''' follows the same rule with UuidRelacionado items.
        ''' </summary>
        Public Property UuidsRelacionadosPadres() As UuidPadre()
            Get
                Return Me.uuidsRelacionadosPadresField
            End Get
            Set
                Me.uuidsRelacionadosPadresField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Items are UuidRelacionado, the child counterpart of UuidPadre. A hierarchy with parents
        ''' but no children leaves this Nothing or empty, depending on whether the wrapper element
        ''' appears.
        ''' </summary>
        Public Property UuidsRelacionadosHijos() As UuidRelacionado()
            Get
                Return Me.uuidsRelacionadosHijosField
            End Get
            Set
                Me.uuidsRelacionadosHijosField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds codigo and mensaje as unqualified elements next to the inherited qualified ones.
    ''' Neither name matches a base member, so nothing is hidden and base and derived references see
    ''' the same data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarCFDIRelacionadoResponse
        Inherits ConsultaRelacionados
        
        ''' <summary>
        ''' The status code of the call, kept as text, apart from the base Resultado. The two can
        ''' report different things.
        ''' </summary>
        Private codigoField As String
        
        Private mensajeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property codigo() As String
            Get
                Return Me.codigoField
            End Get
            Set
                Me.codigoField = value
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
    ''' All four results stay strings. esCancelable is not converted to Boolean, so checks must
    ''' compare against the text the service returns.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarEstatusCFDIResponse
        
        ''' <summary>
        ''' Stands alone, with no base type, so each of its four values exists only in these
        ''' unqualified elements.
        ''' </summary>
        Private codigoEstatusField As String
        
        Private esCancelableField As String
        
        Private estadoField As String
        
        ''' <summary>
        ''' estado and estatusCancelacion are separate elements. Nothing here ties one to the other
        ''' or checks that they agree.
        ''' </summary>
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
    ''' Carries the outcome of one asynchronous status query. Error, Cancelled and UserState come
    ''' from the base class, and the returned object sits in results.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarEstatusCFDI_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Object array holding the call's return values. Result reads only index 0, so after the
        ''' error check passes, a Nothing array or an empty one makes Result throw.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to this assembly, so only the proxy that completes the
        ''' asynchronous call builds these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records exception, cancelled and userState, which later appear
            ' as Error, Cancelled and UserState.
            MyBase.New(exception, cancelled, userState)
            ' Keeps a reference to the caller's array, not a copy, so a later change to that array
            ' shows through Result.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarEstatusCFDIResponse
            Get
                ' RaiseExceptionIfNecessary throws before results is touched. It throws a
                ' TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled. A handler should check Error
                ' and Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                ' results(0) holds the return value of the call. CType of Nothing gives Nothing,
                ' while an object of any other type throws InvalidCastException.
                Return CType(Me.results(0),wsConsultarEstatusCFDIResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same layout as the status-query arguments, but Result is typed as
    ''' wsConsultarCFDIRelacionadoResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarCFDIRelacionado_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' As in the other argument classes, Friend limits construction to this assembly, and the
        ''' results array is stored by reference.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarCFDIRelacionadoResponse
            Get
                ' Same order as ConsultarEstatusCFDI_2CompletedEventArgs.Result: any failure or
                ' cancellation is raised first, then results(0) is cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsConsultarCFDIRelacionadoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Identical in shape and Result type to ConsultarCFDIRelacionado_1CompletedEventArgs. They are
    ''' distinct types, so an instance of one cannot be passed where the other is expected.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConsultarCFDIRelacionado_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As wsConsultarCFDIRelacionadoResponse
            Get
                ' Same order as ConsultarEstatusCFDI_2CompletedEventArgs.Result: any failure or
                ' cancellation is raised first, then results(0) is cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),wsConsultarCFDIRelacionadoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Declares no members. When a Signature element is read, its children find nothing to bind to
    ''' and are dropped, and on write an empty element is produced.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class SignatureType
    End Class
    
    ''' <summary>
    ''' Declares no members, so each RSAKeyValue item in KeyValueType keeps no key data, only the
    ''' fact that an element was present.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class RSAKeyValueType
    End Class
    
    ''' <summary>
    ''' Empty like SignatureType. It gives X509IssuerSerial a type to bind to but keeps none of the
    ''' issuer or serial values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class X509IssuerSerialType
    End Class
    
    ''' <summary>
    ''' Twin of ConsultarEstatusCFDI_2CompletedEventArgs, with the same Result type. As distinct
    ''' types, the two are not assignable to each other.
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
        
        ''' <summary>
        ''' Result is read-only. The only way to supply the value is the results array given to the
        ''' Friend constructor.
        ''' </summary>
        Public ReadOnly Property Result() As wsConsultarEstatusCFDIResponse
            Get
                ' Checks Error and Cancelled first, as the other variants do, so the cast below
                ' runs only for a call that completed normally.
                Me.RaiseExceptionIfNecessary
                ' Index 0 must hold a wsConsultarEstatusCFDIResponse or Nothing. A Nothing here
                ' means no response object was stored, not that the call failed.
                Return CType(Me.results(0),wsConsultarEstatusCFDIResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for the cancellation-request mailbox call. Result yields the mailbox
    ''' response, with its UUID list and mensaje.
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
                Me.RaiseExceptionIfNecessary
                ' The cast keeps the derived type, so both the inherited UUID array and mensaje
                ' are available without a further cast.
                Return CType(Me.results(0),wsBuzonPeticionesCancelacionResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for the accept or reject call. Its Result has the derived response
    ''' type, so the element-based members shadow the base attribute ones unless the value is cast
    ''' to AcuseAceptacionRechazo.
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
                ' A value of the base type AcuseAceptacionRechazo in index 0 would fail this cast.
                ' Only the derived response type or Nothing passes.
                Return CType(Me.results(0),wsSolicitudAceptacionRechazoResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape and Result type as the _1 variant. The two differ only as types, which keeps
    ''' their handlers' signatures apart.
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
    ''' A handler of this shape gets the sender and the status-query arguments. Reading e.Result
    ''' inside it rethrows any failure, so test e.Error and e.Cancelled first.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarEstatusCFDI_2CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstatusCFDI_2CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for the first related-documents variant. Its arguments expose
    ''' wsConsultarCFDIRelacionadoResponse through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarCFDIRelacionado_1CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCFDIRelacionado_1CompletedEventArgs)
    
    ''' <summary>
    ''' Same as the _1 handler, but typed to the _2 arguments, so a method written for one does not
    ''' match the other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarCFDIRelacionado_2CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCFDIRelacionado_2CompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for the mailbox call. e.Result gives wsBuzonPeticionesCancelacionResponse
    ''' once Error and Cancelled are clear.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub BuzonPeticionesCancelacionCompletedEventHandler(ByVal sender As Object, ByVal e As BuzonPeticionesCancelacionCompletedEventArgs)
    
    ''' <summary>
    ''' Handler for the first status-query variant. It takes
    ''' ConsultarEstatusCFDI_1CompletedEventArgs, not the _2 type, even though both return the same
    ''' response.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarEstatusCFDI_1CompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstatusCFDI_1CompletedEventArgs)
    
    ''' <summary>
    ''' Handler for the first accept or reject variant. e.Result is a
    ''' wsSolicitudAceptacionRechazoResponse, whose lowercase members read elements, not the base
    ''' attributes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AceptarRechazarSolicitudCancelacion_1CompletedEventHandler(ByVal sender As Object, ByVal e As AceptarRechazarSolicitudCancelacion_1CompletedEventArgs)
    
    ''' <summary>
    ''' Handler for the second accept or reject variant. Apart from its argument type, it matches
    ''' the _1 handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AceptarRechazarSolicitudCancelacion_2CompletedEventHandler(ByVal sender As Object, ByVal e As AceptarRechazarSolicitudCancelacion_2CompletedEventArgs)
    
End Namespace
