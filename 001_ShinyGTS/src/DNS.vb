Imports System.Configuration
Imports System.Net.NetworkInformation

Namespace Global.GlobalDistributionServer

  ''' <summary>
  ''' Answers the GTS host names with fakeIP and relays every other query to the upstream resolver
  ''' named in the config file (appSettings UpstreamDNS and UpstreamDNSPort).
  ''' </summary>
  Public Class DNS

    Public Event Logger(ByVal log As String)

    Public fakeIP As String
    Public ReadOnly Version As String = "1.0"

    ' Host names handed in by the GTS emulators built from this DNS
    Private ReadOnly _hosts As New List(Of String)
    Private ReadOnly _upstream As New IPEndPoint(IPAddress.Parse(ConfigurationManager.AppSettings("UpstreamDNS")), CInt(ConfigurationManager.AppSettings("UpstreamDNSPort")))
    Private _socket As UdpClient

    Friend Sub AddHost(ByVal host As String)
      _hosts.Add(host)
    End Sub

    ' This machine's IPv4 address as the other devices of its network reach it
    Public Shared Function GetExternalIP() As String
      Return (From nic In NetworkInterface.GetAllNetworkInterfaces()
              From unicast In nic.GetIPProperties().UnicastAddresses
              Where unicast.Address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(unicast.Address)
              Select ip = unicast.Address.ToString()).FirstOrDefault()
    End Function

    Public Sub Start()
      _socket = New UdpClient(53)
      Dim socket = _socket
      Dim server As New Thread(Sub() Serve(socket)) With {.IsBackground = True}
      server.Start()
    End Sub

    Public Sub [Stop]()
      If _socket Is Nothing Then Return
      _socket.Close()
      _socket = Nothing
    End Sub

    Private Sub Serve(ByVal socket As UdpClient)
      Do
        Dim client As IPEndPoint = Nothing
        Dim query As Byte()
        Try
          query = socket.Receive(client)
        Catch ex As Exception
          ' Stop closed the socket
          Return
        End Try
        Dim name = ""
        Try
          ' The question's name: length-prefixed labels from byte 12 to a zero byte
          Dim i = 12
          Do While query(i) > 0
            name &= If(i > 12, ".", "") & Encoding.ASCII.GetString(query, i + 1, query(i))
            i += query(i) + 1
          Loop
          Dim answer As Byte()
          If _hosts.Contains(name) Then
            ' The header and question, with one answer: an A record pointing back to the name
            answer = query.Take(i + 5).Concat(New Byte() {&HC0, &HC, 0, 1, 0, 1, 0, 0, 1, 0, 0, 4}).Concat(IPAddress.Parse(fakeIP).GetAddressBytes()).ToArray()
            answer(2) = &H81 : answer(3) = &H80
            answer(6) = 0 : answer(7) = 1
            Array.Clear(answer, 8, 4)
            RaiseEvent Logger(String.Format("{0} asked for {1}: {2}", client.Address, name, fakeIP))
          Else
            Using upstream As New UdpClient()
              upstream.Client.ReceiveTimeout = 5000
              upstream.Send(query, query.Length, _upstream)
              answer = upstream.Receive(Nothing)
            End Using
            RaiseEvent Logger(String.Format("{0} asked for {1}: relayed", client.Address, name))
          End If
          socket.Send(answer, answer.Length, client)
        Catch ex As Exception
          RaiseEvent Logger(String.Format("{0} asked for {1}: failed, {2}", client.Address, name, ex.Message))
        End Try
      Loop
    End Sub

  End Class

End Namespace
