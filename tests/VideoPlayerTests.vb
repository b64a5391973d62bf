''' <summary>
''' The video screensaver (003) is built here but WPF does not run; its INI reader is where it meets
''' the Sync program.
''' </summary>
Public Class VideoPlayerTests
    <Fact>
    Public Sub ReadsWhatTheSyncProgramWritesAndEmptyForWhatIsMissing()
        Dim file As String = Path.GetTempFileName()
        MP40Sync.WriteIni(file, "Ticker", "TickerText", "Welcome to the reception")
        Dim ini As New MP40ENTV.INI(file)
        Assert.Equal("Welcome to the reception", ini.Read("TickerText", "Ticker"))
        Assert.Equal("", ini.Read("TickerSpeed", "Ticker"))
        IO.File.Delete(file)
    End Sub
End Class
