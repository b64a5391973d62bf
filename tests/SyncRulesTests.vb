Imports MP40Sync

''' <summary>
''' The rules that the Sync program's syncing rests on, in the program's own classes, against the
''' ClientAppApi stand-in: clsServer's columns, GetJSON's two paths, the copy decision.
''' </summary>
Public Class SyncRulesTests
    Implements IDisposable

    Private ReadOnly Url As String
    ''' <summary>
    ''' Field initializers run in order: Url is filled through StartServer's ByRef parameter before
    ''' DataFile reads Server.Home, so these lines cannot be reordered.
    ''' </summary>
    Private ReadOnly Server As ProgramRun = ProgramRun.StartServer(Url)
    Private ReadOnly DataFile As String = Path.Combine(Server.Home, "data.json")

    Private Sub EditData(text As String, replacement As String)
        ' Asserting that the text is present makes the test fail if the shipped data changes,
        ' instead of running unedited; the next Synchronize sees the edit.
        Dim data As String = File.ReadAllText(DataFile)
        Assert.Contains(text, data)
        File.WriteAllText(DataFile, data.Replace(text, replacement))
    End Sub

    Private Function Synchronized() As clsServer
        ' A new clsServer is used on each call, so nothing carries over from earlier syncs.
        Dim s As New clsServer With {.MessagePointServer = Url}
        s.Synchronize()
        Return s
    End Function

    <Fact>
    Public Sub ChannelColumnsAreReadByTheirRules()
        ' Each edit feeds a column an empty, changed or edge value; the asserts below give the
        ' result, for example ChangePictureEvery 3 gives 30 minutes, an empty TickerColor gives
        ' "#808080", and position 0 gives "T".
        EditData("""ManageBackground"": true", """ManageBackground"": """"")
        EditData("""ChangePictureEvery"": 1", """ChangePictureEvery"": 3")
        EditData("""ScreenSaverTickerText"": ""Welcome to the reception""", """ScreenSaverTickerText"": ""Two\nlines""")
        EditData("""TickerFontSize"": 40", """TickerFontSize"": """"")
        EditData("""TickerColor"": ""#FFFFFF""", """TickerColor"": """"")
        EditData("""TickerHorizontalPosition"": 2", """TickerHorizontalPosition"": 0")
        Dim s As clsServer = Synchronized()
        Assert.True(s.ServerInfoLoaded)
        Assert.Equal("Reception", s.MessagePointChannel)
        Assert.True(s.ControlWallpaper)
        Assert.Equal(30, s.WallPaperSlideShowChangeEveryMinutes)
        Assert.Equal(Wallpaper.WallpaperStyle.Fill, s.WallPaperSlideShowStyle)
        Assert.Equal(clsServer.enumWallPaperType.Picture, s.WallPaperMode)
        Assert.Equal(Color.FromArgb(0, &H40, &H80).ToArgb, s.WallPaperColor.ToArgb)
        ' The escaped "\n" in the JSON reaches the ticker text as a space.
        Assert.Equal("Two lines", s.TickerText)
        Assert.Equal(40, s.TickerFontSize)
        Assert.Equal("#808080", s.TickerColor)
        Assert.Equal(200, s.TickerSpeed)
        Assert.Equal("T", s.TickerHorizontalPosition)
        ' Dates are compared with a one-second tolerance.
        Assert.Equal(File.GetLastWriteTimeUtc(Path.Combine(Server.Home, "files", "Welcome.pptx")), s.ActiveFileLastWriteUTC, TimeSpan.FromSeconds(1))

        EditData("""ManageScreenSaver"": true", """ManageScreenSaver"": false")
        EditData("""ChangePictureEvery"": 3", """ChangePictureEvery"": 9")
        ' Syncing the same instance again overwrites its values: ManageScreenSaver false clears
        ' ControlScreenSaver, and ChangePictureEvery 9 gives 1 minute.
        s.Synchronize()
        Assert.False(s.ControlScreenSaver)
        Assert.Equal(1, s.WallPaperSlideShowChangeEveryMinutes)
    End Sub

    <Fact>
    Public Sub AUserWithoutAChannelIsAnError()
        EditData("""ChannelID"": 1", """ChannelID"": 0")
        Dim s As New clsServer With {.MessagePointServer = Url}
        Dim errors As New List(Of String)
        ' Collects every raised error, so the assert checks that exactly one message arrived.
        AddHandler s.ErrorOccured, Sub(message) errors.Add(message)
        s.Synchronize()
        Assert.Equal({"User " & Environment.UserName & " is not assigned to a MessagePoint channel!"}, errors)
        Assert.False(s.ServerInfoLoaded)
    End Sub

    <Fact>
    Public Sub GetJsonReadsAnObjectAndAnArray()
        ' An object response becomes a one-row table.
        Assert.Equal("success", GetJSON(Url & "api/ClientAppApi/getdate").Rows(0)("Status"))
        ' Inserting an element at the start of the array gives two rows, in the order First then
        ' Welcome.
        EditData("""Notifications"": [", """Notifications"": [ { ""Title"": ""First"", ""Text"": ""One"" },")
        Dim notes As DataTable = GetJSON(Url & "api/ClientAppApi/GetTextNotification?username=" & Environment.UserName)
        Assert.Equal({"First", "Welcome"}, notes.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Title"))))
        ' An unreachable address yields Nothing rather than an exception.
        Assert.Null(GetJSON("http://127.0.0.1:1/api/ClientAppApi/getdate"))
    End Sub

    <Fact>
    Public Sub TheFileIsCopiedOnlyWhenItIsAnotherOrTheCopyIsGoneOrOlder()
        ' Removing the INI means the first copy starts with no cached file or FileID.
        File.Delete(ccINIFile)
        Dim s As clsServer = Synchronized()
        frmMain.CopyActiveFile(s)
        Dim cached As String = ReadIni(ccINIFile, "ScreenSaver", "CachedActiveFile")
        Assert.Equal("1", ReadIni(ccINIFile, "ScreenSaver", "ActiveFileCopied"))
        Assert.Equal(File.ReadAllBytes(s.ActiveFile), File.ReadAllBytes(cached))

        ' The same file, and a copy newer than the server's: kept, even if it differs.
        File.WriteAllText(cached, "kept")
        frmMain.CopyActiveFile(s)
        Assert.Equal("kept", File.ReadAllText(cached))

        ' Another FileID, a missing copy, an older copy: copied again. The copy of a file dated
        ' earlier than the last one takes the time of copying, so the players take it too.
        EditData("""FileID"": 1", """FileID"": 2")
        ' The server file is dated 10 days back, so the new copy must carry the current time,
        ' which the InRange check allows within a minute.
        File.SetLastWriteTimeUtc(s.ActiveFile, Date.UtcNow.AddDays(-10))
        s.Synchronize()
        frmMain.CopyActiveFile(s)
        Assert.NotEqual("kept", File.ReadAllText(cached))
        Assert.InRange(File.GetLastWriteTimeUtc(cached), Date.UtcNow.AddMinutes(-1), Date.UtcNow)
        Assert.Equal("2", ReadIni(ccINIFile, "ScreenSaver", "FileID"))
        ' A deleted copy is made again, even though FileID and dates are unchanged.
        File.Delete(cached)
        frmMain.CopyActiveFile(s)
        Assert.True(File.Exists(cached))
        File.WriteAllText(cached, "old")
        ' A copy one minute older than the server's file counts as stale and is replaced.
        File.SetLastWriteTimeUtc(cached, s.ActiveFileLastWriteUTC.AddMinutes(-1))
        frmMain.CopyActiveFile(s)
        Assert.NotEqual("old", File.ReadAllText(cached))
    End Sub

    <Fact>
    Public Sub ALogThatCannotBeWrittenNorReportedDoesNotStopTheCaller()
        ' The log folder cannot be made (a file holds its place), nor the event source registered.
        Dim blocked As String = "mp40test-" & Guid.NewGuid.ToString("N")
        Dim blocker As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), blocked)
        ' A file sits where the log folder would be created, and the event store path runs through
        ' that file, so neither can be made; the test passes if both calls return without
        ' throwing.
        File.WriteAllText(blocker, "")
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & blocker & "/events")
        Try
            Call New MP40Sync.Logging(blocked, "MP40Sync", "Sync", "1").LogMessageToFile("Sync message")
            Call New MP40ENTP.Logging(blocked, "MP40ENT", "Screen saver", "1").LogMessageToFile("Screen saver message")
        Finally
            ' Clearing the variable and deleting the file ensures later tests see neither.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            File.Delete(blocker)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the server and deletes its home along with the edited data.
        Server.Dispose()
    End Sub
End Class
