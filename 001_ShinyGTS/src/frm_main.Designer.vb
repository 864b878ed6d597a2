<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_main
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_main))
    Me.Label1 = New System.Windows.Forms.Label()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.GroupBox6 = New System.Windows.Forms.GroupBox()
    Me.btn_browse = New System.Windows.Forms.Button()
    Me.tb_dataSource = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.GroupBox5 = New System.Windows.Forms.GroupBox()
    Me.cbox_gtsMode = New System.Windows.Forms.ComboBox()
    Me.GroupBox4 = New System.Windows.Forms.GroupBox()
    Me.cbox_gtsSystem = New System.Windows.Forms.ComboBox()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.lb_dns = New System.Windows.Forms.ListBox()
    Me.tb_IPaddress = New System.Windows.Forms.TextBox()
    Me.btn_getIP = New System.Windows.Forms.Button()
    Me.btn_stopDNS = New System.Windows.Forms.Button()
    Me.btn_startDNS = New System.Windows.Forms.Button()
    Me.GroupBox3 = New System.Windows.Forms.GroupBox()
    Me.lbl_sent = New System.Windows.Forms.Label()
    Me.lb_gts = New System.Windows.Forms.ListBox()
    Me.btn_stopGTS = New System.Windows.Forms.Button()
    Me.btn_startGTS = New System.Windows.Forms.Button()
    Me.lbl_versions = New System.Windows.Forms.Label()
    Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
    Me.CMS_Tray = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.GroupBox1.SuspendLayout()
    Me.GroupBox6.SuspendLayout()
    Me.GroupBox5.SuspendLayout()
    Me.GroupBox4.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.GroupBox3.SuspendLayout()
    Me.CMS_Tray.SuspendLayout()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 9)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(460, 195)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = resources.GetString("Label1.Text")
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.GroupBox6)
    Me.GroupBox1.Controls.Add(Me.GroupBox5)
    Me.GroupBox1.Controls.Add(Me.GroupBox4)
    Me.GroupBox1.Location = New System.Drawing.Point(478, 9)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(402, 148)
    Me.GroupBox1.TabIndex = 1
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Initial Setup"
    '
    'GroupBox6
    '
    Me.GroupBox6.Controls.Add(Me.btn_browse)
    Me.GroupBox6.Controls.Add(Me.tb_dataSource)
    Me.GroupBox6.Controls.Add(Me.Label2)
    Me.GroupBox6.Enabled = False
    Me.GroupBox6.Location = New System.Drawing.Point(6, 76)
    Me.GroupBox6.Name = "GroupBox6"
    Me.GroupBox6.Size = New System.Drawing.Size(390, 63)
    Me.GroupBox6.TabIndex = 2
    Me.GroupBox6.TabStop = False
    Me.GroupBox6.Text = "Step 3 - Mode Configuration"
    '
    'btn_browse
    '
    Me.btn_browse.Location = New System.Drawing.Point(336, 30)
    Me.btn_browse.Name = "btn_browse"
    Me.btn_browse.Size = New System.Drawing.Size(48, 23)
    Me.btn_browse.TabIndex = 3
    Me.btn_browse.Text = "..."
    Me.btn_browse.UseVisualStyleBackColor = True
    '
    'tb_dataSource
    '
    Me.tb_dataSource.Location = New System.Drawing.Point(9, 32)
    Me.tb_dataSource.Name = "tb_dataSource"
    Me.tb_dataSource.Size = New System.Drawing.Size(321, 20)
    Me.tb_dataSource.TabIndex = 2
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(6, 16)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(93, 13)
    Me.Label2.TabIndex = 0
    Me.Label2.Text = "Select File/Folder:"
    '
    'GroupBox5
    '
    Me.GroupBox5.Controls.Add(Me.cbox_gtsMode)
    Me.GroupBox5.Location = New System.Drawing.Point(206, 19)
    Me.GroupBox5.Name = "GroupBox5"
    Me.GroupBox5.Size = New System.Drawing.Size(190, 51)
    Me.GroupBox5.TabIndex = 0
    Me.GroupBox5.TabStop = False
    Me.GroupBox5.Text = "Step 2: GTS Mode"
    '
    'cbox_gtsMode
    '
    Me.cbox_gtsMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cbox_gtsMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cbox_gtsMode.FormattingEnabled = True
    Me.cbox_gtsMode.Items.AddRange(New Object() {"Individual Pokemon Sending", "Folder Sending", "Randomized Folder Sending", "Receive"})
    Me.cbox_gtsMode.Location = New System.Drawing.Point(6, 19)
    Me.cbox_gtsMode.Name = "cbox_gtsMode"
    Me.cbox_gtsMode.Size = New System.Drawing.Size(176, 21)
    Me.cbox_gtsMode.TabIndex = 1
    '
    'GroupBox4
    '
    Me.GroupBox4.Controls.Add(Me.cbox_gtsSystem)
    Me.GroupBox4.Location = New System.Drawing.Point(6, 19)
    Me.GroupBox4.Name = "GroupBox4"
    Me.GroupBox4.Size = New System.Drawing.Size(190, 51)
    Me.GroupBox4.TabIndex = 0
    Me.GroupBox4.TabStop = False
    Me.GroupBox4.Text = "Step 1: Select GTS"
    '
    'cbox_gtsSystem
    '
    Me.cbox_gtsSystem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cbox_gtsSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cbox_gtsSystem.FormattingEnabled = True
    Me.cbox_gtsSystem.Items.AddRange(New Object() {"Generation IV [D/P/Pt/HG/SS]", "Generation V [Black & White]"})
    Me.cbox_gtsSystem.Location = New System.Drawing.Point(6, 19)
    Me.cbox_gtsSystem.Name = "cbox_gtsSystem"
    Me.cbox_gtsSystem.Size = New System.Drawing.Size(176, 21)
    Me.cbox_gtsSystem.TabIndex = 0
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.lb_dns)
    Me.GroupBox2.Controls.Add(Me.tb_IPaddress)
    Me.GroupBox2.Controls.Add(Me.btn_getIP)
    Me.GroupBox2.Controls.Add(Me.btn_stopDNS)
    Me.GroupBox2.Controls.Add(Me.btn_startDNS)
    Me.GroupBox2.Location = New System.Drawing.Point(12, 210)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(460, 234)
    Me.GroupBox2.TabIndex = 2
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "DNS System"
    '
    'lb_dns
    '
    Me.lb_dns.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.lb_dns.FormattingEnabled = True
    Me.lb_dns.Location = New System.Drawing.Point(3, 45)
    Me.lb_dns.Name = "lb_dns"
    Me.lb_dns.Size = New System.Drawing.Size(454, 186)
    Me.lb_dns.TabIndex = 10
    '
    'tb_IPaddress
    '
    Me.tb_IPaddress.Location = New System.Drawing.Point(354, 21)
    Me.tb_IPaddress.Name = "tb_IPaddress"
    Me.tb_IPaddress.Size = New System.Drawing.Size(100, 20)
    Me.tb_IPaddress.TabIndex = 7
    '
    'btn_getIP
    '
    Me.btn_getIP.Location = New System.Drawing.Point(273, 19)
    Me.btn_getIP.Name = "btn_getIP"
    Me.btn_getIP.Size = New System.Drawing.Size(75, 23)
    Me.btn_getIP.TabIndex = 6
    Me.btn_getIP.Text = "&Get IP"
    Me.btn_getIP.UseVisualStyleBackColor = True
    '
    'btn_stopDNS
    '
    Me.btn_stopDNS.Enabled = False
    Me.btn_stopDNS.Location = New System.Drawing.Point(87, 19)
    Me.btn_stopDNS.Name = "btn_stopDNS"
    Me.btn_stopDNS.Size = New System.Drawing.Size(75, 23)
    Me.btn_stopDNS.TabIndex = 5
    Me.btn_stopDNS.Text = "Stop D&NS"
    Me.btn_stopDNS.UseVisualStyleBackColor = True
    '
    'btn_startDNS
    '
    Me.btn_startDNS.Location = New System.Drawing.Point(6, 19)
    Me.btn_startDNS.Name = "btn_startDNS"
    Me.btn_startDNS.Size = New System.Drawing.Size(75, 23)
    Me.btn_startDNS.TabIndex = 4
    Me.btn_startDNS.Text = "Start &DNS"
    Me.btn_startDNS.UseVisualStyleBackColor = True
    '
    'GroupBox3
    '
    Me.GroupBox3.Controls.Add(Me.lbl_sent)
    Me.GroupBox3.Controls.Add(Me.lb_gts)
    Me.GroupBox3.Controls.Add(Me.btn_stopGTS)
    Me.GroupBox3.Controls.Add(Me.btn_startGTS)
    Me.GroupBox3.Location = New System.Drawing.Point(478, 163)
    Me.GroupBox3.Name = "GroupBox3"
    Me.GroupBox3.Size = New System.Drawing.Size(402, 281)
    Me.GroupBox3.TabIndex = 3
    Me.GroupBox3.TabStop = False
    Me.GroupBox3.Text = "GTS System"
    '
    'lbl_sent
    '
    Me.lbl_sent.AutoSize = True
    Me.lbl_sent.Location = New System.Drawing.Point(3, 47)
    Me.lbl_sent.Name = "lbl_sent"
    Me.lbl_sent.Size = New System.Drawing.Size(89, 13)
    Me.lbl_sent.TabIndex = 2
    Me.lbl_sent.Text = "Pokemon Sent: 0"
    '
    'lb_gts
    '
    Me.lb_gts.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.lb_gts.FormattingEnabled = True
    Me.lb_gts.Location = New System.Drawing.Point(3, 66)
    Me.lb_gts.Name = "lb_gts"
    Me.lb_gts.Size = New System.Drawing.Size(396, 212)
    Me.lb_gts.TabIndex = 11
    '
    'btn_stopGTS
    '
    Me.btn_stopGTS.Enabled = False
    Me.btn_stopGTS.Location = New System.Drawing.Point(206, 19)
    Me.btn_stopGTS.Name = "btn_stopGTS"
    Me.btn_stopGTS.Size = New System.Drawing.Size(190, 23)
    Me.btn_stopGTS.TabIndex = 9
    Me.btn_stopGTS.Text = "S&top GTS"
    Me.btn_stopGTS.UseVisualStyleBackColor = True
    '
    'btn_startGTS
    '
    Me.btn_startGTS.Location = New System.Drawing.Point(6, 19)
    Me.btn_startGTS.Name = "btn_startGTS"
    Me.btn_startGTS.Size = New System.Drawing.Size(190, 23)
    Me.btn_startGTS.TabIndex = 8
    Me.btn_startGTS.Text = "&Start GTS"
    Me.btn_startGTS.UseVisualStyleBackColor = True
    '
    'lbl_versions
    '
    Me.lbl_versions.AutoSize = True
    Me.lbl_versions.Location = New System.Drawing.Point(251, 9)
    Me.lbl_versions.Name = "lbl_versions"
    Me.lbl_versions.Size = New System.Drawing.Size(39, 13)
    Me.lbl_versions.TabIndex = 4
    Me.lbl_versions.Text = "Label3"
    '
    'TrayIcon
    '
    Me.TrayIcon.ContextMenuStrip = Me.CMS_Tray
    Me.TrayIcon.Icon = CType(resources.GetObject("TrayIcon.Icon"), System.Drawing.Icon)
    Me.TrayIcon.Text = "Shiny GTS"
    Me.TrayIcon.Visible = True
    '
    'CMS_Tray
    '
    Me.CMS_Tray.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
    Me.CMS_Tray.Name = "CMS_Tray"
    Me.CMS_Tray.Size = New System.Drawing.Size(153, 48)
    '
    'ExitToolStripMenuItem
    '
    Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
    Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
    Me.ExitToolStripMenuItem.Text = "&Exit"
    '
    'frm_main
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(892, 456)
    Me.Controls.Add(Me.lbl_versions)
    Me.Controls.Add(Me.GroupBox3)
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.GroupBox1)
    Me.Controls.Add(Me.Label1)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.Name = "frm_main"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Global Trade System Emulator"
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox6.ResumeLayout(False)
    Me.GroupBox6.PerformLayout()
    Me.GroupBox5.ResumeLayout(False)
    Me.GroupBox4.ResumeLayout(False)
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox2.PerformLayout()
    Me.GroupBox3.ResumeLayout(False)
    Me.GroupBox3.PerformLayout()
    Me.CMS_Tray.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
  Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
  Friend WithEvents cbox_gtsSystem As System.Windows.Forms.ComboBox
  Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
  Friend WithEvents cbox_gtsMode As System.Windows.Forms.ComboBox
  Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
  Friend WithEvents btn_browse As System.Windows.Forms.Button
  Friend WithEvents tb_dataSource As System.Windows.Forms.TextBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents btn_stopGTS As System.Windows.Forms.Button
  Friend WithEvents btn_startGTS As System.Windows.Forms.Button
  Friend WithEvents lb_gts As System.Windows.Forms.ListBox
  Friend WithEvents btn_getIP As System.Windows.Forms.Button
  Friend WithEvents btn_stopDNS As System.Windows.Forms.Button
  Friend WithEvents btn_startDNS As System.Windows.Forms.Button
  Friend WithEvents tb_IPaddress As System.Windows.Forms.TextBox
  Friend WithEvents lb_dns As System.Windows.Forms.ListBox
  Friend WithEvents lbl_sent As System.Windows.Forms.Label
  Friend WithEvents lbl_versions As System.Windows.Forms.Label
  Friend WithEvents TrayIcon As System.Windows.Forms.NotifyIcon
  Friend WithEvents CMS_Tray As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
