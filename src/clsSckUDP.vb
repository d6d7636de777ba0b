Public Class clsSckUDP
    ' The UDP socket that modMain binds to local port 11002 and sends every command through.
    ' Broadcast is allowed, since that is where the commands go by default.
    Private sckSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

    Public Sub New()
        sckSocket.EnableBroadcast = True
    End Sub

    Public Sub Bind(ByVal port As Integer, ByVal ip As IPAddress)
        sckSocket.Bind(New IPEndPoint(ip, port))
    End Sub

    Public Sub SendTo(ByVal data() As Byte, ByVal ep As EndPoint)
        sckSocket.SendTo(data, ep)
    End Sub
End Class
