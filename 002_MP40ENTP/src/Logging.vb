' Writes timestamped messages to the console and, unless a registry flag turns it off, appends
' them to a per-day text file under the user's application-data folder. If the file write fails,
' it reports the failure to the Windows event log instead. LogFolder and LogFile build the path
' from the constructor's company, program and service names plus today's date, and
' LogMessageToFile uses both on every call. Static locals in LogMessageToFile keep state for the
' life of the process: the registry flag read once, the last file date that triggers a header
' block, and the next purge time.
Imports System.IO ' needed for the important Directory class

Public Class Logging

    ''' <summary>
    ''' Age in days beyond which dated log files are deleted by the purge in LogMessageToFile; the
    ''' property setter rejects negative values.
    ''' </summary>
    Private _logdeletethreshold As Integer = 15
    Private _Company As String
    Private _ProgramName As String
    Private _ServiceName As String

    Private _Version As String = "Unknown version number"

    ''' <summary>
    ''' Shared prefix of every log file name; the purge picks files by this prefix in lower case, so
    ''' files written under a different prefix are never removed.
    ''' </summary>
    Private Const LogfileName As String = "Logfile "

    Sub New(Company As String, ProgramName As String, ServiceName As String, Version As String)
        _Company = Company
        _ProgramName = ProgramName
        _ServiceName = ServiceName
        _Version = Version
    End Sub

    Public Property LogDeleteThreshold() As Integer
        Get
            Return _logdeletethreshold
        End Get
        Set(value As Integer)

            If value < 0 Then Throw New Exception("LogDeleteThreshold must be greater than 0.")
            _logdeletethreshold = value
        End Set
    End Property

    Public Function LogFolder() As String
        ' The path ends with a backslash so LogFile can append the file name directly.
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & _Company & "\" & _ProgramName & "\" & _ServiceName & "\"
    End Function

    Public Function LogFile() As String
        ' Month and day are zero-padded to two digits so names sort in date order as plain
        ' strings, which the purge relies on; the name is rebuilt from the clock each call, so
        ' writes roll to a new file at midnight.
        Return LogFolder() & LogfileName & Now.Year & Format(Now.Month, "00") & Format(Now.Day, "00") & ".log"
    End Function

    Public Function WriteToEventLog(Entry As String, AppName As String, EventType As EventLogEntryType, LogName As String) As Boolean
        Dim objEventLog As New EventLog()
        ' Static, so the source lookup and registration run only on the first call in the process,
        ' whatever AppName is passed later.
        Static Bln_SourceChecked As Boolean = False

        Try
            'Register the App as an Event Source
            If Not Bln_SourceChecked Then
                Bln_SourceChecked = True

                If Not EventLog.SourceExists(AppName) Then

                    EventLog.CreateEventSource(AppName, LogName)
                    objEventLog.Source = AppName

                    ' use this application name as the event source. 
                    objEventLog.ModifyOverflowPolicy(OverflowAction.OverwriteAsNeeded, 7)

                End If
            End If
            objEventLog.Source = AppName
            objEventLog.WriteEntry(Entry, EventType)
            Return True
        Catch Ex As Exception
            ' Any failure, such as lacking rights to register a source, is reported only through
            ' the False result.
            Return False
        End Try
    End Function
    Public Sub LogMessageToFile(ByRef LogMsg As String)
        'Note: Next function only works on a single thread.  If you write to file from multiple threads, will overlap and eventually lockout other threads
        Dim nb As Integer = 0
        Try

            ' Console output comes before the registry check, so messages reach the console even
            ' when file logging is disabled.
            Console.WriteLine(Now & vbTab & LogMsg)

            Static Bln_NoLogFilesChecked As Boolean = False
            Static Bln_NoLogFilesYN As Boolean = False

            ' The three registry values are read once per process; any one equal to "1" disables
            ' file logging until the process restarts.
            If Not Bln_NoLogFilesChecked Then

                'Check Registry for NoLogFiles settings

                'Computer Level
                If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\ValneRio", "NoLogFiles", "0") = "1" Then Bln_NoLogFilesYN = True

                'User Level
                If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ValneRio", "NoLogFiles", "0") = "1" Then Bln_NoLogFilesYN = True
                If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ValneRio\" & _ProgramName, "NoLogFiles", "0") = "1" Then Bln_NoLogFilesYN = True

                Bln_NoLogFilesChecked = True
            End If

            If Not Bln_NoLogFilesYN Then

                Dim FolderName As String = LogFolder()

                ' Set to the time of the first file write, so the purge below can run on that
                ' first call and afterwards at most once a day.
                Static Dte_NextPurge As DateTime = DateAndTime.Now

                If Not Directory.Exists(FolderName) Then
                    Directory.CreateDirectory(FolderName)
                End If

                ' Starts True so the first write of each process gets a header block; it is set
                ' again whenever the date changes.
                Static Bln_DateChanged As Boolean = True
                Static Dte_LastFileDate As DateTime = #1/1/2000#

                nb = FreeFile()
                ' The file is opened, written and closed on each call, so nothing stays locked
                ' between messages.
                FileOpen(nb, LogFile(), OpenMode.Append, , OpenShare.Shared)

                If Dte_LastFileDate <> Today Then
                    Bln_DateChanged = True
                    Dte_LastFileDate = Today
                End If

                If Bln_DateChanged Then
                    Dim cultureInfo As New System.Globalization.CultureInfo(Globalization.CultureInfo.CurrentCulture.Name)
                    Dim TimeZone As System.TimeZone = System.TimeZone.CurrentTimeZone

                    PrintLine(nb, "")
                    PrintLine(nb, "+-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
                    PrintLine(nb, "|   ")
                    PrintLine(nb, "|   Current time:              " & Now.ToString & " (" & cultureInfo.DateTimeFormat.ShortDatePattern & " " & TimeZone.StandardName & " " & TimeZone.DaylightName & ") ")
                    PrintLine(nb, "|   Current time (UTC):        " & Date.UtcNow.ToString)
                    PrintLine(nb, "|   Computer name:             " & My.Computer.Name)
                    PrintLine(nb, "|   Operating system:          " & My.Computer.Info.OSFullName)
                    ' Bytes divided twice by 1024 give megabytes, e.g. 8589934592 bytes prints as
                    ' 8192.00 MB.
                    PrintLine(nb, "|   Total physical memory:     " & Format(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024, "0.00") & " MB")
                    PrintLine(nb, "|   Available physical memory: " & Format(My.Computer.Info.AvailablePhysicalMemory / 1024 / 1024, "0.00") & " MB")
                    PrintLine(nb, "|   Culture:                   " & cultureInfo.Name)
                    PrintLine(nb, "|   Company name:              " & _Company)
                    PrintLine(nb, "|   Product name:              " & _ProgramName)
                    PrintLine(nb, "|   Version:                   " & _Version)
                    PrintLine(nb, "|   Logfile name:              " & LogFile())
                    PrintLine(nb, "|   ")
                    PrintLine(nb, "+-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
                    PrintLine(nb, "")
                End If

                PrintLine(nb, Now & vbTab & LogMsg)
                FileClose(nb)
                nb = 0

                'Check whether we need to bother with purge

                If Dte_NextPurge < Now Then

                    Dte_NextPurge = Now.AddDays(1)
                    Dim Dte_PurgeThreshold As DateTime = Now.AddDays(-_logdeletethreshold)

                    ' Example: with a threshold of 15, purgefrom is the prefix plus the date
                    ' fifteen days ago; a file from sixteen days ago compares lower as a string
                    ' and is deleted, while the file from fifteen days ago is kept.
                    Dim purgefrom As String = LogfileName & Dte_PurgeThreshold.Year & Format(Dte_PurgeThreshold.Month, "00") & Format(Dte_PurgeThreshold.Day, "00")
                    purgefrom = purgefrom.ToLower
                    Dim filename As String
                    For Each filename In Directory.GetFiles(FolderName)
                        Dim rowLogfilename As String = Path.GetFileNameWithoutExtension(filename.ToLower)
                        If rowLogfilename.StartsWith(LogfileName.ToLower) Then
                            If rowLogfilename < purgefrom Then File.Delete(filename)
                        End If
                    Next
                End If
                ' Cleared only after a successful write, so if an error occurs first the header is
                ' written again on the next call.
                If Bln_DateChanged Then
                    Bln_DateChanged = False
                End If
            End If
        Catch Ex As Exception
            ' A file left open by a failed write is closed.
            If nb <> 0 Then FileClose(nb)
            ' WriteToEventLog swallows its own errors, so none reaches the caller.
            WriteToEventLog("Failed to write to file " & LogFile() & ". Error returned = " & Ex.Message, _ProgramName, EventLogEntryType.Error, "Application")
        End Try
    End Sub
End Class
