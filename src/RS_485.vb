Option Compare Text

'The ward's RS-485 bus: the receivers with the bed buttons, the sector displays and buzzers.
'19200 baud, ASCII lines ending in CR: command "#G,R,CMD" (group 0 any, receiver 0 every one),
'poll "?R", answer "!R" when the receiver has nothing or "!R,CODE,ZONE" for a button message.
Public Class RS_485
    Public Structure ButtonPart
        Dim Code As String
        Dim Zone As Char
    End Structure

    'Raised from the port's own thread.
    Public Event NewDataReceived(ByVal port As String, ByVal receiver As UInt16)
    Public Event NewRSSend(ByVal text As String)
    Public Event ReceiverMissed(ByVal port As String, ByVal receiver As UInt16)
    Public Event NewRcvAdded(ByVal receiver As UInt16)
    Public Event ComNotOpen(ByVal port As String)

    Public MySerialPort As New IO.Ports.SerialPort
    Public MyPortName As String = ""
    Public Debug_Enabled As Boolean = False     'No polls: the receivers send their messages as they come
    Public NomberReceivers As UInt16 = 0
    Public Group As UInt16 = 0
    Public ADD_RCV_ENABLE As Boolean = False    'Also poll the next address for a new receiver
    Public Part As ButtonPart                   'The last button message
    Private Commands As New Concurrent.ConcurrentQueue(Of String)
    Private Missing As New HashSet(Of UInt16)

    Public Sub PortOpen(ByVal name As String, ByVal baud As Integer)
        Dim port As New IO.Ports.SerialPort(name, baud)
        port.NewLine = vbCr
        port.ReadTimeout = 300
        port.Open()
        MySerialPort = port
        MyPortName = name
        Dim worker As New Threading.Thread(Sub() Work(port))
        worker.IsBackground = True
        worker.Start()
    End Sub

    'Does not wait for the thread: it may be waiting in the form's Invoke; it stops once its port is not MySerialPort.
    Public Sub PortClose()
        Dim port As IO.Ports.SerialPort = MySerialPort
        MySerialPort = New IO.Ports.SerialPort
        port.Close()
    End Sub

    Public Sub PostWrite(ByVal group As UInt16, ByVal receiver As UInt16, ByVal command As String)
        If MySerialPort.IsOpen Then Commands.Enqueue("#" & group & "," & receiver & "," & command)
    End Sub

    Private Sub Work(ByVal port As IO.Ports.SerialPort)
        Dim n As UInt16 = 0
        Dim command As String = Nothing
        Try
            Do While port Is MySerialPort
                If Commands.TryDequeue(command) Then
                    port.Write(command + vbCr)
                    RaiseEvent NewRSSend(command)
                ElseIf Debug_Enabled Then
                    Answer(ReadAnswer(port, 0))
                ElseIf NomberReceivers + If(ADD_RCV_ENABLE, 1, 0) = 0 Then
                    Threading.Thread.Sleep(100)
                Else
                    n = n Mod (NomberReceivers + If(ADD_RCV_ENABLE, 1, 0)) + 1
                    port.Write("?" & n & vbCr)
                    Dim line As String = ReadAnswer(port, n)
                    If n > NomberReceivers Then
                        If line IsNot Nothing Then
                            NomberReceivers = n
                            RaiseEvent NewRcvAdded(n)
                        End If
                    ElseIf line Is Nothing Then
                        If Missing.Add(n) Then RaiseEvent ReceiverMissed(port.PortName, n)
                    Else
                        If Missing.Remove(n) And Missing.Count = 0 Then RaiseEvent ReceiverMissed(port.PortName, 0)
                        Answer(line)
                    End If
                End If
            Loop
        Catch ex As Exception
            If port Is MySerialPort Then RaiseEvent ComNotOpen(port.PortName)
        End Try
    End Sub

    'The answer of receiver n (any receiver's message for n = 0), or Nothing when none comes in time.
    'It waits in Sleep, not in a read: Mono cannot end the program while a thread waits in a serial read.
    Private Function ReadAnswer(ByVal port As IO.Ports.SerialPort, ByVal n As UInt16) As String
        Dim until As Date = Now.AddMilliseconds(port.ReadTimeout)
        Try
            Do While Now < until
                If port.BytesToRead = 0 Then    'Throws where the line has gone away
                    Threading.Thread.Sleep(5)
                Else
                    Dim line As String = port.ReadLine().Trim()
                    If line.Split(","c)(0) = "!" & n Or (n = 0 And line.StartsWith("!")) Then Return line
                End If
            Loop
        Catch ex As TimeoutException
        End Try
        Return Nothing
    End Function

    Private Sub Answer(ByVal line As String)
        If line Is Nothing Then Return
        Dim f() As String = line.Split(","c)
        If f.Length = 3 AndAlso f(2).Length > 0 Then
            Part.Code = f(1)
            Part.Zone = f(2)(0)
            RaiseEvent NewDataReceived(MyPortName, Val(f(0).Substring(1)))
        End If
    End Sub
End Class
