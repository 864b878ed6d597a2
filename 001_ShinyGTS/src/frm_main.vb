' Runs a desktop control panel for a DNS emulator and two GTS emulators, all driven from button
' and combo-box events. The two GTS objects are built around the same DNS instance. Their log and
' count events may be raised off the UI thread, so each handler re-invokes itself on the UI thread
' before touching controls. Starting a GTS reads the system and mode combo boxes to choose the
' emulator, its distribution mode and its data source. Stopping uses the system combo box again,
' so that selection must not change while a GTS runs.
Imports GlobalDistributionServer

Public Class frm_main

#Region "Variables"
  ' Event Delegates
  Private Delegate Sub dLogger(ByVal [data] As String)
  Private Delegate Sub dCount(ByVal [data] As Integer)

  ' DNS & GTS Emulation classes and their options
  Private WithEvents _dns As New DNS
  ''' <summary>
  ''' Field initializers run in declaration order, so _dns already exists when both GTS emulators
  ''' receive it here.
  ''' </summary>
  Private WithEvents _bwGTS As New BWGTS(_dns, 50)
  Private WithEvents _hgGTS As New HGGTS(_dns, 50)

#End Region

#Region "DNS/GTS Functional Event Handlers"

  ' DNS Logging method
  Private Sub _dns_Logger(ByVal log As String) Handles _dns.Logger

    ' When called from another thread, Invoke re-enters this same method on the UI thread, where
    ' the Else branch then runs.
    If lb_dns.InvokeRequired Then
      lb_dns.Invoke(New dLogger(AddressOf _dns_Logger), log)
    Else
      ' Caps the log at 60 entries: with 60 present, index 0 is removed before the add, so the
      ' count stays at 60.
      If lb_dns.Items.Count >= 60 Then : lb_dns.Items.RemoveAt(0) : End If
      lb_dns.Items.Add(String.Format("{0}: {1}", DateTime.Now.ToString, log))
      ' Selecting the last item keeps the newest entry scrolled into view.
      lb_dns.SelectedIndex = lb_dns.Items.Count - 1
    End If

  End Sub

  ' GTS Logging method for both Generations
  Private Sub _bwGTS_LogEvent(ByVal text As String) Handles _bwGTS.LogEvent, _hgGTS.LogEvent

    ' One handler serves both emulators, so both generations write into the same list.
    If lb_gts.InvokeRequired Then
      lb_gts.Invoke(New dLogger(AddressOf _bwGTS_LogEvent), text)
    Else
      If lb_gts.Items.Count >= 60 Then : lb_gts.Items.RemoveAt(0) : End If
      lb_gts.Items.Add(String.Format("{0}: {1}", DateTime.Now.ToString, text))
      lb_gts.SelectedIndex = lb_gts.Items.Count - 1
    End If

  End Sub

  ' GTS Pokemon Sent count for both Generations
  Private Sub _bwGTS_PokemonCount(ByVal number As Integer) Handles _bwGTS.PokemonCount, _hgGTS.PokemonCount

    ' Both emulators update this one label, so it shows whichever count was reported last.
    If lbl_sent.InvokeRequired Then
      lbl_sent.Invoke(New dCount(AddressOf _bwGTS_PokemonCount), number)
    Else
      lbl_sent.Text = String.Format("Pokemon Sent: {0}", number.ToString)
    End If

  End Sub

#End Region

#Region "Form Event Handlers"

  ' Change Generation
  Private Sub cbox_gtsSystem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbox_gtsSystem.SelectedIndexChanged

  End Sub

  ' Change GTS Mode
  Private Sub cbox_gtsMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbox_gtsMode.SelectedIndexChanged

    ' Mode index 3 is the receive mode, which Start GTS gives no data source, so the source group
    ' is disabled. Clearing the text stops a file path from carrying over into a folder mode.
    GroupBox6.Enabled = Not cbox_gtsMode.SelectedIndex.Equals(3)
    tb_dataSource.Clear()

  End Sub

  ' Double Click DNS log entries
  Private Sub lb_dns_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_dns.DoubleClick
    ' With nothing selected, SelectedItem would be Nothing and ToString would fail.
    If lb_dns.SelectedIndex < 0 Then Return
    MessageBox.Show(lb_dns.SelectedItem.ToString, "DNS Log", MessageBoxButtons.OK, MessageBoxIcon.Information)
  End Sub

  ' Double Click GTS log entries
  Private Sub lb_gts_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_gts.DoubleClick
    If lb_gts.SelectedIndex < 0 Then Return
    MessageBox.Show(lb_gts.SelectedItem.ToString, "GTS Log", MessageBoxButtons.OK, MessageBoxIcon.Information)
  End Sub

  ' Clean up when GUI is closed
  Private Sub frm_main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    ' All three are stopped whether or not they were started.
    _dns.Stop()
    _bwGTS.Stop()
    _hgGTS.Stop()

  End Sub

  ' Starts up DNS/GTS systems and sets defaults
  Private Sub frm_main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' Setting SelectedIndex raises SelectedIndexChanged, so the mode handler runs here and clears
    ' tb_dataSource during load.
    cbox_gtsMode.SelectedIndex = 0
    cbox_gtsSystem.SelectedIndex = 0
    tb_IPaddress.Text = DNS.GetExternalIP
    ' Placeholder {1} is reused, so a newline separates each of the three version lines.
    lbl_versions.Text = String.Format("DNS Version: {0}{1}Generation IV GTS Version: {2}{1}Generation V GTS Version: {3}", _dns.Version, Environment.NewLine, _hgGTS.Version, _bwGTS.Version)

  End Sub

  ' Allow System Tray minimization
  Private Sub frm_main_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

    ' Hiding leaves only the tray icon; TrayIcon_MouseDoubleClick reverses this.
    If WindowState.Equals(FormWindowState.Minimized) Then
      Me.Hide()
      TrayIcon.BalloonTipIcon = ToolTipIcon.Info
      TrayIcon.BalloonTipText = "Shiny GTS is currently hidden. Double click this icon to bring it back!"
      TrayIcon.BalloonTipTitle = "Shiny GTS"
      TrayIcon.ShowBalloonTip(5000)
    End If

  End Sub

