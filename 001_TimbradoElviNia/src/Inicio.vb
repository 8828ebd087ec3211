' Runs as a command-line tool that stamps, cancels, checks the status of, or requests cancellation
' of CFDI XML files through generated web-service clients, against either a test or a production
' environment. It handles one XML file or a batch listed in an ini file. Main checks the argument
' count and passes the values to Timbrado, which validates the environment and option letters,
' sets up an optional proxy, builds the file list and sends each file to one operation method.
' Each operation writes the service reply, or an error text, to a file named after the input plus
' ".out", and logs through WriteToErrorLog, whose level threshold is set by an initial "LOG" call.
' RespuestaEstado and RespuestaCancela read the reply fields that ConsultaEstado and
' SolicitaCancelacion store, and a small progress-bar form advances once per file.
Imports System.Xml
Imports System.Xml.Serialization

Public Class Inicio

    ''' <summary>
    ''' Batch identifier taken from the ini file name and appended to the log file name; it stays
    ''' Nothing until Timbrado sets it, so earlier log lines go to Errores\errlog.txt.
    ''' </summary>
    Dim identificador As String

    'Formulario barra de progreso
    Dim FormBarra As New Form
    Dim progresBar As New ProgressBar

    ''' <summary>
    ''' Number of entries to process, set in Timbrado and shown as the denominator in the progress
    ''' form title.
    ''' </summary>
    Dim total As Integer = 0

    'Objeto timbrado
    Dim service As New mx.facturacfdi.dev33.WSForcogsaService() 'Ambiente de pruebas
    Dim autenticacion As New mx.facturacfdi.dev33.wsAutenticarResponse
    Dim sResultado As New mx.facturacfdi.dev33.wsTimbradoResponse
    Dim cancela As New mx.facturacfdi.dev33.wsCancelacionResponse

    Dim serviceP As New ServiceProduccion.WSForcogsaService 'Ambiente de producción
    Dim autenticacionP As New ServiceProduccion.wsAutenticarResponse
    Dim sResultadoP As ServiceProduccion.wsTimbradoResponse
    Dim cancelaP As New ServiceProduccion.wsCancelacionResponse

    'WS para consulta de estado - Ambiente de pruebas
    Dim serviceCancelaT As New mx.cancelacfdi.dev33.WSCancelacionService
    Dim accesosT As New mx.cancelacfdi.dev33.accesos
    Dim consultaEstadoT As New mx.cancelacfdi.dev33.wsConsultarEstatusCFDIResponse
    'WS para consulta de estado - Ambiente de producción
    Dim serviceCancelaP As New mx.cancelacfdi.v33.WSCancelacionService
    Dim accesosP As New mx.cancelacfdi.v33.accesos
    Dim consultaEstadoP As New mx.cancelacfdi.v33.wsConsultarEstatusCFDIResponse

    'WS para solicitud de cancelación
    Dim accesosT40 As New mx.cancelacfdi.dev40.accesos
    Dim serCancelT As New mx.cancelacfdi.dev40.WSCancelacion40Service
    Dim solCancelT As New mx.cancelacfdi.dev40.wsCancelacionResponse

    Dim accesosP40 As New mx.cancelacfdi.v40.accesos
    Dim serCancelP As New mx.cancelacfdi.v40.WSCancelacion40Service
    Dim solCancelP As New mx.cancelacfdi.v40.wsCancelacionResponse

    <STAThread>
    Shared Sub Main()
        ' Index 0 of GetCommandLineArgs is the executable path, so a length of 10 means positional
        ' arguments 1 through 9 are present; argument 8 is not read anywhere here.
        If Environment.GetCommandLineArgs().Length >= 10 Then
            Dim cmdInicio As New Inicio()
            Dim nLongArchivo As Integer = Environment.GetCommandLineArgs().Length
            Dim cProxy As String = ""
            Dim cLog As String
            ' Log threshold: 2 (detailed) by default and for LOGDET, 0 for NOLOG; any other word
            ' in argument 11 leaves it at 2.
            Dim nLog As Integer = 2
            If nLongArchivo > 10 Then
                cProxy = Environment.GetCommandLineArgs()(10)
            End If
            If nLongArchivo > 11 Then
                cLog = Environment.GetCommandLineArgs()(11).ToUpper
                If cLog = "NOLOG" Then
                    nLog = 0
                ElseIf cLog = "LOGDET" Then
                    nLog = 2
                End If
            End If

            ' Environment and option are uppercased here, so Timbrado can compare them with "T",
            ' "C", "E", "S" and "P" directly.
            cmdInicio.Timbrado(Environment.GetCommandLineArgs()(1), Environment.GetCommandLineArgs()(2),
                               Environment.GetCommandLineArgs()(3), Environment.GetCommandLineArgs()(4).ToUpper,
                               Environment.GetCommandLineArgs()(5), Environment.GetCommandLineArgs()(6),
                               Environment.GetCommandLineArgs()(7),
                               Environment.GetCommandLineArgs()(9).ToUpper, cProxy, nLog)
        Else
            Console.WriteLine("No se han indicado los parámetros necesarios:")
            Console.WriteLine("1-usuario, 2-contraseña, 3-xml, 4-ambiente: Teste/Producción, 5-llave pública, 6-llave privada, 7-clave llave privada")
            Console.WriteLine("8-x, 9-opción: Timbrar/Cancelar/consulta-Estado/Solicitud-cancelar [, 10-Proxy] [, 11-Log]")
        End If
    End Sub

    ''' <summary>
    ''' Returns early on an invalid environment or option, a missing key file, or a file with no
    ''' cfdi:Comprobante element; that last case also drops the rest of the batch.
    ''' </summary>
    Private Sub Timbrado(ByVal usuarioPAC As String, ByVal passPAC As String, ByVal Archivo As String, ByVal ambiente As String, ByVal llavePublica As String, ByVal llavePrivada As String, ByVal clave As String, ByVal Opcion As String, ByVal cProxy As String, ByVal nErrLog As Integer)
        Dim archivoini As String = "timbradocfdi.ini"
        ' One slot, filled with the single file name or replaced by LeeArchivo with the batch
        ' entries.
        Dim aComprobantes(0) As String
        Dim nombre_archivo As String
        Dim ruta As String
        Dim aParamProxy(6) As String
        Dim abLlavePublica() As Byte = {}
        Dim abLlavePrivada() As Byte = {}
        Dim nodeCFDi As XmlNodeList
        Dim fechaCFDi As String = ""
        Dim aUUID() As String
        Dim nPosXml As Integer
        Dim cUUIDRel As String = ""

        Dim cClvMotivo As String = ""

        DeleteLogs()

        ' The "LOG" message only stores nErrLog in WriteToErrorLog's static threshold; it must
        ' come before any other log call, or the threshold stays 0 and only level-0 messages reach
        ' the file.
        WriteToErrorLog("LOG", "", "", nErrLog)

        ' Accepts one letter found in "T,P", compared case-insensitively. For example, "P" passes,
        ' "X" gives InStr 0 and "PR" fails the length test; both failures log 0010 and end the
        ' run.
        If Len(ambiente) > 1 Or InStr(1, "T,P", ambiente, CompareMethod.Text) = 0 Then
            WriteToErrorLog("0010", "Tipo de ambiente no es válido", "", 1)
            Exit Sub
        End If

        ' Same rule for the option: one letter among T (stamp), C (cancel), E (status) and S
        ' (cancellation request).
        If Len(Opcion) > 1 Or InStr(1, "T,C,E,S", Opcion, CompareMethod.Text) = 0 Then
            WriteToErrorLog("0020", "Opción de proceso no es válido", "", 1)
            Exit Sub
        End If

        'Validar tipo de proxy especificado
        ParamProxy(cProxy, aParamProxy)
        ' When the argument is well formed, ParamProxy replaces aParamProxy with the split fields.
        ' Field 0 "1" enables the proxy, field 1 is the host and field 2 the port. Field 3 "1"
        ' selects the process's default credentials; otherwise fields 4 to 6 give user, password
        ' and domain.
        If aParamProxy(0) = "1" Then
            Dim nPuerto As Integer
            ' Val yields 0 for a port text that does not start with digits.
            nPuerto = Val(aParamProxy(2))
            Dim myProxyP As New System.Net.WebProxy(aParamProxy(1), nPuerto)
            If aParamProxy(3) = "1" Then
                myProxyP.Credentials = System.Net.CredentialCache.DefaultCredentials
            Else
                Dim myCredentialP As New System.Net.NetworkCredential(aParamProxy(4), aParamProxy(5), aParamProxy(6))
                myProxyP.Credentials = myCredentialP
            End If
            ' The proxy goes only to the clients this option uses: stamping and C cancellation
            ' share the first service pair, while E and S use the status and 4.0 cancellation
            ' clients.
            If InStr(1, "T,C", Opcion, CompareMethod.Text) > 0 Then
                If ambiente = "T" Then
                    service.Proxy = myProxyP
                Else
                    serviceP.Proxy = myProxyP
                End If
            Else
                If ambiente = "T" Then
                    serviceCancelaT.Proxy = myProxyP
                    serCancelT.Proxy = myProxyP
                Else
                    serviceCancelaP.Proxy = myProxyP
                    serCancelP.Proxy = myProxyP
                End If
            End If
        End If

        ' A name that starts with "timbradocfdi" and ends in ".ini", in any case, is a batch list.
        ' For example, "TimbradoCFDI07.ini" gives identifier "07", and its entries are resolved
        ' under the Recibos folder. Any other value is a single XML path relative to the startup
        ' folder.
        If Archivo.Length >= 12 AndAlso (Archivo.Substring(0, 12) + Archivo.Substring(Archivo.Length - 4, 4)).ToLower = archivoini Then
            identificador = GetIdentificador(Archivo)
            LeeArchivo(Archivo, aComprobantes)
            ruta = Application.StartupPath & "\Recibos\"
        Else
            aComprobantes(0) = Archivo
            ruta = Application.StartupPath & "\"
        End If

        ' Only the two cancellation options send certificate and key bytes, so only they require
        ' the files to exist.
        If InStr(1, "C,S", Opcion, CompareMethod.Text) > 0 Then
            If IO.File.Exists(llavePublica) = False Then
                WriteToErrorLog("0030", "No existe archivo de llave pública " & llavePublica, "", 1)
                Exit Sub
            End If
            If IO.File.Exists(llavePrivada) = False Then
                WriteToErrorLog("0040", "No existe archivo de llave privada " & llavePrivada, "", 1)
                Exit Sub
            End If
            'Lectura de certificados
            WriteToErrorLog("0050", "Lectura de certificados", "", 2)
            abLlavePublica = IO.File.ReadAllBytes(llavePublica)

            abLlavePrivada = IO.File.ReadAllBytes(llavePrivada)
            ' One local timestamp for the whole batch, in the form yyyy-MM-ddTHH:mm:ss; every
            ' cancellation in the run sends this same value.
            fechaCFDi = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").Replace(" ", "T")
        End If

        '----barra
        total = aComprobantes.Length
        ' Shows the progress form sized to the entry count before the loop starts.
        ProgresPro(total)
        '---

        For Each Archivo In aComprobantes
            ' For S, each entry holds the file name, one separator, the reason key and an optional
            ' related UUID. For "a.xml 01 XYZ", IndexOf gives 1 and the name is "a.xml". Mid from
            ' 1-based position 7 yields "01 XYZ", which splits into motivo "01" and related "XYZ".
            If Opcion = "S" Then
                nPosXml = Archivo.ToUpper().IndexOf(".XML")
                nombre_archivo = Archivo.Substring(0, nPosXml + 4)
                aUUID = Mid(Archivo, nPosXml + 6).Split(" ")
                cClvMotivo = aUUID(0)

                If aUUID.Length > 1 Then
                    cUUIDRel = aUUID(1)
                Else
                    cUUIDRel = ""
                End If

                Archivo = nombre_archivo
            End If

            ' DoEvents lets the progress form repaint, since no message loop runs while this loop
            ' holds control.
            Application.DoEvents()

            '----barra
            Progreso(Opcion)
            '-----

            WriteToErrorLog("0110", "Procesando " & ruta & Archivo & " " & Opcion & " " & DateTime.Now.ToString(), "", 2)

            ' A missing file is logged and only that entry is skipped.
            If IO.File.Exists(ruta & Archivo) = False Then
                WriteToErrorLog("0120", "No existe el archivo" & ruta & Archivo, "", 1)
                Continue For
            End If

            'Obtención de datos del cfdi
            Dim docXMLCFDi As New XmlDocument
            docXMLCFDi.Load(ruta & Archivo)
            nodeCFDi = docXMLCFDi.GetElementsByTagName("cfdi:Comprobante")
            ' Unlike a missing file, a document without cfdi:Comprobante ends the whole run,
            ' leaving the remaining entries unprocessed.
            If nodeCFDi.Count = 0 Then
                WriteToErrorLog("0130", "El archivo xml no es un CFDi", "", 1)
                Exit Sub
            End If
            'Se interrumpe ciclo si la version no es 3.3
            If nodeCFDi(0).SelectSingleNode("@Version").InnerText < "3.3" And Opcion = "T" Then
                WriteToErrorLog("0140", "No existe el archivo" & ruta & Archivo, "", 1)
                Continue For
            End If

            'Timbrado
            If Opcion = "T" Then
                TimbraCFDI(usuarioPAC, passPAC, ambiente, ruta, Archivo)
            End If

            'Cancelación
            If Opcion = "C" Then
                Cancelacion(usuarioPAC, passPAC, ambiente, ruta, Archivo, abLlavePublica, abLlavePrivada, clave, fechaCFDi)
            End If

            'Consulta-Estado
            If Opcion = "E" Then
                ConsultaEstado(usuarioPAC, passPAC, ambiente, ruta, Archivo)
            End If

            If Opcion = "S" Then
                SolicitaCancelacion(usuarioPAC, passPAC, ambiente, ruta, Archivo, abLlavePublica, abLlavePrivada, clave, fechaCFDi, cClvMotivo, cUUIDRel)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads the XML text, authenticates for a token and stamps with it. The ".out" file receives
    ''' the stamped CFDI, or the service message when no cfdi comes back. nHasta records the last
    ''' step reached, so on an exception MensajeErr can say where it stopped and overwrite ".out"
    ''' with an ERROR line.
    ''' </summary>
    Sub TimbraCFDI(ByVal usuarioPAC As String, ByVal passPAC As String, ByVal ambiente As String, ByVal ruta As String, ByVal archivo As String)
        Dim sComprobante As String
        Dim sToken As String
        Dim nHasta As Integer = 0

        WriteToErrorLog("0210", "Proceso de timbrado", "", 1)
        nHasta = 1
        Dim sr As IO.StreamReader = IO.File.OpenText(ruta & archivo)
        sComprobante = sr.ReadToEnd()
        sr.Close()

        WriteToErrorLog("0220", "Accede al WS " & ambiente, "", 2)

        Try
            If ambiente = "T" Then 'Testing
                WriteToErrorLog("0310", "Autenticación... obtener token", "", 2)
                nHasta = 2
                ' A fresh token is requested for each file, immediately before the Timbrar call
                ' that uses it.
                autenticacion = service.Autenticar(usuarioPAC, passPAC)
                sToken = autenticacion.token
                'Timbra
                WriteToErrorLog("0320", "Solicitud de timbrado", "", 2)
                nHasta = 3
                sResultado = service.Timbrar(sComprobante, sToken)
                nHasta = 4
                ' A Nothing cfdi is treated as a rejection, and mensaje is saved instead.
                If Not (IsNothing(sResultado.cfdi)) Then
                    System.IO.File.WriteAllText(ruta & archivo & ".out", sResultado.cfdi)
                    WriteToErrorLog("0330", "CFDi timbrado", "", 1)
                Else
                    System.IO.File.WriteAllText(ruta & archivo & ".out", sResultado.mensaje)
                    WriteToErrorLog("0340", "Error al timbrar: " & sResultado.mensaje, "", 1)
                End If
            ElseIf ambiente = "P" Then
                WriteToErrorLog("0410", "Autenticación... obtener token", "", 2)
                nHasta = 2
                autenticacionP = serviceP.Autenticar(usuarioPAC, passPAC)
                sToken = autenticacionP.token
                'Timbra
                WriteToErrorLog("0420", "Solicitud de timbrado", "", 2)
                nHasta = 3
                sResultadoP = serviceP.Timbrar(sComprobante, sToken)
                nHasta = 4
                If Not (IsNothing(sResultadoP.cfdi)) Then
                    System.IO.File.WriteAllText(ruta & archivo & ".out", sResultadoP.cfdi)
                    WriteToErrorLog("0430", "CFDi timbrado", "", 1)
                Else
                    System.IO.File.WriteAllText(ruta & archivo & ".out", sResultadoP.mensaje)
                    WriteToErrorLog("0440", "Error al timbrar: " & sResultadoP.mensaje, "", 1)
                End If
            End If
        Catch ex As Exception
            WriteToErrorLog("0510", MensajeErr(ex.Message, nHasta, ruta & archivo & ".out"), "", 1)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the issuer Rfc and stamp UUID from the file, authenticates for a token and cancels
    ''' with a one-element UUID array, the key bytes and the password. The trimmed acuse, or the
    ''' trimmed message, goes to ".out". An exception here is only logged, and no ".out" is written.
    ''' </summary>
    Sub Cancelacion(ByVal usuarioPAC As String, ByVal passPAC As String, ByVal ambiente As String, ByVal ruta As String, ByVal archivo As String, ByVal abPublicKey() As Byte, ByVal abPrivateKey() As Byte, ByVal clave As String, ByVal fecha As String)
        Dim nodeCFDi As XmlNodeList
        Dim sToken As String
        Dim cRfc As String
        Dim aUUID(0) As String

        WriteToErrorLog("0610", "Proceso de cancelación", "", 1)
        Dim docXMLCFDi As New XmlDocument
        docXMLCFDi.Load(ruta & archivo)
        WriteToErrorLog("0620", "Lee datos del archivo xml", "", 2)
        ' GetElementsByTagName matches the qualified name, so the document must use the "cfdi"
        ' prefix here and "tfd" below; only the first match is read.
        nodeCFDi = docXMLCFDi.GetElementsByTagName("cfdi:Emisor")
        If nodeCFDi.Count = 0 Then
            WriteToErrorLog("0630", "El CFDi no contiene RFC Emisor", "", 1)
            Exit Sub
        End If
        cRfc = nodeCFDi(0).SelectSingleNode("@Rfc").InnerText
        nodeCFDi = docXMLCFDi.GetElementsByTagName("tfd:TimbreFiscalDigital")
        If nodeCFDi.Count = 0 Then
            WriteToErrorLog("0640", "El CFDi no contiene TFD", "", 1)
            Exit Sub
        End If
        aUUID(0) = nodeCFDi(0).SelectSingleNode("@UUID").InnerText

        WriteToErrorLog("0650", "Accede al WS " & ambiente, "", 2)
        Try
            If ambiente = "T" Then
                WriteToErrorLog("0710", "Autenticación... obtener token", "", 2)
                autenticacion = service.Autenticar(usuarioPAC, passPAC)
                sToken = autenticacion.token
                WriteToErrorLog("0720", "Solicitud de cancelación", "", 2)
                ' The fecha passed here is the single timestamp Timbrado made before its loop.
                cancela = service.Cancelacion_1(cRfc, fecha, aUUID, abPublicKey, abPrivateKey, clave, sToken)
                If Not (IsNothing(cancela.acuse)) Then
                    System.IO.File.WriteAllText(ruta & archivo & ".out", cancela.acuse.Trim)
                    WriteToErrorLog("0730", "TFD cancelado", "", 1)
                Else
                    System.IO.File.WriteAllText(ruta & archivo & ".out", cancela.mensaje.Trim)
                    WriteToErrorLog("0740", "Error en cancelación: " & cancela.mensaje.Trim, "", 1)
                End If
            ElseIf ambiente = "P" Then
                WriteToErrorLog("0810", "Autenticación... obtener token", "", 2)
                autenticacionP = serviceP.Autenticar(usuarioPAC, passPAC)
                sToken = autenticacionP.token
                WriteToErrorLog("0820", "Solicitud de cancelación", "", 2)
                cancelaP = serviceP.Cancelacion_1(cRfc, fecha, aUUID, abPublicKey, abPrivateKey, clave, sToken)
                If Not (IsNothing(cancelaP.acuse)) Then
                    System.IO.File.WriteAllText(ruta & archivo & ".out", cancelaP.acuse.Trim)
                    WriteToErrorLog("0830", "TFD cancelado", "", 1)
                Else
                    System.IO.File.WriteAllText(ruta & archivo & ".out", cancelaP.mensaje.Trim)
                    WriteToErrorLog("0840", "Error en cancelación: " & cancelaP.mensaje.Trim, "", 1)
                End If
            End If
        Catch ex As Exception
            WriteToErrorLog("0910", "Error en WS: " & ex.Message, "", 1)
        End Try
    End Sub

    ''' <summary>
    ''' Requires a TimbreFiscalDigital element, then sends the whole XML text with user and password
    ''' in the accesos object. Both outcomes serialize the reply through RespuestaEstado and differ
    ''' only in the log line. The test branch checks esCancelable for Nothing; the production branch
    ''' checks codigoEstatus.
    ''' </summary>
    Sub ConsultaEstado(ByVal usuarioPAC As String, ByVal passPAC As String, ByVal ambiente As String, ByVal ruta As String, ByVal archivo As String)
        Dim nodeCFDi As XmlNodeList
        Dim cXml As String
        Dim nHasta As Integer = 0

        WriteToErrorLog("1010", "Proceso de consulta de estado", "", 1)
        Dim docXMLCFDi As New XmlDocument
        docXMLCFDi.Load(ruta & archivo)
        WriteToErrorLog("1020", "Lee datos del archivo xml", "", 2)

        ' Steps 1 to 4 map to the hints in MensajeErr.
        nHasta = 1
        nodeCFDi = docXMLCFDi.GetElementsByTagName("tfd:TimbreFiscalDigital")
        If nodeCFDi.Count = 0 Then
            WriteToErrorLog("1030", "El CFDi no contiene TFD", "", 1)
            Exit Sub
        End If

        Dim sr As IO.StreamReader = IO.File.OpenText(ruta & archivo)
        cXml = sr.ReadToEnd()
        sr.Close()

        WriteToErrorLog("1040", "Accede al WS " & ambiente, "", 2)
        Try
            If ambiente = "T" Then
                WriteToErrorLog("1110", "Datos de autenticación", "", 2)
                nHasta = 2
                accesosT.usuario = usuarioPAC
                accesosT.password = passPAC
                WriteToErrorLog("1120", "Ejecuta consulta", "", 2)
                nHasta = 3
                consultaEstadoT = serviceCancelaT.ConsultarEstatusCFDI_1(cXml, accesosT)
                nHasta = 4
                If Not (IsNothing(consultaEstadoT.esCancelable)) Then
                    RespuestaEstado(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1130", "Consulta de estado realizada", "", 1)
                Else
                    RespuestaEstado(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1140", "Error en consulta de estado: " & consultaEstadoT.codigoEstatus, "", 1)
                End If
            ElseIf ambiente = "P" Then
                WriteToErrorLog("1210", "Datos de autenticación", "", 2)
                nHasta = 2
                accesosP.usuario = usuarioPAC
                accesosP.password = passPAC
                WriteToErrorLog("1220", "Ejecuta consulta", "", 2)
                nHasta = 3
                consultaEstadoP = serviceCancelaP.ConsultarEstatusCFDI_1(cXml, accesosP)
                nHasta = 4
                If Not (IsNothing(consultaEstadoP.codigoEstatus)) Then
                    RespuestaEstado(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1230", "Consulta de estado realizada", "", 1)
                Else
                    RespuestaEstado(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1240", "Error en consulta de estado: " & consultaEstadoP.codigoEstatus, "", 1)
                End If
            End If
        Catch ex As Exception
            WriteToErrorLog("1310", MensajeErr(ex.Message, nHasta, ruta & archivo & ".out"), "", 1)
        End Try
    End Sub

    ''' <summary>
    ''' Copies four fields of the last status reply for the environment into ClsEstado and
    ''' serializes it to archivo. Any other environment letter leaves the fields at their defaults.
    ''' </summary>
    Sub RespuestaEstado(ByVal ambiente As String, ByVal archivo As String)
        Dim _ClsEstado As ClsEstado = New ClsEstado()
        If ambiente = "T" Then
            _ClsEstado.codigoEstatus = consultaEstadoT.codigoEstatus
            _ClsEstado.esCancelable = consultaEstadoT.esCancelable
            _ClsEstado.estado = consultaEstadoT.estado
            _ClsEstado.estatusCancelacion = consultaEstadoT.estatusCancelacion
        ElseIf ambiente = "P" Then
            _ClsEstado.codigoEstatus = consultaEstadoP.codigoEstatus
            _ClsEstado.esCancelable = consultaEstadoP.esCancelable
            _ClsEstado.estado = consultaEstadoP.estado
            _ClsEstado.estatusCancelacion = consultaEstadoP.estatusCancelacion
        End If

        Dim _XmlSerializer As XmlSerializer = New XmlSerializer(_ClsEstado.[GetType]())
        Dim _StreamWriter As System.IO.StreamWriter = New System.IO.StreamWriter(archivo)
        _XmlSerializer.Serialize(_StreamWriter, _ClsEstado)
        _StreamWriter.Close()

        'Convertir caracteres especiales
        Dim xmlDoc As New XmlDocument
        ' The serializer escapes markup inside string values. Reloading the file and HTML-decoding
        ' the document's InnerXml turns entities such as &lt; and &amp; back into characters
        ' before the file is rewritten.
        xmlDoc.Load(archivo)
        IO.File.WriteAllText(archivo, System.Net.WebUtility.HtmlDecode(xmlDoc.InnerXml.ToString))
    End Sub

    ''' <summary>
    ''' Builds a single folio with the stamp UUID and adds motivo and folioSustitucion only when
    ''' they are non-empty. The request sends the issuer Rfc, timestamp, keys and accesos
    ''' credentials. A codEstatus of "0" counts as success; either way RespuestaCancela writes the
    ''' reply to ".out".
    ''' </summary>
    Sub SolicitaCancelacion(ByVal usuarioPAC As String, ByVal passPAC As String, ByVal ambiente As String, ByVal ruta As String, ByVal archivo As String, ByVal abPublicKey() As Byte, ByVal abPrivateKey() As Byte, ByVal clave As String, ByVal fecha As String, ByVal ClvMotivo As String, ByVal UUIDRel As String)
        Dim nodeCFDi As XmlNodeList
        Dim cRfc As String
        Dim cUUID As String = ""
        Dim nHasta As Integer = 0

        WriteToErrorLog("1410", "Proceso de solicitud de cancelación", "", 1)
        Dim docXMLCFDi As New XmlDocument
        docXMLCFDi.Load(ruta & archivo)
        WriteToErrorLog("1420", "Lee datos del archivo xml", "", 2)

        nHasta = 1
        nodeCFDi = docXMLCFDi.GetElementsByTagName("cfdi:Emisor")
        If nodeCFDi.Count = 0 Then
            WriteToErrorLog("1430", "El CFDi no contiene RFC Emisor", "", 1)
            Exit Sub
        End If
        cRfc = nodeCFDi(0).SelectSingleNode("@Rfc").InnerText
        nodeCFDi = docXMLCFDi.GetElementsByTagName("tfd:TimbreFiscalDigital")
        If nodeCFDi.Count = 0 Then
            WriteToErrorLog("1440", "El CFDi no contiene TFD", "", 1)
            Exit Sub
        End If
        cUUID = nodeCFDi(0).SelectSingleNode("@UUID").InnerText

        WriteToErrorLog("1450", "Accede al WS " & ambiente, "", 2)
        Try
            If ambiente = "T" Then
                ' The generated types differ by namespace between environments, so the folio array
                ' is built separately in each branch.
                Dim eFolios(0) As mx.cancelacfdi.dev40.wsFolios40
                eFolios(0) = New mx.cancelacfdi.dev40.wsFolios40
                eFolios(0).folio = New mx.cancelacfdi.dev40.wsFolio
                eFolios(0).folio.uuid = cUUID
                If Not String.IsNullOrEmpty(ClvMotivo) Then
                    eFolios(0).folio.motivo = ClvMotivo
                End If
                If Not String.IsNullOrEmpty(UUIDRel) Then
                    eFolios(0).folio.folioSustitucion = UUIDRel
                End If

                WriteToErrorLog("1510", "Datos de autenticación", "", 2)
                nHasta = 2
                accesosT40.usuario = usuarioPAC
                accesosT40.password = passPAC

                WriteToErrorLog("1520", "Solicitud de cancelación", "", 2)
                nHasta = 3
                solCancelT = serCancelT.Cancelacion40_1(cRfc, fecha, eFolios, abPublicKey, abPrivateKey, clave, accesosT40)
                nHasta = 4
                If Not (IsNothing(solCancelT)) And solCancelT.codEstatus = "0" Then
                    RespuestaCancela(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1530", "Solicitud de cancelación realizada", "", 1)
                Else
                    RespuestaCancela(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1540", "Error en solicitud de cancelación: " & solCancelT.codEstatus, "", 1)

                End If
            ElseIf ambiente = "P" Then
                Dim eFolios(0) As mx.cancelacfdi.v40.wsFolios40
                eFolios(0) = New mx.cancelacfdi.v40.wsFolios40
                eFolios(0).folio = New mx.cancelacfdi.v40.wsFolio
                eFolios(0).folio.uuid = cUUID
                If Not String.IsNullOrEmpty(ClvMotivo) Then
                    eFolios(0).folio.motivo = ClvMotivo
                End If
                If Not String.IsNullOrEmpty(UUIDRel) Then
                    eFolios(0).folio.folioSustitucion = UUIDRel
                End If

                WriteToErrorLog("1610", "Datos de autenticación", "", 2)
                nHasta = 2
                accesosP40.usuario = usuarioPAC
                accesosP40.password = passPAC
                WriteToErrorLog("1620", "Solicitud de cancelación", "", 2)
                nHasta = 3
                solCancelP = serCancelP.Cancelacion40_1(cRfc, fecha, eFolios, abPublicKey, abPrivateKey, clave, accesosP40)
                nHasta = 4
                If Not (IsNothing(solCancelP)) And solCancelP.codEstatus = "0" Then
                    RespuestaCancela(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1630", "Solicitud de cancelación realizada", "", 1)
                Else
                    RespuestaCancela(ambiente, ruta & archivo & ".out")
                    WriteToErrorLog("1640", "Error en solicitud de cancelación: " & solCancelP.codEstatus, "", 1)
                End If
            End If
        Catch ex As Exception
            ' MensajeErr first writes an ERROR line to ".out". GravaExcepcion then overwrites the
            ' same file with a serialized ClsCancela carrying code 1710, so the XML form is what
            ' remains.
            WriteToErrorLog("1710", MensajeErr(ex.Message, nHasta, ruta & archivo & ".out"), "", 1)
            GravaExcepcion(ruta & archivo & ".out", "1710", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies acuse, codEstatus, mensaje and the first returned folio from the last 4.0 reply into
    ''' ClsCancela and serializes it. The single folio slot keeps its default values when the reply
    ''' has no folios.
    ''' </summary>
    Sub RespuestaCancela(ByVal ambiente As String, ByVal archivo As String)
        Dim _ClsCancela As ClsCancela = New ClsCancela()
        _ClsCancela.folios = New folio(0) {}
        ' XML declarations in both spellings that may prefix the acuse. They are removed so that,
        ' once decoded, the acuse can sit inside the output document, where a second declaration
        ' would not be well-formed XML.
        Dim caracteres() As String = New String() {"<?xml version=""1.0"" encoding=""utf-8""?>", "<?xml version=""1.0"" encoding=""UTF-8""?>"}

        If ambiente = "T" Then
            _ClsCancela.acuse = solCancelT.acuse
            _ClsCancela.codEstatus = solCancelT.codEstatus

            If (Not IsNothing(solCancelT.folios)) AndAlso solCancelT.folios.Length > 0 Then
                With _ClsCancela.folios(0)

                    .estatusUUID = solCancelT.folios(0).estatusUUID
                    .mensaje = solCancelT.folios(0).mensaje
                    .uuid = solCancelT.folios(0).uuid
                End With
            End If

            _ClsCancela.mensaje = solCancelT.mensaje

        ElseIf ambiente = "P" Then
            _ClsCancela.acuse = solCancelP.acuse
            _ClsCancela.codEstatus = solCancelP.codEstatus

            If (Not IsNothing(solCancelP.folios)) AndAlso solCancelP.folios.Length > 0 Then
                With _ClsCancela.folios(0)

                    .estatusUUID = solCancelP.folios(0).estatusUUID
                    .mensaje = solCancelP.folios(0).mensaje
                    .uuid = solCancelP.folios(0).uuid
                End With
            End If

            _ClsCancela.mensaje = solCancelP.mensaje
        End If

        For Each it As String In caracteres
            ' InStr returns 0 for a Nothing acuse, so Replace is reached only when the text exists
            ' and contains the declaration.
            If (InStr(1, _ClsCancela.acuse, it) > 0) Then
                _ClsCancela.acuse = _ClsCancela.acuse.Replace(it, "")
            End If
        Next
        Dim _XmlSerializer As XmlSerializer = New XmlSerializer(_ClsCancela.[GetType]())
        Dim _StreamWriter As System.IO.StreamWriter = New System.IO.StreamWriter(archivo)
        _XmlSerializer.Serialize(_StreamWriter, _ClsCancela)
        _StreamWriter.Close()

        'Convertir caracteres especiales
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(archivo)
        IO.File.WriteAllText(archivo, System.Net.WebUtility.HtmlDecode(xmlDoc.InnerXml.ToString))
    End Sub

    ''' <summary>
    ''' Every message goes to the console; only those whose level nErrLog is not above the stored
    ''' threshold are appended to Errores\errlog plus identificador plus ".txt". Callers pass a code
    ''' in msg and the text in stkTrace. For example, threshold 1 writes level-0 and level-1 lines
    ''' and skips level-2 detail.
    ''' </summary>
    Sub WriteToErrorLog(ByVal msg As String, ByVal stkTrace As String, Optional ByVal title As String = "", Optional ByVal nErrLog As Integer = 0)
        ' Static, so the threshold from the "LOG" call survives between calls on this instance.
        Static nNivelErr As Integer = 0
        Dim w1 As IO.FileStream

        If msg.ToUpper = "LOG" Then
            nNivelErr = nErrLog
            Exit Sub
        End If

        Console.WriteLine(msg & " " & stkTrace)

        If nErrLog > nNivelErr Then
            Exit Sub
        End If

        If Not System.IO.Directory.Exists(Application.StartupPath & "\Errores\") Then
            System.IO.Directory.CreateDirectory(Application.StartupPath & "\Errores\")
        End If

        ' A new log file starts with a header line: the given title, or the product name and
        ' version when none is given.
        If Not IO.File.Exists(Application.StartupPath & "\Errores\errlog" & identificador & ".txt") Then
            Dim w As IO.FileStream
            w = New IO.FileStream(Application.StartupPath & "\Errores\errlog" & identificador & ".txt", IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
            Dim sw As New IO.StreamWriter(w)
            If title Is String.Empty Then
                title = Application.ProductName & " " & Application.ProductVersion
            End If
            sw.Write(title & vbCrLf)
            sw.Close()
            w.Close()
        End If
        w1 = New IO.FileStream(Application.StartupPath & "\Errores\errlog" & identificador & ".txt", IO.FileMode.Append, IO.FileAccess.Write)
        Dim sw1 As New IO.StreamWriter(w1)
        sw1.Write(msg & " ")
        sw1.Write(stkTrace & vbCrLf)
        sw1.Close()
        w1.Close()
    End Sub

    ''' <summary>
    ''' Reads the ini from the startup folder. The first line must be exactly "[RECIBOS]"; otherwise
    ''' nothing is read and the array keeps its one slot. Every later line, blank ones included, is
    ''' appended by growing the array. For "[RECIBOS]", "a.xml", "b.xml" the counter goes 1, 2, 3
    ''' and the array ends as {"a.xml", "b.xml"}.
    ''' </summary>
    Private Sub LeeArchivo(ByVal sArchivoIni As String, ByRef sComprobantes() As String)
        Dim contador As Integer = 0
        Dim sTexto As String
        Dim fichero As Integer
        Dim cArchConf As String

        fichero = FreeFile()
        cArchConf = Application.StartupPath & "\" & sArchivoIni
        FileOpen(fichero, cArchConf, OpenMode.Input)
        Do Until EOF(fichero)
            sTexto = LineInput(fichero)
            If contador = 0 Then
                If sTexto <> "[RECIBOS]" Then
                    Exit Do
                Else
                    contador += 1
                    Continue Do
                End If
            End If
            ReDim Preserve sComprobantes(contador - 1)
            sComprobantes(contador - 1) = sTexto
            contador += 1
        Loop
        FileClose(fichero)
    End Sub

    ' Verifica parámentro proxy, y devuelve el arreglo de datos si existe.
    Private Sub ParamProxy(ByVal cProxy As String, ByRef aParamProxy() As String)
        ' Expects "[PROXY]" followed by bracketed fields. Mid from position 9 skips "[PROXY][" and
        ' drops the final "]", and "][" becomes "|". For example, "[PROXY][1][host][8080][1]"
        ' becomes "1|host|8080|1", which gives four fields. Any other text sets field 0 to "0",
        ' which leaves the proxy off.
        If Not IsNothing(cProxy) And Mid(cProxy, 1, 7) = "[PROXY]" And Len(cProxy) > 7 Then
            cProxy = (Mid(cProxy, 9, Len(cProxy) - 9)).Replace("][", "|")
            aParamProxy = cProxy.Split("|")
        Else
            aParamProxy(0) = "0"
        End If
    End Sub

    'Obtiene el identificador de los lotes de recibos.
    Function GetIdentificador(ByVal identif As String) As String
        Dim nLongitud As Integer
        ' Strips the 12-character prefix and the 4-character extension; names of 16 characters or
        ' fewer give an empty identifier.
        If identif.Length > 16 Then
            nLongitud = identif.Length - 16
            identif = identif.Substring(12, nLongitud)
        Else
            identif = ""
        End If
        Return identif
    End Function

    '-----Barra de progreso ------
    Private Sub ProgresPro(ByVal max As Integer)
        ' Shown without a modal loop, so Timbrado keeps control and repaints through DoEvents.
        FormBarra.Visible = True
        With FormBarra
            .Height = 75
            .Width = 500
            .ControlBox = False
            .FormBorderStyle = FormBorderStyle.FixedSingle
            .StartPosition = FormStartPosition.CenterScreen
        End With
        With progresBar
            .Height = 33
            .Width = 500
        End With
        FormBarra.Controls.Add(progresBar)
        ' Maximum equals the entry count and Progreso adds one per entry, skipped ones included,
        ' so the value ends exactly at total.
        progresBar.Maximum = max
        progresBar.Minimum = 0
        progresBar.Value = 0
    End Sub

    ''' <summary>
    ''' Advances the bar and sets a title such as "Cancelando con &lt;product&gt; &lt;version&gt;
    ''' 3/10"; S and C share the same verb.
    ''' </summary>
    Private Sub Progreso(ByVal cOpcProc As String)
        Dim cAccion As String = "Timbrando"
        If cOpcProc = "T" Then
            cAccion = "Timbrando"
        ElseIf cOpcProc = "C" Then
            cAccion = "Cancelando"
        ElseIf cOpcProc = "E" Then
            cAccion = "Consultando"
        ElseIf cOpcProc = "S" Then
            cAccion = "Cancelando"
        End If
        With progresBar
            .Value += 1

        End With

        FormBarra.Text = cAccion & " con " & Application.ProductName & " " & Application.ProductVersion & " " &
           progresBar.Value & "/" & total
    End Sub

    ''' <summary>
    ''' Deletes the log file of the current batch identifier, if it exists.
    ''' </summary>
    Private Sub EliminaLog()
        If System.IO.File.Exists(Application.StartupPath & "\Errores\errlog" & identificador & ".txt") Then
            My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\Errores\errlog" & identificador & ".txt")
        End If
    End Sub

    Private Sub DeleteLogs()

        Try
            ' Deletes each .txt in Errores whose creation date differs from today's. Exceptions,
            ' such as the folder not existing on a first run, are swallowed so processing
            ' continues.
            For Each archivo As String In My.Computer.FileSystem.GetFiles(
                                    Application.StartupPath & "\Errores\", FileIO.SearchOption.SearchTopLevelOnly, "*.txt")

                Dim creation As DateTime = System.IO.File.GetCreationTime(archivo)

                If creation.ToShortDateString() <> DateTime.Now.ToShortDateString() Then
                    My.Computer.FileSystem.DeleteFile(archivo)
                End If
            Next archivo
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes a ClsCancela with the given code and message, plus placeholder folio values, to
    ''' archivo, replacing its content.
    ''' </summary>
    Sub GravaExcepcion(ByVal archivo As String, ByVal cCodExep As String, ByVal cMsgExep As String)
        Dim _ClsCancela As ClsCancela = New ClsCancela()
        _ClsCancela.folios = New folio(0) {}

        _ClsCancela.codEstatus = cCodExep
        _ClsCancela.mensaje = cMsgExep
        _ClsCancela.folios(0).estatusUUID = "No aplica"
        _ClsCancela.folios(0).mensaje = "Ocurrio una exepción"
        _ClsCancela.folios(0).uuid = "No aplica"

        Dim _XmlSerializer As XmlSerializer = New XmlSerializer(_ClsCancela.[GetType]())
        Dim _StreamWriter As System.IO.StreamWriter = New System.IO.StreamWriter(archivo)
        _XmlSerializer.Serialize(_StreamWriter, _ClsCancela)
        _StreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Maps steps 1 to 4 to a hint, appends advice and the exception text, writes the result as
    ''' "&lt;ERROR ...&gt;" into archivo and returns it for the log. Step 0 yields only msj. The
    ''' default "respuesta.out" is relative to the current directory.
    ''' </summary>
    Function MensajeErr(msj As String, Optional paso As Integer = 0, Optional archivo As String = "respuesta.out") As String
        Dim cMsg As String = ""
        If paso = 1 Then
            cMsg = "No es posible abrir el xml o leer el contenido."
        ElseIf paso = 2 Then
            cMsg = "No es posible inicializar la instancia del WS."
        ElseIf paso = 3 Then
            cMsg = "WS indisponible o existe bloqueo de salida."
        ElseIf paso = 4 Then
            cMsg = "El WS no responde a la solicitud."
        End If
        If paso > 0 Then
            cMsg += " Verifique funcionalidad del WS y configuraciones del sistema." & vbCrLf
        End If
        cMsg += msj
        System.IO.File.WriteAllText(archivo, "<ERROR " + cMsg + ">")
        Return cMsg

    End Function
End Class
