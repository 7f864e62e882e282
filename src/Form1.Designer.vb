<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogoffToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VievToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditButtonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddRoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveRoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditReceiverToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetReceiversToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SystemSetingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GSMSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GSMToolStripTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripTextBox1 = New System.Windows.Forms.ToolStripTextBox()
        Me.RepaceButtonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MyNotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolsToolStripMenuItem, Me.GSMToolStripTextBox, Me.ToolStripTextBox1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(342, 27)
        Me.MenuStrip1.TabIndex = 11
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoginToolStripMenuItem, Me.LogoffToolStripMenuItem, Me.VievToolStripMenuItem, Me.EditButtonToolStripMenuItem, Me.SystemSetingsToolStripMenuItem, Me.GSMSettingsToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Image = CType(resources.GetObject("ToolsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(62, 23)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'LoginToolStripMenuItem
        '
        Me.LoginToolStripMenuItem.Name = "LoginToolStripMenuItem"
        Me.LoginToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.LoginToolStripMenuItem.Text = "&Login"
        '
        'LogoffToolStripMenuItem
        '
        Me.LogoffToolStripMenuItem.Name = "LogoffToolStripMenuItem"
        Me.LogoffToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.LogoffToolStripMenuItem.Text = "Log&out"
        '
        'VievToolStripMenuItem
        '
        Me.VievToolStripMenuItem.Enabled = False
        Me.VievToolStripMenuItem.Name = "VievToolStripMenuItem"
        Me.VievToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.VievToolStripMenuItem.Text = "&View events"
        '
        'EditButtonToolStripMenuItem
        '
        Me.EditButtonToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddRoomToolStripMenuItem, Me.RemoveRoomToolStripMenuItem, Me.EditReceiverToolStripMenuItem, Me.ResetReceiversToolStripMenuItem})
        Me.EditButtonToolStripMenuItem.Enabled = False
        Me.EditButtonToolStripMenuItem.Name = "EditButtonToolStripMenuItem"
        Me.EditButtonToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.EditButtonToolStripMenuItem.Text = "&Edit Receivers and Rooms"
        '
        'AddRoomToolStripMenuItem
        '
        Me.AddRoomToolStripMenuItem.Name = "AddRoomToolStripMenuItem"
        Me.AddRoomToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.AddRoomToolStripMenuItem.Text = "Add Room"
        '
        'RemoveRoomToolStripMenuItem
        '
        Me.RemoveRoomToolStripMenuItem.Name = "RemoveRoomToolStripMenuItem"
        Me.RemoveRoomToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.RemoveRoomToolStripMenuItem.Text = "Remove Room"
        '
        'EditReceiverToolStripMenuItem
        '
        Me.EditReceiverToolStripMenuItem.Name = "EditReceiverToolStripMenuItem"
        Me.EditReceiverToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.EditReceiverToolStripMenuItem.Text = "Edit Receiver's Group"
        '
        'ResetReceiversToolStripMenuItem
        '
        Me.ResetReceiversToolStripMenuItem.Name = "ResetReceiversToolStripMenuItem"
        Me.ResetReceiversToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.ResetReceiversToolStripMenuItem.Text = "Reset Receiver's Addresses"
        '
        'SystemSetingsToolStripMenuItem
        '
        Me.SystemSetingsToolStripMenuItem.Enabled = False
        Me.SystemSetingsToolStripMenuItem.Name = "SystemSetingsToolStripMenuItem"
        Me.SystemSetingsToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.SystemSetingsToolStripMenuItem.Text = "&System Settings"
        '
        'GSMSettingsToolStripMenuItem
        '
        Me.GSMSettingsToolStripMenuItem.Enabled = False
        Me.GSMSettingsToolStripMenuItem.Name = "GSMSettingsToolStripMenuItem"
        Me.GSMSettingsToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.GSMSettingsToolStripMenuItem.Text = "GSM Settings"
        '
        'GSMToolStripTextBox
        '
        Me.GSMToolStripTextBox.BackColor = System.Drawing.Color.Lime
        Me.GSMToolStripTextBox.Name = "GSMToolStripTextBox"
        Me.GSMToolStripTextBox.Size = New System.Drawing.Size(120, 23)
        '
        'ToolStripTextBox1
        '
        Me.ToolStripTextBox1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripTextBox1.Name = "ToolStripTextBox1"
        Me.ToolStripTextBox1.Size = New System.Drawing.Size(120, 23)
        '
        'RepaceButtonToolStripMenuItem
        '
        Me.RepaceButtonToolStripMenuItem.Name = "RepaceButtonToolStripMenuItem"
        Me.RepaceButtonToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.RepaceButtonToolStripMenuItem.Text = "Replace Button"
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(0, 30)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(263, 225)
        Me.ListBox1.TabIndex = 12
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 2000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(106, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 13
        '
        'MyNotifyIcon
        '
        Me.MyNotifyIcon.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.MyNotifyIcon.BalloonTipText = "It's time to walk!"
        Me.MyNotifyIcon.BalloonTipTitle = "ATTENTION!"
        Me.MyNotifyIcon.Icon = CType(resources.GetObject("MyNotifyIcon.Icon"), System.Drawing.Icon)
        Me.MyNotifyIcon.Visible = True
        '
        'ListBox2
        '
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.Location = New System.Drawing.Point(0, 186)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(242, 69)
        Me.ListBox2.TabIndex = 14
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 257)
        Me.Controls.Add(Me.ListBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Text = "Walk guard"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoginToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VievToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents ToolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents EditButtonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddRoomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveRoomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RepaceButtonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogoffToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemSetingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MyNotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents EditReceiverToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetReceiversToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents GSMSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GSMToolStripTextBox As System.Windows.Forms.ToolStripTextBox

End Class
