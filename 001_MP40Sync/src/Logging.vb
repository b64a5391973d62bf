Imports System
Imports System.IO
Imports Newtonsoft.Json
Imports System.IO.Compression
Imports Newtonsoft.Json.Linq

''' <summary>
''' Writes one log file per day under the roaming application data folder. If writing fails, the
''' error goes to the Windows event log instead.
''' </summary>
Public Class Logging

    ''' <summary>
    ''' Days of log files to keep. Cleanup deletes files dated before today minus this many days.
    ''' </summary>
    Private _logdeletethreshold As Integer = 15

    Private Const LogfileName As String = "Logfile "
    Private _Company As String
    Private _ProgramName As String
    Private _ServiceName As String
    Private _Version As String = "Unknown version number"

    ' Init the class.
    Public Sub New(ByVal Company As String, ByVal ProgramName As String, ByVal ServiceName As String, ByVal Version As String)
        _Company = Company
        _ProgramName = ProgramName
        _ServiceName = ServiceName
        _Version = Version
    End Sub

    ' Logfile delete threshold in days.
    Public Property LogDeleteThreshold() As Integer
        Get
            Return _logdeletethreshold
        End Get
        Set(ByVal Value As Integer)
            ' Zero is accepted. With zero, cleanup keeps only today's file, because the cutoff
            ' name equals today's name and only names below it are deleted.
            If Value < 0 Then
                Throw New Exception("LogDeleteThreshold must be greater than 0.")
            End If

            _logdeletethreshold = Value
        End Set
    End Property

    Public Function LogFolder() As String
        ' The path ends with a backslash so LogFile can append the file name directly.
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & _Company & "\" & _ProgramName & "\" & _ServiceName & "\"
    End Function

    Public Function LogFile() As String
        ' The date is zero-padded as yyyyMMdd, so names sort by date as plain strings. The cleanup
        ' comparison depends on this.
        Return LogFolder() & LogfileName & Now.Year & Format(Now.Month, "00") & Format(Now.Day, "00") & ".log"
    End Function


    ' Write Entry to event log.
    Public Function WriteToEventLog(ByVal Entry As String, ByVal AppName As String, ByVal EventType As EventLogEntryType, ByVal LogName As String) As Boolean
        Dim objEventLog As New EventLog()

        ' Static, so registering the event source is attempted only once per process, even if that
        ' attempt fails.
        Static bDoOnce As Boolean = False

        Try
            ' Register the App as an Event Source.
            If Not bDoOnce Then
                bDoOnce = True

                If Not EventLog.SourceExists(AppName) Then
                    EventLog.CreateEventSource(AppName, LogName)
                    objEventLog.Source = AppName

                    ' Windows drops entries if the log is filled to capacity.
                    ' Override this behaviour so earlier entries can be overwritten.
                    objEventLog.ModifyOverflowPolicy(OverflowAction.OverwriteAsNeeded, 7)
                End If
            End If

            ' Set on every call because the source is only assigned above when it is first
            ' registered.
            objEventLog.Source = AppName

            ' Write out an entry 
            objEventLog.WriteEntry(Entry, EventType)
            WriteToEventLog = True
        Catch ex As Exception
            WriteToEventLog = False
        End Try

    End Function

    ' Log a message to the logfile.
    Public Sub LogMessageToFile(ByRef LogMsg As String)
        Dim FileNum As Integer = 0
        Try
            Console.WriteLine(Now & vbTab & LogMsg)

            ' The registry flags are read on the first call only, so changing them takes effect
            ' after a restart. When bNoLogFiles is True, nothing is written to file.
            Static bChecked As Boolean = False
            Static bNoLogFiles As Boolean = False

            ' Check registry to see if we need to turn logging off.
            If bChecked = False Then

                ' Any of the three keys set to "1" turns file logging off. No key can turn it back
                ' on.
                If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\ValneRio", "NoLogFiles", "0") = "1" Then
                    bNoLogFiles = True
                End If

                If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ValneRio", "NoLogFiles", "0") = "1" Then
                    bNoLogFiles = True
                End If

                If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ValneRio\" & _ProgramName, "NoLogFiles", "0") = "1" Then
                    bNoLogFiles = True
                End If

                bChecked = True
            End If

            If bNoLogFiles = False Then
                ' Determine folder where we should store the logfile.
                Dim strLogFolder As String = LogFolder()

                ' Ensure we don't check this too often. Otherwise, when going overnight we check for every log entry.
                Static NextDayToDelete As DateTime = Now

                ' Make sure the log folder exists.
                If Not Directory.Exists(strLogFolder) Then
                    Directory.CreateDirectory(strLogFolder)
                End If

                Static FirstTime As Boolean = True
                ' A past date forces the header on the first write. After that, the header is
                ' printed again on the first write of each new day, which goes to that day's new
                ' file.
                Static PreviousDay As DateTime = #1/1/2000#

                FileNum = FreeFile()
                ' The file is opened and closed for each message with shared access, so it is not
                ' held locked between writes.
                FileOpen(FileNum, LogFile(), OpenMode.Append, OpenAccess.Default, OpenShare.Shared)

                If PreviousDay <> Today Then
                    FirstTime = True
                    PreviousDay = Today
                End If

                If FirstTime Then
                    ' Determine and display timezone abbreviation.
                    Dim myCultureInfo As New Globalization.CultureInfo(Globalization.CultureInfo.CurrentCulture.Name)
                    Dim myTimeZone As TimeZone = TimeZone.CurrentTimeZone

                    PrintLine(FileNum, "")
                    PrintLine(FileNum, "+-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
                    PrintLine(FileNum, "|   ")
                    PrintLine(FileNum, "|   Current time:              " & Now.ToString & " (" & myCultureInfo.DateTimeFormat.ShortDatePattern & " " & myTimeZone.StandardName & " " & myTimeZone.DaylightName & ") ")
                    PrintLine(FileNum, "|   Current time (UTC):        " & System.DateTime.UtcNow.ToString)
                    PrintLine(FileNum, "|   Computer name:             " & My.Computer.Name)
                    PrintLine(FileNum, "|   Operating system:          " & My.Computer.Info.OSFullName)
                    ' Converts bytes to MB, e.g. 8589934592 / 1024 / 1024 = 8192.00.
                    PrintLine(FileNum, "|   Total physical memory:     " & Format((My.Computer.Info.TotalPhysicalMemory / 1024) / 1024, "0.00") & " MB")
                    PrintLine(FileNum, "|   Available physical memory: " & Format((My.Computer.Info.AvailablePhysicalMemory / 1024) / 1024, "0.00") & " MB")
                    PrintLine(FileNum, "|   Culture:                   " & myCultureInfo.Name)
                    PrintLine(FileNum, "|   Company name:              " & _Company)
                    PrintLine(FileNum, "|   Product name:              " & _ProgramName)
                    PrintLine(FileNum, "|   Version:                   " & _Version)
                    PrintLine(FileNum, "|   Logfile name:              " & LogFile())
                    PrintLine(FileNum, "|   ")
                    PrintLine(FileNum, "+-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
                    PrintLine(FileNum, "")
                End If

                PrintLine(FileNum, Now & vbTab & LogMsg)

                FileClose(FileNum)
                FileNum = 0

                ' Once daily remove any logfiles older than our threshold.
                If NextDayToDelete < Now Then
                    NextDayToDelete = Now.AddDays(1)
                    Dim datToDelete As DateTime = Now.AddDays(-_logdeletethreshold)
                    ' Lowercase names without extension are compared as strings, e.g. "logfile
                    ' yyyyMMdd" against the cutoff name. A file equal to the cutoff is kept. Files
                    ' without the prefix are never touched.
                    Dim strFilename As String = LogfileName & datToDelete.Year & Format(datToDelete.Month, "00") & Format(datToDelete.Day, "00")
                    strFilename = strFilename.ToLower

                    For Each f In Directory.GetFiles(strLogFolder)
                        Dim FileNameWithoutPath = Path.GetFileNameWithoutExtension(f.ToLower)
                        If FileNameWithoutPath.StartsWith(LogfileName.ToLower) Then
                            If FileNameWithoutPath < strFilename Then
                                File.Delete(f)
                            End If
                        End If
                    Next
                End If

                If FirstTime Then
                    ' Cleared only after the header and cleanup are done, so an exception before
                    ' this point makes the next call print the header again.
                    FirstTime = False
                End If
            End If

        Catch ex As Exception
            ' A file left open by a failed write is closed.
            If FileNum <> 0 Then FileClose(FileNum)
            ' The program name is used as the event source. WriteToEventLog swallows its own errors.
            WriteToEventLog("Failed to write to file " & LogFile() & ". Error returned = " & ex.Message, _ProgramName, EventLogEntryType.Error, "Application")
        End Try

    End Sub


End Class
