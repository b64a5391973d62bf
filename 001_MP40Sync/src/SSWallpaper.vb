' Cycles the desktop wallpaper through the .jpg, .png and .bmp files of one folder. Set loads the
' folder's paths into a queue, shows the first one at once and starts a repeating timer. Each tick
' dequeues the next path and reloads the folder once the queue is empty, so the sequence repeats
' for as long as the timer runs. Stop halts the timer but leaves the queue as it is.
Imports System.Timers
Public Class SSWallpaper
    Private _Folder As String
    Private _Style As Wallpaper.WallpaperStyle
    Private _shuffle As Boolean
    Private _min As Integer
    Private WithEvents _tmr As Timers.Timer
    Private bgImages As New Queue(Of String)

    ''' <summary>
    ''' Shuffle is an Integer stored in a Boolean, so any nonzero value turns shuffling on. min is
    ''' the interval in minutes, so 10 gives 10 * 60 * 1000 = 600000 ms. If the folder yields no
    ''' images, the earlier timer stays stopped and no new one is made.
    ''' </summary>
    Public Sub [Set](ByVal Folder As String, ByVal style As Wallpaper.WallpaperStyle, ByVal Shuffle As Integer, min As Integer)
        On Error Resume Next
        _Folder = Folder
        _Style = style
        _shuffle = Shuffle
        _min = min
        If _tmr IsNot Nothing Then
            _tmr.Stop()
        End If
        FillQueue()
        If bgImages.Count > 0 Then
            ShowNextPicture()
            _tmr = New Timers.Timer(_min * 60 * 1000)
            _tmr.AutoReset = True
            _tmr.Start()
        End If
    End Sub
    Public Sub [Stop]()
        On Error Resume Next
        If _tmr IsNot Nothing Then
            _tmr.Stop()
        End If
    End Sub
    Private Sub FillQueue()
        If _Folder IsNot Nothing AndAlso _Folder <> "" AndAlso System.IO.Directory.Exists(_Folder) Then
            Dim files As List(Of String) = New List(Of String)
            For Each file As String In My.Computer.FileSystem.GetFiles(_Folder)
                Dim strExt As String = System.IO.Path.GetExtension(file).ToLower
                Select Case strExt
                    Case ".jpg"
                        files.Add(file)
                    Case ".png"
                        files.Add(file)
                    Case ".bmp"
                        files.Add(file)
                End Select
            Next
            If _shuffle Then
                ' Lists of one or two files keep their directory order even with shuffling on.
                If files.Count > 2 Then
                    files = (From d In files
                      Order By Guid.NewGuid).ToList()
                End If
            End If
            bgImages = New Queue(Of String)
            For Each file As String In files
                bgImages.Enqueue(file)
            Next
        End If
    End Sub

    Private Sub _tmr_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _tmr.Elapsed
        On Error Resume Next

        If bgImages IsNot Nothing Then
            ' Refilling here also reshuffles when shuffling is on, so each pass through the folder
            ' can run in a new order.
            If bgImages.Count = 0 Then
                FillQueue()
            End If
        End If
        If bgImages IsNot Nothing Then
            If bgImages.Count > 0 Then
                ShowNextPicture()
            End If
        End If
    End Sub

    Private Sub ShowNextPicture()
        On Error Resume Next
        If bgImages IsNot Nothing Then
            Dim file As String = bgImages.Dequeue()
            Dim w As New Wallpaper
            Call w.SilentSet(file, _Style)
        End If
    End Sub
End Class
