' A stand-in for the serial-to-Ethernet module, a device this machine lacks. It listens on UDP
' port 50001 at IOCONTROL_TARGET (127.0.0.1 when unset) and prints, for each datagram, the MAC
' from its 10-byte header and each command line after it.
Module Device
    Sub Main()
        Dim sTarget As String = Environment.GetEnvironmentVariable("IOCONTROL_TARGET")
        If String.IsNullOrEmpty(sTarget) Then sTarget = "127.0.0.1"
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Parse(sTarget), 50001))
            Console.WriteLine("listening on " & sTarget & ":50001")
            Do
                Dim from As IPEndPoint = Nothing
                Dim data() As Byte = udp.Receive(from)
                Console.WriteLine("from " & from.ToString() & ", MAC " & BitConverter.ToString(data, 2, 6).Replace("-", ":"))
                For Each sLine As String In Encoding.ASCII.GetString(data, 10, data.Length - 10).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                    Console.WriteLine("  " & sLine)
                Next
            Loop
        End Using
    End Sub
End Module
