''' <summary>
''' The PowerPoint screensaver (002) as Windows starts it: frmMain with /s, /c, reading the INI that
''' the Sync program writes, playing through MessagePoint and the PowerPoint stand-in.
''' </summary>
<Collection("X display")>
Public Class PowerPointPlayerTests
    Private Const CopiedDeck As String = "[ScreenSaver]" & vbLf & "ActiveFile=Welcome.pptx" & vbLf & "ActiveFileCopied=1" & vbLf & "FileID=1" & vbLf
    Private Shared ReadOnly Deck As String = Path.Combine(ProgramRun.BinFolder, "..", "stubs", "ClientAppApi", "files", "Welcome.pptx")

    Private Shared Function StartShow(run As ProgramRun) As ProgramRun
        Dim cache As String = Path.Combine(run.Home, "cache")
        Directory.CreateDirectory(cache)
        File.Copy(Deck, Path.Combine(cache, "Welcome.pptx"))
        File.AppendAllText(run.IniFile, "CachedActiveFile=" & Path.Combine(cache, "Welcome.pptx") & vbLf)
        run.Start("MP40ENTP.exe", "/s")
        run.WaitFor("Screensaver started")
        Return run
    End Function

    <Fact>
    Public Sub PlaysTheCachedDeckWithoutHiddenSlidesInALoopUntilEscape()
        Using run = StartShow(New ProgramRun(CopiedDeck))
            ' Four slides, the second hidden, the third without timing (5 s): 1, 2, 3, then 1 again.
            run.WaitFor("PresentationNextSlide 3", 15)
            Assert.DoesNotContain(run.Output, Function(l) l.Contains("PresentationNextSlide 4"))
            run.WaitFor("PresentationNextSlide 1", 5, times:=2)
            ProgramRun.XDoTool("key Escape")
            run.WaitForExit()
            run.WaitFor("KeyPress detected and stopping", 0)
            run.WaitFor("Slideshow end", 0)
            run.WaitFor("PresentationClose", 0)
            run.WaitFor("Stop PowerPoint", 0)
        End Using
    End Sub

    <Fact>
    Public Sub AMouseMoveEndsTheShow()
        Using run = StartShow(New ProgramRun(CopiedDeck))
            ProgramRun.XDoTool("mousemove 10 10")
            run.WaitForExit()
            run.WaitFor("Mouse move detected and stopping", 0)
            run.WaitFor("Stop PowerPoint", 0)
        End Using
    End Sub

    <Fact>
    Public Sub StopsWhenTheFileIsNotCopiedOrNoCachedFileIsSet()
        Using run As New ProgramRun("[ScreenSaver]" & vbLf & "ActiveFile=Welcome.pptx" & vbLf & "ActiveFileCopied=0" & vbLf & "CachedActiveFile=" & Deck & vbLf)
            run.Start("MP40ENTP.exe", "/s")
            run.WaitForExit()
            run.WaitFor("ActiveFile is not copied.", 0)
        End Using
        Using run As New ProgramRun("[ScreenSaver]" & vbLf & "ActiveFile=Welcome.pptx" & vbLf & "ActiveFileCopied=1" & vbLf)
            run.Start("MP40ENTP.exe", "/s")
            run.WaitForExit()
            run.WaitFor("Stopping because no cached active file is set.", 0)
        End Using
    End Sub

    <Fact>
    Public Sub CopiesTheCachedFileForPlayingOnlyWhenItIsNewer()
        Using run = StartShow(New ProgramRun(CopiedDeck))
            Assert.Contains("ScreenSaverActiveFile=", File.ReadAllText(run.IniFile))
            File.WriteAllText(run.IniFile, File.ReadAllText(run.IniFile).Replace("ScreenSaverActiveFile=", "Played="))
            Dim cached As String = Path.Combine(run.Home, "cache", "Welcome.pptx")
            run.Process.Kill()
            run.Start("MP40ENTP.exe", "/s")
            run.WaitFor("Screensaver started", times:=2)
            Assert.DoesNotContain("ScreenSaverActiveFile=", File.ReadAllText(run.IniFile))
            run.Process.Kill()
            File.SetLastWriteTimeUtc(cached, Date.UtcNow.AddMinutes(1))
            run.Start("MP40ENTP.exe", "/s")
            run.WaitFor("Screensaver started", times:=3)
            Assert.Contains("ScreenSaverActiveFile=", File.ReadAllText(run.IniFile))
        End Using
    End Sub

    <Fact>
    Public Sub ConfigureShowsAMessageAndPreviewNothingThenBothEnd()
        Using run As New ProgramRun("")
            run.Start("MP40ENTP.exe", "/c")
            Dim until As Date = Now.AddSeconds(20)
            Do Until ProgramRun.XDoTool("search --name ^MP40ENTP$") = 0
                Assert.True(Now < until, "No message box")
                Threading.Thread.Sleep(200)
            Loop
            Assert.DoesNotContain(run.Output, Function(l) l.Contains("Starting screensaver"))
            ProgramRun.XDoTool("key Return")
            run.WaitForExit()
            run.Start("MP40ENTP.exe", "/p")
            run.WaitForExit()
        End Using
    End Sub

    <Fact>
    Public Sub EndingClosesItsOwnPresentationAndNotAnotherOneInPowerPoint()
        Using folder As New ProgramRun("")
            File.Copy(Deck, Path.Combine(folder.Home, "ScreenSaverFile.pptx"))
            File.Copy(Deck, Path.Combine(folder.Home, "Other.pptx"))
            GetType(MP40ENTP.MessagePoint).Assembly.GetType("MP40ENTP.Variables").GetField("_Logging").SetValue(Nothing, New MP40ENTP.Logging("ValneRio", "MP40ENT", "Tests", "1"))
            Dim mp As New MP40ENTP.MessagePoint("MP40ENT", "EN", Nothing, Nothing, Nothing) With {.Presentation = Path.Combine(folder.Home, "ScreenSaverFile.pptx")}
            mp.StartScreenSaver()
            ' PowerPoint runs once per user, so a presentation of the user's own may be open in it too.
            Dim powerPoint As Object = GetType(MP40ENTP.MessagePoint).GetProperty("_PPT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mp)
            powerPoint.Presentations.Open(Path.Combine(folder.Home, "Other.pptx"))
            mp.EndScreenSaver(False, False)
            Assert.Equal(1, powerPoint.Presentations.Count)
            Assert.Equal(Path.Combine(folder.Home, "Other.pptx"), powerPoint.Presentations(1).FullName)
        End Using
    End Sub

    <Fact>
    Public Sub CountsAViewOfTheFileOnTheServer()
        Dim url As String = Nothing
        Using server = ProgramRun.StartServer(url), run = StartShow(New ProgramRun("[Connection]" & vbLf & "Server=" & url & vbLf & CopiedDeck))
            server.WaitFor("/api/ClientAppApi/IncrementVideo?FileID=1 -> 200")
            Assert.Contains("""Views"": 2", New Net.WebClient().DownloadString(url & "api/ClientAppApi/IncrementVideo?FileID=1"))
        End Using
    End Sub
End Class
