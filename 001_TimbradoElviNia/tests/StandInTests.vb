''' <summary>
''' Options T, C, E and S of TimbradoElviNia through its real start, against the stamping
''' provider's stand-in (stubs/stamping_provider.py) started here on a free port.
''' </summary>
Public Class StandInTests
    Implements IDisposable

    ''' <summary>
    ''' A minimal unstamped CFDI. {0} becomes the file's name as Folio, so each test file differs.
    ''' With no Complemento it has no UUID until option T stamps it.
    ''' </summary>
    Private Const Cfdi As String = "<?xml version=""1.0"" encoding=""UTF-8""?><cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" Version=""3.3"" Folio=""{0}"" Sello=""c2VsbG8="" SubTotal=""100.00"" Total=""116.00""><cfdi:Emisor Rfc=""EKU9003173C9""/><cfdi:Receptor Rfc=""XAXX010101000""/></cfdi:Comprobante>"

    ''' <summary>
    ''' A separate provider script runs for each test instance, because xUnit builds the class anew
    ''' for every test. The same holds for the scratch folder in dir.
    ''' </summary>
    Private ReadOnly provider As Process
    Private ReadOnly port As Integer
    Private ReadOnly dir As String = ScratchCopy()

    Public Sub New()
        ' With --port 0 the script picks its own free port. --user sets the only accepted login,
        ' demo with secreto, which Exe passes by default.
        Dim psi As New ProcessStartInfo("python3", """" & Path.Combine(RepoRoot(), "stubs", "stamping_provider.py") & """ --port 0 --user demo:secreto")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        provider = Process.Start(psi)
        ' Reading stderr asynchronously keeps the script from blocking on a full error pipe while
        ' the test only reads stdout.
        provider.BeginErrorReadLine()
        ' This blocks until the script's first line arrives. The port is taken from that line's
        ' last space-separated word.
        port = CInt(provider.StandardOutput.ReadLine().Split(" "c).Last())
        SetPort(dir, port)
        ' Short placeholder contents are enough for these runs. The files only have to be there
        ' for the exe to accept the arguments.
        File.WriteAllText(Path.Combine(dir, "e.cer"), "cer")
        File.WriteAllText(Path.Combine(dir, "e.key"), "key")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The provider never exits by itself, so it must be killed, or each test would leave a
        ' python process behind.
        provider.Kill()
        provider.Dispose()
    End Sub

    Private Sub WriteCfdi(name As String)
        File.WriteAllText(Path.Combine(dir, name), String.Format(Cfdi, Path.GetFileName(name)))
    End Sub

    ''' <summary>Runs one option on file (with its batch-line motive for S) and returns the .out.</summary>
    Private Function Exe(file As String, env As String, opt As String, Optional password As String = "secreto", Optional proxy As String = "") As String
        ' The argument order is fixed: user, password, file, environment, certificate, key, key
        ' password, "x", option, proxy. An empty proxy is still passed as a quoted empty eleventh
        ' argument. Run quotes each value, so "b.xml 02" stays one argument.
        Run(dir, "demo", password, file, env, "e.cer", "e.key", "clave", "x", opt, proxy)
        Return IO.File.ReadAllText(Path.Combine(dir, file.Split(" "c)(0) & ".out"))
    End Function

    ''' <summary>Stamps file and puts the stamped CFDI in its place, as C, E and S read it; returns its UUID.</summary>
    Private Function Stamp(file As String, env As String) As String
        Dim stamped = Exe(file, env, "T")
        IO.File.WriteAllText(Path.Combine(dir, file), stamped)
        ' This captures the 36-character uppercase UUID from the stamp. Groups(1).Value is "" when
        ' no stamp matched, which is why callers assert it is not "".
        Return Text.RegularExpressions.Regex.Match(stamped, "<tfd:TimbreFiscalDigital [^>]*UUID=""([0-9A-F-]{36})""").Groups(1).Value
    End Function

    <Fact>
    Sub StampsThenCancelsInProduction()
        WriteCfdi("a.xml")
        Dim uuid = Stamp("a.xml", "P")
        Assert.NotEqual("", uuid)
        Assert.Contains("<UUID>" & uuid & "</UUID>", Exe("a.xml", "P", "C"))
        ' The lowercase "p" and "e" show that the environment and the option are matched
        ' regardless of case.
        Assert.Contains("<estado>Cancelado</estado>", Exe("a.xml", "p", "e"))
        Dim log = ReadLog(dir)
        ' Each log code is matched with its trailing space, so it cannot match inside a longer
        ' number or a UUID.
        Assert.Contains("0430 ", log)
        Assert.Contains("0830 ", log)
    End Sub

    <Fact>
    Sub QueriesThenRequestsTheCancellation()
        WriteCfdi("b.xml")
        Dim uuid = Stamp("b.xml", "T")
        Assert.Contains("<estado>Vigente</estado>", Exe("b.xml", "T", "E"))
        ' Requesting cancellation with no motive gets status 303. Motive 05 is refused with a
        ' nonzero status and a message, and motive 02 is accepted with status 0, the UUID and an
        ' acknowledgement.
        Assert.Contains("<codEstatus>303</codEstatus>", Exe("b.xml", "T", "S"))
        Dim refused = Exe("b.xml 05", "T", "S")
        Assert.Matches("<codEstatus>[1-9][0-9]*</codEstatus>", refused)
        Assert.Contains("<mensaje>", refused)
        Dim accepted = Exe("b.xml 02", "T", "S")
        Assert.Contains("<codEstatus>0</codEstatus>", accepted)
        Assert.Contains("<uuid>" & uuid & "</uuid>", accepted)
        Assert.Contains("<Acuse ", accepted)
        Assert.Contains("<estado>Cancelado</estado>", Exe("b.xml", "T", "E"))
        Dim log = ReadLog(dir)
        For Each code In {"0330 ", "1130 ", "1540 ", "1530 "}
            Assert.Contains(code, log)
        Next
    End Sub

    <Fact>
    Sub BatchStampsEachListedFile()
        Directory.CreateDirectory(Path.Combine(dir, "Recibos"))
        WriteCfdi(Path.Combine("Recibos", "c.xml"))
        WriteCfdi(Path.Combine("Recibos", "d.xml"))
        ' The ini names its files under [RECIBOS], resolved in the Recibos folder. falta.xml is
        ' absent, so it is skipped and logged with 0120, and the batch goes on to d.xml. The "07"
        ' in the ini name selects errlog07.txt.
        File.WriteAllLines(Path.Combine(dir, "timbradocfdi07.ini"), {"[RECIBOS]", "c.xml", "falta.xml", "d.xml"})
        Run(dir, "demo", "secreto", "timbradocfdi07.ini", "T", "e.cer", "e.key", "clave", "x", "T")
        For Each f In {"c.xml.out", "d.xml.out"}
            Assert.Contains("<tfd:TimbreFiscalDigital ", File.ReadAllText(Path.Combine(dir, "Recibos", f)))
        Next
        Dim log = ReadLog(dir, "07")
        Assert.Contains("0120 ", log)
        ' There are exactly two 0330 entries, one per file actually stamped.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(log, "0330 ").Count)
    End Sub

    <Fact>
    Sub WrongPasswordGivesTheProviderMessage()
        WriteCfdi("e.xml")
        ' With "mala" the provider refuses the login. The .out file then holds its message in
        ' place of a CFDI, and the log repeats that same text after 0340.
        Dim message = Exe("e.xml", "T", "T", "mala")
        Assert.DoesNotContain("<cfdi:", message)
        Assert.Contains("0340 Error al timbrar: " & message, ReadLog(dir))
    End Sub

    <Fact>
    Sub UnknownUuidGivesTheProviderMessage()
        ' This adds a stamp whose UUID the provider never issued, so the cancellation is rejected
        ' and the message names that UUID.
        File.WriteAllText(Path.Combine(dir, "f.xml"), String.Format(Cfdi, "f").Replace("</cfdi:Comprobante>",
            "<cfdi:Complemento><tfd:TimbreFiscalDigital xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" UUID=""6F1A2B3C-0000-4000-8000-000000000001""/></cfdi:Complemento></cfdi:Comprobante>"))
        Dim message = Exe("f.xml", "T", "C")
        Assert.Contains("6F1A2B3C-0000-4000-8000-000000000001", message)
        Assert.Contains("0740 Error en cancelación: " & message, ReadLog(dir))
    End Sub

    ''' <summary>With the services named under a host that does not resolve, only the proxy reaches the stand-in.</summary>
    <Fact>
    Sub ProxyArgumentCarriesTheCalls()
        Dim cfg = Path.Combine(dir, "TimbradoElviNia.exe.config")
        ' A .invalid host never resolves. After this edit, a call that reaches the provider can
        ' only have gone through the proxy.
        File.WriteAllText(cfg, File.ReadAllText(cfg).Replace("127.0.0.1:" & port, "proveedor.invalid:8733"))
        WriteCfdi("g.xml")
        ' The proxy argument gives the host and port in brackets after the [PROXY] tag.
        Assert.Contains("<tfd:TimbreFiscalDigital ", Exe("g.xml", "T", "T", proxy:="[PROXY][1][127.0.0.1][" & port & "][1]"))
    End Sub

End Class