#End Region

#Region "DNS/GTS UI Event Handlers"

  ' Start DNS System
  Private Sub btn_startDNS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_startDNS.Click

    ' fakeIP is copied from the textbox before Start, and the textbox is made read-only so its
    ' text cannot drift from the value in use.
    _dns.fakeIP = tb_IPaddress.Text
    btn_stopDNS.Enabled = True
    btn_startDNS.Enabled = False
    btn_getIP.Enabled = False
    tb_IPaddress.ReadOnly = True
    _dns.Start()

  End Sub

  ' Stop DNS System
  Private Sub btn_stopDNS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_stopDNS.Click

    btn_stopDNS.Enabled = False
    btn_startDNS.Enabled = True
    btn_getIP.Enabled = True
    tb_IPaddress.ReadOnly = False
    _dns.Stop()

  End Sub

  ' Get external IP
  Private Sub btn_getIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_getIP.Click

    tb_IPaddress.Text = DNS.GetExternalIP

  End Sub

  ' Start GTS according to UI settings
  Private Sub btn_startGTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_startGTS.Click

    ' The outer Select picks the emulator by system index (0 or 1), and the inner one picks the
    ' mode. Folder and Random both read PokemonFolder. Database mode sets no file or folder.
    Select Case cbox_gtsSystem.SelectedIndex
      Case 0
        Select Case cbox_gtsMode.SelectedIndex
          Case 0 ' hg individual
            _hgGTS.DistributionMode = HGGTS.ModeType.Individual
            _hgGTS.PokemonFile = tb_dataSource.Text
          Case 1 ' hg folder
            _hgGTS.DistributionMode = HGGTS.ModeType.Folder
            _hgGTS.PokemonFolder = tb_dataSource.Text
          Case 2 ' hg random
            _hgGTS.DistributionMode = HGGTS.ModeType.Random
            _hgGTS.PokemonFolder = tb_dataSource.Text
          Case 3 ' hg recieve
            _hgGTS.DistributionMode = HGGTS.ModeType.Database
        End Select
        _hgGTS.Start()
      Case 1
        Select Case cbox_gtsMode.SelectedIndex
          Case 0 ' bw individual
            _bwGTS.DistributionMode = BWGTS.ModeType.Individual
            _bwGTS.PokemonFile = tb_dataSource.Text
          Case 1 ' bw folder
            _bwGTS.DistributionMode = BWGTS.ModeType.Folder
            _bwGTS.PokemonFolder = tb_dataSource.Text
          Case 2 ' bw random
            _bwGTS.DistributionMode = BWGTS.ModeType.Random
            _bwGTS.PokemonFolder = tb_dataSource.Text
          Case 3 ' bw recieve
            _bwGTS.DistributionMode = BWGTS.ModeType.Database
        End Select
        _bwGTS.Start()
    End Select

    ' btn_stopGTS_Click relies on cbox_gtsSystem still holding the index used here, so it can stop
    ' the same emulator.
    btn_stopGTS.Enabled = True
    btn_startGTS.Enabled = False
    GroupBox1.Enabled = False

  End Sub

  ' Stop GTS
  Private Sub btn_stopGTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_stopGTS.Click

    ' Only the emulator matching the current system index is stopped.
    Select Case cbox_gtsSystem.SelectedIndex
      Case 0
        _hgGTS.Stop()
      Case 1
        _bwGTS.Stop()
    End Select

    btn_startGTS.Enabled = True
    GroupBox1.Enabled = True
    btn_stopGTS.Enabled = False

  End Sub

  ' Browse for Pokemon Input file/folder
  Private Sub btn_browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_browse.Click

    ' Mode 3 has no case, so Browse does nothing in receive mode.
    Select Case cbox_gtsMode.SelectedIndex
      Case 0 ' Individual
        Using ofd_individualPkm As New OpenFileDialog()
          ofd_individualPkm.Title = "Select Individual Pokemon File..."
          ofd_individualPkm.Filter = "Pokemon File|*.pkm"
          ' The textbox changes only on OK; Cancel keeps the previous path.
          If ofd_individualPkm.ShowDialog.Equals(Windows.Forms.DialogResult.OK) Then _
              tb_dataSource.Text = ofd_individualPkm.FileName
        End Using
      Case 1, 2 ' Folder/Random folder
        Using fbd_gtsFolder As New FolderBrowserDialog()
          fbd_gtsFolder.Description = "Select Pokemon Folder to distribute..."
          If fbd_gtsFolder.ShowDialog.Equals(Windows.Forms.DialogResult.OK) Then _
              tb_dataSource.Text = fbd_gtsFolder.SelectedPath
        End Using
    End Select

  End Sub

#End Region

#Region "Tray Methods"

  ' Show GUI on Tray Icon DoubleClick
  Private Sub TrayIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrayIcon.MouseDoubleClick
    ' Show must come before restoring WindowState, because Resize hid the form when it was
    ' minimized.
    Me.Show()
    WindowState = FormWindowState.Normal
  End Sub

  ' Exit entire Application if exiting via Tray
  Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
    ' Close raises FormClosing, which stops the DNS and both GTS emulators before exit.
    Me.Close()
  End Sub

#End Region

End Class
