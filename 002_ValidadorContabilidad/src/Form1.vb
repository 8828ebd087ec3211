' Validates up to five accounting XML files against local XSD schemas, checks their content, and
' checks their certificate and seal against key files the user chooses. ValidarBtn_Click calls
' vldInfArc to check the inputs and fill aFiles. For each filled slot it loads docXml, sets nPos
' to the slot's kind (1 to 5) and runs vldArchivoEst, VldInfo and ComparaSello in that order,
' stopping at the first failure. These methods share state through Shared fields: cInfo collects
' the log, nodo holds the root element found for the current kind, and cCertificado and noCert
' hold the public-key data. VldInfo must run before ComparaSello, because ComparaSello reads
' nodo(0).
Imports System.Xml
Imports System.Xml.Schema
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Log text for the whole run. It is cleared by ValidarBtn_Click, appended to by every check
    ''' and by the Shared ValidationCallBack, shown in txtInfo and written to disk by
    ''' GuardarBtn_Click.
    ''' </summary>
    Private Shared cInfo As String = ""
    ''' <summary>
    ''' Number of schema validation events for the current file. vldArchivoEst resets it and
    ''' ValidationCallBack raises it; a value of zero after the read means the structure passed.
    ''' </summary>
    Private Shared nEstruc As Int32 = 0
    ''' <summary>
    ''' Base64 body of the public-key certificate as one line with no breaks. When it is empty,
    ''' chkEncabezado only logs a note about a Certificado attribute instead of counting an error.
    ''' </summary>
    Private Shared cCertificado As String = ""
    ''' <summary>
    ''' Folder that holds the schemas, openssl, chars.txt and every temporary file. It ends in a
    ''' backslash, so file names are appended to it directly.
    ''' </summary>
    Private Shared cStartPath As String = Application.StartupPath & "\Archivos\"
    Private Shared cStartPathO As String = Application.StartupPath
    ''' <summary>
    ''' Five path slots in a fixed order: catalog, balance, vouchers, folio auxiliary and account
    ''' auxiliary. The slot index plus one becomes nPos, which selects the schemas, the root tag and
    ''' the chain layout. An empty slot is skipped.
    ''' </summary>
    Private Shared Dim aFiles As String() = {"", "", "", "", ""}
    ''' <summary>
    ''' Set when any file fails a step. Only then is the save button enabled.
    ''' </summary>
    Private Shared Dim lSave As Boolean = False
    ''' <summary>
    ''' Kind of the file being processed, from 1 to 5, or 0 before the loop starts. Every Select
    ''' Case in the validation and chain methods switches on it.
    ''' </summary>
    Private Shared Dim nPos As Int32 = 0
    ''' <summary>
    ''' Certificate number built by GetNoCer. GetNoCer appends to this field, so callers clear it
    ''' first.
    ''' </summary>
    Private Shared Dim noCert As String = ""

    ''' <summary>
    ''' Document of the current file. It is replaced for each file and is read by every check and
    ''' chain-building method.
    ''' </summary>
    Private Shared docXml As System.Xml.XmlDocument
    ''' <summary>
    ''' Root elements found for the current kind. VldInfo sets it and creaCadena sets it again to
    ''' the same tag. chkEncabezado and ComparaSello read only the first item.
    ''' </summary>
    Private Shared nodo As XmlNodeList
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub


    Private Sub publicKeyDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles publicKeyDialog.FileOk

    End Sub

    ''' <summary>
    ''' Unlike the XML boxes, this box takes FileName even when the dialog is cancelled. vldArchivo
    ''' then rejects the dialog-name strings and empty text as paths.
    ''' </summary>
    Private Sub PublicKeyBox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PublicKeyBox.DoubleClick
        publicKeyDialog.Filter = "Archivos de llave Publica(*.pem)|*.pem"
        publicKeyDialog.ShowDialog()
        PublicKeyBox.Text = publicKeyDialog.FileName
    End Sub

    ''' <summary>
    ''' The chosen extension decides the later signing path. A .key file needs the password in Clave
    ''' and is signed in-process, while a .pem file is signed through the openssl executable.
    ''' </summary>
    Private Sub PrivateKeyBox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrivateKeyBox.DoubleClick
        privateKeyDialog.Filter = "Archivos de llave Privada(*.key)|*.key|Archivos de llave Privada(*.pem)|*.pem"
        privateKeyDialog.ShowDialog()
        PrivateKeyBox.Text = privateKeyDialog.FileName
    End Sub

    Private Sub FileCt_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileCt.DoubleClick
        FileDialog.Filter = "Archivos XML(*.xml)|*.xml"
        ' FileDialog is shared by the five XML boxes. On cancel, FileName still holds the last
        ' path chosen through it, so the box takes FileName only when the dialog returns OK.
        If FileDialog.ShowDialog() = DialogResult.OK Then FileCt.Text = FileDialog.FileName
    End Sub

    Private Sub FileBn_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileBn.DoubleClick
        FileDialog.Filter = "Archivos XML(*.xml)|*.xml"
        If FileDialog.ShowDialog() = DialogResult.OK Then FileBn.Text = FileDialog.FileName
    End Sub

    Private Sub FilePl_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilePl.DoubleClick
        FileDialog.Filter = "Archivos XML(*.xml)|*.xml"
        If FileDialog.ShowDialog() = DialogResult.OK Then FilePl.Text = FileDialog.FileName
    End Sub


    Private Sub FileAF_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileAF.DoubleClick
        FileDialog.Filter = "Archivos XML(*.xml)|*.xml"
        If FileDialog.ShowDialog() = DialogResult.OK Then FileAF.Text = FileDialog.FileName
    End Sub

    Private Sub FileAC_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileAC.DoubleClick
        FileDialog.Filter = "Archivos XML(*.xml)|*.xml"
        If FileDialog.ShowDialog() = DialogResult.OK Then FileAC.Text = FileDialog.FileName
    End Sub

    ''' <summary>
    ''' The check boxes only enable or disable their path box. vldInfArc reads Checked, not Enabled,
    ''' to decide which slots of aFiles to fill.
    ''' </summary>
    Private Sub ChkCt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkCt.CheckedChanged
        If ChkCt.Checked Then
            FileCt.Enabled = True
        Else
            FileCt.Enabled = False
        End If
    End Sub

    Private Sub ChkBn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBn.CheckedChanged
        If ChkBn.Checked Then
            FileBn.Enabled = True
        Else
            FileBn.Enabled = False
        End If
    End Sub

    Private Sub ChkPl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkPl.CheckedChanged
        If ChkPl.Checked Then
            FilePl.Enabled = True
        Else
            FilePl.Enabled = False
        End If
    End Sub

    Private Sub ChkAuxF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkAuxF.CheckedChanged
        If ChkAuxF.Checked Then
            FileAF.Enabled = True
        Else
            FileAF.Enabled = False
        End If

    End Sub

    Private Sub ChkAuxC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkAuxC.CheckedChanged
        If ChkAuxC.Checked Then
            FileAC.Enabled = True
        Else
            FileAC.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs the whole validation. It resets the per-run state, checks the inputs, then processes
    ''' each filled slot and shows the log.
    ''' </summary>
    Private Sub ValidarBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidarBtn.Click
        Dim msg As String = ""
        Dim Err As Int32 = 0
        lSave = False
        cInfo = ""
        GuardarBtn.Enabled = False
        nPos = 0
        ' Input problems are all collected into msg and shown in one box, and no XML file is read
        ' when any problem is found.
        vldInfArc(msg, Err)
        If Err > 0 Then
            MessageBox.Show(msg)
        Else
            ' Slots are processed in index order. nPos has to be set before the steps below,
            ' because each of them switches on it.
            For it As Int32 = 0 To aFiles.Length - 1
                If aFiles(it) <> "" Then
                    nPos = it + 1
                    cInfo &= DateTime.Now & "     " & aFiles(it) & vbCrLf
                    Try
                        ' A new document for each file means a Load that throws does not leave the
                        ' previous file's content in docXml.
                        docXml = New System.Xml.XmlDocument()

                        docXml.Load(aFiles(it))
                        ' The steps are nested, so a schema failure skips the content check and a
                        ' content failure skips the seal check. ComparaSello also returns False
                        ' when the file has no Sello attribute, so such a file marks the run for
                        ' saving as well.
                        If vldArchivoEst() Then
                            If VldInfo() Then
                                If Not ComparaSello() Then
                                    lSave = True
                                End If
                            Else
                                lSave = True
                            End If
                        Else
                            lSave = True
                        End If
                    Catch ex As Exception
                        cInfo &= ex.ToString()
                        lSave = True
                    End Try
                    ' Separator line that closes each file's section of the log.
                    cInfo &= "--------------------------------------------------------------------" & vbCrLf
                End If

            Next
            ' The log is shown even when every file passed, and the save button is enabled only if
            ' at least one file failed.
            txtInfo.Text = cInfo
            If lSave Then
                GuardarBtn.Enabled = True
            End If
            ' vldArchivoEst writes tmp.xml for each file, so it is deleted once after the whole
            ' loop.
            EliminaTmp(cStartPath & "tmp.xml")
        End If

    End Sub

    ''' <summary>
    ''' Overwrites Log.txt in the application folder, not in the Archivos folder, using the system's
    ''' default ANSI encoding.
    ''' </summary>
    Private Sub GuardarBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GuardarBtn.Click
        Dim objWriter As New System.IO.StreamWriter(cStartPathO & "\Log.txt", False, System.Text.Encoding.Default)
        objWriter.WriteLine(cInfo)
        objWriter.Close()
        GuardarBtn.Enabled = False
    End Sub


    ''' <summary>
    ''' Valida si existe el archivo y si se encuentra bien formado, de acuerdo a la opción que se seleccione
    ''' </summary>
    ''' <param name="file"></param>
    ''' <param name="op"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function vldArchivo(ByVal file As String, ByVal op As Int32) As Boolean
        ' op selects the check. 1 is a public certificate file, 2 is a private key, 3 is an XML
        ' path and 4 only checks that the file exists. Any other op, a missing file, empty text or
        ' a dialog-name string gives False.
        Dim lvldArchivo As Boolean = False
        Dim datos As String = ""
        ' Besides empty text, the names of the three dialogs are refused as paths, because a path
        ' box can hold such a name instead of a real path.
        If file <> "publicKeyDialog" And file <> "privateKeyDialog" And file <> "FileDialog" And file <> "" Then
            If My.Computer.FileSystem.FileExists(file) Then
                datos = My.Computer.FileSystem.ReadAllText(file)
                If op = 1 Then
                    ' For op 1, the text must contain "BEGIN CERTIFICATE". A valid file also sets
                    ' cCertificado and noCert as a side effect. Example: "-----BEGIN
                    ' CERTIFICATE-----\r\nAAAA\r\nBBBB\r\n-----END CERTIFICATE-----\r\n" becomes
                    ' "AAAABBBB".
                    If InStr(datos, "BEGIN CERTIFICATE") > 0 Then
                        lvldArchivo = True
                        ' CR and LF breaks are removed. chkEncabezado compares the Certificado
                        ' attribute with this exact single-line base64 string.
                        cCertificado = datos.Replace(vbCr, "").Replace("-----BEGIN CERTIFICATE-----" & vbLf, "")
                        cCertificado = cCertificado.Replace(vbLf & "-----END CERTIFICATE-----", "")
                        cCertificado = cCertificado.Replace(vbLf, "")
                        ' noCert is cleared before the call because GetNoCer appends to it rather
                        ' than replacing it.
                        noCert = ""
                        GetNoCer(cCertificado)
                    End If

                ElseIf op = 2 Then

                    ' A .key file is accepted on its extension alone. Its contents are only read
                    ' when sellaCadena decodes it with the password.
                    If file.Substring(file.Length - 4).ToUpper() = ".KEY" Then
                        lvldArchivo = True

                    ElseIf file.Substring(file.Length - 4).ToUpper() = ".PEM" Then
                        ' A .pem private key must contain the text "PRIVATE KEY-----".
                        If My.Computer.FileSystem.FileExists(file) Then
                            datos = My.Computer.FileSystem.ReadAllText(file)
                            If InStr(datos, "PRIVATE KEY-----") > 0 Then
                                lvldArchivo = True
                            End If
                        End If
                    End If
                ElseIf op = 3 Then

                    ' Only the extension is checked here. Whether the file is well formed is found
                    ' out later, when docXml.Load throws inside the per-file Try.
                    If file.Substring(file.Length - 4).ToUpper() = ".XML" Then
                        lvldArchivo = True

                    End If
                ElseIf op = 4 Then
                    ' op 4 is used for the schema files, which only need to exist.
                    lvldArchivo = True
                End If
            End If
        End If

        Return lvldArchivo
    End Function

    ''' <summary>
    ''' Obtiene el numero de certificado
    ''' </summary>
    ''' <param name="cer"></param>
    ''' <remarks></remarks>
    Private Sub GetNoCer(ByVal cer As String)
        ' Parses the base64 DER bytes as an X509Certificate2 and keeps the characters at even
        ' positions of the hexadecimal SerialNumber string. Example: serial "3330" keeps the 2nd
        ' and 4th characters, giving "30".
        Dim arrBytesCert() As Byte
        Dim cont As Int32 = 1
        arrBytesCert = Convert.FromBase64String(cer)
        Dim oCertificado As New X509Certificate2(arrBytesCert)
        For Each letra As Char In oCertificado.SerialNumber.ToString()
            If cont Mod 2 = 0 Then
                noCert = noCert & letra
            End If
            cont = cont + 1
        Next
    End Sub

    ''' <summary>
    ''' Validates the current document against the local schema files for its kind and returns True
    ''' only when the read produced no warning or error. A missing schema shows a message box and
    ''' returns False without any validation.
    ''' </summary>
    Private Function vldArchivoEst() As Boolean
        Dim validado As Boolean = False
        Dim xmlread As System.Xml.XmlReader
        Dim myXmlReader As XmlTextReader
        Dim Settings2 As New XmlReaderSettings()
        Dim xmlDoc2 As New System.Xml.XmlDocument()
        Dim Err As Int32 = 0

        nEstruc = 0
        ' The handler must be attached before reading starts, because every schema event goes
        ' through it to nEstruc and cInfo.
        AddHandler Settings2.ValidationEventHandler, AddressOf ValidationCallBack

        ' Validation runs on a copy, so docXml keeps its original namespace URIs for VldInfo and
        ' creaCadena. Schemas.Add registers each XSD under the namespace given as its first
        ' argument, and remplaza renames the document's namespace to that same short name so its
        ' elements are matched to the local files.
        xmlDoc2.LoadXml(remplaza(docXml.OuterXml))

        ' Kinds 1 and 4 need two schema files each, and the other kinds need one. Each missing
        ' file adds one to Err.
        Select Case nPos
            Case 1
                If vldArchivo(cStartPath & "CatalogoCuentas.xsd", 4) Then
                    Settings2.Schemas.Add("CatalogoCuentas", cStartPath & "CatalogoCuentas.xsd")
                Else
                    Err += 1
                End If
                If vldArchivo(cStartPath & "CatalogosParaEsqContE.xsd", 4) Then
                    Settings2.Schemas.Add("CatalogosParaEsqContE", cStartPath & "CatalogosParaEsqContE.xsd")
                Else
                    Err += 1
                End If
            Case 2
                If vldArchivo(cStartPath & "BalanzaComprobacion.xsd", 4) Then
                    Settings2.Schemas.Add("BalanzaComprobacion", cStartPath & "BalanzaComprobacion.xsd")
                Else
                    Err += 1
                End If
            Case 3
                If vldArchivo(cStartPath & "PolizasPeriodo.xsd", 4) Then
                    Settings2.Schemas.Add("PolizasPeriodo", cStartPath & "PolizasPeriodo.xsd")
                Else
                    Err += 1
                End If
            Case 4
                If vldArchivo(cStartPath & "AuxiliarFolios.xsd", 4) Then
                    Settings2.Schemas.Add("AuxiliarFolios", cStartPath & "AuxiliarFolios.xsd")
                Else
                    Err += 1
                End If
                If vldArchivo(cStartPath & "CatalogosParaEsqContE.xsd", 4) Then
                    Settings2.Schemas.Add("CatalogosParaEsqContE", cStartPath & "CatalogosParaEsqContE.xsd")

                Else
                    Err += 1
                End If
            Case 5
                If vldArchivo(cStartPath & "AuxiliarCtas.xsd", 4) Then
                    Settings2.Schemas.Add("AuxiliarCtas", cStartPath & "AuxiliarCtas.xsd")
                Else
                    Err += 1
                End If

        End Select

        ' With any schema missing, validado stays False, so the caller marks the file as failed
        ' but logs nothing about its structure.
        If Err > 0 Then
            MessageBox.Show("No se encuentra uno o más esquemas para realizar la validación")
        Else

            ' The copy is written to tmp.xml and read back from disk through an XmlTextReader.
            ' Each file overwrites the previous copy.
            xmlDoc2.Save(cStartPath & "tmp.xml")
            myXmlReader = New XmlTextReader(cStartPath & "tmp.xml")
            Settings2.ValidationType = ValidationType.Schema
            ' Inline schemas are processed and warnings are reported. Warnings reach the callback
            ' too, so a warning such as an element with no matching schema also makes the file
            ' fail.
            Settings2.ValidationFlags = Settings2.ValidationFlags Or XmlSchemaValidationFlags.ProcessInlineSchema
            Settings2.ValidationFlags = Settings2.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings

            Try
                xmlread = XmlReader.Create(myXmlReader, Settings2)
                ' Reading the whole document is what drives validation. The callback fires for
                ' each problem and the loop body has nothing to do.
                While (xmlread.Read())
                End While
                If nEstruc = 0 Then
                    cInfo &= "* La estructura es correcta" & vbCrLf
                    validado = True
                End If
            Catch ex As Exception
                ' An exception here, for example a schema that cannot be compiled, is shown in a
                ' box instead of the log, and validado stays False.
                MessageBox.Show(ex.Message)
            End Try

            ' Both readers are closed so that tmp.xml is released before the next file overwrites
            ' it or EliminaTmp deletes it.
            myXmlReader.Close()
            xmlread.Close()
        End If
        Return validado
    End Function

    ''' <summary>
    ''' Shared because it only touches Shared fields. Every event counts as a failure, whatever its
    ''' severity, and only the log prefix differs.
    ''' </summary>
    Private Shared Sub ValidationCallBack(ByVal sender As Object, ByVal args As Schema.ValidationEventArgs)
        If (args.Severity = Schema.XmlSeverityType.Warning) Then
            cInfo &= "* Warning: Matching schema not found.  No validation occurred." & args.Message & vbCrLf
            nEstruc += 1
        Else
            cInfo &= "* Validation error: " & args.Message & vbCrLf
            nEstruc += 1
        End If
    End Sub

    ''' <summary>
    ''' Validación de información en el archivo válido
    ''' </summary>
    ''' <remarks></remarks>
    Private Function VldInfo() As Boolean
        ' Runs the header check and then the kind's own check, adding both into nErr. The account
        ' auxiliary (kind 5) gets only the header check, and True is returned only when nErr stays
        ' zero.
        Dim info As Boolean = True
        Dim nErr As Int32 = 0
        Select Case nPos
            Case 1

                ' GetElementsByTagName matches the qualified name, so the prefix must be exactly
                ' "CatalogoCuentas". With any other prefix nodo is empty and chkEncabezado checks
                ' nothing.
                nodo = docXml.GetElementsByTagName("CatalogoCuentas:Catalogo")

                chkEncabezado(nErr)
                ChkCatalogo(nErr)
            Case 2
                nodo = docXml.GetElementsByTagName("BCE:Balanza")
                chkEncabezado(nErr)
                chkBalanza(nErr)
            Case 3
                nodo = docXml.GetElementsByTagName("PLZ:Polizas")
                chkEncabezado(nErr)
                ChkPolizas(nErr)
            Case 4
                nodo = docXml.GetElementsByTagName("RepAux:RepAuxFol")
                chkEncabezado(nErr)
                ChkAuxFol(nErr)
            Case 5
                nodo = docXml.GetElementsByTagName("AuxiliarCtas:AuxiliarCtas")
                chkEncabezado(nErr)
        End Select
        If nErr = 0 Then
            cInfo &= "* La información del archivo es correcta" & vbCrLf
        Else
            info = False
        End If
        Return info
    End Function

    ''' <summary>
    ''' Validación de encabezado (certificad, no certificado, si se tiene el orden y numero de trámite cuando se requiera).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub chkEncabezado(ByRef nError As Int32)
        ' Compares the root's Certificado and noCertificado attributes with the data read from the
        ' public key, and requires NumOrden or NumTramite for some request types in the
        ' auxiliaries. A missing public key only adds a note to the log and does not raise nError.
        Dim nodoTipSol As XmlNodeList
        Dim tipSol As String = ""
        Dim Certificado As String = ""
        Dim numCertificado As String = ""



        'Validación de Archivo de llave pública
        'Validar que el certificado con el que se firmó el archivo sea el que está validando.
        If nodo.Count > 0 Then
            ' The leading space makes the search find an attribute named Certificado and not
            ' noCertificado, because in noCertificado the name is preceded by "o" rather than a
            ' space.
            If InStr(nodo(0).OuterXml, " Certificado") > 0 Then 'nota: si se valida solo " Certificado" el validador se cae.
                If cCertificado <> "" Then
                    Certificado = nodo(0).SelectSingleNode("@" & "Certificado").InnerText
                    ' The comparison is an exact string match against the single-line base64 text,
                    ' so any line break or space inside the attribute counts as a different
                    ' certificate.
                    If Certificado <> cCertificado Then
                        cInfo &= "* El certificado no corresponde al emisor" & vbCrLf
                        nError += 1
                    End If
                Else
                    cInfo &= "* El archivo contiene Certificado pero no se especificó archivo de la llave pública" & vbCrLf
                End If
            Else
            End If

            ' Same pattern as the certificate: the leading space finds the attribute name in the
            ' root's markup before its value is read.
            If InStr(nodo(0).OuterXml, " noCertificado") > 0 Then
                If noCert <> "" Then
                    numCertificado = nodo(0).SelectSingleNode("@" & "noCertificado").InnerText
                    If noCert <> numCertificado Then
                        cInfo &= "* El número de certificado no corresponde al emisor" & vbCrLf
                        nError += 1
                    End If
                Else
                    cInfo &= "* El archivo contiene Número de Certificado pero no se especificó archivo de la llave pública" & vbCrLf
                End If
            Else
            End If

            ' TipoSolicitud must exist on both auxiliaries. If SelectSingleNode finds no
            ' attribute, InnerText throws, and the per-file Catch in ValidarBtn_Click logs it.
            If nPos = 4 Or nPos = 5 Then
                tipSol = nodo(0).SelectSingleNode("@" & "TipoSolicitud").InnerText


                ' AF and FC require NumOrden, and DE and CO require NumTramite. With ?. a missing
                ' attribute yields Nothing, which VB compares as equal to "", so a missing
                ' attribute counts as empty. Any other TipoSolicitud value adds no check.
                Select Case tipSol
                    Case "AF", "FC"
                        If nodo(0).SelectSingleNode("@" & "NumOrden")?.InnerText = "" Then
                            cInfo &= "* El número de orden no debe estar vacío para el tipo de silicitud" & tipSol & vbCrLf
                            nError += 1
                        End If
                    Case "DE", "CO"
                        If nodo(0).SelectSingleNode("@" & "NumTramite")?.InnerText = "" Then
                            cInfo &= "* El número de trámite no debe estar vacío para el tipo de silicitud" & tipSol & vbCrLf
                            nError += 1
                        End If
                End Select
            End If

        End If

    End Sub

    ''' <summary>
    ''' Como y que se valida en balanza?
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub chkBalanza(ByRef nError As Int32)
        ' Adds up Debe and Haber over every BCE:Ctas account, rounding each value to two decimals,
        ' and requires the two totals to be equal. Example: Debe 10.50 and 5.25 against Haber
        ' 15.75 gives 15.75 on both sides and passes.
        Dim nodoTotales As XmlNodeList
        Dim totalDebe As Decimal = 0
        Dim totalHaber As Decimal = 0
        Dim nDebe As Double = 0
        Dim nHaber As Double = 0

        Dim cat1 As String = ""
        Dim cat1241 As String = ""
        nodoTotales = docXml.GetElementsByTagName("BCE:Ctas")

        For Each nodoTotales1 As System.Xml.XmlElement In nodoTotales
            ' An account without a Debe or Haber attribute throws here, and the per-file Catch in
            ' ValidarBtn_Click logs the exception.
            totalDebe += Math.Round(Convert.ToDouble(nodoTotales1.SelectSingleNode("@" & "Debe").InnerText), 2)
            totalHaber += Math.Round(Convert.ToDouble(nodoTotales1.SelectSingleNode("@" & "Haber").InnerText), 2)
        Next

        'Cuadra balanza
        If totalDebe <> totalHaber Then
            cInfo &= "* No cuadran cargos y abonos en la balanza" & vbCrLf
            nError += 1
        End If

    End Sub

    ''' <summary>
    ''' Valida los datos a informar en el catalogo
    ''' </summary>
    ''' <param name="nError"></param>
    ''' <remarks></remarks>
    Private Sub ChkCatalogo(ByRef nError As Int32)
        ' Each account with Nivel above 1 must name a parent in SubCtaDe. The parent's NumCta must
        ' be present in the same file, and the parent's Nivel must be exactly one less than the
        ' account's own.
        Dim cSubCta As String = ""
        Dim nNivel As Int32 = 0
        Dim lEncontro As Boolean = False
        Dim nodoCuentas As XmlNodeList
        Dim nCodAg As Int32 = 0

        nodoCuentas = docXml.GetElementsByTagName("CatalogoCuentas:Ctas")

        For Each nodoCuenta As System.Xml.XmlElement In nodoCuentas
            ' Nivel 1 and below have no parent rule. A non-numeric Nivel throws and is logged by
            ' the per-file Catch.
            nNivel = Convert.ToInt16(nodoCuenta.SelectSingleNode("@" & "Nivel").InnerText)
            If nNivel > 1 Then
                ' A missing SubCtaDe gives Nothing through ?., and VB compares Nothing as equal to
                ' "", so missing and empty are reported the same way.
                If nodoCuenta.SelectSingleNode("@" & "SubCtaDe")?.InnerText = "" Then
                    cInfo &= "* Sebe informar la subcuenta de la cuenta " & nodoCuenta.SelectSingleNode("@" & "NumCta").InnerText & vbCrLf
                    nError += 1
                Else
                    cSubCta = nodoCuenta.SelectSingleNode("@" & "SubCtaDe").InnerText
                    nCodAg = Math.Truncate(Convert.ToDouble(nodoCuenta.SelectSingleNode("@" & "CodAgrup").InnerText))
                    lEncontro = False
                    ' Linear search over all accounts. Exit For stops at the first NumCta that
                    ' matches, so with duplicate account numbers only the first is checked.
                    ' Example: 102.01 at Nivel 2 with SubCtaDe 102 passes when 102 is at Nivel 1,
                    ' because 1 + 1 = 2.
                    For Each nodoCuenta1 As System.Xml.XmlElement In nodoCuentas
                        If nodoCuenta1.SelectSingleNode("@" & "NumCta").InnerText = cSubCta Then
                            If Convert.ToInt16(nodoCuenta1.SelectSingleNode("@" & "Nivel").InnerText) + 1 <> nNivel Then
                                cInfo &= "* El nivel indicado para la cuenta " & nodoCuenta.SelectSingleNode("@" & "NumCta").InnerText & " no corresponde" & vbCrLf
                                nError += 1
                            End If
                            lEncontro = True
                            Exit For
                        End If
                    Next
                    If Not lEncontro Then
                        cInfo &= "* La Cuenta superior " & cSubCta & " utilizada en la cuenta " & nodoCuenta.SelectSingleNode("@" & "NumCta").InnerText & " no existe en el archivo" & vbCrLf
                        nError += 1
                    Else

                    End If

                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Checks each Poliza on its own. Every Transaccion must have a nonzero Debe or Haber and an
    ''' exchange rate when its currency is not MXN, and the voucher's Debe and Haber totals must
    ''' match.
    ''' </summary>
    Private Sub ChkPolizas(ByRef nError As Int32)
        Dim totalDebe As Double = 0
        Dim nDebe As Double = 0
        Dim nHaber As Double = 0
        Dim totalHaber As Double = 0
        Dim nodoPolizas As XmlNodeList = docXml.GetElementsByTagName("PLZ:Poliza")
        Dim nodoTransaccion As XmlNodeList
        ' The totals are reset for each Poliza, so one voucher's difference never carries into the
        ' next.
        For Each nodoTotales1 As System.Xml.XmlElement In nodoPolizas
            nDebe = 0
            nHaber = 0
            totalDebe = 0
            totalHaber = 0
            nodoTransaccion = nodoTotales1.GetElementsByTagName("PLZ:Transaccion")
            For Each nodoTrans As System.Xml.XmlElement In nodoTransaccion
                ' The attribute text is converted implicitly from String to Double, so a missing
                ' attribute or non-numeric text throws and is logged by the per-file Catch.
                nDebe = nodoTrans.SelectSingleNode("@" & "Debe").InnerText
                nHaber = nodoTrans.SelectSingleNode("@" & "Haber").InnerText

                ' A line with both amounts at zero is reported and left out of the totals.
                ' Example: Debe 0 and Haber 0 adds an error, while Debe 100 and Haber 0 adds 100
                ' to totalDebe.
                If nDebe = 0 And nHaber = 0 Then
                    cInfo &= "* La información de Haber y Debe no pueden estar en 0 ambos para la cuenta  " & nodoTrans.SelectSingleNode("@" & "NumCta").InnerText & vbCrLf
                    nError += 1
                Else
                    totalDebe += nDebe
                    totalHaber += nHaber
                End If
                ' True selects the PLZ voucher and payment element names inside TipCambio.
                If Not TipCambio(nodoTrans, True) Then
                    cInfo &= "* De debe informar el tipo de cambio para la cuenta  " & nodoTrans.SelectSingleNode("@" & "NumCta").InnerText & vbCrLf
                    nError += 1
                End If
            Next
            ' Each Poliza must balance: its summed Debe and Haber are compared rounded to cents,
            ' because Double sums of cent amounts are not exact.
            If Math.Round(totalDebe, 2) <> Math.Round(totalHaber, 2) Then
                cInfo &= "* La información de la póliza " & nodoTotales1.SelectSingleNode("@" & "NumUnIdenPol").InnerText & " es incorrecta." & vbCrLf
                nError += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' For each folio detail, checks only the exchange rate of its voucher elements. This kind has
    ''' no balance check.
    ''' </summary>
    Private Sub ChkAuxFol(ByRef nError As Int32)
        Dim nodoAuxFol As XmlNodeList = docXml.GetElementsByTagName("RepAux:DetAuxFol")
        Dim nodoTransaccion As XmlNodeList
        For Each nodoTotales1 As System.Xml.XmlElement In nodoAuxFol
            If Not TipCambio(nodoTotales1, False) Then
                cInfo &= "* De debe informar el tipo de cambio para la póliza  " & nodoTotales1.SelectSingleNode("@" & "NumUnIdenPol").InnerText & vbCrLf
                nError += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False when a voucher or payment element has a Moneda other than MXN but no TipCamb
    ''' in its markup. A missing Moneda counts as MXN. Only the first element of each kind is
    ''' examined.
    ''' </summary>
    Private Function TipCambio(ByVal nodo As System.Xml.XmlElement, ByVal lPoliza As Boolean) As Boolean
        ' nFin is the last index of the array being used: 5 for the six PLZ names and 2 for the
        ' three RepAux names.
        Dim tCambio As Boolean = True
        Dim nFin As Int32 = 0
        Dim cElemento As String = ""
        Dim nodoTipoMoneda As XmlNodeList
        Dim aElementos As String()
        Dim aElementosAF As String()
        Dim i As Int32
        aElementosAF = {"PLZ:CompNal", "PLZ:CompNalOtr", "PLZ:CompExt", "PLZ:Cheque", "PLZ:Transferencia", "PLZ:OtrMetodoPago"}
        aElementos = {"RepAux:ComprNal", "RepAux:ComprExt", "RepAux:ComprNalOtr"}

        If lPoliza Then
            nFin = 5
        Else
            nFin = 2
        End If

        ' Element kinds are checked in array order, and the first failure ends the loop with
        ' False.
        For i = 0 To nFin
            If lPoliza Then
                cElemento = aElementosAF(i)
            Else
                cElemento = aElementos(i)
            End If
            nodoTipoMoneda = nodo.GetElementsByTagName(cElemento)
            If nodoTipoMoneda.Count > 0 Then
                ' If(x, "MXN") turns a missing Moneda into "MXN", so an element without Moneda
                ' never needs TipCamb.
                If If(nodoTipoMoneda(0).SelectSingleNode("@" & "Moneda")?.InnerText, "MXN") <> "MXN" Then
                    ' The search covers the whole element markup, child elements included, so
                    ' "TipCamb" anywhere inside satisfies it. Example: Moneda="USD" with no
                    ' TipCamb gives False, and Moneda="" gives False even when TipCamb is present.
                    If InStr(nodoTipoMoneda(0).OuterXml, "TipCamb") = 0 Then
                        tCambio = False
                        Exit For
                    ElseIf nodoTipoMoneda(0).SelectSingleNode("@" & "Moneda").InnerText = "" Then
                        tCambio = False
                        Exit For
                    End If

                End If
            End If
        Next

        Return tCambio
    End Function


    Private Sub chkBalanza(ByRef isVal As Boolean, ByRef nError As Int32)
    End Sub

    ''' <summary>
    ''' Builds the expected seal only when a private key path is given, then compares it with the
    ''' root's Sello attribute. True is returned only when the two strings are equal, so a file
    ''' without Sello, or a run without a usable key, returns False.
    ''' </summary>
    Private Function ComparaSello() As Boolean
        Dim Sellado As Boolean = False
        Dim cSello As String = ""

        'Validación de sellado

        If Me.PrivateKeyBox.Text <> "" Then
            ' sellaCadena goes through creaCadena, which sets nodo again to the same root tag.
            ' nodo(0) below therefore still refers to the root element.
            sellaCadena(cSello)
        End If

        ' The leading space matches an attribute named Sello in the root's markup.
        If InStr(nodo(0).OuterXml, " Sello") > 0 Then
            ' An empty cSello is what triggers the note about the missing private key.
            If cSello <> "" Then
                If nodo(0).SelectSingleNode("@" & "Sello").InnerText <> cSello Then
                    cInfo &= "* El sello no es correcto" & vbCrLf
                    Sellado = False
                Else
                    cInfo &= "* El sello es correcto" & vbCrLf
                    Sellado = True
                End If
            Else
                cInfo &= "* El archivo contiene sello pero no se especificó archivo de la llave privada" & vbCrLf
            End If
        End If
        Return Sellado
    End Function


    ''' <summary>
    ''' Crea cadena original y tomando como base el archivo con el que se valida, crea el sello con la llave privada. El archivo se crea temportalmente.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub sellaCadena(ByRef cSello As String)
        ' The chain starts with "|". Each field then adds its own "|" before its value, and every
        ' body method ends with "||". Example: Version 1.1 and RFC X give "||1.1|X" followed by
        ' the body and a closing "||".
        Dim cCadena As String = "|"
        Dim cSelloTmp As String
        Dim signedBytes() As Byte
        Dim sha1Obj As System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim Secure As SecureString = New SecureString()

        'Crear cadena original

        creaCadena(cCadena)

        ' The key file's extension picks the signing path: in-process for .key, or the external
        ' openssl tool for .pem.
        If PrivateKeyBox.Text.Substring(PrivateKeyBox.Text.Length - 4).ToUpper() = ".KEY" Then
            'Generar clave privada con PKCS Asi: 
            Secure.Clear()

            ' The password from Clave is copied into the SecureString one character at a time, for
            ' the key decoder.
            For Each letra As Char In Clave.Text
                Secure.AppendChar(letra)
            Next

            'Leer archivo llave privada
            Dim keybuff As Byte() = System.IO.File.ReadAllBytes(PrivateKeyBox.Text)
            ' opensslkey.DecodeEncryptedPrivateKeyInfo is given the raw key bytes and the
            ' password, and returns the RSA provider used for signing.
            Dim csp As System.Security.Cryptography.RSACryptoServiceProvider = opensslkey.DecodeEncryptedPrivateKeyInfo(keybuff, Secure)

            ''Generar sellado
            sha1Obj = New SHA1CryptoServiceProvider
            ' The UTF-8 bytes of the chain are signed with SHA-1 and the signature is
            ' base64-encoded. A failure logs a message and leaves cSello empty.
            Try
                signedBytes = csp.SignData(System.Text.Encoding.UTF8.GetBytes(cCadena), sha1Obj)
                cSello = Convert.ToBase64String(signedBytes)
            Catch
                cInfo &= "*No se ha podido crear el sello" & vbCrLf
            End Try

        ElseIf PrivateKeyBox.Text.Substring(PrivateKeyBox.Text.Length - 4).ToUpper = ".PEM" Then
            'Generar archivo "temporal" con la cadena
            CadenaTxt(cStartPath & "CadenaTmp.txt", cCadena)
            ' Builds the openssl command lines with every path in quotes, so paths that contain
            ' spaces survive. The first command signs CadenaTmp.txt with a SHA-1 digest into the
            ' binary CadenaTmp.bin.
            Dim cCom As String = ""
            cCom = """" & cStartPath & "openssl"" dgst -sha1 -out """ & cStartPath & "CadenaTmp.bin"" -sign """ & PrivateKeyBox.Text & """ """ & cStartPath & "CadenaTmp.txt"""
            Dim cResult As Int32

            'Validar que exista la aplicación openssl.exe
            If System.IO.File.Exists(cStartPath & "openssl.exe") And System.IO.File.Exists(cStartPath & "libeay32.dll") And System.IO.File.Exists(cStartPath & "libssl32.dll") Then
                ' Shell with Wait True and timeout -1 blocks until openssl exits, so CadenaTmp.bin
                ' exists before the next command reads it.
                cResult = Shell(cCom, AppWinStyle.MinimizedFocus, True, -1)
                'Crear sello en base 64 y guardarlo en un archivo
                cCom = """" & cStartPath & "openssl"" enc -in """ & cStartPath & "CadenaTmp.bin"" -a -A -out """ & cStartPath & "SelloTmp.txt"""
                ' enc with -a and -A writes the signature as base64 on a single line, which
                ' LeeSello reads into cSello.
                cResult = Shell(cCom, AppWinStyle.MinimizedFocus, True, -1)

                'Leer archivo de sello y poner en una variable
                LeeSello(cStartPath & "SelloTmp.txt", cSello)
                'Eliminar archivos tmp
                EliminaTmp(cStartPath & "CadenaTmp.bin")
                ' The chain file is deleted after use, because CadenaTxt writes only when the file
                ' does not already exist.
                EliminaTmp(cStartPath & "CadenaTmp.txt")
                EliminaTmp(cStartPath & "SelloTmp.txt")
            Else
                cInfo &= "*Deben existir los siguientes archivos: openssl.exe, libeay32.dll y libssl32.dll en la carpeta Archivos" & vbCrLf
            End If

        End If
    End Sub

    ''' <summary>
    ''' Crea la cadena con la configuración del SAT
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub creaCadena(ByRef cCadena As String)
        ' Header attribute lists for each kind. The array order fixes the field order in the
        ' chain, and an attribute that is absent or empty is left out entirely, not written as an
        ' empty field.
        Dim aDatosEncabCat As String() = {"@Version", "@RFC", "@Mes", "@Anio"}
        Dim aDatosEncabBa As String() = {"@Version", "@RFC", "@Mes", "@Anio", "@TipoEnvio", "@FechaModBal"}
        Dim aDatosEncabPo As String() = {"@Version", "@RFC", "@Mes", "@Anio", "@TipoSolicitud", "@NumOrden", "@NumTramite"}
        Dim aDatosEncabAF As String() = {"@Version", "@RFC", "@Mes", "@Anio", "@TipoSolicitud", "@NumOrden", "@NumTramite"}
        Dim aDatosEncabAC As String() = {"@Version", "@RFC", "@Mes", "@Anio", "@TipoSolicitud", "@NumOrden", "@NumTramite"}
        ' The root tag is looked up again so the header fields come from nodo(0). The kind's body
        ' method then appends its fields and the closing "||".
        Select Case nPos
            Case 1
                nodo = docXml.GetElementsByTagName("CatalogoCuentas:Catalogo")
                ' Count - 1 is passed as the last index, so getDatos covers every name in the
                ' array.
                getDatos(nodo(0), 0, aDatosEncabCat.Count - 1, aDatosEncabCat, cCadena)
                CadenaCatalogo(cCadena)
            Case 2
                nodo = docXml.GetElementsByTagName("BCE:Balanza")
                getDatos(nodo(0), 0, aDatosEncabBa.Count - 1, aDatosEncabBa, cCadena)
                CadenaBalanza(cCadena)
            Case 3
                nodo = docXml.GetElementsByTagName("PLZ:Polizas")
                getDatos(nodo(0), 0, aDatosEncabPo.Count - 1, aDatosEncabPo, cCadena)
                CadenaPolizas(cCadena)
            Case 4
                nodo = docXml.GetElementsByTagName("RepAux:RepAuxFol")
                getDatos(nodo(0), 0, aDatosEncabAF.Count - 1, aDatosEncabAF, cCadena)
                CadenaAuxFol(cCadena)
            Case 5
                nodo = docXml.GetElementsByTagName("AuxiliarCtas:AuxiliarCtas")
                getDatos(nodo(0), 0, aDatosEncabAC.Count - 1, aDatosEncabAC, cCadena)
                CadenaAuxCtas(cCadena)

        End Select

    End Sub

    Private Sub CadenaCatalogo(ByRef cCadena As String)
        ' Each account adds its six attributes in this order, following the accounts' document
        ' order.
        Dim aDatosCat As String() = {"@CodAgrup", "@NumCta", "@Desc", "@SubCtaDe", "@Nivel", "@Natur"}
        Dim nodoCta As XmlNodeList
        nodoCta = docXml.GetElementsByTagName("CatalogoCuentas:Ctas")
        For Each nodo1 As System.Xml.XmlElement In nodoCta
            getDatos(nodo1, 0, aDatosCat.Count - 1, aDatosCat, cCadena)
        Next
        cCadena += "||"
        cCadena = cCadena
    End Sub

    Private Sub CadenaBalanza(ByRef cCadena As String)
        Dim aDatosBa As String() = {"@NumCta", "@SaldoIni", "@Debe", "@Haber", "@SaldoFin"}
        Dim nodoCta As XmlNodeList
        nodoCta = docXml.GetElementsByTagName("BCE:Ctas")
        For Each nodo1 As System.Xml.XmlElement In nodoCta
            getDatos(nodo1, 0, aDatosBa.Count - 1, aDatosBa, cCadena)
        Next
        cCadena += "||"
        cCadena = cCadena
    End Sub

    Private Sub CadenaPolizas(ByRef cCadena As String)
        ' For each Poliza: its own three attributes, then for each Transaccion its four
        ' attributes, then the listed attributes of every voucher and payment element in the fixed
        ' table order.
        Dim aDatosPol As String() = {"@NumUnIdenPol", "@Fecha", "@Concepto"}
        Dim aDatosTra As String() = {"@NumCta", "@Concepto", "@Debe", "@Haber"}
        Dim aDatosPolT As String(,) = {{"PLZ:CompNal", "@UUID_CFDI", "", "", "", "", "", "", "", "", "", "", ""},
                                        {"PLZ:CompNalOtr", "@CFD_CBB_Serie", "@CFD_CBB_NumFol", "", "", "", "", "", "", "", "", "", ""},
                                        {"PLZ:CompExt", "@NumFactExt", "", "", "", "", "", "", "", "", "", "", ""},
                                        {"PLZ:Cheque", "@Num", "@BanEmisNal", "@BanEmisExt", "@CtaOri", "@Fecha", "@Benef", "@RFC", "@Monto", "@Moneda", "@TipCamb", "", ""},
                                        {"PLZ:Transferencia", "@CtaOri", "@BancoOriNal", "@BancoOriExt", "@CtaDest", "@BancoDestNal", "@BancoDesExt", "@Fecha", "@Benef", "@RFC", "@Monto", "@Moneda", "@TipCamb"},
                                        {"PLZ:OtrMetodoPago", "@MetPagoPol", "@Fecha", "@Benef", "@RFC", "@Monto", "@Moneda", "@TipCamb", "", "", "", "", ""}}
        Dim nLenPolT As Int32 = 6
        ' The number of attribute columns used in each row of aDatosPolT. Example: row 3 (Cheque)
        ' uses columns 1 to 10, from Num to TipCamb, and the empty columns past that count are
        ' never read.
        Dim aDiferentes() As Int32 = {1, 2, 1, 10, 12, 7}
        Dim nodoPoliza As XmlNodeList
        Dim nodoTransac As XmlNodeList
        Dim nodoPolizas1 As XmlNodeList
        Dim nodoTransac1 As System.Xml.XmlElement

        nodoPoliza = docXml.GetElementsByTagName("PLZ:Poliza")

        For Each nodo1 As System.Xml.XmlElement In nodoPoliza
            getDatos(nodo1, 0, aDatosPol.Count - 1, aDatosPol, cCadena)
            nodoTransac = nodo1.GetElementsByTagName("PLZ:Transaccion")

            For Each nodo2 As System.Xml.XmlElement In nodoTransac
                getDatos(nodo2, 0, aDatosTra.Count - 1, aDatosTra, cCadena)
                ' Element kinds are emitted in table order, not document order. A Cheque that
                ' comes before a CompNal in the file still contributes after the CompNal.
                For i As Int32 = 0 To nLenPolT - 1
                    nodoPolizas1 = nodo2.GetElementsByTagName(aDatosPolT(i, 0))
                    For Each nodox As System.Xml.XmlElement In nodoPolizas1

                        For j As Int32 = 1 To aDiferentes(i)
                            ' Substring(1) drops the "@", so the test looks for the bare attribute
                            ' name in the element markup and skips absent optional attributes.
                            If InStr(nodox.OuterXml, aDatosPolT(i, j).Substring(1)) > 0 Then
                                If nodox.SelectSingleNode(aDatosPolT(i, j)).InnerText <> "" Then
                                    cCadena += "|" & cHtml(nodox.SelectSingleNode(aDatosPolT(i, j)).InnerText)
                                End If
                            End If
                        Next
                    Next
                Next
            Next

        Next
        cCadena += "||"
        cCadena = cCadena
    End Sub

    ''' <summary>
    ''' Crea la cadena a sellar para auxiliar de folios
    ''' </summary>
    ''' <param name="cCadena">Cadena con que se crea el sello</param>
    ''' <remarks></remarks>
    Private Sub CadenaAuxFol(ByRef cCadena As String)
        ' For each folio detail: NumUnIdenPol and Fecha, then the attributes of its ComprNal,
        ' ComprNalOtr and ComprExt elements, in that kind order.
        Dim aDatosAF As String() = {"@NumUnIdenPol", "@Fecha"}
        Dim aDatosDetC As String(,) = {{"RepAux:ComprNal", "@UUID_CFDI", "@RFC", "@MetPagoAux", "@MontoTotal", "@Moneda", "@TipCamb", ""},
                                        {"RepAux:ComprNalOtr", "@CFD_CBB_Serie", "@CFD_CBB_NumFol", "@RFC", "@MetPagoAux", "@MontoTotal", "@Moneda", "@TipCamb"},
                                        {"RepAux:ComprExt", "@NumFactExt", "@MetPagoAux", "@MontoTotal", "@Moneda", "@TipCamb", "", ""}}
        Dim nLenC As Int32 = 3
        ' The number of attribute columns used in each row of aDatosDetC. Example: ComprNalOtr
        ' uses 7, from CFD_CBB_Serie to TipCamb.
        Dim aDiferentes() As Int32 = {6, 7, 5}
        Dim nodoAuxFol As XmlNodeList
        Dim nodoComp As XmlNodeList
        Dim nodoAuxFol1 As System.Xml.XmlElement
        Dim nodoComp1 As System.Xml.XmlElement

        nodoAuxFol = docXml.GetElementsByTagName("RepAux:DetAuxFol")

        ' GetElementsByTagName on the detail element returns its descendants only, so each voucher
        ' is emitted under its own detail.
        For Each nodo1 As System.Xml.XmlElement In nodoAuxFol
            getDatos(nodo1, 0, aDatosAF.Count - 1, aDatosAF, cCadena)

            For i As Int32 = 0 To nLenC - 1
                nodoComp = nodo1.GetElementsByTagName(aDatosDetC(i, 0))
                For Each nodox As System.Xml.XmlElement In nodoComp

                    For j As Int32 = 1 To aDiferentes(i)
                        If InStr(nodox.OuterXml, aDatosDetC(i, j).Substring(1)) > 0 Then
                            If nodox.SelectSingleNode(aDatosDetC(i, j)).InnerText <> "" Then
                                cCadena += "|" & cHtml(nodox.SelectSingleNode(aDatosDetC(i, j)).InnerText)
                            End If
                        End If
                    Next
                Next
            Next

        Next
        cCadena += "||"
        cCadena = cCadena
    End Sub

    Private Sub CadenaAuxCtas(ByRef cCadena As String)
        ' For each Cuenta, its four attributes are followed by the four attributes of each of its
        ' DetalleAux children.
        Dim aDatosCta As String() = {"@NumCta", "@DesCta", "@SaldoIni", "@SaldoFin"}
        Dim aDatosDet As String() = {"@Fecha", "@NumUnIdenPol", "@Debe", "@Haber"}
        Dim nodoCtas As XmlNodeList
        Dim nodoDet As XmlNodeList
        Dim nodoCuenta As System.Xml.XmlElement
        Dim nodoDetalleAux As System.Xml.XmlElement

        nodoCtas = docXml.GetElementsByTagName("AuxiliarCtas:Cuenta")

        For Each nodoCuenta In nodoCtas
            getDatos(nodoCuenta, 0, aDatosCta.Count - 1, aDatosCta, cCadena)
            nodoDet = nodoCuenta.GetElementsByTagName("AuxiliarCtas:DetalleAux")
            For Each nodoDetalleAux In nodoDet
                getDatos(nodoDetalleAux, 0, aDatosDet.Count - 1, aDatosDet, cCadena)
            Next
        Next
        cCadena += "||"
        cCadena = cCadena
    End Sub

    ''' <summary>
    ''' Obtiene los datos para sellar la cadena
    ''' </summary>
    ''' <param name="nodo">Nodo que será utilizado para buscar elementos.</param>
    ''' <param name="nInicio">Posición del array con que se inicia la búsqueda de elementos</param>
    ''' <param name="nHasta">Posición del array en que se detiene la búsqueda de elementos</param>
    ''' <param name="aDatos">Arreglo con los datos utilizados para sellar la cadena.</param>
    ''' <param name="cCadena">Cadena con que se crea el sello</param>
    ''' <remarks></remarks>
    Private Sub getDatos(ByVal nodo As System.Xml.XmlElement, ByVal nInicio As Int32, ByVal nHasta As Int32, ByVal aDatos As String(), ByRef cCadena As String)
        ' For each name between nInicio and nHasta, checks that the name appears in the element's
        ' markup, then appends "|" and the value passed through cHtml. Empty values are skipped.
        ' Example: Version="1.1" RFC="" Mes="01" adds "|1.1|01".
        For i As Int32 = nInicio To nHasta
            If InStr(nodo.OuterXml, aDatos(i).Substring(1)) > 0 Then
                If nodo.SelectSingleNode(aDatos(i)).InnerText <> "" Then
                    cCadena += "|" & cHtml(nodo.SelectSingleNode(aDatos(i)).InnerText)
                End If
            End If
        Next
    End Sub
    Private Function cHtml(ByVal cCadena As String) As String
        ' Room for up to 501 replacement pairs. GetChars fills rows from 0 and returns how many it
        ' stored in count.
        Dim aConvierte(500, 2) As String
        Dim count As Int32 = 0
        ' chars.txt is read again on every call. With no file, count stays 0 and the text is
        ' returned unchanged.
        GetChars(aConvierte, count)
        If count <> 0 Then
            For i As Int32 = 0 To count - 1
                ' The pairs are applied one after another in file order, so a later pair also acts
                ' on text produced by an earlier one.
                cCadena = cCadena.Replace(aConvierte(i, 0), aConvierte(i, 1))
            Next
        End If
        Return cCadena
    End Function

    Public Sub GetChars(ByRef cArray(,) As String, ByRef count As Int32)
        ' Reads replacement pairs, one per line, with the search text and its replacement
        ' separated by a single space.
        Dim objReader As System.IO.StreamReader
        Dim cConv As String = ""
        Dim vHasta As Boolean = False
        If My.Computer.FileSystem.FileExists(cStartPath & "chars.txt") Then
            objReader = New StreamReader(cStartPath & "chars.txt")
            While Not vHasta

                cConv = objReader.ReadLine
                ' VB compares an empty string as equal to Nothing, so reading stops at the first
                ' blank line as well as at end of file.
                If cConv <> Nothing Then
                    Dim words As String() = cConv.Split(New Char() {" "c})
                    ' A line whose first or second word is empty is skipped. Example: "a  b" with
                    ' two spaces splits into "a", "" and "b", so it is dropped.
                    If words(0) <> "" And words(0) <> Nothing And words(1) <> "" And words(1) <> Nothing Then
                        cArray(count, 0) = words(0)
                        cArray(count, 1) = words(1)
                        count += 1
                    End If
                Else
                    vHasta = True
                End If
            End While
            objReader.Close()
        End If
    End Sub


    Public Function remplaza(ByVal cXml As String) As String
        ' Rewrites the current kind's schema namespace URI and schema location to the short names
        ' under which vldArchivoEst registers the local XSD files. For kinds 1, 4 and 5 the .xsd
        ' location is replaced first, because it begins with the namespace text.
        Dim cResultOp As String = ""
        Select Case nPos
            Case 1
                cResultOp = cXml.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/CatalogoCuentas/CatalogoCuentas_1_1.xsd", "CatalogoCuentas.xsd")
                cResultOp = cResultOp.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/CatalogoCuentas", "CatalogoCuentas")
            Case 2
                cResultOp = cXml.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/BalanzaComprobacion", "BalanzaComprobacion")
                cResultOp = cResultOp.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/BalanzaComprobacion/BalanzaComprobacion_1_1.xsd", "BalanzaComprobacion.xsd")
            Case 3
                cResultOp = cXml.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/PolizasPeriodo", "PolizasPeriodo")
                cResultOp = cResultOp.Replace("http://www.sat.gob.mx/esquemas/contabilidade/1_1/PolizasPeriodo/PolizasPeriodo_1_1.xsd", "PolizasPeriodo.xsd")
            Case 4
                cResultOp = cXml.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/AuxiliarFolios/AuxiliarFolios_1_2.xsd", "AuxiliarFolios.xsd")
                cResultOp = cResultOp.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/AuxiliarFolios", "AuxiliarFolios")
            Case 5
                cResultOp = cXml.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/AuxiliarCtas/AuxiliarCtas_1_1.xsd", "AuxiliarCtas.xsd")
                cResultOp = cResultOp.Replace("http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/AuxiliarCtas", "AuxiliarCtas")
        End Select
        Return cResultOp
    End Function

    ''' <summary>
    ''' Deletes only when the file exists, so a missing temporary file is not an error.
    ''' </summary>
    Private Sub EliminaTmp(ByVal cFile As String)
        If System.IO.File.Exists(cFile) Then
            My.Computer.FileSystem.DeleteFile(cFile)
        End If
    End Sub

    Private Sub vldInfArc(ByRef msg As String, ByRef Err As Int32)
        ' Counts the checked boxes, including those whose path fails the checks. A run with no box
        ' checked is refused at the end.
        Dim selec As Int32 = 0

        ' An empty public key clears the certificate data, so chkEncabezado only adds notes. A
        ' valid key has its data set by vldArchivo, and an invalid one is cleared and its box
        ' emptied so the next run starts without it.
        If PublicKeyBox.Text = "" Then

            cCertificado = ""
            noCert = ""
        ElseIf Not vldArchivo(PublicKeyBox.Text, 1) Then
            cCertificado = ""
            noCert = ""
            msg &= "Archivo de la llave pública invalido " & vbCrLf
            PublicKeyBox.Text = ""
            Err += 1
        End If


        ' An empty private key is allowed, and the seal is then not computed.
        If PrivateKeyBox.Text = "" Then
        ElseIf Not vldArchivo(PrivateKeyBox.Text, 2) Then
            msg &= "Archivo de la llave privada invalido " & vbCrLf
            PrivateKeyBox.Text = ""
            Err += 1
        ElseIf PrivateKeyBox.Text.Substring(PrivateKeyBox.Text.Length - 4).ToUpper() = ".KEY" Then
            ' A .key file is encrypted, so the password in Clave is required before the run can
            ' start.
            If Clave.Text = "" Then
                msg &= "Se debe informar la clave de la llave privada " & vbCrLf
                Err += 1
            End If
        End If
        ''Validación de Catálogo de Cuentas
        If ChkCt.Checked Then
            ' A checked box needs a path ending in .xml. Only then is its slot filled, and an
            ' unchecked box empties its slot so it is skipped in the loop.
            If FileCt.Text = "" Then
                msg &= "Se debe informar el archivo de Catálogo de Cuentas" & vbCrLf
                Err += 1
            ElseIf Not vldArchivo(FileCt.Text, 3) Then
                msg &= "El archivo informado para Catálogo de Cuentas no es valido" & vbCrLf
                Err += 1
            Else
                aFiles(0) = FileCt.Text
            End If
            selec += 1
        Else

            aFiles(0) = ""
        End If
        ''Validación de Balanza
        If ChkBn.Checked Then
            If FileBn.Text = "" Then
                msg &= "Se debe informar el archivo de Balanza" & vbCrLf
                Err += 1
            ElseIf Not vldArchivo(FileBn.Text, 3) Then
                msg &= "El archivo informado para Balanza no es valido" & vbCrLf
                Err += 1
            Else
                aFiles(1) = FileBn.Text
            End If
            selec += 1
        Else

            aFiles(1) = ""
        End If
        ''Validación de Pólizas
        If ChkPl.Checked Then
            If FilePl.Text = "" Then
                msg &= "Se debe informar el archivo de Pólizas" & vbCrLf
                Err += 1
            ElseIf Not vldArchivo(FilePl.Text, 3) Then
                msg &= "El archivo informado para Pólizas no es valido" & vbCrLf
                Err += 1
            Else
                aFiles(2) = FilePl.Text
            End If
            selec += 1
        Else

            aFiles(2) = ""
        End If
        ''Validación de Auxiliar de Folios Fiscales
        If ChkAuxF.Checked Then
            If FileAF.Text = "" Then
                msg &= "Se debe informar el archivo de Auxiliar de Folios Fiscales" & vbCrLf
                Err += 1
            ElseIf Not vldArchivo(FileAF.Text, 3) Then
                msg &= "El archivo informado para Auxiliar de Folios Fiscales no es valido" & vbCrLf
                Err += 1
            Else
                aFiles(3) = FileAF.Text
            End If
            selec += 1
        Else

            aFiles(3) = ""
        End If

        '' Validación de Auxiliar de Cuentas y Subcuentas
        If ChkAuxC.Checked Then
            If FileAC.Text = "" Then
                msg &= "Se debe informar el archivo de Auxiliar de Cuentas y Subcuentas" & vbCrLf
                Err += 1
            ElseIf Not vldArchivo(FileAC.Text, 3) Then
                msg &= "El archivo informado para Auxiliar de Cuentas y Subcuentas no es valido" & vbCrLf
                Err += 1
            Else
                aFiles(4) = FileAC.Text
            End If
            selec += 1
        Else

            aFiles(4) = ""
        End If
        ' At least one box must be checked.
        If selec = 0 Then
            msg &= "Se debe seleccionar al menos un archivo a validar" & vbCrLf
            Err += 1
        End If

    End Sub


    Private Sub LeeSello(ByVal cFile As String, ByRef cSello As String)
        ' Concatenates every line of the file with no separators and appends the result to cSello.
        ' If the file is missing, cSello keeps its value.
        Dim myFileNumber As Int32
        If System.IO.File.Exists(cFile) Then
            myFileNumber = FreeFile()
            FileOpen(myFileNumber, cFile, OpenMode.Input)
            Do While Not EOF(myFileNumber)
                ' Line breaks are dropped, so the seal stays a single base64 string, matching the
                ' one-line output of enc -A.
                cSello &= LineInput(myFileNumber)
            Loop
            FileClose(myFileNumber)
        End If
    End Sub

    Private Sub CadenaTxt(ByVal cFile As String, ByVal cCadena As String)

        ' Writes the chain only when the file does not already exist. sellaCadena deletes it after
        ' each use, so every run starts from a fresh file.
        If Not System.IO.File.Exists(cFile) Then
            Dim fs As FileStream = System.IO.File.Create(cFile)
            ' GetBytes emits no byte-order mark, so the file holds the same UTF-8 bytes that the
            ' .key path signs in-process.
            Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(cCadena)
            fs.Write(info, 0, info.Length)
            fs.Close()
        End If
    End Sub

    Private Sub PictureBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.DoubleClick
        ' Builds the About text line by line and shows it with the running
        ' Application.ProductVersion.
        Dim acercade As String = ""
        acercade &= "VALRELIN México 2015" & vbCrLf
        acercade &= vbCrLf
        acercade &= "Versión " & Application.ProductVersion
        acercade &= vbCrLf
        acercade &= vbCrLf
        acercade &= "Validador de Archivos XML de Contabilidad Electrónica" & vbCrLf
        acercade &= "De acuerdo a los estandares internacionales XML y en cumplimiento a los esquemas definidos por el SAT" & vbCrLf
        acercade &= vbCrLf
        acercade &= "   Permite la validación de: " & vbCrLf
        acercade &= "   - Esquemas" & vbCrLf
        acercade &= "   - Información en los archivos" & vbCrLf
        acercade &= "   - Certificado y número de certificado" & vbCrLf
        acercade &= "   - Sello digital en base a la definición establecida por el SAT" & vbCrLf
        acercade &= vbCrLf
        acercade &= vbCrLf
        acercade &= "Desarrollado por el área de Mantenimiento de Mercado Internacional HUB México, Querétaro."


        MessageBox.Show(acercade, "Acerca de", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
End Class
