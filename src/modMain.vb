Imports System.Text
Imports System.Net

Module modMain

    Private WithEvents sckUDP As clsSckUDP = New clsSckUDP
    Private udpRep As IPEndPoint
    Private bPort As Integer = 50001
    Private bSetMsg() As Byte


    Sub main()
        ' Index 0 is the executable path, so the first user argument is at index 1.
        Dim sCmdLine() As String = System.Environment.GetCommandLineArgs()
        If UBound(sCmdLine) < 1 Then
            MsgBox("MAC address?")
            Exit Sub
        End If
        ' Every command goes out as a broadcast to port 50001, or to the address that
        ' IOCONTROL_TARGET names. The device is picked out only by the MAC in the header.
        Dim sTarget As String = Environment.GetEnvironmentVariable("IOCONTROL_TARGET")
        udpRep = New IPEndPoint(If(String.IsNullOrEmpty(sTarget), IPAddress.Broadcast, IPAddress.Parse(sTarget)), bPort)

        Dim sParams() As String

        ' The argument has the form "type,MAC[,local IP]". The MAC uses ':' separators, so it is
        ' not broken up by the split on commas.
        sParams = Split(sCmdLine(1), ",")

        If UBound(sParams) = 2 Then
            ' A third field must be a valid IP address, or Parse throws before anything is sent.
            sckUDP.Bind(11002, IPAddress.Parse(sParams(2)))
        Else
            sckUDP.Bind(11002, IPAddress.Parse("0.0.0.0"))
        End If


        If UBound(sCmdLine) > 0 Then
            ' Both type and MAC are required, and an empty MAC field stops here.
            If UBound(sParams) < 1 OrElse sParams(1) = "" Then
                MsgBox("MAC address?")
                Exit Sub
            End If
            ' "0" and "1" are digits, so LCase changes nothing. The named commands below are
            ' matched regardless of case. A type that matches nothing sends nothing.
            If LCase(sParams(0)) = "0" Then 'peryferia
                subUstawPeryferia(sParams(1))
            End If
            If LCase(sParams(0)) = "1" Then ' MaMoS
                subUstawMaMoS(sParams(1))
            End If

            If UCase(sParams(0)) = "MODBUS" Then
                subUstawMaMODBUS_speed(sParams(1))
            End If
            If UCase(sParams(0)) = "DEFAULTS" Then
                subUstawDefaults(sParams(1))
            End If
            If UCase(sParams(0)) = "DRYER115" Then
                subUstaw115Dryer(sParams(1))
            End If
            If UCase(sParams(0)) = "INPUTB" Then
                subInputB(sParams(1))
            End If
            If UCase(sParams(0)) = "OUTPUTB" Then
                suboutputB(sParams(1))
            End If
            If UCase(sParams(0)) = "PANEL" Then
                Application.Run(New frmM)
            End If

        End If


    End Sub

    Friend Function prefix_MA(ByVal mac As String) As Byte()
        ' Fixed 10-byte header of 'M', 'A', six MAC bytes, CR and LF. Every sender copies exactly
        ' 10 bytes from it, so this size must not change.
        Dim retVal(9) As Byte ' MA + mac(2..7) [len=6]  + CR + LF
        retVal(0) = &H4D 'M
        retVal(1) = &H41 'A
        Dim macAddr() As String = Split(mac, ":")

        If macAddr.Length = 6 Then
            For i As Int16 = 0 To 5
                ' Each part is read as hex, so "0A" gives 10. A non-hex part throws, and a part
                ' above FF, such as "1FF", overflows the Byte.
                retVal(2 + i) = CInt("&H" + macAddr(i))
            Next
        Else
            For i As Int16 = 0 To 5
                retVal(2 + i) = &HFF
            Next
        End If
        retVal(8) = &HD  'carriage return
        retVal(9) = &HA 'new line
        Return retVal
    End Function

    Public Function fnReset(ByVal strMC As String)
        czekaj()

        ' The password is a single space, matching the "PW " line every other message starts with.
        Dim bTempRetMsg() As Byte = Reset(strMC, " ")


        sckUDP.SendTo(bTempRetMsg, udpRep)
    End Function

    Private Function Reset(ByVal mac As String, ByVal pwd As String) As Byte()
        Dim baMac() As Byte = prefix_MA(mac)
        Dim strKomenda As String = "PW" & pwd & vbCrLf & "RT" & vbCrLf
        Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)

        ' Header plus "PW \r\nRT\r\n" gives 10 + 9 = 19 bytes when the password is a single space.
        Dim bufor(baMac.Length + baMSG.Length - 1) As Byte

        Array.ConstrainedCopy(baMac, 0, bufor, 0, baMac.Length)
        Array.ConstrainedCopy(baMSG, 0, bufor, baMac.Length, baMSG.Length)

        Return bufor
    End Function

    Public Function fnIOpin(ByVal strMC As String, ByVal strSwitch As String) As Object
        Dim strKomenda As String
        Dim i As Object, strResult As String = ""

        strKomenda = CalcSetMsgBis(strSwitch)


        Dim baMAC() As Byte = prefix_MA(strMC)
        Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


        ' Sized for the 10-byte header plus the command text. This module-level buffer is resized
        ' and overwritten by every send.
        ReDim bSetMsg(baMSG.Length + 10 - 1)

        Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
        Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

        sckUDP.SendTo(bSetMsg, udpRep)

        For i = 0 To bSetMsg.Length - 1
            strResult &= " , " & bSetMsg(i)
        Next


    End Function

    Public Function fnIOpinB(ByVal strMC As String, ByVal strSwitch As String) As Object
        Dim strKomenda As String
        Dim i As Object, strResult As String = ""

        strKomenda = CalcSetMsgBisB(strSwitch)


        Dim baMAC() As Byte = prefix_MA(strMC)
        Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


        ReDim bSetMsg(baMSG.Length + 10 - 1)

        Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
        Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

        sckUDP.SendTo(bSetMsg, udpRep)

        For i = 0 To bSetMsg.Length - 1
            strResult &= " , " & bSetMsg(i)
        Next


    End Function

    Private Function CalcSetMsgBis(ByVal strSwitch As String) As String
        Dim KomendaOut As String
        KomendaOut = ""
        KomendaOut = "PW" & " " & vbCrLf
        KomendaOut = KomendaOut & "CA1" & vbCrLf
        ' The switch value follows GA, after CA1. CalcSetMsgBisB instead puts it after CB and
        ' always sends GB1.
        KomendaOut = KomendaOut & "GA" & strSwitch & vbCrLf
        KomendaOut = KomendaOut & "SV" & vbCrLf

        CalcSetMsgBis = KomendaOut


    End Function

    Private Function CalcSetMsgBisB(ByVal strSwitch As String) As String
        Dim KomendaOut As String

        KomendaOut = ""
        KomendaOut = "PW" & " " & vbCrLf
        KomendaOut = KomendaOut & "CB" & strSwitch & vbCrLf
        KomendaOut = KomendaOut & "GB1" & vbCrLf
        KomendaOut = KomendaOut & "SV" & vbCrLf

        CalcSetMsgBisB = KomendaOut


    End Function

    Public Sub s115200(ByVal strMC As String)
        Dim strKomenda As String

        strKomenda = CalcSetMsg115200()

        If Len(strKomenda) > 0 Then

            Dim baMAC() As Byte = prefix_MA(strMC)
            Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


            ReDim bSetMsg(baMSG.Length + 10 - 1)

            Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
            Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

            sckUDP.SendTo(bSetMsg, udpRep)

            Dim i As Object, strResult As String = ""

            For i = 0 To bSetMsg.Length - 1
                strResult &= " , " & bSetMsg(i)
            Next


        End If
    End Sub

    Public Sub s9600(ByVal strMC As String)
        Dim strKomenda As String

        strKomenda = CalcSetMsg9600()

        If Len(strKomenda) > 0 Then

            Dim baMAC() As Byte = prefix_MA(strMC)
            Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


            ReDim bSetMsg(baMSG.Length + 10 - 1)

            Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
            Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

            sckUDP.SendTo(bSetMsg, udpRep)

            Dim i As Object, strResult As String = ""

            For i = 0 To bSetMsg.Length - 1
                strResult &= " , " & bSetMsg(i)
            Next


        End If
    End Sub
    Public Sub s115Dryer(ByVal strMC As String)
        Dim strKomenda As String

        strKomenda = CalcSetMsg115Dryer()

        If Len(strKomenda) > 0 Then

            Dim baMAC() As Byte = prefix_MA(strMC)
            Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


            ReDim bSetMsg(baMSG.Length + 10 - 1)

            Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
            Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

            sckUDP.SendTo(bSetMsg, udpRep)

            Dim i As Object, strResult As String = ""

            For i = 0 To bSetMsg.Length - 1
                strResult &= " , " & bSetMsg(i)
            Next


        End If
    End Sub
    Public Sub sDefaults(ByVal strMC As String)
        Dim strKomenda As String

        strKomenda = CalcSetMsgDefaults()

        If Len(strKomenda) > 0 Then

            Dim baMAC() As Byte = prefix_MA(strMC)
            Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


            ReDim bSetMsg(baMSG.Length + 10 - 1)

            Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
            Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

            sckUDP.SendTo(bSetMsg, udpRep)

            Dim i As Object, strResult As String = ""

            For i = 0 To bSetMsg.Length - 1
                strResult &= " , " & bSetMsg(i)
            Next


        End If
    End Sub
    Public Sub s115(ByVal strMC As String)
        Dim strKomenda As String

        strKomenda = CalcSetMsg115()

        If Len(strKomenda) > 0 Then

            Dim baMAC() As Byte = prefix_MA(strMC)
            Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


            ReDim bSetMsg(baMSG.Length + 10 - 1)

            Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
            Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

            sckUDP.SendTo(bSetMsg, udpRep)

            Dim i As Object, strResult As String = ""

            For i = 0 To bSetMsg.Length - 1
                strResult &= " , " & bSetMsg(i)
            Next


        End If
    End Sub
    Private Function CalcSetMsg115() As String
        Dim KomendaOut As String = ""

        KomendaOut = "PW" & " " & vbCrLf
        KomendaOut &= "BR12" & vbCrLf
        KomendaOut &= "DB1" & vbCrLf
        KomendaOut &= "PR0" & vbCrLf
        KomendaOut &= "SB0" & vbCrLf
        KomendaOut &= "FL0" & vbCrLf
        KomendaOut &= "SV" & vbCrLf
        KomendaOut &= "RT" & vbCrLf

        Return KomendaOut


    End Function
    Private Function CalcSetMsg9600() As String
        Dim KomendaOut As String = ""

        KomendaOut = "PW" & " " & vbCrLf
        KomendaOut &= "BR6" & vbCrLf
        KomendaOut &= "DB1" & vbCrLf
        KomendaOut &= "PR2" & vbCrLf
        KomendaOut &= "SB0" & vbCrLf
        KomendaOut &= "FL0" & vbCrLf
        KomendaOut &= "CA1" & vbCrLf
        KomendaOut &= "SV" & vbCrLf
        KomendaOut &= "RT" & vbCrLf

        Return KomendaOut


    End Function
    Private Function CalcSetMsg115200() As String
        Dim KomendaOut As String = ""

        KomendaOut = "PW" & " " & vbCrLf
        KomendaOut &= "BR12" & vbCrLf
        KomendaOut &= "DB1" & vbCrLf
        KomendaOut &= "PR2" & vbCrLf
        KomendaOut &= "SB0" & vbCrLf
        KomendaOut &= "FL0" & vbCrLf
        KomendaOut &= "CA1" & vbCrLf
        KomendaOut &= "SV" & vbCrLf
        KomendaOut &= "RT" & vbCrLf

        Return KomendaOut


    End Function
    Private Function CalcSetMsg115Dryer() As String
        Dim KomendaOut As String = ""

        KomendaOut = "PW" & " " & vbCrLf
        KomendaOut &= "BR12" & vbCrLf
        KomendaOut &= "DB1" & vbCrLf
        KomendaOut &= "PR2" & vbCrLf
        KomendaOut &= "SB0" & vbCrLf
        KomendaOut &= "FL0" & vbCrLf
        KomendaOut &= "CA1" & vbCrLf
        KomendaOut &= "SV" & vbCrLf
        KomendaOut &= "RT" & vbCrLf

        Return KomendaOut


    End Function
    Private Function CalcSetMsgDefaults() As String
        Dim KomendaOut As String = ""

        KomendaOut = "PW" & " " & vbCrLf
        ' Each line of defs.cfg next to the executable is sent unchanged between the "PW " line
        ' and SV/RT. A missing file makes StreamReader throw. An empty file still sends PW, SV and
        ' RT.
        Dim strDefsPath As String = Application.StartupPath & "\defs.cfg"
        Dim fileReader As System.IO.StreamReader
        fileReader = New System.IO.StreamReader(strDefsPath)
        Do While fileReader.EndOfStream = False
            KomendaOut &= fileReader.ReadLine & vbCrLf
        Loop
        fileReader.Close()
        KomendaOut &= "SV" & vbCrLf
        KomendaOut &= "RT" & vbCrLf

        Return KomendaOut


    End Function
    Private Function CalcSetMsg38400() As String
        Dim KomendaOut As String = ""

        KomendaOut = "PW" & " " & vbCrLf
        ' Uses the E-prefixed commands rather than the BR/DB/PR/SB/FL set used by the serial speed
        ' messages.
        KomendaOut &= "EB10" & vbCrLf
        KomendaOut &= "ED1" & vbCrLf
        KomendaOut &= "EP2" & vbCrLf
        KomendaOut &= "ES0" & vbCrLf
        KomendaOut &= "EF0" & vbCrLf
        KomendaOut &= "SV" & vbCrLf
        KomendaOut &= "RT" & vbCrLf

        Return KomendaOut


    End Function
    Public Sub subUstawMaMODBUS_speed(ByVal strMAC)
        Dim strKomenda As String

        strKomenda = CalcSetMsg38400()

        If Len(strKomenda) > 0 Then

            Dim baMAC() As Byte = prefix_MA(strMAC)
            Dim baMSG() As Byte = ASCIIEncoding.ASCII.GetBytes(strKomenda)


            ReDim bSetMsg(baMSG.Length + 10 - 1)

            Array.ConstrainedCopy(baMAC, 0, bSetMsg, 0, 10)
            Array.ConstrainedCopy(baMSG, 0, bSetMsg, 10, baMSG.Length)

            sckUDP.SendTo(bSetMsg, udpRep)

            Dim i As Object, strResult As String = ""

            For i = 0 To bSetMsg.Length - 1
                strResult &= " , " & bSetMsg(i)
            Next


        End If


    End Sub
    Public Sub czekaj()
        Dim i As Integer = 0
        ' Runs 51 times (i = 0..50) at 20 ms each, about 1.02 s in all, processing window messages
        ' between sleeps.
        Do Until i > 50
            System.Threading.Thread.Sleep(20)
            'Pause into the loop and wait until some events like
            'click event took effect 
            Application.DoEvents()
            i = i + 1
        Loop

    End Sub
    Public Sub subUstawMaMoS(ByVal strMAC)
        s115(strMAC)
        ' The speed message ends with RT, so the pin command is sent only after a 1.6 s pause
        ' rather than straight after it.
        System.Threading.Thread.Sleep(1600)
        fnIOpin(strMAC, "1") 'wylaczamy DTR


    End Sub
    Public Sub subUstawPeryferia(ByVal strMAC)
        s9600(strMAC)
        ' Same pause before the pin command, 1 s here.
        System.Threading.Thread.Sleep(1000)
        fnIOpin(strMAC, "0") 'wylaczamy DTR


    End Sub
    Public Sub subUstawDefaults(ByVal strMAC)
        sDefaults(strMAC)
        System.Threading.Thread.Sleep(1600)


    End Sub
    Public Sub subUstaw115Dryer(ByVal strMAC)
        s115200(strMAC)
        System.Threading.Thread.Sleep(1600)
        fnIOpin(strMAC, "0") 'wylaczamy DTR


    End Sub
    Public Sub subInputB(ByVal strMAC)
        ' No speed message is sent first on this path, but the pause still runs before the pin
        ' command.
        System.Threading.Thread.Sleep(1600)
        fnIOpinB(strMAC, "0") 'Input


    End Sub
    Public Sub suboutputB(ByVal strMAC)
        System.Threading.Thread.Sleep(1600)
        fnIOpinB(strMAC, "1") 'OUTPUT


    End Sub
    Public Sub subReset(ByVal strMAC)
        fnReset(strMAC)

    End Sub

End Module
