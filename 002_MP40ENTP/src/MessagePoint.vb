' Plays a PowerPoint file as an unattended full-screen slideshow by driving PowerPoint through
' COM, and shuts it down again. StartScreenSaver checks the file, starts PowerPoint once, opens
' the deck, runs the show and starts a 10-second timer that keeps the show window in front. It
' also reports a view to a server in the background. EndScreenSaver exits the show, closes the
' deck and quits PowerPoint only if nothing else is open, while a watchdog thread ends the process
' after 60 seconds if shutdown stalls. _PPT, _PP, _SS and _PowerPointRunning are shared by all
' these steps, and the settings properties store their values in module-level fields rather than
' in the object.
Option Explicit On
Imports System.Runtime.InteropServices
Imports MP40ENTP.ModVersionSpecific
Imports System.Threading
Imports System.IO
Imports System.Windows
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Public Class MessagePoint

  ''' <summary>
  ''' PowerPoint application created by StartPowerPoint and reused by later starts while
  ''' _PowerPointRunning is True; its events are handled by the _PPT_ methods near the end.
  ''' </summary>
  Private WithEvents _PPT As Microsoft.Office.Interop.PowerPoint.Application
  ''' <summary>
  ''' Set in StartScreenSaver from the last item of the Presentations collection, and closed by
  ''' EndScreenSaver.
  ''' </summary>
  Private WithEvents _PP As Microsoft.Office.Interop.PowerPoint.Presentation
  ' SlideshowWindow used for 2007 and newer to bring to front.
  Private WithEvents _SS As Microsoft.Office.Interop.PowerPoint.SlideShowWindow
  ''' <summary>
  ''' A new timer is created on each start. Elapsed is raised on a thread-pool thread, so its
  ''' handler calls PowerPoint off the UI thread.
  ''' </summary>
  Private WithEvents _tmrBringToFront As Timers.Timer

  ''' <summary>
  ''' Prevents a second PowerPoint instance from being created. It becomes True only after startup
  ''' succeeds, and StopPowerPoint resets it in a Finally block even if quitting fails.
  ''' </summary>
  Private _PowerPointRunning As Boolean = False

  Private _ret_subscriptionActivationCode As String
  Public ReadOnly Property NewActivationCode As String
    Get
      Return _ret_subscriptionActivationCode
    End Get
  End Property


  ''' <summary>
  ''' New business object.
  ''' </summary>
  ''' <param name="ProductCode"></param>
  ''' <param name="Language"></param>
  ''' <param name="Username"></param>
  ''' <param name="Password"></param>
  ''' <param name="SubscriptionActivationCode"></param>
  ''' <remarks></remarks>
  Public Sub New(ProductCode As String, Language As String, Username As String, Password As String, SubscriptionActivationCode As String)

  End Sub

  ''' <summary>
  ''' These four properties read and write module-level fields in ModVersionSpecific, so every
  ''' MessagePoint instance sees the same values.
  ''' </summary>
  Public Property ProgramGroupName As String
    Get
      Return ModVersionSpecific._ProgramGroupName
    End Get
    Set(value As String)
      ModVersionSpecific._ProgramGroupName = value
    End Set
  End Property

  Public Property ProgramName As String
    Get
      Return ModVersionSpecific._ProgramName
    End Get
    Set(value As String)
      ModVersionSpecific._ProgramName = value
    End Set
  End Property

  Public Property ProgramCompany As String
    Get
      Return ModVersionSpecific._ProgramCompany
    End Get
    Set(value As String)
      ModVersionSpecific._ProgramCompany = value
    End Set
  End Property

  Public Property EventLogName As String
    Get
      Return ModVersionSpecific._EventLogName
    End Get
    Set(value As String)
      ModVersionSpecific._EventLogName = value
    End Set
  End Property

  ''' <summary>
  ''' EndOnMouse is what OpenPresentation and StartPowerPointSlideShow check before forcing kiosk
  ''' mode, slide timings and a hidden pointer; EndOnKeyboard is only logged here.
  ''' </summary>
  Public Property EndOnKeyboard As Boolean
    Get
      Return Variables._EndOnKeyboard
    End Get
    Set(value As Boolean)
      Variables._EndOnKeyboard = value
    End Set
  End Property

  Public Property EndOnMouse As Boolean
    Get
      Return Variables._EndOnMouse
    End Get
    Set(value As Boolean)
      Variables._EndOnMouse = value
    End Set
  End Property

  ''' <summary>
  ''' Must name an existing file before StartScreenSaver is called; otherwise the start is logged as
  ''' an error and nothing runs.
  ''' </summary>
  Public _Presentation As String = ""
  Public Property Presentation As String
    Get
      Return _Presentation
    End Get
    Set(value As String)
      _Presentation = value
    End Set

  End Property

  Public _ScreenSaverEnded As Boolean = False

  ''' <summary>
  ''' Sent to the server as the FileID query value each time a show starts.
  ''' </summary>
  Public _FileID As Integer

  Public Property FileID As Integer
    Get
      Return _FileID
    End Get
    Set(value As Integer)
      _FileID = value
    End Set
  End Property


  ''' <summary>
  ''' All errors are caught and logged rather than rethrown, so a caller cannot tell from the return
  ''' whether the show started.
  ''' </summary>
  Public Sub StartScreenSaver()
    Try
      ' A Static local in an instance method keeps its value per object, so the pointer is moved
      ' only on the first start of each MessagePoint.
      Static StartScreenSaverFirstTime As Boolean = True
      Variables._Logging.LogMessageToFile("Starting screensaver")
      Variables._Logging.LogMessageToFile("Parameter Presentation " & _Presentation)
      Variables._Logging.LogMessageToFile("Parameter EndOnKeyboard " & Variables._EndOnKeyboard.ToString)
      Variables._Logging.LogMessageToFile("Parameter EndOnMouse " & Variables._EndOnMouse.ToString)
      If _Presentation = "" Then
        Throw New Exception("No presentation set.")
      End If
      If System.IO.File.Exists(_Presentation) = False Then
        Throw New Exception("Cannot locate presentation " & _Presentation)
      End If
      If StartScreenSaverFirstTime Then
        ' Moves the mouse to the bottom-right corner of the primary screen's working area, out of
        ' the way of the slideshow.
        System.Windows.Forms.Cursor.Position = New System.Drawing.Point(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height)
      End If

      Variables._Logging.LogMessageToFile("Starting full PowerPoint")

      ' On later starts PowerPoint is already running, so only the presentation is opened again.
      If Not _PowerPointRunning Then
        StartPowerPoint()
      End If

      OpenPresentation(Presentation)
      ' required by win95/98
      Forms.Application.DoEvents()
      ' Takes the last presentation in the collection instead of OpenPresentation's return value,
      ' relying on the newly opened deck being appended at the end.
      _PP = _PPT.Presentations(_PPT.Presentations.Count)
      _SS = StartPowerPointSlideShow(_PP)
      ' required by win95/98
      Forms.Application.DoEvents()
      ' Fires every 10000 ms with AutoReset, so the show window is pushed to the front every 10
      ' seconds until EndScreenSaver stops the timer.
      _tmrBringToFront = New Timers.Timer
      With _tmrBringToFront
        .AutoReset = True
        .Interval = 10000
        .Start()
      End With

      StartScreenSaverFirstTime = False
      ' Not awaited, so the server call runs in the background and cannot delay or fail the start.
      Call IncementMPViewCountAsync(FileID)
      Variables._Logging.LogMessageToFile("Screensaver started")
    Catch ex As Exception
      Variables._Logging.LogMessageToFile("StartScreenSaver error: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' The URL is the Server value with the API path and FileID appended directly, so Server must end
  ''' with a slash. On Error Resume Next discards any network failure, and the response text is
  ''' ignored.
  ''' </summary>
  Public Sub IncementMPViewCount(FileID As Integer)
    On Error Resume Next
    Dim url As String = Server & "api/ClientAppApi/IncrementVideo?FileID=" & FileID
    Dim wc As Net.WebClient = New Net.WebClient()
    wc.DownloadString(url)
  End Sub

  ''' <summary>
  ''' Runs the blocking WebClient call on the thread pool. The function returns no value, so the
  ''' Task completes with Nothing.
  ''' </summary>
  Public Async Function IncementMPViewCountAsync(FileID As Integer) As Threading.Tasks.Task(Of String)

    Await Task.Run(Sub() IncementMPViewCount(FileID))
  End Function

  Private ReadOnly Property Server As String
    Get
      ' Goes three folders up from the roaming application data folder, then into a fixed
      ' subfolder holding an INI named after the product code. The file is read on every access,
      ' so a changed Server value applies to the next view count.
      Dim iniFile As String = Path.Combine(Path.GetFullPath(Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "..\..\..\")), "ValneRio\" & _ProductCode & ".INI")

      ' Get values from INI file.
      Return ReadIni(iniFile, "Connection", "Server")
    End Get
  End Property

  ''' <summary>
  ''' Starts the watchdog first so the process still ends if a COM call below hangs. It then exits
  ''' the show, closes the deck, quits PowerPoint if requested and stops the timer; each step logs
  ''' its own error and lets the next one run.
  ''' </summary>
  Public Sub EndScreenSaver(TerminatePowerPoint As Boolean, AndExit As Boolean)
    Dim FinalObj As New FinalTerminate
    Dim FinalThread As New System.Threading.Thread(AddressOf FinalObj.Terminate)

    Try
      Variables._Logging.LogMessageToFile("Ending screen saver")

      Try
        ' As a background thread, the watchdog does not keep the process alive by itself.
        FinalThread.IsBackground = True
        FinalThread.Start()
      Catch ex As Exception
      End Try

      If _SS IsNot Nothing Then
        Variables._Logging.LogMessageToFile("Stop slideshow")
        ' The loop makes a single attempt: Exit For on success, and any error is logged before
        ' moving on to closing the presentation.
        For n As Integer = 1 To 1
          Try
            If _SS IsNot Nothing Then
              _SS.View.Exit()
            End If
            Exit For
          Catch e As Exception
            If n < 1 Then
              Thread.Sleep(10)
            Else
              ' Eat slideshow exit errors
              Variables._Logging.LogMessageToFile(e.Message)
            End If
          End Try
        Next
      End If

      If _PP IsNot Nothing Then
        Variables._Logging.LogMessageToFile("Stop presentation")
        For n As Integer = 1 To 1
          Try
            ' The Count check skips the close when PowerPoint no longer holds any presentation,
            ' for example because the user already closed it.
            If _PP IsNot Nothing AndAlso _PPT.Presentations.Count > 0 Then
              ' Marking the presentation saved before Close stops PowerPoint from asking to save
              ' the slide deletions and setting changes. Only the screensaver's own presentation
              ' is closed, not whichever other one PowerPoint holds last.
              If _PP.Saved = 0 Then
                _PP.Saved = Microsoft.Office.Core.MsoTriState.msoTrue
              End If
              _PP.Close()
            End If
            Exit For
          Catch e As Exception
            If n < 1 Then
              Thread.Sleep(10)
            Else
              Variables._Logging.LogMessageToFile(e.Message)
            End If
          End Try
        Next
      End If

      If TerminatePowerPoint AndAlso _PPT IsNot Nothing Then
        Variables._Logging.LogMessageToFile("Exit PowerPoint")
        For n As Integer = 1 To 1
          Try

            ' PowerPoint is quit only when it holds no presentation and no show window. For
            ' example, if the user has another deck open, Presentations.Count is 1 and PowerPoint
            ' keeps running.
            If _PPT.Presentations.Count = 0 And _PPT.SlideShowWindows.Count = 0 Then
              StopPowerPoint()
            End If
            Exit For
          Catch e As Exception
            If n < 1 Then
              Thread.Sleep(10)
            Else
              Variables._Logging.LogMessageToFile(e.Message)
            End If
          End Try
        Next
      End If

      ' Stopping the timer keeps Elapsed from calling into the PowerPoint objects that were just
      ' closed or released.
      If _tmrBringToFront IsNot Nothing Then
        _tmrBringToFront.Stop()
      End If
    Catch ex As Exception
      Variables._Logging.LogMessageToFile(ex.Message)
    Finally
      ' End stops the whole process at once, so nothing after it in this method runs.
      If AndExit Then
        Try
          End
          _ScreenSaverEnded = True
        Catch ex As Exception
          Variables._Logging.LogMessageToFile("AndExit error: " & ex.Message)
        End Try
      End If
    End Try
    ' Reached only when AndExit is False. Aborting the watchdog here prevents it from ending the
    ' process 60 seconds later.
    Try
      If FinalObj IsNot Nothing AndAlso FinalThread IsNot Nothing Then
        FinalThread.Abort()
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Final terminate thread. Ends the application if shutdown does not complete.
  ''' </summary>
  Friend Class FinalTerminate
    ''' <summary>
    ''' Runs on the watchdog thread: after 60 seconds it ends the process, unless EndScreenSaver has
    ''' aborted the thread first.
    ''' </summary>
    Friend Sub Terminate()
      ' Wait 60 seconds before ending the application.
      System.Threading.Thread.Sleep(60000)
      End
    End Sub
  End Class


#Region "PowerPoint"
  ''' <summary>
  ''' Tries up to 50 times, 100 ms apart (about 5 seconds), because the COM server may refuse calls
  ''' while it launches. The last failure is rethrown with the same message, and StartScreenSaver
  ''' logs it.
  ''' </summary>
  Private Sub StartPowerPoint()
    For n As Integer = 1 To 50
      Try
        _PPT = CType(CreateObject("PowerPoint.Application"), Microsoft.Office.Interop.PowerPoint.Application)

        Try

          ' The taskbar setting is applied only for versions starting 9., 10. or 11.; an error
          ' here is ignored so startup continues.
          If _PPT.Version.StartsWith("9.") Or _PPT.Version.StartsWith("10.") Or _PPT.Version.StartsWith("11.") Then
            _PPT.ShowWindowsInTaskbar = Microsoft.Office.Core.MsoTriState.msoFalse
          End If
        Catch ex1 As Exception

        End Try

        ' PowerPoint is made visible but minimized, so the editing window stays out of sight
        ' behind the full-screen show.
        _PPT.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
        _PPT.WindowState = Microsoft.Office.Interop.PowerPoint.PpWindowState.ppWindowMinimized
        _PPT.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
        Variables._Logging.LogMessageToFile("PowerPoint started")
        _PowerPointRunning = True
        Exit For
      Catch ex As Exception
        If n < 50 Then
          Thread.Sleep(100)
        Else
          Throw New Exception(ex.Message)
        End If
      End Try
    Next
  End Sub

  ''' <summary>
  ''' The three msoFalse arguments open the file not read-only, not untitled and without a document
  ''' window. Each retry runs the whole block again, including Open.
  ''' </summary>
  Private Function OpenPresentation(ByVal pres As String) As PowerPoint.Presentation
    For n As Integer = 1 To 50
      Try
        Variables._Logging.LogMessageToFile("Opening presentation " & pres)
        OpenPresentation = _PPT.Presentations.Open(pres, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoFalse)
        Variables._Logging.LogMessageToFile("Presentation " & pres & " opened")
        ' Delete all hidden slides.
        ' Must delete backwards,
        For i As Integer = OpenPresentation.Slides.Count To 1 Step -1
          If OpenPresentation.Slides(i).SlideShowTransition.Hidden Then
            OpenPresentation.Slides(i).Delete()
          End If
        Next
        Exit For
      Catch ex As Exception
        If n < 50 Then
          Thread.Sleep(100)
        Else
          Throw New Exception(ex.Message)
        End If
      End Try
    Next
    ' The settings check runs only when the open succeeded, and it has its own 50 retries.
    If OpenPresentation IsNot Nothing Then
      For n As Integer = 1 To 50
        Variables._Logging.LogMessageToFile("Checking presentation ")
        Try
          ' Check the presentation.
          If EndOnMouse Then
            If OpenPresentation.SlideShowSettings.LoopUntilStopped Then OpenPresentation.SlideShowSettings.LoopUntilStopped = MsoTriState.msoFalse
            ' Check ShowType 
            If OpenPresentation.SlideShowSettings.ShowType <> PowerPoint.PpSlideShowType.ppShowTypeKiosk Then
              OpenPresentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeKiosk
            End If
            ' Check advanced mode
            If OpenPresentation.SlideShowSettings.AdvanceMode <> PowerPoint.PpSlideShowAdvanceMode.ppSlideShowUseSlideTimings Then
              OpenPresentation.SlideShowSettings.AdvanceMode = PowerPoint.PpSlideShowAdvanceMode.ppSlideShowUseSlideTimings
            End If
            ' Check each slide.
            Dim objSlide As Microsoft.Office.Interop.PowerPoint.Slide
            Dim ip As Integer
            For ip = 1 To OpenPresentation.Slides.Count
              objSlide = OpenPresentation.Slides.Item(ip)
              With objSlide
                ' Every slide is set to advance on time. A zero time becomes 5 seconds only when
                ' there is more than one slide, so 3 untimed slides each show for 5 s while a
                ' single slide stays put.
                If .SlideShowTransition.AdvanceOnTime = Microsoft.Office.Core.MsoTriState.msoFalse Then .SlideShowTransition.AdvanceOnTime = Microsoft.Office.Core.MsoTriState.msoTrue
                If .SlideShowTransition.AdvanceTime = 0 AndAlso OpenPresentation.Slides.Count > 1 Then .SlideShowTransition.AdvanceTime = 5
              End With
            Next
            ' Releases the COM wrapper of the last slide visited in the loop.
            If objSlide IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(objSlide) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objSlide)
          End If
          Variables._Logging.LogMessageToFile("Presentation checked")
          Exit For
        Catch ex As Exception
          If n < 50 Then
            Thread.Sleep(100)
          Else
            Throw New Exception(ex.Message)
          End If
        End Try
      Next
    End If
  End Function

  ''' <summary>
  ''' Turns looping on and marks the deck saved so the in-memory changes never prompt for saving,
  ''' then runs the show. If any step fails, the block is retried up to 50 times, calling Run again
  ''' each time.
  ''' </summary>
  Private Function StartPowerPointSlideShow(ByVal p As PowerPoint.Presentation) As Microsoft.Office.Interop.PowerPoint.SlideShowWindow
    Try
      Dim sspp As PowerPoint.SlideShowWindow
      For n As Integer = 1 To 50
        Try
          Variables._Logging.LogMessageToFile("Starting slideshow ")
          If p.SlideShowSettings.LoopUntilStopped <> MsoTriState.msoTrue Then p.SlideShowSettings.LoopUntilStopped = MsoTriState.msoTrue
          p.Saved = MsoTriState.msoTrue
          sspp = p.SlideShowSettings.Run
          Forms.Application.DoEvents()
          Variables._Logging.LogMessageToFile("Checking slideshow ")

          ' The pointer is hidden only when EndOnMouse is set.
          If EndOnMouse Then ' this is the only time we get control back to set the pointers behavior. However, without control we can't determine when to stop.
            If sspp.View.PointerType <> PowerPoint.PpSlideShowPointerType.ppSlideShowPointerAlwaysHidden Then
              sspp.View.PointerType = PowerPoint.PpSlideShowPointerType.ppSlideShowPointerAlwaysHidden
            End If
          End If
          Try
            If _PPT.SlideShowWindows.Count > 0 Then
              Try
                sspp.Activate()
                ' Resumes a show that PowerPoint reports as paused, so timings keep advancing.
                If sspp.View.State = PowerPoint.PpSlideShowState.ppSlideShowPaused Then sspp.View.State = PowerPoint.PpSlideShowState.ppSlideShowRunning
              Catch
              End Try
            End If
          Catch
          End Try

          ' required by win95/98
          Forms.Application.DoEvents()
          ' Bring pp to front.
          BringPowerPointToFront(p.FullName)
          ' required by win95/98
          Forms.Application.DoEvents()
          Variables._Logging.LogMessageToFile("Slideshow checked ")
          Exit For
        Catch ex As Exception
          If n < 50 Then
            Thread.Sleep(100)
          Else
            Throw New Exception(ex.Message)
          End If
        End Try
      Next
      Return sspp
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Looks for POWERPNT processes whose window title contains the deck's file name, trying in turn
  ''' "[name.ext", "[name", "name.ext" and "name". For a deck named Lobby.pptx, a title containing
  ''' "Lobby" is enough. Every match is brought forward, so the last one found ends up in front.
  ''' </summary>
  Private Sub BringPowerPointToFront(ByVal filename As String)
    Try
      Dim p As Process
      Dim ret As Long
      Dim IsCorrect As Boolean = False

      filename = Path.GetFileName(filename)

      For Each p In Process.GetProcesses
        IsCorrect = False
        If p.MainWindowTitle.Length > 0 Then
          If p.ProcessName = "POWERPNT" Then
            Dim filenameNoExt As String = Path.GetFileNameWithoutExtension(filename)
            If p.MainWindowTitle.Contains("[" & filename) Then
              IsCorrect = True
            ElseIf p.MainWindowTitle.Contains("[" & filenameNoExt) Then
              IsCorrect = True
            ElseIf p.MainWindowTitle.Contains(filename) Then
              IsCorrect = True
            ElseIf p.MainWindowTitle.Contains(filenameNoExt) Then
              IsCorrect = True
            End If

            If IsCorrect Then
              FindWindow(Nothing, p.MainWindowTitle)
              ' A handle of zero means the process has no main window, so the foreground call is
              ' skipped.
              ret = p.MainWindowHandle.ToInt32
              If ret > 0 Then
                ret = SetForegroundWindow(ret)
              End If
            End If
          End If
        End If
      Next p
      Try

        ' After the window-title pass, the first slideshow window is activated and resumed through
        ' COM; all errors are ignored.
        If _PPT.SlideShowWindows.Count > 0 Then
          Try
            _PPT.SlideShowWindows(1).Activate()
            If _PPT.SlideShowWindows(1).View.State = PowerPoint.PpSlideShowState.ppSlideShowPaused Then
              _PPT.SlideShowWindows(1).View.State = PowerPoint.PpSlideShowState.ppSlideShowRunning
            End If
          Catch ex As Exception
          End Try
        End If
      Catch
      End Try
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Quits PowerPoint, then runs collections and finalizers and releases the show, presentation and
  ''' application wrappers so the POWERPNT process can exit. Each call has its own Try so one
  ''' failure does not skip the rest.
  ''' </summary>
  Private Sub StopPowerPoint()
    Try
      For n As Integer = 1 To 5
        Variables._Logging.LogMessageToFile("Stop PowerPoint")
        Try
          Try
            _PPT.Quit()
          Catch
          End Try
          Try
            Forms.Application.DoEvents()
          Catch
          End Try
          Try
            GC.Collect()
          Catch
          End Try
          Try
            GC.WaitForPendingFinalizers()
          Catch
          End Try
          Try
            Forms.Application.DoEvents()
          Catch
          End Try
          Try
            GC.Collect()
          Catch
          End Try
          Try
            GC.WaitForPendingFinalizers()
          Catch
          End Try
          Try
            ' Releases in the order show window, presentation, then application.
            If _SS IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_SS)
          Catch
          End Try
          Try
            If _PP IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_PP)
          Catch
          End Try
          Try
            If _PPT IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_PPT)
          Catch
          End Try
          Try
            Forms.Application.DoEvents()
          Catch
          End Try
          Try
            GC.Collect()
          Catch
          End Try
          Try
            GC.WaitForPendingFinalizers()
          Catch
          End Try
          Try
            Forms.Application.DoEvents()
          Catch
          End Try
          Try
            GC.Collect()
          Catch
          End Try
          Try
            GC.WaitForPendingFinalizers()
          Catch
          End Try
          Exit For
        Catch ex As Exception
          System.Threading.Thread.Sleep(100)
          If n = 5 Then Exit For
        End Try
      Next
    Catch ex As Exception
    Finally
      _PowerPointRunning = False
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Takes no arguments, so it can serve as a thread entry point for a full shutdown that quits
  ''' PowerPoint and ends the process.
  ''' </summary>
  Public Sub EndScreenSaverThread()
    On Error Resume Next
    Call EndScreenSaver(True, True)
  End Sub

  Private Sub _PPT_PresentationClose(ByVal Pres As PowerPoint.Presentation) Handles _PPT.PresentationClose
    Variables._Logging.LogMessageToFile("PresentationClose")
  End Sub

  Private Sub _PPT_PresentationOpen(ByVal Pres As PowerPoint.Presentation) Handles _PPT.PresentationOpen
    Variables._Logging.LogMessageToFile("PresentationOpen")
  End Sub

  Private Sub _PPT_SlideShowBegin(ByVal Wn As PowerPoint.SlideShowWindow) Handles _PPT.SlideShowBegin
    Variables._Logging.LogMessageToFile("Slideshow begin")
  End Sub

  ''' <summary>
  ''' Clearing _SS makes EndScreenSaver skip exiting a show that has already ended.
  ''' </summary>
  Private Sub _PPT_SlideShowEnd(ByVal Pres As PowerPoint.Presentation) Handles _PPT.SlideShowEnd
    Variables._Logging.LogMessageToFile("Slideshow end")
    _SS = Nothing
  End Sub

  Private Sub _PPT_SlideShowNextSlide(ByVal Wn As PowerPoint.SlideShowWindow) Handles _PPT.SlideShowNextSlide
    Variables._Logging.LogMessageToFile("PresentationNextSlide " & Wn.View.Slide.SlideNumber)
  End Sub

  ''' <summary>
  ''' Uses the file name of the first slideshow window's presentation. Errors are swallowed, for
  ''' example when PowerPoint has already been released.
  ''' </summary>
  Private Sub _tmrBringToFront_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _tmrBringToFront.Elapsed
    Try
      If _PPT.SlideShowWindows.Count > 0 Then
        Dim name As String = _PPT.SlideShowWindows(1).Presentation.FullName
        name = System.IO.Path.GetFileName(name)
        SlideShowBringToFront(name)

      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Stricter than BringPowerPointToFront: the title must contain the name in brackets, with or
  ''' without its extension, and PPTVIEW processes also qualify. It returns after the first window
  ''' it brings to the front.
  ''' </summary>
  Private Sub SlideShowBringToFront(ByVal name As String)
    On Error Resume Next
    Variables._Logging.LogMessageToFile("SlideShowBringToFront " & name)
    Dim p As Process
    Dim ret As Long
    Dim IsCorrect As Boolean = False
    For Each p In Process.GetProcesses
      If p.MainWindowTitle.Length > 0 Then
        If p.ProcessName = "POWERPNT" Or p.ProcessName = "POWERPNT.EXE" Or p.ProcessName = "PPTVIEW" Or p.ProcessName = "PPTVIEW.EXE" Then
          Dim nameNoExt As String = name
          ' .pptx and .pptm are removed before .ppt, so deck.pptx becomes deck and not deckx.
          nameNoExt = nameNoExt.Replace(".pptx", "")
          nameNoExt = nameNoExt.Replace(".ppsx", "")
          nameNoExt = nameNoExt.Replace(".pptm", "")
          nameNoExt = nameNoExt.Replace(".ppt", "")
          nameNoExt = nameNoExt.Replace(".pps", "")
          If p.MainWindowTitle.Contains("[" & name & "]") Then
            IsCorrect = True
          Else
            ' The extension-less match is tried only when the name contains one of the PowerPoint
            ' extensions.
            If name.Contains(".ppt") Or name.Contains(".pps") Or name.Contains(".pptx") Or name.Contains(".ppsx") Or name.Contains(".pptm") Then
              If p.MainWindowTitle.Contains("[" & nameNoExt & "]") Then
                IsCorrect = True
              End If
            End If
          End If

          If IsCorrect Then
            FindWindow(Nothing, p.MainWindowTitle)
            ret = p.MainWindowHandle.ToInt32
            If ret > 0 Then
              ret = SetForegroundWindow(ret)
              Exit Sub
            End If
          End If
        End If
      End If
    Next p
    ' Reached only if no process window was brought forward; it then works on the first slideshow
    ' window through COM.
    If _PPT IsNot Nothing Then
      For w As Integer = 1 To _PPT.SlideShowWindows.Count
        If _PPT.SlideShowWindows.Count > 0 Then
          _PPT.SlideShowWindows(w).Activate()
        End If
        ' A show position of 0 is treated as not yet showing a slide, so the show is advanced
        ' once. It is then set running with the pointer hidden, whatever EndOnMouse says.
        If _PPT.SlideShowWindows(w).View.CurrentShowPosition = 0 Then
          Variables._Logging.LogMessageToFile("SlideShowBringToFront forcing next slide ")
          _PPT.SlideShowWindows(w).View.Next()
        End If
        _PPT.SlideShowWindows(w).View.State = PowerPoint.PpSlideShowState.ppSlideShowRunning
        _PPT.SlideShowWindows(w).View.PointerType = PowerPoint.PpSlideShowPointerType.ppSlideShowPointerAlwaysHidden
        Exit For
      Next
    End If
  End Sub

  ''' <summary>
  ''' Win32 declarations: SetForegroundWindow takes the window handle as an Integer, and FindWindow
  ''' uses the ANSI entry point.
  ''' </summary>
  Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
  Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

End Class
