' Runs Form1 as the program builds it: the test ticks the kinds, fills the boxes, presses Validar
' and reads the Información box. The key, the certificate and the files are made here with openssl.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' The namespace tail of each kind, d(2), is appended to this base.
    ''' </summary>
    Private Const NS As String = "http://www.sat.gob.mx/esquemas/ContabilidadE/1_1/"
    Private Const NoCert As String = "20001000000200000001"
    Private Const Head As String = "Version=""1.1"" RFC=""AAA010101AAA"" Mes=""01"" Anio=""2015"""
    ''' <summary>
    ''' The shared start of every kind's chain: version, RFC, month and year between pipes. Each
    ''' chain in Kinds continues it with that kind's fields and closes with "||".
    ''' </summary>
    Private Const C0 As String = "||1.1|AAA010101AAA|01|2015|"
    ' One correct file of each kind: root element, prefix, namespace tail, header, body, and the
    ' chain the seal is made over, written out by hand.
    Private Shared ReadOnly Kinds As String()() = {
        New String() {"Catalogo", "CatalogoCuentas", "CatalogoCuentas", Head,
            "<CatalogoCuentas:Ctas CodAgrup=""101"" NumCta=""101"" Desc=""Caja"" Nivel=""1"" Natur=""D""/>" &
            "<CatalogoCuentas:Ctas CodAgrup=""101.01"" NumCta=""101.01"" Desc=""Caja chica"" SubCtaDe=""101"" Nivel=""2"" Natur=""D""/>",
            C0 & "101|101|Caja|1|D|101.01|101.01|Caja chica|101|2|D||"},
        New String() {"Balanza", "BCE", "BalanzaComprobacion", Head & " TipoEnvio=""N""",
            "<BCE:Ctas NumCta=""101"" SaldoIni=""100"" Debe=""50"" Haber=""20"" SaldoFin=""130""/>" &
            "<BCE:Ctas NumCta=""401"" SaldoIni=""0"" Debe=""20"" Haber=""50"" SaldoFin=""-30""/>",
            C0 & "N|101|100|50|20|130|401|0|20|50|-30||"},
        New String() {"Polizas", "PLZ", "PolizasPeriodo", Head & " TipoSolicitud=""AF"" NumOrden=""ABC6912345/01""",
            "<PLZ:Poliza NumUnIdenPol=""P1"" Fecha=""2015-01-05"" Concepto=""Venta"">" &
            "<PLZ:Transaccion NumCta=""101"" Concepto=""Cobro"" Debe=""116"" Haber=""0"">" &
            "<PLZ:Transferencia CtaDest=""1234"" Fecha=""2015-01-05"" Benef=""Cliente"" RFC=""BBB010101BBB"" Monto=""116"" Moneda=""USD"" TipCamb=""18.5""/></PLZ:Transaccion>" &
            "<PLZ:Transaccion NumCta=""401"" Concepto=""Venta"" Debe=""0"" Haber=""116""><PLZ:CompNal UUID_CFDI=""6F1D5E0A"" Moneda=""MXN""/></PLZ:Transaccion></PLZ:Poliza>",
            C0 & "AF|ABC6912345/01|P1|2015-01-05|Venta|101|Cobro|116|0|1234|2015-01-05|Cliente|BBB010101BBB|116|USD|18.5|401|Venta|0|116|6F1D5E0A||"},
        New String() {"RepAuxFol", "RepAux", "AuxiliarFolios", Head & " TipoSolicitud=""DE"" NumTramite=""AB123456789012""",
            "<RepAux:DetAuxFol NumUnIdenPol=""P1"" Fecha=""2015-01-05"">" &
            "<RepAux:ComprNal UUID_CFDI=""6F1D5E0A"" RFC=""BBB010101BBB"" MetPagoAux=""03"" MontoTotal=""116"" Moneda=""USD"" TipCamb=""18.5""/></RepAux:DetAuxFol>",
            C0 & "DE|AB123456789012|P1|2015-01-05|6F1D5E0A|BBB010101BBB|03|116|USD|18.5||"},
        New String() {"AuxiliarCtas", "AuxiliarCtas", "AuxiliarCtas", Head & " TipoSolicitud=""FC"" NumOrden=""ABC6912345/01""",
            "<AuxiliarCtas:Cuenta NumCta=""101"" DesCta=""Caja"" SaldoIni=""100"" SaldoFin=""130"">" &
            "<AuxiliarCtas:DetalleAux Fecha=""2015-01-05"" NumUnIdenPol=""P1"" Debe=""50"" Haber=""20""/></AuxiliarCtas:Cuenta>",
            C0 & "FC|ABC6912345/01|101|Caja|100|130|2015-01-05|P1|50|20||"}}

    ''' <summary>
    ''' Each test gets its own folder for the key, the certificate and the XML files. Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "vc" & Guid.NewGuid().ToString("N"))
    Private ReadOnly cert As String

    ''' <summary>
    ''' Guardar writes Log.txt beside the running binaries, which is where this path points.
    ''' </summary>
    Private Shared ReadOnly LogTxt As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log.txt")

    ''' <summary>
    ''' The shared constructor runs once, before the first Form1 is built here. That ensures the
    ''' private shared fields are set before any form reads them.
    ''' </summary>
    Shared Sub New()
        ' The test host starts from the SDK's folder, the program from its own: point Form1's
        ' folder, and its Archivos folder, where they are when the program starts, beside
        ' ValidadorContabilidad.exe.
        Dim t As Type = GetType(ValidadorContabilidad.Form1)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        ' The reflection names must match Form1's private fields exactly. Renaming either field
        ' breaks every test in this class at load.
        t.GetField("cStartPath", flags).SetValue(Nothing, AppDomain.CurrentDomain.BaseDirectory & "\Archivos\")
        t.GetField("cStartPathO", flags).SetValue(Nothing, AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
    End Sub

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' This makes a self-signed certificate with the RFC as its CN and a fixed serial. -nodes
        ' leaves priv.pem unencrypted, which is how SealWithAPrivatePemIsMadeByArchivosOpenssl can
        ' use it with an empty password.
        Ssl("req -x509 -newkey rsa:2048 -nodes -keyout priv.pem -out cert.pem -days 30 -subj /CN=AAA010101AAA -set_serial 0x3230303031303030303030323030303030303031")
        ' This re-encodes the key as password-protected PKCS#8 in DER, the .key form that
        ' opensslkey.DecodeEncryptedPrivateKeyInfo decrypts with clave1.
        Ssl("pkcs8 -topk8 -inform PEM -outform DER -in priv.pem -out llave.key -v2 des3 -v2prf hmacWithSHA1 -passout pass:clave1")
        ' The PEM body without its BEGIN and END lines, joined into one base64 string, becomes the
        ' Certificado attribute.
        cert = String.Join("", File.ReadAllLines(P("cert.pem")).Where(Function(l) Not l.Contains("CERTIFICATE")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Function P(name As String) As String
        Return Path.Combine(dir, name)
    End Function

    Private Sub Ssl(args As String, Optional input As String = Nothing, Optional output As String = Nothing)
        ' stdin is redirected so that a chain can be piped in. stderr is redirected to keep
        ' openssl's messages out of the test output.
        Dim psi As New ProcessStartInfo("openssl", args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True}
        Using pr As Process = Process.Start(psi)
            If input IsNot Nothing Then pr.StandardInput.Write(input)
            ' Closing stdin, even with no input, ends openssl's read. Reading stderr to the end
            ' before WaitForExit keeps a full pipe from stalling the process.
            pr.StandardInput.Close()
            pr.StandardError.ReadToEnd()
            pr.WaitForExit()
            ' Any openssl failure fails the test here instead of surfacing later as a confusing
            ' validation result.
            Assert.Equal(0, pr.ExitCode)
        End Using
    End Sub

    ' Writes kind k as name, after fix() changed its header and body; the seal is made over the
    ' hand-written chain of the correct file.
    Private Function Xml(k As Integer, name As String, Optional fix As Func(Of String, String) = Nothing, Optional noCertificado As String = NoCert) As String
        Dim d As String() = Kinds(k)
        ' The seal is an RSA-SHA1 signature over the hand-written chain of the correct file, made
        ' before fix runs. Any change fix makes to the data therefore no longer matches the seal.
        Ssl("dgst -sha1 -sign priv.pem -out sello.bin", d(5))
        Dim sello As String = Convert.ToBase64String(File.ReadAllBytes(P("sello.bin")))
        ' d(1) is the prefix, d(0) the root element, d(2) the namespace tail, d(3) the header and
        ' d(4) the body. The certificate number, the certificate and the seal are added as
        ' attributes.
        Dim x As String = $"<{d(1)}:{d(0)} xmlns:{d(1)}=""{NS}{d(2)}"" {d(3)} noCertificado=""{noCertificado}"" Certificado=""{cert}"" Sello=""{sello}"">{d(4)}</{d(1)}:{d(0)}>"
        If fix IsNot Nothing Then x = fix(x)
        File.WriteAllText(P(name), "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & x)
        Return P(name)
    End Function

    ' Presses Validar on a new Form1 with the files in the kinds' slots, then Guardar if asked, and
    ' returns the Información box.
    Private Function Validar(files As String(), Optional key As String = "llave.key", Optional clave As String = "clave1", Optional guardar As Boolean = False) As String
        ' A missing schema would stop the run at a message box.
        Assert.True(File.Exists(AppDomain.CurrentDomain.BaseDirectory & "/Archivos/AuxiliarCtas.xsd"))
        Using f As New ValidadorContabilidad.Form1()
            f.Show()
            ' The slot order is catalog, balance, journal entries, folio auxiliary and account
            ' auxiliary, the same as the indexes of Kinds and of files.
            Dim boxes = {f.FileCt, f.FileBn, f.FilePl, f.FileAF, f.FileAC}
            Dim checks = {f.ChkCt, f.ChkBn, f.ChkPl, f.ChkAuxF, f.ChkAuxC}
            For i As Integer = 0 To 4
                ' A Nothing slot unticks its kind and empties its box, so Validar skips that kind.
                checks(i).Checked = files(i) IsNot Nothing
                boxes(i).Text = If(files(i), "")
            Next
            f.PublicKeyBox.Text = P("cert.pem")
            ' With key set to Nothing the private key box is left empty. Tests that only check
            ' structure and content use this.
            f.PrivateKeyBox.Text = If(key Is Nothing, "", P(key))
            f.Clave.Text = clave
            ' PerformClick runs the click handler synchronously, so the Información box is
            ' complete when the handler returns.
            f.ValidarBtn.PerformClick()
            If guardar Then f.GuardarBtn.PerformClick()
            Return f.txtInfo.Text
        End Using
    End Function

    Private Shared Function Count(text As String, part As String) As Integer
        ' This counts non-overlapping occurrences from the length that removing them takes away.
        ' For example, "ab-ab" with part "ab" goes from 5 to 1 character: (5 - 1) \ 2 = 2.
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub CorrectFilesOfAllFiveKindsPassSchemaContentCertificateAndSeal()
        ' Files 0.xml to 4.xml, one of each kind, fill all five slots.
        Dim info = Validar(Enumerable.Range(0, 5).Select(Function(k) Xml(k, k & ".xml")).ToArray())
        Assert.Equal(5, Count(info, "* La estructura es correcta"))
        Assert.Equal(5, Count(info, "* La información del archivo es correcta"))
        Assert.Equal(5, Count(info, "* El sello es correcto"))
        Assert.DoesNotContain("corresponde", info)
        ' A certificate saved with Windows line endings, and a Poliza whose cents do not add up
        ' exactly in binary (116 + 8.04 = 124.04) and whose CompNal leaves out the optional Moneda,
        ' pass as well.
        File.WriteAllText(P("cert.pem"), File.ReadAllText(P("cert.pem")).Replace(vbLf, vbCrLf))
        ' Moving 8.04 into the 401 transaction gives totals of 116 + 8.04 = 124.04 for Debe and 0
        ' + 124.04 = 124.04 for Haber, which still balance.
        info = Validar({Nothing, Nothing, Xml(2, "c.xml", Function(x) x.Replace("Debe=""0"" Haber=""116""", "Debe=""8.04"" Haber=""124.04""").Replace(" Moneda=""MXN""", "")), Nothing, Nothing}, key:=Nothing)
        Assert.Contains("* La información del archivo es correcta", info)
        Assert.DoesNotContain("corresponde", info)
    End Sub

    ''' <summary>
    ''' Each row edits one kind by replacing good with bad. The expected message must match the
    ''' program's wording exactly, character for character, including its spelling and double
    ''' spaces.
    ''' </summary>
    <Theory>
    <InlineData(0, "SubCtaDe=""101""", "SubCtaDe=""102""", "* La Cuenta superior 102 utilizada en la cuenta 101.01 no existe en el archivo")>
    <InlineData(0, " SubCtaDe=""101""", "", "* Sebe informar la subcuenta de la cuenta 101.01")>
    <InlineData(1, "Debe=""20""", "Debe=""25""", "* No cuadran cargos y abonos en la balanza")>
    <InlineData(2, "Haber=""116""", "Haber=""100""", "* La información de la póliza P1 es incorrecta.")>
    <InlineData(2, "Debe=""0"" Haber=""116""", "Debe=""0"" Haber=""0""", "* La información de Haber y Debe no pueden estar en 0 ambos para la cuenta  401")>
    <InlineData(2, " TipCamb=""18.5""", "", "* De debe informar el tipo de cambio para la cuenta  101")>
    <InlineData(3, "NumTramite=""AB123456789012""", "NumTramite=""""", "* El número de trámite no debe estar vacío para el tipo de silicitudDE")>
    <InlineData(3, " NumTramite=""AB123456789012""", "", "* El número de trámite no debe estar vacío para el tipo de silicitudDE")>
    <InlineData(3, " TipCamb=""18.5""", "", "* De debe informar el tipo de cambio para la póliza  P1")>
    <InlineData(4, "NumOrden=""ABC6912345/01""", "NumOrden=""""", "* El número de orden no debe estar vacío para el tipo de silicitudFC")>
    <InlineData(4, " NumOrden=""ABC6912345/01""", "", "* El número de orden no debe estar vacío para el tipo de silicitudFC")>
    Public Sub BrokenRuleIsReported(kind As Integer, good As String, bad As String, message As String)
        ' files(4) makes five slots, all Nothing except the kind under test.
        Dim files(4) As String
        files(kind) = Xml(kind, "mal.xml", Function(x) x.Replace(good, bad))
        ' Deleting Log.txt first ensures that text from an earlier test cannot satisfy the final
        ' assertion.
        File.Delete(LogTxt)
        Dim info = Validar(files, guardar:=True)
        Assert.Contains("* La estructura es correcta", info)
        Assert.Contains(message, info)
        Assert.DoesNotContain("* La información del archivo es correcta", info)
        ' Guardar keeps what the Información box shows in Log.txt beside the program.
        Assert.Contains(message, File.ReadAllText(LogTxt, Text.Encoding.Default))
    End Sub

    <Fact>
    Public Sub SchemaErrorStopsTheOtherChecks()
        ' "uno" is not a valid Nivel value for the schema. The schema error ends the checks before
        ' the structure message would be written.
        Dim info = Validar({Xml(0, "esq.xml", Function(x) x.Replace("Nivel=""1""", "Nivel=""uno""")), Nothing, Nothing, Nothing, Nothing})
        Assert.Contains("* Validation error: ", info)
        Assert.Contains("Nivel", info)
        Assert.DoesNotContain("* La estructura es correcta", info)
    End Sub

    <Fact>
    Public Sub TamperedSealIsNotCorrectAndWrongPasswordGivesNoSeal()
        ' The balance changes after the seal was made, so the seal no longer verifies.
        Dim tampered = Xml(1, "sello.xml", Function(x) x.Replace("SaldoFin=""130""", "SaldoFin=""131"""))
        Assert.Contains("* El sello no es correcto", Validar({Nothing, tampered, Nothing, Nothing, Nothing}))
        ' With clave "otra" the encrypted key cannot be opened, so no seal is made or compared.
        Dim info = Validar({Nothing, Xml(1, "ok.xml"), Nothing, Nothing, Nothing}, clave:="otra")
        Assert.Contains("*No se ha podido crear el sello", info)
        Assert.DoesNotContain("* El sello es correcto", info)
    End Sub

    <Fact>
    Public Sub SealWithAPrivatePemIsMadeByArchivosOpenssl()
        ' priv.pem is the unencrypted PEM key, hence the empty password.
        Dim ok = Validar({Nothing, Xml(1, "ok.xml"), Nothing, Nothing, Nothing}, key:="priv.pem", clave:="")
        Assert.Contains("* El sello es correcto", ok)
        Dim tampered = Xml(1, "sello.xml", Function(x) x.Replace("SaldoFin=""130""", "SaldoFin=""131"""))
        Assert.Contains("* El sello no es correcto", Validar({Nothing, tampered, Nothing, Nothing, Nothing}, key:="priv.pem", clave:=""))
    End Sub

    <Fact>
    Public Sub CertificateNumberIsComparedWithTheCertificates()
        ' This number differs from the certificate's only in its last digit. It must give the
        ' number message without the certificate message.
        Dim info = Validar({Xml(0, "nocert.xml", noCertificado:="20001000000200000002"), Nothing, Nothing, Nothing, Nothing}, key:=Nothing)
        Assert.Contains("* El número de certificado no corresponde al emisor", info)
        Assert.DoesNotContain("* El certificado no corresponde al emisor", info)
    End Sub
End Class
