Imports System.Net.NetworkInformation
Imports DPPtHGSS
Imports GlobalDistributionServer

' The tests share ports 53 and 80
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the window through its own controls as the program shows it, while the tests play the
''' DS over loopback. Run as root: the DNS binds UDP port 53 and the GTS TCP port 80.
''' </summary>
Public Class ShinyGTSTests

  Private Const GenIV = "pokemondpds/worldexchange/"
  Private Const GenV = "syachi2ds/web/worldexchange/"

  ' Opens frm_main on a UI thread of its own, as the program's Sub Main does, and closes it after
  Private Shared Sub WithForm(ByVal test As Action(Of frm_main))
    ' The form is created on the UI thread. Waiting for Shown means its handle exists before any
    ' Invoke from the test thread.
    Dim form As frm_main = Nothing
    Dim shown As New ManualResetEvent(False)
    Dim ui As New Thread(Sub()
                           form = New frm_main
                           AddHandler form.Shown, Sub() shown.Set()
                           Application.Run(form)
                         End Sub)
    ' Windows Forms needs a single-threaded apartment on its UI thread.
    ui.SetApartmentState(ApartmentState.STA)
    ui.Start()
    shown.WaitOne()
    Try
      test(form)
    Finally
      ' The tray-exit test disposes the form itself, so Close runs only if the form is still open.
      ' Closing ends Application.Run, and Join then waits for the UI thread.
      If Not form.IsDisposed Then form.Invoke(New MethodInvoker(AddressOf form.Close))
      ui.Join()
    End Try
  End Sub

  Private Shared Function Read(Of T)(ByVal form As frm_main, ByVal value As Func(Of T)) As T
    ' Runs the getter on the UI thread and casts the boxed result back.
    Return CType(form.Invoke(value), T)
  End Function

  Private Shared Sub StartGTS(ByVal form As frm_main, ByVal generation As Integer, ByVal mode As Integer, ByVal source As String)
    form.Invoke(New MethodInvoker(Sub()
                                    ' Across these tests, generation index 0 is Gen IV and 1 is
                                    ' Gen V. Mode indexes 0 to 3 are used for the individual-file,
                                    ' folder, random and database cases.
                                    form.cbox_gtsSystem.SelectedIndex = generation
                                    form.cbox_gtsMode.SelectedIndex = mode
                                    form.tb_dataSource.Text = source
                                    form.btn_startGTS.PerformClick()
                                  End Sub))
  End Sub

  ' The DS's DNS query for an A record
  Private Shared Function Lookup(ByVal name As String) As Byte()
    ' DNS header: ID 7, flags 0x0100 (recursion desired), one question, and no answer, authority
    ' or additional records.
    Dim query As New List(Of Byte) From {0, 7, 1, 0, 0, 1, 0, 0, 0, 0, 0, 0}
    For Each label In name.Split("."c)
      query.Add(CByte(label.Length))
      query.AddRange(Encoding.ASCII.GetBytes(label))
    Next
    ' A zero byte ends the name, then type A (1) and class IN (1). For
    ' gamestats2.gs.nintendowifi.net the query is 12 + 32 + 4 = 48 bytes.
    query.AddRange(New Byte() {0, 0, 1, 0, 1})
    Using ds As New UdpClient()
      ' With the timeout, a missing answer throws SocketException instead of blocking, which the
      ' stop check relies on.
      ds.Client.ReceiveTimeout = 2000
      ds.Send(query.ToArray(), query.Count, "127.0.0.1", 53)
      Return ds.Receive(Nothing)
    End Using
  End Function

  ' The DS's two requests for a page: the token, then the data (Gen IV: obfuscated)
  Private Shared Function Fetch(ByVal page As String, ByVal payload As Byte()) As Byte()
    ' The 4 leading bytes are what Answer skips after Decode. For Gen IV the seed 777 is XORed
    ' with the constant and reversed, so HGGTS.Decode recovers 777 and produces the same
    ' keystream.
    Dim data = New Byte() {1, 0, 0, 0}.Concat(payload).ToArray()
    If page.StartsWith(GenIV) Then
      Dim prng As New GTS_PRNG(777)
      data = BitConverter.GetBytes(777UI Xor &H4A3B2C1DUI).Reverse().Concat(data.Select(Function(b) CByte(b Xor prng.NextNum()))).ToArray()
    End If
    ' The first request has no data, so it must return a 32-character alphanumeric token.
    Assert.Matches("^[A-Za-z0-9]{32}$", Encoding.ASCII.GetString(Request(page & "?pid=1")))
    ' URL-safe base64 without padding. Answer restores the padding before decoding.
    Return Request(String.Format("{0}?pid=1&hash=0&data={1}", page, Convert.ToBase64String(data).Replace("+"c, "-"c).Replace("/"c, "_"c).TrimEnd("="c)))
  End Function

  ' One HTTP GET; the GTS closes the connection after its answer
  Private Shared Function Request(ByVal target As String) As Byte()
    Using ds As New TcpClient("127.0.0.1", 80), reply As New MemoryStream
      Dim message = Encoding.ASCII.GetBytes(String.Format("GET /{0} HTTP/1.1{1}Host: gamestats2.gs.nintendowifi.net{1}{1}", target, vbCrLf))
      ds.GetStream().Write(message, 0, message.Length)
      ' Reads until the server closes the connection.
      ds.GetStream().CopyTo(reply)
      ' The body starts 4 bytes after the first CRLF CRLF.
      Return reply.ToArray().Skip(Encoding.ASCII.GetString(reply.ToArray()).IndexOf(vbCrLf & vbCrLf) + 4).ToArray()
    End Using
  End Function

  ' A decrypted Pokemon at level 50 with a valid checksum
  Private Shared Function MakePkm(ByVal size As Integer, ByVal species As Byte, Optional ByVal genderFlags As Byte = 0) As Byte()
    Dim pkm(size - 1) As Byte
    BitConverter.GetBytes(&H12345678UI).CopyTo(pkm, 0)
    pkm(8) = species
    pkm(&H40) = genderFlags
    pkm(&H8C) = 50
    ' Sums the 64 little-endian words from byte 8 to 0x87 and keeps the low 16 bits at bytes 6-7.
    ' Crypt seeds the block keystream from those two bytes.
    Dim checksum = Enumerable.Range(0, 64).Sum(Function(i) CInt(BitConverter.ToUInt16(pkm, 8 + i * 2)))
    BitConverter.GetBytes(CUShort(checksum And &HFFFF)).CopyTo(pkm, 6)
    Return pkm
  End Function

  Private Shared Function MakeFolder(ByVal ParamArray pkms As Byte()()) As String
    Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Directory.CreateDirectory(folder)
    ' The files are created in reverse name order, so the expected name order has to come from the
    ' sort in NextRecord.
    For i = pkms.Length - 1 To 0 Step -1
      File.WriteAllBytes(Path.Combine(folder, String.Format("{0}.pkm", i)), pkms(i))
    Next
    Return folder
  End Function

  <Fact>
  Public Sub WindowOpensWithItsVersionsAndThisMachinesAddress()
    WithForm(Sub(form)
               Dim address = Read(form, Function() form.tb_IPaddress.Text)
               Assert.False(IPAddress.IsLoopback(IPAddress.Parse(address)))
               Assert.Contains(address, NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(nic) nic.GetIPProperties().UnicastAddresses).Select(Function(unicast) unicast.Address.ToString()))
               Assert.Matches("^DNS Version: \S+\r?\nGeneration IV GTS Version: \S+\r?\nGeneration V GTS Version: \S+$", Read(form, Function() form.lbl_versions.Text))
               Assert.Contains("Start DNS", Read(form, Function() form.Label1.Text))
               Assert.NotNull(Read(form, Function() form.TrayIcon.Icon))
             End Sub)
  End Sub

  <Fact>
  Public Sub DnsAnswersTheGtsHostAndRelaysOtherNames()
    Using upstream As New UdpClient(New IPEndPoint(IPAddress.Loopback, 5300))
      Dim resolver As New Thread(Sub()
                                   Dim asker As IPEndPoint = Nothing
                                   Try
                                     Dim query = upstream.Receive(asker)
                                     ' Echoes the query plus two bytes so that the relayed answer
                                     ' can be told apart.
                                     upstream.Send(query.Concat(New Byte() {9, 9}).ToArray(), query.Length + 2, asker)
                                   Catch ex As Exception
                                     ' The test ended before the relay
                                   End Try
                                 End Sub) With {.IsBackground = True}
      resolver.Start()
      WithForm(Sub(form)
                 form.Invoke(New MethodInvoker(Sub()
                                                 form.tb_IPaddress.Text = "127.0.0.1"
                                                 form.btn_startDNS.PerformClick()
                                               End Sub))
                 Dim answer = Lookup("gamestats2.gs.nintendowifi.net")
                 ' Bytes 2-11 hold flags 0x8180, one question, one answer and no other records.
                 Assert.Equal(New Byte() {&H81, &H80, 0, 1, 0, 1, 0, 0, 0, 0}, answer.Skip(2).Take(10))
                 Assert.Equal(New Byte() {&HC0, &HC, 0, 1, 0, 1, 0, 0, 1, 0, 0, 4, 127, 0, 0, 1}, answer.Skip(answer.Length - 16))
                 ' example.com makes a 12 + 13 + 4 = 29-byte query, so the relayed reply's bytes
                 ' from 29 on are exactly the two added bytes.
                 Assert.Equal(New Byte() {9, 9}, Lookup("example.com").Skip(29))
                 ' One log entry per lookup.
                 Assert.Equal(2, Read(form, Function() form.lb_dns.Items.Count))

                 form.Invoke(New MethodInvoker(AddressOf form.btn_stopDNS.PerformClick))
                 Assert.False(Read(form, Function() form.tb_IPaddress.ReadOnly))
                 ' Once the DNS is stopped nothing answers on port 53, so the lookup throws.
                 Assert.Throws(Of SocketException)(Function() Lookup("gamestats2.gs.nintendowifi.net"))
               End Sub)
    End Using
  End Sub

  <Theory>
  <InlineData(0, GenIV, 236, 292)>
  <InlineData(1, GenV, 220, 296)>
  Public Sub IndividualHandsTheFilesPokemonToEveryVisit(ByVal generation As Integer, ByVal pages As String, ByVal size As Integer, ByVal recordSize As Integer)
    ' A box-only file: the party stats are left out
    Dim pkm = MakePkm(size, 25)
    ' The file keeps only the first 136 bytes. The GTS pads it back to size with zeros, so the
    ' decrypted record still equals pkm.
    Array.Clear(pkm, 136, size - 136)
    Dim pkmFile = Path.GetTempFileName()
    File.WriteAllBytes(pkmFile, pkm.Take(136).ToArray())
    WithForm(Sub(form)
               StartGTS(form, generation, 0, pkmFile)
               For visit = 1 To 2
                 Dim record = Fetch(pages & "result.asp", {})
                 Assert.Equal(recordSize, record.Length)
                 Assert.Equal(pkm, GTS.Crypt(record.Take(size).ToArray(), False))
                 ' Species 25 from bytes 8-9, then 1 because byte 0x40 is zero, then 0 because
                 ' byte 0x8C (140) was cleared.
                 Assert.Equal(New Byte() {25, 0, 1, 0}, record.Skip(size).Take(4))
               Next
               ' A page other than result.asp or setProfile.asp that carries data is answered with
               ' {1, 0}.
               Assert.Equal(New Byte() {1, 0}, Fetch(pages & "info.asp", {}))
               Assert.Equal(New Byte(7) {}, Fetch(pages.Replace("worldexchange", "common") & "setProfile.asp", {}))
               Assert.Equal("Pokemon Sent: 2", Read(form, Function() form.lbl_sent.Text))
             End Sub)
  End Sub

  <Fact>
  Public Sub FolderHandsTheFilesOverInNameOrder()
    Dim folder = MakeFolder(MakePkm(236, 1, 2), MakePkm(236, 2, 4))
    WithForm(Sub(form)
               StartGTS(form, 0, 1, folder)
               ' File 0 has flags 2, giving {1, 0, 2, 50}. File 1 has flags 4, giving {2, 0, 3,
               ' 50}. The third visit wraps to file 0.
               For Each expected In {New Byte() {1, 0, 2, 50}, New Byte() {2, 0, 3, 50}, New Byte() {1, 0, 2, 50}}
                 Assert.Equal(expected, Fetch(GenIV & "result.asp", {}).Skip(236).Take(4))
               Next
               Assert.Equal("Pokemon Sent: 3", Read(form, Function() form.lbl_sent.Text))
             End Sub)
  End Sub

  <Fact>
  Public Sub RandomHandsOverOneOfTheFolders()
    Dim folder = MakeFolder(MakePkm(236, 1), MakePkm(236, 2))
    WithForm(Sub(form)
               StartGTS(form, 0, 2, folder)
               ' Byte 236 is the first trade byte, the species, and it must come from one of the
               ' two files.
               Assert.Contains(Fetch(GenIV & "result.asp", {})(236), {1, 2})
             End Sub)
  End Sub

  <Theory>
  <InlineData(0, GenIV, 236, 56)>
  <InlineData(1, GenV, 220, 76)>
  Public Sub ReceiveSavesTheDepositedPokemon(ByVal generation As Integer, ByVal pages As String, ByVal size As Integer, ByVal tradeSize As Integer)
    Dim pkm = MakePkm(size, 150)
    Dim database = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database")
    ' Clearing the folder lets Single find only this test's save.
    If Directory.Exists(database) Then Directory.Delete(database, True)
    WithForm(Sub(form)
               StartGTS(form, generation, 3, "")
               Assert.Equal(New Byte() {5, 0}, Fetch(pages & "result.asp", {}))
               ' The body is the encrypted record followed by zeroed trade data. The server skips
               ' Fetch's 4 leading bytes, takes size bytes and decrypts them.
               Assert.Equal(New Byte() {&HC, 0}, Fetch(pages & "post.asp", GTS.Crypt(pkm, True).Concat(New Byte(tradeSize - 1) {}).ToArray()))
               Assert.Equal(pkm, File.ReadAllBytes(Directory.GetFiles(database).Single()))
             End Sub)
  End Sub

  <Fact>
  Public Sub BlocksStandInTheOrderThatThePidChooses()
    ' (PID >> 13) And 0x1F is 9: the blocks A B C D, each filled with its letter, stand as B C D A
    Dim pkm = MakePkm(236, 0)
    ' (0x12000 >> 13) And 0x1F is 9, which selects "BCDA".
    BitConverter.GetBytes(9UI << 13).CopyTo(pkm, 0)
    For i = 8 To &H87
      ' Each 32-byte block is filled with its own letter: A, B, C, D.
      pkm(i) = AscW("ABCD"((i - 8) \ 32))
    Next
    Dim encrypted = GTS.Crypt(pkm, True)
    ' The expected keystream is seeded from whatever bytes 6-7 hold, as Crypt does.
    Dim prng As New PokePRNG(BitConverter.ToUInt16(pkm, 6))
    For i = 8 To &H87 Step 2
      ' After removing the keystream, each word holds its slot's letter in both bytes. For
      ' example, 'B' (0x42) times 0x101 gives 0x4242.
      Assert.Equal(AscW("BCDA"((i - 8) \ 32)) * &H101, CInt(BitConverter.ToUInt16(encrypted, i) Xor (prng.NextNum() >> 16)))
    Next
    ' Decrypting must restore the original bytes exactly.
    Assert.Equal(pkm, GTS.Crypt(encrypted, False))
  End Sub

  <Fact>
  Public Sub TrayExitClosesTheWindowAndStopsTheServers()
    WithForm(Sub(form)
               form.Invoke(New MethodInvoker(Sub() form.btn_startDNS.PerformClick()))
               StartGTS(form, 1, 3, "")
               Assert.Same(form.CMS_Tray, form.TrayIcon.ContextMenuStrip)
               form.Invoke(New MethodInvoker(AddressOf form.ExitToolStripMenuItem.PerformClick))
               Assert.True(form.IsDisposed)
             End Sub)
    ' Binding UDP 53 and TCP 80 again succeeds only if the exit released both servers' sockets.
    ' Otherwise these constructors throw.
    Dim dns As New UdpClient(53)
    dns.Close()
    Dim gts As New TcpListener(IPAddress.Any, 80)
    gts.Start()
    gts.Stop()
  End Sub

End Class
