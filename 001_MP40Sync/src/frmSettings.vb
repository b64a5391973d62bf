''' <summary>
''' A settings dialog that exposes its controls as properties: the caller assigns values, shows the
''' form, and reads the same properties back after OK or Cancel. Both buttons set DialogResult and
''' hide the form instead of closing it, so the controls and their values stay readable. Load reads
''' the sync interval once, so that interval has to be assigned before the form first loads.
''' Assigning Server from code raises the text box's TextChanged event. That handler resets the
''' group label and clears a cached INI entry, so Server should be set before MessagePointChannel if
''' the group text is to survive.
''' </summary>
Public Class frmSettings

#Region "Preparations for the form"
    ''' <summary>
    ''' The backing fields start as new instances, so CurrentUser and LocalMachine return an object
    ''' even if the caller never assigns one.
    ''' </summary>
    Private _CU As New clsCurrentUser
    Public Property CurrentUser As clsCurrentUser
        Get
            Return _CU
        End Get
        Set(value As clsCurrentUser)
            _CU = value
        End Set
    End Property

    Private _LM As New clsLocalMachine
    Public Property LocalMachine As clsLocalMachine
        Get
            Return _LM
        End Get
        Set(value As clsLocalMachine)
            _LM = value
        End Set
    End Property
    ''' <summary>
    ''' Writing this property puts the text straight into LabelLastError; the value is kept only in
    ''' that label, and the clear picture box empties it.
    ''' </summary>
    Public Property LastError As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            LabelLastError.Text = value
        End Set
    End Property

    Public Property Server As String
        Get
            Dim Temp As String = TextBoxServer.Text
            If Temp IsNot Nothing Then
                If Temp.Length > 0 Then
                    If Not Temp.EndsWith("/") Then
                        Temp &= "/"
                    End If
                End If
            End If
            Return Temp
        End Get
        Set(value As String)
            TextBoxServer.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Read only by Load to build the last-error heading, so a value set after the form has loaded
    ''' does not change the shown text.
    ''' </summary>
    Dim _SyncServerSettingsInterval As Integer
    Public Property SyncServerSettingsInterval As Integer
        Get
            Return 0
        End Get
        Set(value As Integer)
            _SyncServerSettingsInterval = value
        End Set
    End Property

    ''' <summary>
    ''' A value of "Sales" shows "You are part of the Sales group. ". A null or empty value leaves
    ''' the label as it was.
    ''' </summary>
    Public WriteOnly Property MessagePointChannel As String
        Set(value As String)
            If value IsNot Nothing Then
                If value.Length > 0 Then
                    LabelYouBelongTo.Text = "You are part of the " & value & " group. "
                End If
            End If
        End Set
    End Property

    Public Property AutoStartApplication As Boolean
        Get
            Return CheckBoxAutomaticStart.Checked
        End Get
        Set(value As Boolean)
            CheckBoxAutomaticStart.Checked = value
        End Set
    End Property

    Public Enum enumOnDoubleClickMPIconAction
        DoNothing
        RunScreenSaver
        OpenSettings
    End Enum

    ''' <summary>
    ''' The mapping relies on the combo's items being in enum order. No selection (index -1) or any
    ''' index above 2 reads as DoNothing.
    ''' </summary>
    Public Property OnDoubleClickMPIconAction As enumOnDoubleClickMPIconAction
        Get
            Select Case ComboBoxOnDoubleClickMPIconAction.SelectedIndex
                Case 0
                    Return enumOnDoubleClickMPIconAction.DoNothing
                Case 1
                    Return enumOnDoubleClickMPIconAction.RunScreenSaver
                Case 2
                    Return enumOnDoubleClickMPIconAction.OpenSettings
                Case Else
                    Return enumOnDoubleClickMPIconAction.DoNothing
            End Select
        End Get
        Set(value As enumOnDoubleClickMPIconAction)
            ' This is the reverse of the getter. Selecting an index raises the combo's own change
            ' events, as a user selection would.
            Select Case value
                Case enumOnDoubleClickMPIconAction.DoNothing
                    ComboBoxOnDoubleClickMPIconAction.SelectedIndex = 0
                Case enumOnDoubleClickMPIconAction.RunScreenSaver
                    ComboBoxOnDoubleClickMPIconAction.SelectedIndex = 1
                Case enumOnDoubleClickMPIconAction.OpenSettings
                    ComboBoxOnDoubleClickMPIconAction.SelectedIndex = 2
                Case Else
                    ComboBoxOnDoubleClickMPIconAction.SelectedIndex = 0
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Hide keeps the form alive so the caller can still read the properties. DialogResult is set
    ''' first, which ends a modal ShowDialog with Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        On Error Resume Next
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Same pattern as Cancel, but returns OK so the caller knows to apply the values read from the
    ''' properties.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        On Error Resume Next
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub frmSettings_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next
    End Sub

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error Resume Next

        ' The wait cursor covers the label setup and is set back to the arrow at the end of Load.
        Me.Cursor = Cursors.WaitCursor
        Application.EnableVisualStyles()

        ' Otherwise the program is locked and the other forms can not be displayed when under a demo
        ' license. The use of CheckForIllegalCrossthreadCalls = False makes the program free to process
        ' other threads as well.
        CheckForIllegalCrossThreadCalls = False

        ' The heading on the next lines uses the interval as it was when Load ran. An interval of
        ' 60 gives "Last error if any (synchronized every 60 seconds)".
        LabelVersion.Text = My.Application.Info.Version.ToString()

        ' Show when the sync Is done
        LabelLastErrorSection.Text = "Last error if any (synchronized every " & _SyncServerSettingsInterval & " seconds)"

        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub ButtonOpenWindowsBackgrondSettings_Click(sender As Object, e As EventArgs)
        Try
            Dim proc = New Process()
            With proc
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.UseShellExecute = False
                .StartInfo.CreateNoWindow = True
                .StartInfo.FileName = "control.exe"
                ' control.exe with these arguments opens the Windows wallpaper page of the
                ' Personalization control panel. Redirecting output requires UseShellExecute to be
                ' False.
                .StartInfo.Arguments = "/name Microsoft.Personalization /page pageWallpaper"
            End With
            proc.Start()
        Catch ex As Exception
            ' Any start failure, such as control.exe not being found, shows the exception text in
            ' a warning box instead of propagating.
            MsgBox("Failed To open the Windows background dialog. " & ex.Message, MsgBoxStyle.Exclamation, _ProgramName)
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same launch as the button handler above, and additionally disposes the Process
    ''' object after starting it.
    ''' </summary>
    Private Sub LinkLabelOpenWindowsBackgrondSettings_Click(sender As Object, e As EventArgs) Handles LinkLabelOpenWindowsBackgrondSettings.Click
        Try
            Dim proc = New Process()
            With proc
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.UseShellExecute = False
                .StartInfo.CreateNoWindow = True
                .StartInfo.FileName = "control.exe"
                .StartInfo.Arguments = "/name Microsoft.Personalization /page pageWallpaper"
            End With
            proc.Start()
            ' The started program runs on by itself; only this process's handle on it is let go.
            proc.Dispose()
        Catch ex As Exception
            MsgBox("Failed To open the Windows background dialog. " & ex.Message, MsgBoxStyle.Exclamation, _ProgramName)
        End Try
    End Sub

    Private Sub PictureBoxInfoMPServer_Click(sender As Object, e As EventArgs) Handles PictureBoxInfoMPServer.Click
        On Error Resume Next
        Dim Message As String
        Message = "Specify the URL Of your MessagePoint server. Ask your administrator If you don't know this info. "
        ' The popup point is the form's outer Left/Top plus the text box's right and bottom edges.
        ' It lands near the box's lower-right corner, offset by the window frame.
        Help.ShowPopup(TextBoxServer, Message, New Point(Me.Left + TextBoxServer.Right, Me.Top + TextBoxServer.Bottom))
    End Sub

    Private Sub PictureBoxInfoBGSSFolder_Click(sender As Object, e As EventArgs) Handles PictureBoxInfoBGSSFolder.Click
        On Error Resume Next
        Dim Message As String
        Message = "All your Windows Background settings are controlled by the MessagePoint server. Your MessagePoint sync tool will synchronize the settings and the pictures that are used. "
        Help.ShowPopup(LabelWindowsBackground, Message, New Point(Me.Left + LabelWindowsBackground.Right, Me.Top + LabelWindowsBackground.Bottom))
    End Sub


    Private Sub ButtonTestServer_Click(sender As Object, e As EventArgs) Handles ButtonTestServer.Click
        On Error Resume Next
        Dim ConnectionSuccess As Boolean
        Dim Dt As DataTable = GetJSON(Server & "api/ClientAppApi/getdate")

        If Dt IsNot Nothing Then
            If Dt.Rows.Count > 0 AndAlso Dt.Columns.Count > 0 Then
                ' Only a "success" value in the Status column of the first row counts. A null
                ' result, an empty table, a missing Status column or any other status shows the
                ' failure message.
                If Dt.Columns.Contains("Status") AndAlso Dt.Rows(0)("Status") = "success" Then
                    ConnectionSuccess = True
                    MsgBox("Connected successfully! ", MsgBoxStyle.Information, _ProgramName)
                End If
            End If
        End If

        ' A single failure message covers every case where ConnectionSuccess was not set.
        If Not ConnectionSuccess Then
            MsgBox("The address specified seems not be correct, or the MessagePoint server is not running! " & vbNewLine & vbNewLine & "Check this with your administrator. ", MsgBoxStyle.Critical, _ProgramName)
        End If

    End Sub


#End Region


    ''' <summary>
    ''' This runs on every keystroke and also when Server is assigned from code. It writes an empty
    ''' CachedActiveFile under the ScreenSaver section of ccINIFile.
    ''' </summary>
    Private Sub TextBoxServer_TextChanged(sender As Object, e As EventArgs) Handles TextBoxServer.TextChanged
        On Error Resume Next
        LabelYouBelongTo.Text = "You are not connected to a MessagePoint group yet."
        WriteIni(ccINIFile, "ScreenSaver", "CachedActiveFile", "")
    End Sub

    Private Sub PictureBoxClear_Clicked() Handles PictureBoxClear.Click
        LabelLastError.Text = ""
    End Sub

    Private Sub imgAbout_DoubleClick(sender As Object, e As EventArgs) Handles imgAbout.DoubleClick
        On Error Resume Next
        ' The path is AppData, then _ProgramCompany, then the product name, then Sync. Errors from
        ' Process.Start, such as a missing folder, are ignored under On Error Resume Next.
        Dim AppDataFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & _ProgramCompany & "\" & My.Application.Info.ProductName & "\Sync\"
        Process.Start(AppDataFolder)
    End Sub

End Class
