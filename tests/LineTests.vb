Imports System.Text

'RS_485 and GSM_RS on a pty, with the test itself at the far end of the line.
Public Class LineTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds one instance per test, so each test gets its own link path and pty pair.
    ''' </summary>
    Private ReadOnly Port As String = Path.Combine(Path.GetTempPath(), "line-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Private ReadOnly Pair As Process
    Private FarEnd As FileStream

    Public Sub New()
        Pair = Harness.PtyPair(Port)
        ' A buffer size of 1 keeps the stream from holding bytes back, so each write reaches the
        ' line at once.
        FarEnd = New FileStream(Port & "-dev", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
    End Sub

    'The next line the program sends, within 5 s.
    Private Function ReadLine() As String
        ' ReadByte blocks, so the reading runs on a task that the test thread can time out.
        Dim reading = Threading.Tasks.Task.Run(Function()
                                                   Dim line As New StringBuilder
                                                   Do
                                                       Dim b As Integer = FarEnd.ReadByte()
                                                       ' CR (13) ends a line and is not included, while any
                                                       ' other byte, LF too, is appended.
                                                       If b = 13 Then Return line.ToString()
                                                       line.Append(ChrW(b))
                                                   Loop
                                               End Function)
        If Not reading.Wait(5000) Then Throw New TimeoutException("Nothing came on the line")
        Return reading.Result
    End Function

    Private Sub Send(ByVal text As String)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
        FarEnd.Write(bytes, 0, bytes.Length)
        FarEnd.Flush()
    End Sub

    'An answer from receiver 2 to the poll of receiver 1 is no answer: 1 is missed, and its own answer reconnects it.
    <Fact>
    Public Sub RS485TakesOnlyThePolledReceiversAnswer()
        ' With one receiver the bus polls only ?1, so every poll read here is for receiver 1.
        Dim bus As New RS_485 With {.NomberReceivers = 1}
        Dim missed As New List(Of UInt16)
        Dim codes As New List(Of String)
        ' After receiver 1 answers again, ReceiverMissed is also raised with 0, which the later
        ' wait checks.
        AddHandler bus.ReceiverMissed, Sub(p, n) missed.Add(n)
        ' Each record is number:code:zone, e.g. "1:5A31D:1" from the answer "!1,5A31D,1".
        AddHandler bus.NewDataReceived, Sub(s, n) codes.Add(n & ":" & bus.Part.Code & ":" & bus.Part.Zone)
        bus.PortOpen(Port, 19200)
        Assert.Equal("?1", ReadLine())
        ' The answer format is !receiver,code,zone ended by CR. Receiver 2 does not match the poll
        ' of 1.
        Send("!2,5A31D,0" & vbCr)
        Harness.WaitFor(Function() missed.Contains(1), "receiver 1 missed")
        Assert.Empty(codes)
        Assert.Equal("?1", ReadLine())
        Send("!1,5A31D,1" & vbCr)
        Harness.WaitFor(Function() codes.Count = 1 And missed.Contains(0), "receiver 1's message")
        Assert.Equal("1:5A31D:1", codes(0))
        bus.PortClose()
    End Sub

    'Blank lines from the dialer are not passed on, and the line stays up.
    <Fact>
    Public Sub GsmPassesOnOnlyItsLines()
        Dim dialer As New GSM_RS
        Dim lines As New List(Of String)
        Dim died As Boolean = False
        AddHandler dialer.NewDataReceived, Sub(l) lines.Add(l)
        AddHandler dialer.ComNotOpen, Sub() died = True
        dialer.PortOpen(Port, 9600)
        dialer.PostWrite("TLR3")
        ' PostWrite ends the command with CR, since ReadLine stops only at byte 13.
        Assert.Equal("TLR3", ReadLine())
        ' Two blank CRLF lines come before the entry, and the entry itself also ends with CRLF.
        Send(vbCrLf & vbCrLf & "3=0888123456:1000" & vbCrLf)
        Harness.WaitFor(Function() lines.Count > 0, "the entry")
        ' The pause gives any extra line time to arrive before the list is compared.
        Threading.Thread.Sleep(300)
        ' Exactly one line is expected, with its CRLF stripped.
        Assert.Equal({"3=0888123456:1000"}, lines)
        Assert.False(died)
        dialer.PortClose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The far end is closed before socat is killed.
        FarEnd.Dispose()
        Pair.Kill()
    End Sub
End Class
