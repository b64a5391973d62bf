<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.TextBoxServer = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.LabelServer = New System.Windows.Forms.Label()
        Me.ButtonTestServer = New System.Windows.Forms.Button()
        Me.LabelWindowsBackground = New System.Windows.Forms.Label()
        Me.ComboBoxOnDoubleClickMPIconAction = New System.Windows.Forms.ComboBox()
        Me.LabelOnDoubleClickNotificationIcon = New System.Windows.Forms.Label()
        Me.PictureBoxInfoBGSSFolder = New System.Windows.Forms.PictureBox()
        Me.imgAbout = New System.Windows.Forms.PictureBox()
        Me.PictureBoxInfoMPServer = New System.Windows.Forms.PictureBox()
        Me.LinkLabelOpenWindowsBackgrondSettings = New System.Windows.Forms.LinkLabel()
        Me.CheckBoxAutomaticStart = New System.Windows.Forms.CheckBox()
        Me.LabelGeneral = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.LabelYouBelongTo = New System.Windows.Forms.Label()
        Me.LabelLastErrorSection = New System.Windows.Forms.Label()
        Me.LabelLastError = New System.Windows.Forms.Label()
        Me.PictureBoxClear = New System.Windows.Forms.PictureBox()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBoxInfoBGSSFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgAbout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxInfoMPServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxClear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBoxServer
        '
        Me.TextBoxServer.Location = New System.Drawing.Point(244, 48)
        Me.TextBoxServer.Name = "TextBoxServer"
        Me.TextBoxServer.Size = New System.Drawing.Size(395, 22)
        Me.TextBoxServer.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(573, 443)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 30
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'LabelServer
        '
        Me.LabelServer.AutoSize = True
        Me.LabelServer.Location = New System.Drawing.Point(150, 52)
        Me.LabelServer.Name = "LabelServer"
        Me.LabelServer.Size = New System.Drawing.Size(41, 13)
        Me.LabelServer.TabIndex = 0
        Me.LabelServer.Text = "Server:"
        '
        'ButtonTestServer
        '
        Me.ButtonTestServer.Location = New System.Drawing.Point(645, 48)
        Me.ButtonTestServer.Name = "ButtonTestServer"
        Me.ButtonTestServer.Size = New System.Drawing.Size(67, 23)
        Me.ButtonTestServer.TabIndex = 1
        Me.ButtonTestServer.Text = "Test"
        '
        'LabelWindowsBackground
        '
        Me.LabelWindowsBackground.AutoSize = True
        Me.LabelWindowsBackground.Location = New System.Drawing.Point(150, 138)
        Me.LabelWindowsBackground.Name = "LabelWindowsBackground"
        Me.LabelWindowsBackground.Size = New System.Drawing.Size(409, 13)
        Me.LabelWindowsBackground.TabIndex = 3
        Me.LabelWindowsBackground.Text = "Your Windows Background settings are controlled by the MessagePoint server"
        '
        'ComboBoxOnDoubleClickMPIconAction
        '
        Me.ComboBoxOnDoubleClickMPIconAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOnDoubleClickMPIconAction.FormattingEnabled = True
        Me.ComboBoxOnDoubleClickMPIconAction.Items.AddRange(New Object() {"Do nothing", "Run my screen saver", "Open Settings"})
        Me.ComboBoxOnDoubleClickMPIconAction.Location = New System.Drawing.Point(356, 249)
        Me.ComboBoxOnDoubleClickMPIconAction.Name = "ComboBoxOnDoubleClickMPIconAction"
        Me.ComboBoxOnDoubleClickMPIconAction.Size = New System.Drawing.Size(356, 21)
        Me.ComboBoxOnDoubleClickMPIconAction.TabIndex = 7
        '
        'LabelOnDoubleClickNotificationIcon
        '
        Me.LabelOnDoubleClickNotificationIcon.AutoSize = True
        Me.LabelOnDoubleClickNotificationIcon.Location = New System.Drawing.Point(150, 252)
        Me.LabelOnDoubleClickNotificationIcon.Name = "LabelOnDoubleClickNotificationIcon"
        Me.LabelOnDoubleClickNotificationIcon.Size = New System.Drawing.Size(200, 13)
        Me.LabelOnDoubleClickNotificationIcon.TabIndex = 6
        Me.LabelOnDoubleClickNotificationIcon.Text = "When I double click the MP icon then"
        '
        'PictureBoxInfoBGSSFolder
        '
        Me.PictureBoxInfoBGSSFolder.Image = My.Resources.Resources.Info
        Me.PictureBoxInfoBGSSFolder.Location = New System.Drawing.Point(692, 106)
        Me.PictureBoxInfoBGSSFolder.Name = "PictureBoxInfoBGSSFolder"
        Me.PictureBoxInfoBGSSFolder.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxInfoBGSSFolder.TabIndex = 41
        Me.PictureBoxInfoBGSSFolder.TabStop = False
        '
        'imgAbout
        '
        Me.imgAbout.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgAbout.Image = My.Resources.Resources.MessagePoint_About
        Me.imgAbout.Location = New System.Drawing.Point(0, 0)
        Me.imgAbout.Name = "imgAbout"
        Me.imgAbout.Size = New System.Drawing.Size(129, 483)
        Me.imgAbout.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgAbout.TabIndex = 36
        Me.imgAbout.TabStop = False
        '
        'PictureBoxInfoMPServer
        '
        Me.PictureBoxInfoMPServer.Image = My.Resources.Resources.Info
        Me.PictureBoxInfoMPServer.Location = New System.Drawing.Point(692, 19)
        Me.PictureBoxInfoMPServer.Name = "PictureBoxInfoMPServer"
        Me.PictureBoxInfoMPServer.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxInfoMPServer.TabIndex = 42
        Me.PictureBoxInfoMPServer.TabStop = False
        '
        'LinkLabelOpenWindowsBackgrondSettings
        '
        Me.LinkLabelOpenWindowsBackgrondSettings.AutoSize = True
        Me.LinkLabelOpenWindowsBackgrondSettings.Location = New System.Drawing.Point(241, 163)
        Me.LinkLabelOpenWindowsBackgrondSettings.Name = "LinkLabelOpenWindowsBackgrondSettings"
        Me.LinkLabelOpenWindowsBackgrondSettings.Size = New System.Drawing.Size(199, 13)
        Me.LinkLabelOpenWindowsBackgrondSettings.TabIndex = 4
        Me.LinkLabelOpenWindowsBackgrondSettings.TabStop = True
        Me.LinkLabelOpenWindowsBackgrondSettings.Text = "Open Windows Background Settings"
        '
        'CheckBoxAutomaticStart
        '
        Me.CheckBoxAutomaticStart.AutoSize = True
        Me.CheckBoxAutomaticStart.Location = New System.Drawing.Point(153, 226)
        Me.CheckBoxAutomaticStart.Name = "CheckBoxAutomaticStart"
        Me.CheckBoxAutomaticStart.Size = New System.Drawing.Size(406, 17)
        Me.CheckBoxAutomaticStart.TabIndex = 5
        Me.CheckBoxAutomaticStart.Text = "Automatic start of MessagePoint Sync when user logs on to this computer"
        Me.CheckBoxAutomaticStart.UseVisualStyleBackColor = True
        '
        'LabelGeneral
        '
        Me.LabelGeneral.BackColor = System.Drawing.SystemColors.ControlLight
        Me.LabelGeneral.Location = New System.Drawing.Point(146, 19)
        Me.LabelGeneral.Name = "LabelGeneral"
        Me.LabelGeneral.Size = New System.Drawing.Size(540, 20)
        Me.LabelGeneral.TabIndex = 0
        Me.LabelGeneral.Text = " Your MessagePoint Server"
        Me.LabelGeneral.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label1.Location = New System.Drawing.Point(146, 106)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(540, 20)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = " Windows background "
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label2.Location = New System.Drawing.Point(146, 195)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(566, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = " Miscellaneous"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVersion
        '
        Me.LabelVersion.AutoSize = True
        Me.LabelVersion.Location = New System.Drawing.Point(136, 462)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(72, 13)
        Me.LabelVersion.TabIndex = 43
        Me.LabelVersion.Text = "LabelVersion"
        '
        'LabelYouBelongTo
        '
        Me.LabelYouBelongTo.AutoSize = True
        Me.LabelYouBelongTo.Location = New System.Drawing.Point(241, 76)
        Me.LabelYouBelongTo.Name = "LabelYouBelongTo"
        Me.LabelYouBelongTo.Size = New System.Drawing.Size(276, 13)
        Me.LabelYouBelongTo.TabIndex = 2
        Me.LabelYouBelongTo.Text = "You are not connected to a MessagePoint group yet."
        '
        'LabelLastErrorSection
        '
        Me.LabelLastErrorSection.BackColor = System.Drawing.SystemColors.ControlLight
        Me.LabelLastErrorSection.Location = New System.Drawing.Point(146, 294)
        Me.LabelLastErrorSection.Name = "LabelLastErrorSection"
        Me.LabelLastErrorSection.Size = New System.Drawing.Size(540, 20)
        Me.LabelLastErrorSection.TabIndex = 45
        Me.LabelLastErrorSection.Text = "Last error"
        Me.LabelLastErrorSection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLastError
        '
        Me.LabelLastError.ForeColor = System.Drawing.Color.Red
        Me.LabelLastError.Location = New System.Drawing.Point(150, 329)
        Me.LabelLastError.Name = "LabelLastError"
        Me.LabelLastError.Size = New System.Drawing.Size(562, 109)
        Me.LabelLastError.TabIndex = 46
        '
        'PictureBoxClear
        '
        Me.PictureBoxClear.Image = My.Resources.Resources.clear
        Me.PictureBoxClear.InitialImage = My.Resources.Resources.clear
        Me.PictureBoxClear.Location = New System.Drawing.Point(692, 294)
        Me.PictureBoxClear.Name = "PictureBoxClear"
        Me.PictureBoxClear.Size = New System.Drawing.Size(20, 20)
        Me.PictureBoxClear.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxClear.TabIndex = 47
        Me.PictureBoxClear.TabStop = False
        '
        'frmSettings
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(731, 484)
        Me.Controls.Add(Me.PictureBoxClear)
        Me.Controls.Add(Me.LabelLastError)
        Me.Controls.Add(Me.LabelLastErrorSection)
        Me.Controls.Add(Me.LabelYouBelongTo)
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LinkLabelOpenWindowsBackgrondSettings)
        Me.Controls.Add(Me.PictureBoxInfoMPServer)
        Me.Controls.Add(Me.PictureBoxInfoBGSSFolder)
        Me.Controls.Add(Me.LabelOnDoubleClickNotificationIcon)
        Me.Controls.Add(Me.ComboBoxOnDoubleClickMPIconAction)
        Me.Controls.Add(Me.imgAbout)
        Me.Controls.Add(Me.LabelWindowsBackground)
        Me.Controls.Add(Me.TextBoxServer)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.LabelServer)
        Me.Controls.Add(Me.ButtonTestServer)
        Me.Controls.Add(Me.LabelGeneral)
        Me.Controls.Add(Me.CheckBoxAutomaticStart)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MessagePoint settings"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBoxInfoBGSSFolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgAbout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxInfoMPServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxClear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBoxServer As TextBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents LabelServer As Label
    Friend WithEvents ButtonTestServer As Button
    Friend WithEvents LabelWindowsBackground As Label
    Public WithEvents imgAbout As PictureBox
    Friend WithEvents ComboBoxOnDoubleClickMPIconAction As ComboBox
    Friend WithEvents LabelOnDoubleClickNotificationIcon As Label
    Friend WithEvents PictureBoxInfoBGSSFolder As PictureBox
    Friend WithEvents PictureBoxInfoMPServer As PictureBox
    Friend WithEvents LinkLabelOpenWindowsBackgrondSettings As LinkLabel
    Friend WithEvents CheckBoxAutomaticStart As CheckBox
    Friend WithEvents LabelGeneral As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents LabelVersion As Label
    Friend WithEvents LabelYouBelongTo As Label
    Friend WithEvents LabelLastErrorSection As Label
    Friend WithEvents LabelLastError As Label
    Friend WithEvents PictureBoxClear As PictureBox
End Class
