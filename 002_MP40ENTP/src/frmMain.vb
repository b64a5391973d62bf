' Runs a Windows screen saver host: the first command-line switch picks configure, preview or
' show, and only show does real work. In show mode it creates a MessagePoint player and a log, and
' finds a per-user INI file whose ScreenSaver section the properties read or write on every
' access. It copies the cached presentation to a separate file before playing it. A keyboard hook,
' a mouse-polling timer and a power-mode handler each stop the hook and end the show on another
' thread. The INI path must be set before any of these properties is read.
Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms
Imports System.Threading
Imports Microsoft.Win32
Imports System.IO
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports ValneRio.MessagePointVenus
Public Class frmMain
    ''' <summary>
    ''' Player that shows the presentation; it is created only in show mode, which is also the only
    ''' mode that starts the hook, timer and power handler that call it.
    ''' </summary>
    Private WithEvents MP As MessagePoint
    Private WithEvents _HK As clsKeyboardHook
    ''' <summary>
    ''' Full path of the INI file. It is set in show mode before any INI-backed property is read,
    ''' because every property below passes it to ReadIni or WriteIni.
    ''' </summary>
    Private ccINIFile As String
    Private mytempfolder As String
    Private Const ccMPINIGroup As String = "ScreenSaver"

    ''' <summary>
    ''' Each get reads the INI value anew, so a value changed in the file is seen on the next
    ''' access.
    ''' </summary>
    Private ReadOnly Property ActiveFile() As String
        Get
            ActiveFile = ReadIni(ccINIFile, ccMPINIGroup, "ActiveFile")
        End Get
    End Property
    ''' <summary>
    ''' Only the exact text "1" counts as copied; any other value, including an empty one, reads as
    ''' False.
    ''' </summary>
    Private ReadOnly Property ActiveFileCopied() As Boolean
        Get
            If ReadIni(ccINIFile, ccMPINIGroup, "ActiveFileCopied") = "1" Then
                ActiveFileCopied = True
            Else
                ActiveFileCopied = False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Source file for the show. Its folder and extension also decide the name of the screen saver
    ''' copy.
    ''' </summary>
    Private Property CachedActiveFile() As String
        Get
            CachedActiveFile = ReadIni(ccINIFile, ccMPINIGroup, "CachedActiveFile")
        End Get
        Set(ByVal value As String)
            WriteIni(ccINIFile, ccMPINIGroup, "CachedActiveFile", value)
        End Set
    End Property

    Private Property FileID() As Integer
        Get
            FileID = ReadIni(ccINIFile, ccMPINIGroup, "FileID")
        End Get
        Set(ByVal value As Integer)
            WriteIni(ccINIFile, ccMPINIGroup, "FileID", value)
        End Set
    End Property

    Private Property ScreenSaverActiveFile() As String
        Get
            ScreenSaverActiveFile = ReadIni(ccINIFile, ccMPINIGroup, "ScreenSaverActiveFile")
        End Get
        Set(ByVal value As String)
            WriteIni(ccINIFile, ccMPINIGroup, "ScreenSaverActiveFile", value)
        End Set
    End Property

    ''' <summary>
    ''' The read defaults to True: only the exact text "0" turns it off. The setter stores True as
    ''' "1" and False as "0" through Convert.ToInt64. It also updates _EndOnKeyboard, which the key
    ''' handler checks instead of reading the INI.
    ''' </summary>
    Private Property EndOnKeyboard() As Boolean
        Get
            If ReadIni(ccINIFile, ccMPINIGroup, "EndOnKeyboard") = "0" Then
                EndOnKeyboard = False
            Else
                EndOnKeyboard = True
            End If
        End Get
        Set(ByVal value As Boolean)
            WriteIni(ccINIFile, ccMPINIGroup, "EndOnKeyboard", Convert.ToInt64(value).ToString)
            _EndOnKeyboard = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same scheme as EndOnKeyboard and is mirrored into _EndOnMouse, which the mouse
    ''' timer checks.
    ''' </summary>
    Private Property EndOnMouse() As Boolean
        Get
            If ReadIni(ccINIFile, ccMPINIGroup, "EndOnMouse") = "0" Then
                EndOnMouse = False
            Else
                EndOnMouse = True
            End If
        End Get
        Set(ByVal value As Boolean)
            WriteIni(ccINIFile, ccMPINIGroup, "EndOnMouse", Convert.ToInt64(value).ToString)
            _EndOnMouse = value
        End Set
    End Property

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.frmMain)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Dim mode As String = ""
            If My.Application.CommandLineArgs.Count > 0 Then
                ' Only the first two characters are compared, so a switch with a trailing argument
                ' such as "/P:1234" becomes "/p", and "/S" becomes "/s".
                mode = My.Application.CommandLineArgs(0).ToLower(CultureInfo.InvariantCulture).Trim
                If mode.Length >= 2 Then mode = mode.Substring(0, 2)
            End If
            ' On a machine with this name, show mode is forced whatever the command line says.
            If My.Computer.Name.ToLower = "devhost" Then mode = "/s"
            Select Case mode
                Case "/c"
                    MessageBox.Show("The configuration settings are synchronized automatically with your MessagePoint server. Make sure that your MessagePoint Sync application is running. ", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "/p"
                    ' Preview mode shows nothing.
                    GoTo endhere
                Case "/s"
                    MP = New MessagePoint("MP40ENT", "EN", Nothing, Nothing, Nothing)
                    MP.ProgramCompany = "ValneRio"
                    MP.ProgramGroupName = "MessagePoint"
                    MP.ProgramName = "MessagePoint Standard edition"
                    Me.Text = MP.ProgramName
                    _Logging = New Logging(_ProgramCompany, _ProductCode, "Screen saver", My.Application.Info.Version.ToString)

                    ' Climbs three levels from the per-application data folder, which the
                    ' framework builds from company, product and version, back to the user's
                    ' application data root. It then adds the ValneRio folder and the product INI
                    ' name.
                    ccINIFile = IO.Path.Combine(IO.Path.GetFullPath(IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "..\..\..\")), "ValneRio\" & _ProductCode & ".INI")
                    mytempfolder = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, _ProgramCompany, _ProductCode)
                    If IO.Directory.Exists(mytempfolder) = False Then IO.Directory.CreateDirectory(mytempfolder)

                    _Logging.LogMessageToFile(My.Application.Info.Title & " " & My.Application.Info.Version.ToString)
                    _HK = New clsKeyboardHook
                    _HK.StartListen()
                    tmrMouseMove.Enabled = True

                    ' End stops the process at once, so these checks must run before
                    ' CachedActiveFile is used below.
                    If ActiveFile Is Nothing Then
                        _Logging.LogMessageToFile("Stopping because no presentation is set. ")
                        End
                    ElseIf ActiveFileCopied = False Then
                        _Logging.LogMessageToFile("ActiveFile is not copied. ")
                        End
                    ElseIf CachedActiveFile Is Nothing Then
                        _Logging.LogMessageToFile("Stopping because no cached active file is set. ")
                        End
                    End If

                    Dim ext As String = IO.Path.GetExtension(CachedActiveFile)
                    ' The copy sits next to the cached file with the same extension, e.g.
                    ' "C:\x\show.pptx" gives "C:\x\ScreenSaverFile.pptx".
                    Dim myactiveFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(CachedActiveFile), "ScreenSaverFile" & ext)

                    ' Copies only if the target is missing or the cached file was written later in
                    ' UTC. The old copy is deleted first because File.Copy without overwrite fails
                    ' when the target exists.
                    If IO.File.Exists(CachedActiveFile) Then
                        Dim doCopy As Boolean = False
                        If IO.File.Exists(myactiveFile) = False Then
                            doCopy = True
                        Else
                            Dim fi As FileInfo = New FileInfo(CachedActiveFile)
                            Dim fo As FileInfo = New FileInfo(myactiveFile)
                            If fi.LastWriteTimeUtc > fo.LastWriteTimeUtc Then doCopy = True
                        End If
                        If doCopy Then
                            If IO.File.Exists(myactiveFile) Then IO.File.Delete(myactiveFile)
                            IO.File.Copy(CachedActiveFile, myactiveFile)
                            ScreenSaverActiveFile = myactiveFile
                        End If
                    End If

                    ' Plays the copy whenever it exists, so an earlier copy still plays if the
                    ' cached file is gone.
                    If IO.File.Exists(myactiveFile) Then
                        MP.Presentation = myactiveFile
                        MP.FileID = FileID
                        MP.EndOnKeyboard = True
                        MP.EndOnMouse = True
                        Try
                            ' If registering fails, the show still starts, only without suspend
                            ' handling.
                            AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
                        Catch ex As Exception
                        End Try
                        MP.StartScreenSaver()
                    End If

            End Select

' Reached by the GoTo from preview and by falling out of the Select.
endhere:
            ' Only the show keeps the hidden form running; after the message, in preview or with no
            ' switch, the program ends.
            If mode <> "/s" Then End

        Catch ex As Exception
            ' Any failure above is logged, shown to the user, and ends the process.
            _Logging.LogMessageToFile("Error: " & ex.Message)
            MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            _Logging.LogMessageToFile("Ending " & MP.ProgramName)
            End
        End Try

    End Sub

    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        ' With On Error Resume Next, a failing step is skipped and the next one still runs.
        On Error Resume Next
        _Logging.LogMessageToFile("SystemEvents_PowerModeChanged: " & e.Mode)
        Select Case e.Mode
            Case Microsoft.Win32.PowerModes.Suspend
                _Logging.LogMessageToFile("SystemEvents_PowerModeChanged: Hibernation")
                _HK.StopListen()
                ' Ending runs on its own thread at highest priority, so this handler returns
                ' without waiting for it. Only Suspend acts; Resume and StatusChange are just
                ' logged above.
                Dim beeldoff As New Threading.Thread(AddressOf MP.EndScreenSaverThread)
                beeldoff.Priority = Threading.ThreadPriority.Highest
                beeldoff.Start()
            Case Microsoft.Win32.PowerModes.Resume
            Case Microsoft.Win32.PowerModes.StatusChange
        End Select
    End Sub

    Private Sub _HK_KeyPressed(ByVal code As Integer) Handles _HK.KeyPressed
        On Error Resume Next
        ' Escape always ends the show; any other key ends it only when _EndOnKeyboard is set.
        If _EndOnKeyboard = True Or code = Keys.Escape Then
            _Logging.LogMessageToFile("KeyPress detected and stopping")
            _HK.StopListen()
            Dim beeldoff As New Threading.Thread(AddressOf MP.EndScreenSaverThread)
            beeldoff.Start()
        End If
    End Sub

    Private Sub tmrMouseMove_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrMouseMove.Tick
        If _EndOnMouse = True Then
            ' Static initializers run once, at the first tick where _EndOnMouse is True, so that
            ' position becomes the baseline. For example, with a baseline of (400, 300), a cursor
            ' now at (401, 300) ends the show. The timer is then disabled, so this fires only
            ' once.
            Static LastX As Integer = Cursor.Position.X
            Static LastY As Integer = Cursor.Position.Y
            If Cursor.Position.X <> LastX Or Cursor.Position.Y <> LastY Then
                _Logging.LogMessageToFile("Mouse move detected and stopping")
                _HK.StopListen()
                Dim beeldoff As New Threading.Thread(AddressOf MP.EndScreenSaverThread)
                beeldoff.Start()
                tmrMouseMove.Enabled = False
            End If
        End If
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Hides the form as soon as it is first shown. It stays loaded, so the message loop and
        ' its handlers keep running.
        Me.Visible = False
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

End Class
Friend Module Main

    Public Sub v()

    End Sub

End Module
