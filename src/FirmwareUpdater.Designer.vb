<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FirmwareUpdater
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FirmwareUpdater))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnslutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.txtbFirmwareVer = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtbStatus1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.pb1 = New System.Windows.Forms.ProgressBar()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtbFileStatus1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtbTransferStatus = New System.Windows.Forms.TextBox()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.AnslutToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(469, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.ToolStripMenuItem2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.FileToolStripMenuItem.Text = "&Arkiv"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.OpenToolStripMenuItem.Text = "Öppna Firmware"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Enabled = False
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(194, 22)
        Me.ToolStripMenuItem2.Text = "------------------------"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ExitToolStripMenuItem.Text = "Avsluta"
        '
        'AnslutToolStripMenuItem
        '
        Me.AnslutToolStripMenuItem.Name = "AnslutToolStripMenuItem"
        Me.AnslutToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.AnslutToolStripMenuItem.Text = "An&slut"
        '
        'txtbFirmwareVer
        '
        Me.txtbFirmwareVer.BackColor = System.Drawing.SystemColors.Window
        Me.txtbFirmwareVer.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbFirmwareVer.Enabled = False
        Me.txtbFirmwareVer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtbFirmwareVer.Location = New System.Drawing.Point(118, 64)
        Me.txtbFirmwareVer.Name = "txtbFirmwareVer"
        Me.txtbFirmwareVer.ReadOnly = True
        Me.txtbFirmwareVer.Size = New System.Drawing.Size(337, 13)
        Me.txtbFirmwareVer.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Nuvarande version:"
        '
        'txtbStatus1
        '
        Me.txtbStatus1.BackColor = System.Drawing.SystemColors.Window
        Me.txtbStatus1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbStatus1.Enabled = False
        Me.txtbStatus1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtbStatus1.Location = New System.Drawing.Point(118, 45)
        Me.txtbStatus1.Name = "txtbStatus1"
        Me.txtbStatus1.Size = New System.Drawing.Size(150, 13)
        Me.txtbStatus1.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Anslutning:"
        '
        'btnUpdate
        '
        Me.btnUpdate.Enabled = False
        Me.btnUpdate.Location = New System.Drawing.Point(15, 167)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(88, 34)
        Me.btnUpdate.TabIndex = 7
        Me.btnUpdate.Text = "Programmera"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(0, 26)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(469, 13)
        Me.pb1.TabIndex = 8
        Me.pb1.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 86)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Filnamn:"
        '
        'txtbFileStatus1
        '
        Me.txtbFileStatus1.BackColor = System.Drawing.SystemColors.Window
        Me.txtbFileStatus1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbFileStatus1.Enabled = False
        Me.txtbFileStatus1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtbFileStatus1.Location = New System.Drawing.Point(118, 86)
        Me.txtbFileStatus1.Name = "txtbFileStatus1"
        Me.txtbFileStatus1.Size = New System.Drawing.Size(337, 13)
        Me.txtbFileStatus1.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Status:"
        '
        'txtbTransferStatus
        '
        Me.txtbTransferStatus.BackColor = System.Drawing.SystemColors.Window
        Me.txtbTransferStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbTransferStatus.Enabled = False
        Me.txtbTransferStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtbTransferStatus.Location = New System.Drawing.Point(118, 124)
        Me.txtbTransferStatus.Name = "txtbTransferStatus"
        Me.txtbTransferStatus.Size = New System.Drawing.Size(229, 13)
        Me.txtbTransferStatus.TabIndex = 1
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(367, 167)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(88, 34)
        Me.btnExit.TabIndex = 15
        Me.btnExit.Text = "Avsluta"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'FirmwareUpdater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 214)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtbTransferStatus)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtbFileStatus1)
        Me.Controls.Add(Me.pb1)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtbStatus1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtbFirmwareVer)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FirmwareUpdater"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Internbootloader"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents txtbFirmwareVer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtbStatus1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents pb1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtbFileStatus1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtbTransferStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents AnslutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem

End Class
