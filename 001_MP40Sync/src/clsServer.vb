' Holds the channel settings this client receives from a MessagePoint server and refreshes them on
' a timer. Setting MessagePointServer creates a one-shot timer once. When it fires, Synchronize
' fetches the channel info as a table and copies the first row into the private _Server_ fields,
' applying defaults and code translations. The handler then restarts the timer, so syncs run 60
' seconds apart and never overlap. The read-only properties expose those fields, and
' ServerInfoLoaded tells whether a full channel row has been applied since the server was last
' set.
Imports Newtonsoft.Json
Imports System.Timers
Imports System.Threading
Public Class clsServer
    ''' <summary>
    ''' Carries the message text; raised when the user has no channel or when a sync throws.
    ''' </summary>
    Public Event ErrorOccured(ByVal exception As String)
    ''' <summary>
    ''' Raised at the end of every sync that neither throws nor finds an unassigned user, including
    ''' one whose response held no rows.
    ''' </summary>
    Public Event ClearErrors()
    ''' <summary>
    ''' Reset to False whenever MessagePointServer is assigned and set to True only after
    ''' Synchronize applies a row whose channel ID is above zero.
    ''' </summary>
    Public ServerInfoLoaded As Boolean = False
    ''' <summary>
    ''' Member values match the integer BackgroundType codes that Synchronize casts straight to this
    ''' type, e.g. 3 becomes SlideShow.
    ''' </summary>
    Public Enum enumWallPaperType
        Unknown = 0
        Picture = 1
        SolidColor = 2
        SlideShow = 3
    End Enum

    ''' <summary>
    ''' One-shot timer (AutoReset False); its Elapsed handler restarts it after each sync.
    ''' </summary>
    Private WithEvents _tmrRefresh As Timers.Timer

    Private _Server_ChannelID As Integer
    Private _Server_Channel As String
    Private _Server_ControlScreenSaver As Boolean
    Private _Server_ControlWallpaper As Boolean
    Private _Server_ControlLockScreen As Boolean
    Private _server_ScreenSaverEXE As String
    Private _Server_ScreenSaveTimeout As Integer
    Private _Server_TickerText As String
    Private _Server_TickerFontSize As Integer
    Private _Server_TickerFontFamily As String
    Private _Server_TickerColor As String
    Private _Server_TickerDirection As Integer
    Private _Server_TickerSpeed As Integer
    Private _Server_TickerHorizontalPosition As String
    Private _Server_ActiveFile As String
    Private _Server_FileID As Integer
    Private _Server_ActiveFileLastWriteUTC As DateTime
    Private _Server_RunNativePowerPoint As Boolean
    Private _Server_WallPaperMode As enumWallPaperType
    Private _Server_WallPaperPicture As String
    Private _Server_WallPaperPictureFit As Wallpaper.WallpaperStyle
    Private _Server_WallPaperColor As System.Drawing.Color
    Private _Server_WallPaperSlideShowFolder As String
    Private _Server_WallPaperSlideShowStyle As Wallpaper.WallpaperStyle
    Private _Server_WallPaperSlideShowShuffle As Boolean
    Private _Server_WallPaperSlideShowChangeEveryMinutes As Integer
    Private _Server_LockScreenPicture As String
    ''' <summary>
    ''' Zero or less after a sync means the server returned no channel for this user.
    ''' </summary>
    Public ReadOnly Property MessagePointChannelID() As Integer
        Get
            Return (_Server_ChannelID)
        End Get
    End Property
    Public ReadOnly Property MessagePointChannel() As String
        Get
            Return (_Server_Channel)
        End Get
    End Property
    ''' <summary>
    ''' Seconds between server syncs; the MessagePointServer setter multiplies it by 1000 to get a
    ''' 60000 ms timer interval.
    ''' </summary>
    Public ReadOnly Property SyncServerSettingsInterval() As Integer
        Get
            Return 60
        End Get
    End Property
    Public ReadOnly Property SyncNotificationsInterval() As Integer
        Get
            Return 10
        End Get
    End Property

    Private _MessagePointServer As String
    Public Property MessagePointServer() As String
        Get
            Return (_MessagePointServer)
        End Get
        Set(ByVal value As String)
            ' Changing the server invalidates loaded settings. The timer is created only on the
            ' first non-Nothing assignment; later assignments keep it, and assigning Nothing does
            ' not stop one that is running.
            _MessagePointServer = value
            ServerInfoLoaded = False
            If value IsNot Nothing Then
                If _tmrRefresh Is Nothing Then
                    _tmrRefresh = New Timers.Timer
                    With _tmrRefresh
                        .Interval = SyncServerSettingsInterval * 1000
                        .AutoReset = False
                        .Start()
                    End With
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property ControlScreenSaver() As Boolean
        Get
            Return (_Server_ControlScreenSaver)
        End Get
    End Property

    Public ReadOnly Property ControlWallpaper() As Boolean
        Get
            Return (_Server_ControlWallpaper)
        End Get
    End Property

    Public ReadOnly Property ControlLockScreen() As Boolean
        Get
            Return (_Server_ControlLockScreen)
        End Get
    End Property

    Public ReadOnly Property ScreenSaveTimeOut() As Integer
        Get
            Return (_Server_ScreenSaveTimeout)
        End Get
    End Property

    Public ReadOnly Property TickerText() As String
        Get
            Return (_Server_TickerText)
        End Get
    End Property
    Public ReadOnly Property TickerFontSize() As Integer
        Get
            Return (_Server_TickerFontSize)
        End Get
    End Property
    Public ReadOnly Property TickerFontFamily() As String
        Get
            Return (_Server_TickerFontFamily)
        End Get
    End Property
    Public ReadOnly Property TickerColor() As String
        Get
            Return (_Server_TickerColor)
        End Get
    End Property
    Public ReadOnly Property TickerDirection() As Integer
        Get
            Return (_Server_TickerDirection)
        End Get
    End Property
    Public ReadOnly Property TickerSpeed() As Integer
        Get
            Return (_Server_TickerSpeed)
        End Get
    End Property
    Public ReadOnly Property TickerHorizontalPosition() As String
        Get
            Return (_Server_TickerHorizontalPosition)
        End Get
    End Property
    Public ReadOnly Property ActiveFile() As String
        Get
            Return (_Server_ActiveFile)
        End Get
    End Property
    Public ReadOnly Property FileID() As Integer
        Get
            Return (_Server_FileID)
        End Get
    End Property
    Public ReadOnly Property ActiveFileLastWriteUTC() As DateTime
        Get
            Return (_Server_ActiveFileLastWriteUTC)
        End Get
    End Property
    Public ReadOnly Property RunNativePowerPoint() As Boolean
        Get
            Return (_Server_RunNativePowerPoint)
        End Get
    End Property
    Public ReadOnly Property WallPaperMode() As enumWallPaperType
        Get
            Return (_Server_WallPaperMode)
        End Get
    End Property
    Public ReadOnly Property WallPaperPicture() As String
        Get
            Return (_Server_WallPaperPicture)
        End Get
    End Property
    Public ReadOnly Property WallPaperPictureFit() As Wallpaper.WallpaperStyle
        Get
            Return (_Server_WallPaperPictureFit)
        End Get
    End Property
    Public ReadOnly Property WallPaperColor() As System.Drawing.Color
        Get
            Return (_Server_WallPaperColor)
        End Get
    End Property
    Public ReadOnly Property WallPaperSlideShowFolder() As String
        Get
            Return (_Server_WallPaperSlideShowFolder)
        End Get
    End Property
    Public ReadOnly Property WallPaperSlideShowStyle() As Wallpaper.WallpaperStyle
        Get
            Return (_Server_WallPaperSlideShowStyle)
        End Get
    End Property
    Public ReadOnly Property WallPaperSlideShowShuffle() As Boolean
        Get
            Return (_Server_WallPaperSlideShowShuffle)
        End Get
    End Property

    Public ReadOnly Property WallPaperSlideShowChangeEveryMinutes() As Integer
        Get
            Return (_Server_WallPaperSlideShowChangeEveryMinutes)
        End Get
    End Property
    Public ReadOnly Property LockScreenPicture() As String
        Get
            Return (_Server_LockScreenPicture)
        End Get
    End Property
    Public Sub Synchronize()
        Try
            Dim dt As DataTable

            ' The server string is joined directly to the API path, so it must end with a slash.
            ' The user name and computer name are passed as query values.
            dt = modFunctions.GetJSON(MessagePointServer & "api/ClientAppApi/GetChannelInfo?username=" & Environment.UserName & "&computername=" & My.Computer.Name)

            ' A Nothing table or one without rows leaves every field as it was, and the method
            ' still reaches ClearErrors.
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim dr As DataRow
                    dr = dt.Rows(0)
                    _Server_ChannelID = CType(dr.Item("ID"), Integer)
                    _Server_Channel = CType(dr.Item("Name"), String)
                    ' For a channel ID of zero or less, the alert is logged and raised, and the
                    ' method exits before ClearErrors without setting ServerInfoLoaded.
                    If _Server_ChannelID > 0 Then
                        ' Each flag is True for any value other than the text "false", so an empty
                        ' value also turns it on.
                        _Server_ControlScreenSaver = CBool(dr.Item("ManageScreenSaver") <> "false")
                        _Server_ControlWallpaper = CBool(dr.Item("ManageBackground") <> "false")
                        _Server_ControlLockScreen = CBool(dr.Item("ManageLockScreen") <> "false")
                        _Server_ActiveFile = CType(dr.Item("Filename"), String)
                        _Server_FileID = CType(dr.Item("FileID"), Integer)
                        ' ToUniversalTime treats a parsed time without a zone as local time and
                        ' shifts it to UTC.
                        _Server_ActiveFileLastWriteUTC = Convert.ToDateTime(dr.Item("FilenameLastWriteUTC")).ToUniversalTime()
                        _Server_RunNativePowerPoint = CBool(dr.Item("RunNativePowerPoint") <> "false")
                        _Server_ScreenSaveTimeout = CType(dr.Item("ScreenSaveTimeOut"), Integer)
                        _Server_LockScreenPicture = CType(dr.Item("LoginPicture"), String)
                        _Server_WallPaperMode = CType(dr.Item("BackgroundType"), Integer)
                        _Server_WallPaperPicture = CType(dr.Item("Picture"), String)
                        _Server_WallPaperPictureFit = CType(dr.Item("PictureFit"), Wallpaper.WallpaperStyle)
                        Dim strColor As String
                        ' Appending an empty string turns a DBNull cell into empty text. An empty
                        ' colour keeps the colour from the previous sync; otherwise an HTML colour
                        ' string such as #FF0000 is parsed.
                        strColor = Trim(dr.Item("SlideShowBackGroundColor") & "")
                        If strColor <> "" Then
                            _Server_WallPaperColor = System.Drawing.ColorTranslator.FromHtml(strColor)
                        End If
                        _Server_WallPaperSlideShowFolder = CType(dr.Item("SlideShowFolder"), String)
                        ' The server's fit code is one higher than the WallpaperStyle value, so 1
                        ' maps to 0; PictureFit above is cast without this shift.
                        _Server_WallPaperSlideShowStyle = CType(dr.Item("SlideShowFit") - 1, Wallpaper.WallpaperStyle)
                        _Server_WallPaperSlideShowShuffle = CBool(dr.Item("Shuffle") <> "false")
                        Dim minutes As Object = dr.Item("ChangePictureEvery")
                        ' Translates the server's interval code into minutes: codes 1 to 6 become
                        ' 1, 10, 30, 60, 360 and 1440, and any other code falls back to 1 minute.
                        If minutes = 1 Then
                            _Server_WallPaperSlideShowChangeEveryMinutes = 1
                        ElseIf minutes = 2 Then
                            _Server_WallPaperSlideShowChangeEveryMinutes = 10
                        ElseIf minutes = 3 Then
                            _Server_WallPaperSlideShowChangeEveryMinutes = 30
                        ElseIf minutes = 4 Then
                            _Server_WallPaperSlideShowChangeEveryMinutes = 60
                        ElseIf minutes = 5 Then
                            _Server_WallPaperSlideShowChangeEveryMinutes = 360
                            '06:00
                        ElseIf minutes = 6 Then
                            _Server_WallPaperSlideShowChangeEveryMinutes = 1440
                            'Daily
                        Else
                            _Server_WallPaperSlideShowChangeEveryMinutes = 1
                        End If

                        ' CR and LF are each replaced by a space, so a CRLF pair becomes two
                        ' spaces and the ticker text stays on one line.
                        _Server_TickerText = (dr.Item("ScreenSaverTickerText") & "").Replace(vbCr, " ").Replace(vbLf, " ")
                        ' Empty values fall back to defaults: font size 40 here, then colour
                        ' #808080, direction 0, speed 50 and position code 2 below.
                        _Server_TickerFontSize = If(dr.Item("TickerFontSize") <> "", CType(dr.Item("TickerFontSize"), Integer), 40)
                        _Server_TickerFontFamily = "Arial"
                        If Not IsDBNull(dr.Item("TickerFontFamily")) Then
                            Dim bFound As Boolean = False
                            ' The requested family is kept only if an installed family has the
                            ' same name ignoring case. Otherwise Arial stays and a warning is
                            ' logged.
                            For Each f As FontFamily In FontFamily.Families
                                If f.Name.ToLower = dr.Item("TickerFontFamily").ToString.ToLower Then
                                    _Server_TickerFontFamily = CType(dr.Item("TickerFontFamily"), String)
                                    bFound = True
                                    Exit For
                                End If
                            Next f
                            If Not bFound Then
                                _logging.LogMessageToFile("Warning. Font " & dr.Item("TickerFontFamily") & " not installed. ")
                            Else
                                _logging.LogMessageToFile("Font " & dr.Item("TickerFontFamily") & " found. ")
                            End If
                        End If
                        _Server_TickerColor = If(dr.Item("TickerColor") <> "", CType(dr.Item("TickerColor"), String), "#808080")
                        _Server_TickerDirection = If(dr.Item("TickerDirection") <> "", CType(dr.Item("TickerDirection"), Integer), 0)
                        ' Speed is the server value times four, so the default of 50 yields 200.
                        _Server_TickerSpeed = CInt(If(dr.Item("TickerSpeed") <> "", dr.Item("TickerSpeed"), 50) * 4)
                        Dim p As Integer = If(dr.Item("TickerHorizontalPosition") <> "", CType(dr.Item("TickerHorizontalPosition"), Integer), 2)
                        ' Codes 0, 1 and 2 map to T, C and B. Any other code leaves the position
                        ' from the previous sync, which is Nothing before the first.
                        Select Case p
                            Case 0
                                _Server_TickerHorizontalPosition = "T"
                            Case 1
                                _Server_TickerHorizontalPosition = "C"
                            Case 2
                                _Server_TickerHorizontalPosition = "B"
                            Case Else
                        End Select
                        ServerInfoLoaded = True
                    Else
                        Dim strAlert As String = "User " & Environment.UserName & " is not assigned to a MessagePoint channel!"
                        _logging.LogMessageToFile(strAlert)
                        RaiseEvent ErrorOccured(strAlert)
                        Exit Sub
                    End If

                End If
            End If
            RaiseEvent ClearErrors()

        Catch ex As Exception
            ' Logs and raises the message, then rethrows so a direct caller sees the failure; in
            ' the timer handler, On Error Resume Next absorbs it.
            _logging.LogMessageToFile("Error on sync: " & ex.Message)
            RaiseEvent ErrorOccured(ex.Message)
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Runs a sync and then restarts the one-shot timer, so the next sync begins 60 seconds after
    ''' this one ends. On Error Resume Next lets the restart happen even when Synchronize throws.
    ''' </summary>
    Private Sub _tmrRefresh_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _tmrRefresh.Elapsed
        On Error Resume Next
        Synchronize()
        If _tmrRefresh IsNot Nothing Then
            _tmrRefresh.Start()
        End If

    End Sub

    Private Sub _tmrRefresh_Disposed(sender As Object, e As EventArgs) Handles _tmrRefresh.Disposed

    End Sub
End Class
