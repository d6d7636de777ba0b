<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test starts IOcontrol.exe under mono as a user would, with IOCONTROL_TARGET=127.0.0.1,
' and reads the datagrams that reach 127.0.0.1:50001. The tests share ports, so none run in parallel.
Public Class IOcontrolTests
    Const Mac As String = "00:08:DC:56:5A:F3"
    Const Head As String = "MA" & ChrW(0) & ChrW(8) & ChrW(&HDC) & ChrW(&H56) & ChrW(&H5A) & ChrW(&HF3)
    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
    Shared ReadOnly Exe As String = Path.Combine(Root, "src", "bin", "Debug", "net48", "IOcontrol.exe")

    ' The header and the lines of one datagram; the lines are given comma-separated.
    Private Shared Function Msg(header As String, lines As String) As String
        Return header & vbCrLf & String.Join(vbCrLf, lines.Split(","c)) & vbCrLf
    End Function

    Private Shared Function Xdo(args As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.RedirectStandardOutput = True})
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(10000) Then p.Kill()
            Return output.Result.Trim()
        End Using
    End Function

    ' Runs the program with one argument (or none), calls act while it runs, and returns each
    ' datagram with its sender and the time it came, until the program has exited.
    Private Shared Function Run(arg As String, Optional act As Action(Of Process) = Nothing) As List(Of (Text As String, From As IPEndPoint, At As Date))
        Dim got As New List(Of (Text As String, From As IPEndPoint, At As Date))
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 50001))
            udp.Client.ReceiveTimeout = 500
            Dim psi As New ProcessStartInfo("mono")
            psi.ArgumentList.Add(Exe)
            If arg IsNot Nothing Then psi.ArgumentList.Add(arg)
            psi.Environment("IOCONTROL_TARGET") = "127.0.0.1"
            psi.Environment("MONO_IOMAP") = "all"
            Using p = Process.Start(psi)
                If act IsNot Nothing Then act(p)
                Dim deadline = Date.Now.AddSeconds(20)
                Do
                    Dim exited = p.HasExited
                    Try
                        Dim from As IPEndPoint = Nothing
                        Dim data = udp.Receive(from)
                        got.Add((Encoding.Latin1.GetString(data), from, Date.Now))
                    Catch ex As SocketException
                        If exited OrElse Date.Now > deadline Then Exit Do
                    End Try
                Loop
                If Not p.HasExited Then p.Kill()
            End Using
        End Using
        Return got
    End Function

    ' The lowercase and mixed-case types check that the named types match in any case.
    <Theory>
    <InlineData("0", 0.9, "PW ,BR6,DB1,PR2,SB0,FL0,CA1,SV,RT|PW ,CA1,GA0,SV")>
    <InlineData("1", 1.5, "PW ,BR12,DB1,PR0,SB0,FL0,SV,RT|PW ,CA1,GA1,SV")>
    <InlineData("Modbus", 0, "PW ,EB10,ED1,EP2,ES0,EF0,SV,RT")>
    <InlineData("dryer115", 0, "PW ,BR12,DB1,PR2,SB0,FL0,CA1,SV,RT|PW ,CA1,GA0,SV")>
    <InlineData("InputB", 0, "PW ,CB0,GB1,SV")>
    <InlineData("OUTPUTB", 0, "PW ,CB1,GB1,SV")>
    Public Sub EachTypeSendsItsCommands(type As String, gap As Double, expected As String)
        Dim got = Run(type & "," & Mac)
        Assert.Equal(expected.Split("|"c).Select(Function(m) Msg(Head, m)), got.Select(Function(g) g.Text))
        If gap > 0 Then Assert.InRange((got(1).At - got(0).At).TotalSeconds, gap, gap + 1)
    End Sub

    <Fact>
    Public Sub DefaultsSendsTheLinesOfDefsCfg()
        Dim lines = File.ReadAllLines(Path.Combine(Root, "src", "defs.cfg"))
        ' Looks into /proc while the program runs, and keeps the times at which it held defs.cfg open.
        Dim heldAt As Task(Of List(Of Date)) = Nothing
        Dim got = Run("DEFAULTS," & Mac,
                      Sub(p)
                          Dim fds = $"/proc/{p.Id}/fd"
                          heldAt = Task.Run(Function()
                                                Dim times As New List(Of Date)
                                                Do While Directory.Exists(fds)
                                                    Dim t = Date.Now
                                                    Try
                                                        If Directory.GetFiles(fds).Any(Function(f) $"{New FileInfo(f).LinkTarget}".EndsWith("defs.cfg")) Then times.Add(t)
                                                    Catch
                                                    End Try
                                                Loop
                                                Return times
                                            End Function)
                      End Sub)
        Assert.Equal(Msg(Head, "PW ," & String.Join(",", lines) & ",SV,RT"), got.Single().Text)
        ' The file is read before the send, so it is closed once the datagram is here.
        Assert.DoesNotContain(heldAt.Result, Function(t) t > got.Single().At)
    End Sub

    <Fact>
    Public Sub PanelButtonsSendForTheFixedMac()
        ' Centres of Reset, "0", "1", 9600, 115200 and peryferia on the designer's 800x450 form;
        ' under Mono the font's autoscale stretches them to the window's size.
        Dim centres = {(115, 55), (118, 111), (119, 150), (323, 113), (323, 164), (280, 297)}
        Dim got = Run("PANEL,01:02:03:04:05:06",
                      Sub(p)
                          Dim w = Xdo("search --sync --name ^frmM$").Split(vbLf)(0)
                          Dim size = Xdo("getwindowgeometry --shell " & w).Split(vbLf).Select(Function(l) l.Split("="c)).ToDictionary(Function(kv) kv(0), Function(kv) CDbl(kv(1)))
                          For Each c In centres
                              Xdo($"mousemove --window {w} {CInt(c.Item1 * size("WIDTH") / 800)} {CInt(c.Item2 * size("HEIGHT") / 450)} click 1")
                              Threading.Thread.Sleep(1500)
                          Next
                          p.Kill()
                      End Sub)
        Dim s9600 = "PW ,BR6,DB1,PR2,SB0,FL0,CA1,SV,RT"
        Assert.Equal({"PW ,RT", "PW ,CA1,GA0,SV", "PW ,CA1,GA1,SV", s9600, "PW ,BR12,DB1,PR0,SB0,FL0,SV,RT", s9600, "PW ,CA1,GA0,SV"}.Select(Function(m) Msg(Head, m)), got.Select(Function(g) g.Text))
    End Sub

    <Fact>
    Public Sub ArgumentChecks()
        ' No argument, or an empty MAC: the "MAC address?" box, and nothing sent.
        For Each arg In {Nothing, "0,"}
            Dim box = ""
            Assert.Empty(Run(arg, Sub(p)
                                      box = Xdo("search --sync --name ^IOcontrol$")
                                      Xdo("key Return")
                                  End Sub))
            Assert.NotEqual("", box)
        Next
        ' A type that matches nothing sends nothing.
        Assert.Empty(Run("BOGUS," & Mac))
        ' A MAC that is not six parts gives the header FF FF FF FF FF FF.
        Assert.Equal(Msg("MA" & StrDup(6, ChrW(&HFF)), "PW ,EB10,ED1,EP2,ES0,EF0,SV,RT"), Run("MODBUS,00:08:DC").Single().Text)
        ' A third field binds the local address the datagrams come from.
        Assert.Equal(New IPEndPoint(IPAddress.Parse("127.0.0.2"), 11002), Run("MODBUS," & Mac & ",127.0.0.2").Single().From)
    End Sub
End Class
