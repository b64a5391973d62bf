Imports System.Collections.Concurrent

''' <summary>
''' Starts a built program under mono with its own home folder (so its own INI and logs) and
''' collects what it prints.
''' </summary>
Public Class ProgramRun
    Implements IDisposable

    ''' <summary>
    ''' Resolves to the "bin" folder two levels above the test assembly's folder; both the
    ''' executables and, through "..", the stubs folder are located from it.
    ''' </summary>
    Public Shared ReadOnly BinFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin"))
    ''' <summary>
    ''' A GUID without hyphens makes each instance's home unique, so runs never share an INI, logs
    ''' or mono registry. Only the constructor creates the folder.
    ''' </summary>
    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "mp40test-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Standard output and error are handled on other threads while WaitFor enumerates from the
    ''' test thread, so the queue must be a concurrent one.
    ''' </summary>
    Public ReadOnly Output As New ConcurrentQueue(Of String)
    Public Process As Process

    Public ReadOnly Property IniFile As String
        Get
            ' Lies under the ".config" folder that Start gives the program as XDG_CONFIG_HOME.
            Return Path.Combine(Home, ".config", "ValneRio", "MP40ENT.INI")
        End Get
    End Property

    Public Sub New(ini As String)
        ' Creating the INI's folder also creates Home, so Home exists even when the INI text is
        ' empty.
        Directory.CreateDirectory(Path.GetDirectoryName(IniFile))
        File.WriteAllText(IniFile, ini)
    End Sub

    Public Sub Start(exe As String, args As String)
        ' Only the executable path is quoted, so a BinFolder containing spaces stays one argument;
        ' args go in as given, and callers quote their own.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BinFolder, exe) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("HOME") = Home
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(Home, ".config")
        ' Makes mono match paths without regard to case and accept backslash separators.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Prepending stubs/commands means any command the program starts by name is found there
        ' before the system's own.
        psi.EnvironmentVariables("PATH") = Path.Combine(BinFolder, "..", "stubs", "commands") & ":" & Environment.GetEnvironmentVariable("PATH")
        Process = New Process With {.StartInfo = psi}
        ' A null Data marks the end of a stream and is skipped; both streams share one queue, so
        ' lines keep their arrival order.
        AddHandler Process.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then Output.Enqueue(e.Data)
        AddHandler Process.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing Then Output.Enqueue(e.Data)
        Process.Start()
        ' The asynchronous reads can begin only after Start, and the handlers must already be
        ' attached.
        Process.BeginOutputReadLine()
        Process.BeginErrorReadLine()
    End Sub

    ''' <summary>Waits until a printed line contains the text; fails with all output if it does not.</summary>
    Public Sub WaitFor(text As String, Optional seconds As Integer = 20, Optional times As Integer = 1)
        Dim until As Date = Now.AddSeconds(seconds)
        ' Counts matching lines, so times = 2 waits for a second line containing the text; a
        ' failing Assert throws, which ends the loop.
        Do Until Output.Where(Function(l) l.Contains(text)).Count >= times
            If Now > until Then Assert.True(False, "No line with '" & text & "' in:" & vbLf & String.Join(vbLf, Output))
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Public Sub WaitForExit(Optional seconds As Integer = 20)
        Assert.True(Process.WaitForExit(seconds * 1000), "Still running:" & vbLf & String.Join(vbLf, Output))
        ' The timed wait can return before the asynchronous readers finish; the untimed one waits
        ' for them, so Output is complete afterward.
        Process.WaitForExit() ' and for the rest of its output
    End Sub

    ''' <summary>Starts the ClientAppApi stand-in on a free port with a copy of its shipped data.</summary>
    Public Shared Function StartServer(ByRef url As String) As ProgramRun
        ' The empty INI is irrelevant here; the instance is used for its private Home.
        Dim server As New ProgramRun("")
        Dim stub As String = Path.Combine(BinFolder, "..", "stubs", "ClientAppApi")
        ' The shipped data maps "root" to its channel; here it is whoever runs the tests.
        File.WriteAllText(Path.Combine(server.Home, "data.json"), File.ReadAllText(Path.Combine(stub, "data.json")).Replace("""UserName"": ""root""", """UserName"": """ & Environment.UserName & """"))
        Directory.CreateDirectory(Path.Combine(server.Home, "files"))
        ' The files are copied so tests can change or re-date them without touching the stubs
        ' folder.
        For Each f As String In Directory.GetFiles(Path.Combine(stub, "files"))
            File.Copy(f, Path.Combine(server.Home, "files", Path.GetFileName(f)))
        Next
        Dim port As Integer = FreePort()
        server.Start("ClientAppApi.exe", port & " """ & Path.Combine(server.Home, "data.json") & """")
        ' Returning only after the startup line ensures the server listens before any caller uses
        ' the URL.
        server.WaitFor("ClientAppApi stand-in on")
        url = "http://127.0.0.1:" & port & "/"
        Return server
    End Function

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port, which is read and then released by Stop.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        FreePort = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
    End Function

    Public Shared Function XDoTool(args As String, Optional ByRef output As String = Nothing) As Integer
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The output is read to the end before waiting, so a full pipe cannot block the child;
            ' the exit code reports whether a search found a window.
            output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Process IsNot Nothing AndAlso Not Process.HasExited Then Process.Kill()
        ' Deletes the INI, logs, copied data and mono registry with the folder.
        Directory.Delete(Home, True)
    End Sub
End Class
