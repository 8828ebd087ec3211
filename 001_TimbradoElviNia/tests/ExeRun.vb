''' <summary>
''' Runs the built TimbradoElviNia.exe as a user does: under Mono with MONO_IOMAP=all, from a
''' scratch copy of its output folder. Shared by every test file of this project.
''' </summary>
Public Module ExeRun

    Public Function RepoRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "Backend.sln"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>Copies src/bin/&lt;Configuration&gt;/net48 (the same Configuration as the tests) to a new temp folder.</summary>
    Public Function ScratchCopy() As String
        Dim cfg = Path.GetFileName(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)))
        Dim src = Path.Combine(RepoRoot(), "001_TimbradoElviNia", "src", "bin", cfg, "net48")
        Dim dir = Path.Combine(Path.GetTempPath(), "timbrado-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Not File.Copy: Mono's sendfile loop in it was seen to spin forever on a short copy.
        For Each f In Directory.GetFiles(src)
            File.WriteAllBytes(Path.Combine(dir, Path.GetFileName(f)), File.ReadAllBytes(f))
        Next
        Return dir
    End Function

    ''' <summary>Points all six service addresses of the copy's exe.config at another port of 127.0.0.1.</summary>
    Public Sub SetPort(dir As String, port As Integer)
        Dim cfg = Path.Combine(dir, "TimbradoElviNia.exe.config")
        File.WriteAllText(cfg, File.ReadAllText(cfg).Replace("127.0.0.1:8733", "127.0.0.1:" & port))
    End Sub

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>Runs the exe in dir with the given arguments and returns what it printed.</summary>
    Public Function Run(dir As String, ParamArray args() As String) As String
        Dim psi As New ProcessStartInfo("mono", "TimbradoElviNia.exe " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        psi.WorkingDirectory = dir
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(120000) Then p.Kill()
            Return output.Result
        End Using
    End Function

    ''' <summary>The text of Errores/errlog&lt;id&gt;.txt, or "" when the run wrote none.</summary>
    Public Function ReadLog(dir As String, Optional id As String = "") As String
        Dim f = Path.Combine(dir, "Errores", "errlog" & id & ".txt")
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

End Module
