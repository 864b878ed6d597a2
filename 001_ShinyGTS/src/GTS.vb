Imports DPPtHGSS

Namespace Global.GlobalDistributionServer

  ''' <summary>
  ''' What the GTS emulators of both generations share: an HTTP server on TCP port 80 that hands
  ''' .pkm files to the game, or saves the Pokemon that the game deposits.
  ''' </summary>
  Public MustInherit Class GTS

    ''' <summary>
    ''' The mode decides what a result.asp request returns and whether post.asp saves anything:
    ''' Individual and Folder pick a file in turn, Random picks one at random, and Database answers
    ''' result.asp with {5, 0} and saves what post.asp delivers.
    ''' </summary>
    Public Enum ModeType
      Individual
      Folder
      Random
      Database
    End Enum

    Public Event LogEvent(ByVal text As String)
    Public Event PokemonCount(ByVal number As Integer)

    Public DistributionMode As ModeType
    Public PokemonFile As String
    Public PokemonFolder As String
    Public ReadOnly Version As String

    ' Block orders of an encrypted Pokemon, chosen by its PID
    Private Shared ReadOnly Orders() As String = ("ABCD ABDC ACBD ACDB ADBC ADCB BACD BADC BCAD BCDA BDAC BDCA " &
                                                  "CABD CADB CBAD CBDA CDAB CDBA DABC DACB DBAC DBCA DCAB DCBA").Split(" "c)
    ''' <summary>
    ''' One shared generator for all instances, used for the 32-character tokens and for Random
    ''' mode.
    ''' </summary>
    Private Shared ReadOnly Random As New Random

    ''' <summary>
    ''' _backlog goes to TcpListener.Start. _pkmSize and _tradeSize fix the record length, which is
    ''' their sum: 236 + 56 = 292 for HGGTS and 220 + 76 = 296 for BWGTS.
    ''' </summary>
    Private ReadOnly _backlog, _pkmSize, _tradeSize As Integer
    Private _listener As TcpListener
    ''' <summary>
    ''' _sent counts records handed out and feeds PokemonCount. _next is the Folder-mode cursor.
    ''' Start resets both to zero.
    ''' </summary>
    Private _sent, _next As Integer

    Protected Sub New(ByVal dns As DNS, ByVal backlog As Integer, ByVal version As String, ByVal pkmSize As Integer, ByVal tradeSize As Integer)
      ' Registering the host makes the DNS answer it with fakeIP, which sends the game's HTTP
      ' requests to this server.
      dns.AddHost("gamestats2.gs.nintendowifi.net")
      _backlog = backlog
      Me.Version = version
      _pkmSize = pkmSize
      _tradeSize = tradeSize
    End Sub

    ' Turns the request's data into the game's PID followed by the payload
    Protected Overridable Function Decode(ByVal data As Byte()) As Byte()
      ' The base class passes the data through unchanged, so BWGTS gets the decoded base64 bytes
      ' as they are.
      Return data
    End Function

    ' Encrypts a decrypted Pokemon, or with encrypt False decrypts an encrypted one
    Friend Shared Function Crypt(ByVal pkm As Byte(), ByVal encrypt As Boolean) As Byte()
      ' Encryption shuffles the blocks before the XOR and decryption unshuffles after it, so the
      ' keystream always covers the shuffled layout. Swapping this order would break the round
      ' trip.
      Dim data = If(encrypt, Shuffle(pkm, True), CType(pkm.Clone(), Byte()))
      ' The loop starts at byte 8, so the PID (bytes 0-3) and bytes 6-7 stay in clear text.
      ' Decryption can then reseed both generators from the same values.
      Dim blocks As New PokePRNG(BitConverter.ToUInt16(data, 6))
      Dim stats As New PokePRNG(BitConverter.ToUInt32(data, 0))
      For i = 8 To data.Length - 2 Step 2
        ' Bytes 8 to 0x87 (four 32-byte blocks) take the high 16 bits of the generator seeded by
        ' bytes 6-7. Later bytes take the generator seeded by the PID. Each 16-bit key is XORed
        ' little-endian into a byte pair.
        Dim key = If(i < &H88, blocks, stats).NextNum() >> 16
        data(i) = data(i) Xor (key And &HFF)
        data(i + 1) = data(i + 1) Xor (key >> 8)
      Next
      Return If(encrypt, data, Shuffle(data, False))
    End Function

    Private Shared Function Shuffle(ByVal pkm As Byte(), ByVal encrypt As Boolean) As Byte()
      Dim data = CType(pkm.Clone(), Byte())
      ' Example: a PID of 9 << 13 gives index 9, which is "BCDA". A masked value of 31 gives 31
      ' Mod 24 = 7, which is "BADC".
      Dim order = Orders(((BitConverter.ToUInt32(pkm, 0) >> 13) And &H1F) Mod 24)
      For i = 0 To 3
        Dim block = AscW(order(i)) - AscW("A"c)
        If encrypt Then
          ' When encrypting, slot i receives the block named by order(i). With "BCDA", slot 0 gets
          ' B and slot 3 gets A. Decrypting moves slot i back to block order(i), which inverts
          ' this.
          Array.Copy(pkm, 8 + block * 32, data, 8 + i * 32, 32)
        Else
          Array.Copy(pkm, 8 + i * 32, data, 8 + block * 32, 32)
        End If
      Next
      Return data
    End Function

    Public Sub Start()
      _sent = 0
      _next = 0
      _listener = New TcpListener(IPAddress.Any, 80)
      _listener.Start(_backlog)
      ' The local copy keeps the serving thread on its own listener after Stop sets the field to
      ' Nothing.
      Dim listener = _listener
      Dim server As New Thread(Sub() Serve(listener)) With {.IsBackground = True}
      server.Start()
    End Sub

    Public Sub [Stop]()
      If _listener Is Nothing Then Return
      ' Stopping the listener makes the blocking AcceptTcpClient throw, which ends Serve.
      _listener.Stop()
      _listener = Nothing
    End Sub

    Private Sub Serve(ByVal listener As TcpListener)
      Do
        Dim client As TcpClient
        Try
          ' One thread serves one client at a time.
          client = listener.AcceptTcpClient()
        Catch ex As Exception
          ' Stop closed the listener
          Return
        End Try
        Using client
          Try
            Answer(client)
          Catch ex As Exception
            ' A failing request is logged and the loop goes on to the next client.
            RaiseEvent LogEvent(String.Format("Error: {0}", ex.Message))
          End Try
        End Using
      Loop
    End Sub

    ' Every page is asked for twice: first for a token, then with the data
    Private Sub Answer(ByVal client As TcpClient)
      Dim stream = client.GetStream()
      Dim reader As New StreamReader(stream)
      ' The request line is "GET /path?query HTTP/1.1". Part 1 is prefixed with a dummy scheme and
      ' host only so that Uri can split the path from the query.
      Dim target As New Uri("http://gts" & reader.ReadLine().Split(" "c)(1))
      ' Skips the headers up to the blank line. At end of stream ReadLine returns Nothing, which
      ' VB compares equal to "", so the loop also stops there.
      Do While reader.ReadLine() <> "" : Loop
      Dim page = Path.GetFileName(target.AbsolutePath)
      ' Takes the first data= value. Without one, data is Nothing and the token branch below
      ' answers.
      Dim data = target.Query.TrimStart("?"c).Split("&"c).Where(Function(pair) pair.StartsWith("data=")).Select(Function(pair) pair.Substring(5)).FirstOrDefault()
      RaiseEvent LogEvent(String.Format("{0} requested {1}", client.Client.RemoteEndPoint, page))

      Dim response As Byte()
      If data Is Nothing Then
        Const Chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
        response = Encoding.ASCII.GetBytes(Enumerable.Range(0, 32).Select(Function(i) Chars(Random.Next(Chars.Length))).ToArray())
      ElseIf page = "setProfile.asp" Then
        response = New Byte(7) {}
      ElseIf page = "result.asp" AndAlso DistributionMode = ModeType.Database Then
        response = {5, 0}
      ElseIf page = "result.asp" Then
        response = NextRecord()
      ElseIf page = "post.asp" AndAlso DistributionMode = ModeType.Database Then
        ' Turns the URL-safe base64 back into standard base64 and restores the padding. Example:
        ' 10 characters become (13 \ 4) * 4 = 12, so two '=' are added.
        Dim body = Decode(Convert.FromBase64String(data.Replace("-"c, "+"c).Replace("_"c, "/"c).PadRight((data.Length + 3) \ 4 * 4, "="c)))
        ' After Decode, the first 4 bytes are skipped and the next _pkmSize bytes are decrypted.
        ' Any trade data after them is ignored.
        Save(Crypt(body.Skip(4).Take(_pkmSize).ToArray(), False))
        response = {&HC, 0}
      Else
        response = {1, 0}
      End If

      ' The response carries Connection: close, and the Using in Serve closes the socket once this
      ' method returns.
      Dim header = Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 200 OK{0}Content-Type: text/html{0}Content-Length: {1}{0}Connection: close{0}{0}", vbCrLf, response.Length))
      stream.Write(header, 0, header.Length)
      stream.Write(response, 0, response.Length)
    End Sub

    ' The record handed over: the encrypted Pokemon, then the trade data
    Private Function NextRecord() As Byte()
      Dim pkmFile = PokemonFile
      If DistributionMode <> ModeType.Individual Then
        ' If the folder holds no .pkm files, the Mod or the index throws, and Serve logs the
        ' error.
        Dim files = Directory.GetFiles(PokemonFolder, "*.pkm")
        Array.Sort(files)
        ' The names are sorted, so Folder mode cycles in name order. With two files, visits 0, 1
        ' and 2 get files 0, 1 and 0.
        pkmFile = If(DistributionMode = ModeType.Folder, files(_next Mod files.Length), files(Random.Next(files.Length)))
        _next += 1
      End If
      Dim pkm = File.ReadAllBytes(pkmFile)
      ' A shorter file, such as a 136-byte box record, is padded with zeros. A longer one is cut.
      Array.Resize(pkm, _pkmSize)

      Dim record(_pkmSize + _tradeSize - 1) As Byte
      Crypt(pkm, True).CopyTo(record, 0)
      ' The trade data copies bytes 8-9. Byte 0x40 gives 3 if bit 4 is set, otherwise 2 if bit 2
      ' is set, otherwise 1. Byte 0x8C comes next. Bytes from there up to _tradeSize stay zero.
      Array.Copy(pkm, 8, record, _pkmSize, 2)
      record(_pkmSize + 2) = If((pkm(&H40) And 4) <> 0, 3, If((pkm(&H40) And 2) <> 0, 2, 1))
      record(_pkmSize + 3) = pkm(&H8C)

      _sent += 1
      RaiseEvent LogEvent(String.Format("Sent {0}", Path.GetFileName(pkmFile)))
      RaiseEvent PokemonCount(_sent)
      Return record
    End Function

    ' Saves a deposited Pokemon in the Database folder beside the program
    Private Sub Save(ByVal pkm As Byte())
      Dim folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database")
      Directory.CreateDirectory(folder)
      ' A timestamp plus a new GUID keeps names from colliding when deposits arrive in the same
      ' second.
      Dim pkmFile = Path.Combine(folder, String.Format("{0:yyyyMMddHHmmss}_{1:N}.pkm", DateTime.Now, Guid.NewGuid()))
      File.WriteAllBytes(pkmFile, pkm)
      RaiseEvent LogEvent(String.Format("Saved {0}", Path.GetFileName(pkmFile)))
    End Sub

  End Class

  ''' <summary>The GTS of Generation IV: Diamond, Pearl, Platinum, HeartGold, SoulSilver</summary>
  Public Class HGGTS
    Inherits GTS

    Public Sub New(ByVal dns As DNS, ByVal backlog As Integer)
      MyBase.New(dns, backlog, "1.0", 236, 56)
    End Sub

    ' Bytes 0-3, big-endian and XORed with 0x4A3B2C1D, seed the keystream that hides the rest
    Protected Overrides Function Decode(ByVal data As Byte()) As Byte()
      ' The first 4 bytes are reversed, read with BitConverter, and XORed with the constant to
      ' give the seed. The output drops those 4 bytes and XORs each remaining byte with the next
      ' generator value.
      Dim prng As New GTS_PRNG(BitConverter.ToUInt32(data.Take(4).Reverse().ToArray(), 0) Xor &H4A3B2C1DUI)
      Return data.Skip(4).Select(Function(b) CByte(b Xor prng.NextNum())).ToArray()
    End Function

  End Class

  ''' <summary>The GTS of Generation V: Black and White</summary>
  Public Class BWGTS
    Inherits GTS

    Public Sub New(ByVal dns As DNS, ByVal backlog As Integer)
      MyBase.New(dns, backlog, "1.0", 220, 76)
    End Sub

  End Class

End Namespace
