''' <summary>
''' The paths of TimbradoElviNia that need no server, through its real start.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' This CFDI already carries a stamp with a UUID and an issuer RFC, so options C, E and S get
    ''' past reading the file without any server.
    ''' </summary>
    Private Const Cfdi As String = "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/3"" xmlns:tfd=""http://www.sat.gob.mx/TimbreFiscalDigital"" Version=""3.3""><cfdi:Emisor Rfc=""AAA010101AAA""/><cfdi:Complemento><tfd:TimbreFiscalDigital Version=""1.1"" UUID=""6F1A2B3C-0000-4000-8000-000000000001""/></cfdi:Complemento></cfdi:Comprobante>"

    <Fact>
    Sub FewerThanNineArgumentsPrintTheUsage()
        Dim dir = ScratchCopy()
        ' Eight arguments, one short of nine, print the usage. The run stops before any log
        ' exists, so no Errores folder is created.
        Assert.Contains("No se han indicado", Run(dir, "u", "p", "f.xml", "T", "pub.cer", "key.key", "clave", "x"))
        Assert.False(Directory.Exists(Path.Combine(dir, "Errores")))
    End Sub

    <Fact>
    Sub BadArgumentsAreLoggedWithTheirCode()
        Dim dir = ScratchCopy()
        File.WriteAllText(Path.Combine(dir, "f.xml"), Cfdi)
        ' Each of these four runs fails a different argument check: a bad environment, a bad
        ' option, and then missing certificate or key files. The runs share one log. 0110 is
        ' absent, which shows none of them got past the checks.
        Run(dir, "u", "p", "f.xml", "Z", "pub.cer", "key.key", "clave", "x", "T")
        Run(dir, "u", "p", "f.xml", "T", "pub.cer", "key.key", "clave", "x", "Z")
        Run(dir, "u", "p", "f.xml", "T", "pub.cer", "key.key", "clave", "x", "C")
        File.WriteAllText(Path.Combine(dir, "pub.cer"), "k")
        Run(dir, "u", "p", "f.xml", "T", "pub.cer", "key.key", "clave", "x", "S")
        Dim log = ReadLog(dir)
        For Each code In {"0010 ", "0020 ", "0030 ", "0040 "}
            Assert.Contains(code, log)
        Next
        Assert.DoesNotContain("0110 ", log)
    End Sub

    <Fact>
    Sub NologWritesNoErrlog()
        Dim dir = ScratchCopy()
        ' A twelfth argument, NOLOG, still prints the code but writes no errlog.txt. The eleventh
        ' argument is an empty proxy that keeps NOLOG in its position.
        Assert.Contains("0010", Run(dir, "u", "p", "f.xml", "Z", "pub.cer", "key.key", "clave", "x", "T", "", "NOLOG"))
        Assert.False(File.Exists(Path.Combine(dir, "Errores", "errlog.txt")))
    End Sub

    ''' <summary>
    ''' The ini's name gives the log's: TimbradoCFDI_07.ini logs into errlog_07.txt, timbradocfdi.ini
    ''' into errlog.txt. A missing file is skipped with 0120; a file without cfdi:Comprobante ends the run.
    ''' </summary>
    <Fact>
    Sub BatchLogsUnderTheIdentifierOfItsIni()
        Dim dir = ScratchCopy()
        Directory.CreateDirectory(Path.Combine(dir, "Recibos"))
        File.WriteAllText(Path.Combine(dir, "Recibos", "nocfdi.xml"), "<root/>")
        File.WriteAllText(Path.Combine(dir, "Recibos", "f.xml"), Cfdi)
        File.WriteAllLines(Path.Combine(dir, "TimbradoCFDI_07.ini"), {"[RECIBOS]", "missing.xml", "nocfdi.xml", "f.xml"})
        Run(dir, "u", "p", "TimbradoCFDI_07.ini", "T", "pub.cer", "key.key", "clave", "x", "T")
        ' TimbradoCFDI_07.ini yields errlog_07.txt, and the default errlog.txt stays empty. The
        ' uppercase name shows the prefix is matched regardless of case.
        Dim log = ReadLog(dir, "_07")
        Assert.Contains("0120 ", log)
        Assert.Contains("0130 ", log)
        ' nocfdi.xml has no cfdi:Comprobante, which logs 0130 and ends the batch. f.xml is never
        ' reached, so 0210 is absent.
        Assert.DoesNotContain("0210 ", log)
        Assert.Equal("", ReadLog(dir))

        File.WriteAllLines(Path.Combine(dir, "timbradocfdi.ini"), {"[RECIBOS]", "missing.xml"})
        Run(dir, "u", "p", "timbradocfdi.ini", "T", "pub.cer", "key.key", "clave", "x", "T")
        Assert.Contains("0120 ", ReadLog(dir))
    End Sub

    <Fact>
    Sub UnreachableServiceEndsInTheStepError()
        Dim dir = ScratchCopy()
        ' FreePort releases the port it found, so nothing listens there and every call fails to
        ' connect.
        SetPort(dir, FreePort())
        File.WriteAllText(Path.Combine(dir, "f.xml"), Cfdi)
        File.WriteAllText(Path.Combine(dir, "pub.cer"), "k")
        File.WriteAllText(Path.Combine(dir, "key.key"), "k")
        Dim outFile = Path.Combine(dir, "f.xml.out")

        Run(dir, "u", "p", "f.xml", "T", "pub.cer", "key.key", "clave", "x", "T")
        Assert.StartsWith("<ERROR No es posible inicializar la instancia del WS.", File.ReadAllText(outFile))
        ' Option E in environment P fails at a different step and writes a different error into
        ' the .out file.
        Run(dir, "u", "p", "f.xml", "P", "pub.cer", "key.key", "clave", "x", "E")
        Assert.StartsWith("<ERROR WS indisponible", File.ReadAllText(outFile))
        ' The old .out file is deleted so that the next assertion proves option C writes none when
        ' the service is down.
        File.Delete(outFile)
        Run(dir, "u", "p", "f.xml", "T", "pub.cer", "key.key", "clave", "x", "C")
        Assert.False(File.Exists(outFile))
        Run(dir, "u", "p", "f.xml 02", "T", "pub.cer", "key.key", "clave", "x", "S")
        ' A failed cancellation request still writes a response, carrying status 1710.
        Assert.Contains("<codEstatus>1710</codEstatus>", File.ReadAllText(outFile))

        Dim log = ReadLog(dir)
        For Each code In {"0510 ", "1310 ", "0910 ", "1710 "}
            Assert.Contains(code, log)
        Next
    End Sub

End Class
