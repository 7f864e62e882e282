' Stand-in for the ward's RS-485 receivers (bed call buttons, sector displays, buzzers)
' and the GSM dialer: plays both on two serial lines (pty ends joined by socat).
' Usage: Devices.exe RS485PATH GSMPATH [RECEIVERS]   (GSMPATH "-" = no dialer, RECEIVERS default 2)
' Operator lines on standard input:
'   press R CODE ZONE   receiver R queues button message CODE (ends D = call, U = cancel), zone ZONE
'   add                 a new receiver joins the bus with the next free address
'   stop R / start R    receiver R stops / starts answering polls
'   sim out / sim in    dialer sends NO SIM / SIM OK
'   quit                exit (also at end of input)

Module Devices
    Const Usage As String = "operator lines: press R CODE ZONE | add | stop R | start R | sim out | sim in | quit"

    Class Receiver
        Public Addr As Integer
        Public Group As Integer
        Public Answering As Boolean = True
        Public Messages As New Queue(Of String)
    End Class

    ReadOnly Gate As New Object
    ReadOnly Receivers As New List(Of Receiver)
    ReadOnly Numbers(9) As String
    ReadOnly Flags(9) As String
    Dim Rs485 As FileStream
    Dim Gsm As FileStream

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: Devices.exe RS485PATH GSMPATH [RECEIVERS]")
            Environment.Exit(2)
        End If
        Dim count As Integer = If(args.Length > 2, CInt(args(2)), 2)
        For a = 1 To count
            Receivers.Add(New Receiver With {.Addr = a})
        Next
        For i = 0 To 9
            Numbers(i) = ""
            Flags(i) = "0000"
        Next
        Rs485 = OpenLine(args(0))
        StartReader(Rs485, "rs485", AddressOf OnRs485)
        If args(1) <> "-" Then
            Gsm = OpenLine(args(1))
            StartReader(Gsm, "gsm", AddressOf OnGsm)
        End If
        Console.WriteLine("devices: {0} receivers on {1}, dialer on {2}", count, args(0), args(1))
        Console.WriteLine(Usage)
        Do
            Dim line = Console.ReadLine()
            If line Is Nothing OrElse line.Trim() = "quit" Then Exit Do
            If line.Trim() <> "" Then SyncLock Gate : OnOperator(line.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)) : End SyncLock
        Loop
        Environment.Exit(0)
    End Sub

    Function OpenLine(path As String) As FileStream
        Return New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
    End Function

    Sub StartReader(s As FileStream, name As String, handler As Action(Of String))
        Dim t As New Thread(
            Sub()
                Dim buf(255) As Byte, line As New StringBuilder
                Do
                    Dim n As Integer
                    Try
                        n = s.Read(buf, 0, buf.Length)
                    Catch ex As IOException
                        n = 0
                    End Try
                    If n <= 0 Then Console.WriteLine(name & " line closed") : Return
                    For i = 0 To n - 1
                        If buf(i) = 13 Then
                            Dim text = line.ToString() : line.Clear()
                            SyncLock Gate : handler(text) : End SyncLock
                        ElseIf buf(i) <> 10 Then
                            line.Append(ChrW(buf(i)))
                        End If
                    Next
                Loop
            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Sub Send(s As FileStream, text As String)
        Dim b = Encoding.ASCII.GetBytes(text & vbCr)
        Try
            s.Write(b, 0, b.Length)
            s.Flush()
        Catch ex As IOException
            ' The line has gone away; its reader says so.
        End Try
    End Sub

    Function Find(addr As String) As Receiver
        Dim a As Integer
        If Integer.TryParse(addr, a) AndAlso a >= 1 AndAlso a <= Receivers.Count Then Return Receivers(a - 1)
        Return Nothing
    End Function

    Sub OnRs485(line As String)
        If line.StartsWith("?") Then
            Dim r = Find(line.Substring(1))
            If r Is Nothing OrElse Not r.Answering Then Return
            Send(Rs485, "!" & r.Addr & If(r.Messages.Count > 0, "," & r.Messages.Dequeue(), ""))
        ElseIf line.StartsWith("#") Then
            Dim p = line.Substring(1).Split({","c}, 3)
            If p.Length < 3 Then Return
            Dim g = CInt(Val(p(0))), a = CInt(Val(p(1)))
            For Each r In Receivers
                If (a = 0 OrElse a = r.Addr) AndAlso (g = 0 OrElse g = r.Group) Then Command(r, p(2))
            Next
        End If
    End Sub

    Sub Command(r As Receiver, cmd As String)
        Dim who = String.Format("receiver {0} (group {1}): ", r.Addr, r.Group)
        If cmd.StartsWith("LC1") Then
            Dim q = cmd.Substring(3).Split(","c)
            Dim shown = If(q(0).Trim("F"c) = "", "blank", """" & q(0).Replace("F"c, " "c) & """")
            Console.WriteLine(who & "display " & shown & If(q.Length > 1, " point " & q(1), ""))
        ElseIf cmd.StartsWith("PY") Then
            Dim m = cmd.Substring(2)
            Console.WriteLine(who & "buzzer " & If(m = "00", "off", If(m = "40", "call", If(m = "10", "duty time", "mode " & m))))
        ElseIf (cmd.StartsWith("WR3E") OrElse cmd.StartsWith("WRFE")) AndAlso cmd.Length > 4 Then
            r.Group = Convert.ToInt32(cmd.Substring(4), 16)
            Console.WriteLine("receiver {0}: group {1}", r.Addr, r.Group)
        ElseIf cmd = "SS0" Then
            r.Group = 0
            Console.WriteLine("receiver {0}: reset, group 0", r.Addr)
        Else
            Console.WriteLine(who & "unknown command " & cmd)
        End If
    End Sub

    Function Entry(s As String) As Integer
        Dim n As Integer
        If s.Length = 1 AndAlso Integer.TryParse(s, n) Then Return n
        Return -1
    End Function

    Sub OnGsm(line As String)
        If line.StartsWith("TLR") Then
            Dim n = Entry(line.Substring(3))
            If n >= 0 Then Send(Gsm, n & "=" & Numbers(n) & ":" & Flags(n))
        ElseIf line.StartsWith("TLW") AndAlso line.Contains("=") AndAlso line.Contains(":") Then
            Dim n = Entry(line.Substring(3, line.IndexOf("="c) - 3))
            Dim rest = line.Substring(line.IndexOf("="c) + 1)
            Dim f = rest.Substring(rest.LastIndexOf(":"c) + 1)
            If n < 0 OrElse f.Length <> 4 OrElse f.Trim("0"c, "1"c) <> "" Then Console.WriteLine("dialer: bad line " & line) : Return
            Numbers(n) = rest.Substring(0, rest.LastIndexOf(":"c))
            Flags(n) = f
            Console.WriteLine("entry {0}: {1} {2}", n, Numbers(n), f)
        ElseIf line.StartsWith("SYS=") Then
            For n = 0 To 9
                If Flags(n)(2) = "1"c AndAlso Numbers(n) <> "" Then Console.WriteLine("SMS {0}: {1}", Numbers(n), line.Substring(4))
            Next
        ElseIf line.StartsWith("AL") AndAlso line.Contains(":") Then
            Dim n = Entry(line.Substring(2, line.IndexOf(":"c) - 2))
            If n < 0 OrElse Numbers(n) = "" Then Return
            If Flags(n)(0) = "1"c Then Console.WriteLine("ring " & Numbers(n))
            If Flags(n)(1) = "1"c Then Console.WriteLine("SMS {0}: alarm sector {1}: {2}", Numbers(n), n, line.Substring(line.IndexOf(":"c) + 1))
        ElseIf line <> "" Then
            Console.WriteLine("dialer: unknown line " & line)
        End If
    End Sub

    Sub OnOperator(w As String())
        Dim r = If(w.Length > 1, Find(w(1)), Nothing)
        If w(0) = "press" AndAlso w.Length = 4 AndAlso r IsNot Nothing Then
            r.Messages.Enqueue(w(2) & "," & w(3))
            Console.WriteLine("receiver {0}: queued {1} zone {2} ({3})", r.Addr, w(2), w(3), If(w(2).EndsWith("U"), "cancel", "call"))
        ElseIf w(0) = "add" AndAlso w.Length = 1 Then
            Receivers.Add(New Receiver With {.Addr = Receivers.Count + 1})
            Console.WriteLine("receiver {0} joined the bus", Receivers.Count)
        ElseIf (w(0) = "stop" OrElse w(0) = "start") AndAlso w.Length = 2 AndAlso r IsNot Nothing Then
            r.Answering = (w(0) = "start")
            Console.WriteLine("receiver {0}: {1} answering polls", r.Addr, If(r.Answering, "now", "no longer"))
        ElseIf w(0) = "sim" AndAlso w.Length = 2 AndAlso (w(1) = "out" OrElse w(1) = "in") Then
            If Gsm Is Nothing Then Console.WriteLine("no dialer") : Return
            Send(Gsm, If(w(1) = "out", "NO SIM", "SIM OK"))
            Console.WriteLine("dialer: sent " & If(w(1) = "out", "NO SIM", "SIM OK"))
        Else
            Console.WriteLine(Usage)
        End If
    End Sub
End Module
