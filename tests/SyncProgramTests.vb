''' <summary>
''' The Sync program (001) as a user meets it: its tray icon (in trayer), the menu, the settings
''' dialog, driven with xdotool.
''' </summary>
<Collection("X display")>
Public Class SyncProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own class instance, so each starts a tray; the click coordinates below
    ''' assume this top-right, 100-by-24 layout.
    ''' </summary>
    Private ReadOnly Tray As Process = Process.Start(New ProcessStartInfo("trayer", "--edge top --align right --widthtype pixel --width 100 --height 24") With {.UseShellExecute = False})
    ''' <summary>
    ''' Every run is kept so that Dispose can kill it and delete its home, even when an assertion
    ''' fails partway.
    ''' </summary>
    Private ReadOnly Runs As New List(Of ProgramRun)

    Private Function StartSync(run As ProgramRun) As ProgramRun
        Runs.Add(run)
        run.Start("MP40Sync.exe", "")
        ' The version line is printed at startup; the fixed pause follows it before any click
        ' reaches the tray icon.
        run.WaitFor("MP40Sync 1.0.0.0")
        Threading.Thread.Sleep(1500)
        Return run
    End Function

    Private Function StartServer(ByRef url As String) As ProgramRun
        Dim server = ProgramRun.StartServer(url)
        ' Registers the shared server so Dispose stops it with the other runs.
        Runs.Add(server)
        Return server
    End Function

    ''' <summary>Clicks the tray icon (the last one in trayer) with a button, once or twice.</summary>
    Private Shared Sub ClickTrayIcon(button As Integer, Optional times As Integer = 1)
        ' Button 1 is the left button and 3 the right; times = 2 with an 80 ms delay gives a
        ' double-click.
        ProgramRun.XDoTool("mousemove 1012 12 click --repeat " & times & " --delay 80 " & button)
        Threading.Thread.Sleep(700)
    End Sub

    Private Shared Sub ChooseFromMenu(item As String)
        ClickTrayIcon(3)
        ' Only "Settings" has its own position; any other item, such as "Exit", is clicked at the
        ' second position.
        ProgramRun.XDoTool("mousemove " & If(item = "Settings", "930 25", "930 47") & " click 1")
    End Sub

    Private Shared Sub WaitForWindow(name As String)
        Dim until As Date = Now.AddSeconds(15)
        ' xdotool search exits with 0 once a visible window has a matching name; the loop fails
        ' after 15 seconds.
        Do Until ProgramRun.XDoTool("search --onlyvisible --name """ & name & """") = 0
            Assert.True(Now < until, "No window " & name)
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>Waits for the program's message box and returns its height.</summary>
    Private Shared Function MessageBoxHeight() As Integer
        WaitForWindow("MessagePoint Enterprise edition")
        Dim geometry As String = Nothing
        ProgramRun.XDoTool("search --onlyvisible --name ""MessagePoint Enterprise edition"" getwindowgeometry", geometry)
        ' From output such as "Geometry: 400x150", group 1 gives 150; when nothing matches, CInt
        ' of the empty string throws.
        Return CInt(Text.RegularExpressions.Regex.Match(geometry, "Geometry: \d+x(\d+)").Groups(1).Value)
    End Function

    ''' <summary>Opens the settings from the tray menu and clicks into the server field.</summary>
    Private Shared Sub OpenSettings()
        ChooseFromMenu("Settings")
        WaitForWindow("MessagePoint settings")
        ProgramRun.XDoTool("mousemove 600 173 click 1")
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        Dim run = StartSync(New ProgramRun(""))
        ChooseFromMenu("Exit")
        run.WaitForExit()
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndSurviveARestart()
        Dim run = StartSync(New ProgramRun(""))
        OpenSettings()
        ' Server, auto-start, double-click choice "Open Settings", OK.
        ProgramRun.XDoTool("type http://127.0.0.1:9")
        ProgramRun.XDoTool("mousemove 267 362 click 1 mousemove 700 389 click 1 sleep 0.5 mousemove 540 439 click 1 mousemove 792 603 click 1")
        Threading.Thread.Sleep(1000)
        Dim ini As String = File.ReadAllText(run.IniFile)
        ' The address was typed without a slash, so the program is expected to save it with one.
        Assert.Contains("Server=http://127.0.0.1:9/", ini)
        Assert.Contains("OnDoubleClickMPIconAction=2", ini)
        ' With HOME redirected, mono keeps the current user's registry under .mono/registry inside
        ' Home; this file holds the Run key's values.
        Dim runKey As String = Path.Combine(run.Home, ".mono", "registry", "CurrentUser", "software", "microsoft", "windows", "currentversion", "run", "values.xml")
        ChooseFromMenu("Exit")
        run.WaitForExit()
        ' Read only after the program has exited.
        Assert.Contains("MP40Sync.exe", File.ReadAllText(runKey))

        ' Started again, a double-click does the saved action: open the settings.
        Dim again As New ProgramRun("")
        ' The second run gets its own Home but starts from the first run's saved INI.
        File.Copy(run.IniFile, again.IniFile, True)
        StartSync(again)
        ClickTrayIcon(1, 2)
        WaitForWindow("MessagePoint settings")
    End Sub

    <Fact>
    Public Sub TestAsksTheServerAndTheLinkOpensTheControlPanel()
        Dim url As String = Nothing
        Dim server = StartServer(url)
        Dim run = StartSync(New ProgramRun(""))
        OpenSettings()
        ProgramRun.XDoTool("type " & url)
        ProgramRun.XDoTool("key Tab space")
        ' The server logs each request path with its status, and the program prints the JSON it
        ' received.
        server.WaitFor("/api/ClientAppApi/getdate -> 200")
        run.WaitFor("""Status"": ""success""")
        ' Kept so the failure message below can be compared with this one.
        Dim connected As Integer = MessageBoxHeight()
        ProgramRun.XDoTool("key Return")

        ' A server that answers without a Status is not taken for a MessagePoint server: the
        ' taller failure message shows.
        Dim other As New Net.HttpListener
        other.Prefixes.Add("http://127.0.0.1:" & ProgramRun.FreePort() & "/")
        other.Start()
        ' Only one BeginGetContext is issued, so this listener answers a single request with JSON
        ' that has a date but no Status.
        other.BeginGetContext(Sub(ar)
                                  Dim context As Net.HttpListenerContext = other.EndGetContext(ar)
                                  Dim body As Byte() = Text.Encoding.UTF8.GetBytes("{""Date"": ""2026-12-16T00:00:00Z""}")
                                  context.Response.OutputStream.Write(body, 0, body.Length)
                                  context.Response.Close()
                              End Sub, Nothing)
        ' Select-all in the server field makes the typed URL replace the previous one.
        ProgramRun.XDoTool("mousemove 600 173 click 1 key ctrl+a")
        ' The prefix already ends with "/".
        ProgramRun.XDoTool("type " & other.Prefixes(0))
        ProgramRun.XDoTool("key Tab space")
        Assert.True(MessageBoxHeight() > connected, "The success message shows")
        ProgramRun.XDoTool("key Return")
        other.Close()
        ' The program runs control.exe by name, so the one from stubs/commands on PATH prints the
        ' expected line.
        ProgramRun.XDoTool("mousemove 465 295 click 1")
        run.WaitFor("control.exe stand-in: /name Microsoft.Personalization /page pageWallpaper")
    End Sub

    <Fact>
    Public Sub SyncAtStartAppliesTheChannel()
        Dim url As String = Nothing
        Dim server = StartServer(url)
        ' The INI names the server before startup, so the program syncs as soon as it starts.
        Dim run As New ProgramRun("[Connection]" & vbLf & "Server=" & url & vbLf & "[Sync]" & vbLf & "OnDoubleClickMPIconAction=1" & vbLf)
        Directory.CreateDirectory(Path.Combine(run.Home, "Pictures"))
        StartSync(run)
        ' The wallpaper is set from the file in the server's own files folder, not from a copy.
        run.WaitFor("user32 stand-in: desktop wallpaper """ & Path.Combine(server.Home, "files", "Wallpaper.png") & """")
        run.WaitFor("Launcher stand-in: launch lockcreator:?MessagePointLockScreenImage.jpg")
        Dim ini As String = File.ReadAllText(run.IniFile)
        Assert.Contains("ActiveFile=" & Path.Combine(server.Home, "files", "Welcome.pptx"), ini)
        Assert.Contains("ActiveFileCopied=1", ini)
        Assert.Contains("TickerSpeed=200", ini)
        WaitForWindow("Your desktop is now managed by the Reception channel.")

        ' A double-click runs the screensaver that the sync chose, on the file it copied.
        ClickTrayIcon(1, 2)
        ' The screensaver reports the play of the file with FileID 1 to the server.
        server.WaitFor("/api/ClientAppApi/IncrementVideo?FileID=1 -> 200")
        ProgramRun.XDoTool("key Escape")
        ChooseFromMenu("Exit")
        run.WaitForExit()
        ' Read after exit from the redirected mono registry; the values checked are the
        ' screensaver's path and a string value of 300.
        Dim desktop As String = File.ReadAllText(Path.Combine(run.Home, ".mono", "registry", "CurrentUser", "control panel", "desktop", "values.xml"))
        Assert.Contains(Path.Combine(ProgramRun.BinFolder, "MP40ENTP.exe"), desktop)
        Assert.Contains("type=""string"">300<", desktop)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every program and server is disposed before the tray is killed.
        For Each r In Runs
            r.Dispose()
        Next
        Tray.Kill()
    End Sub
End Class
