''' <summary>
''' Sets the current user's desktop picture and how it fits the screen.
''' </summary>
Public Class Wallpaper
    ''' <summary>The fits that Windows offers, in its order.</summary>
    Public Enum WallpaperStyle
        Fill
        Fit
        Stretch
        Tile
        Center
        Span
    End Enum

    Private Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As String, ByVal fuWinIni As Integer) As Integer
    Private Const SPI_SETDESKWALLPAPER As Integer = 20
    Private Const SPIF_UPDATEINIFILE As Integer = &H1
    Private Const SPIF_SENDWININICHANGE As Integer = &H2

    ' The registry's WallpaperStyle and TileWallpaper for each style, in the order of the enum.
    Private Shared ReadOnly RegistryValues As String(,) = {{"10", "0"}, {"6", "0"}, {"2", "0"}, {"0", "1"}, {"0", "0"}, {"22", "0"}}

    ''' <summary>
    ''' Errors are logged, not raised.
    ''' </summary>
    Public Sub SilentSet(ByVal file As String, ByVal style As WallpaperStyle)
        Try
            Dim key As String = "HKEY_CURRENT_USER\Control Panel\Desktop"
            My.Computer.Registry.SetValue(key, "Wallpaper", file)
            My.Computer.Registry.SetValue(key, "WallpaperStyle", RegistryValues(style, 0))
            My.Computer.Registry.SetValue(key, "TileWallpaper", RegistryValues(style, 1))
            SystemParametersInfo(SPI_SETDESKWALLPAPER, 0, file, SPIF_UPDATEINIFILE Or SPIF_SENDWININICHANGE)
        Catch ex As Exception
            _logging.LogMessageToFile("Wallpaper error: " & ex.Message)
        End Try
    End Sub
End Class
