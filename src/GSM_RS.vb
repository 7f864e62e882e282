Option Compare Text

'The GSM dialer's line. 9600 baud, ASCII lines ending in CR. To the dialer: TLRn, TLWn=NUMBER:DSYR,
'SYS=text, ALn:rooms. From it: n=NUMBER:DSYR for entry n, "NO SIM" and "SIM OK".
Public Class GSM_RS
    'Raised from the port's own thread.
    Public Event NewDataReceived(ByVal line As String)
    Public Event NoSIM(ByVal NoSIM As Boolean)
    Public Event ComNotOpen()

    Public MySerialPort As New IO.Ports.SerialPort
    Public MyPortName As String = ""
    Public Debug_Enabled As Boolean = False
    Private Lines As New Concurrent.ConcurrentQueue(Of String)

    Public Sub PortOpen(ByVal name As String, ByVal baud As Integer)
        Dim port As New IO.Ports.SerialPort(name, baud)
        port.NewLine = vbCr
        port.ReadTimeout = 100
        port.Open()
        MySerialPort = port
        MyPortName = name
        Dim worker As New Threading.Thread(Sub() Work(port))
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub PortClose()
        Dim port As IO.Ports.SerialPort = MySerialPort
        MySerialPort = New IO.Ports.SerialPort
        port.Close()
    End Sub

    Public Sub PostWrite(ByVal text As String)
        If MySerialPort.IsOpen Then Lines.Enqueue(text)
    End Sub

    Private Sub Work(ByVal port As IO.Ports.SerialPort)
        Dim line As String = Nothing
        Try
            Do While port Is MySerialPort
                If Lines.TryDequeue(line) Then port.Write(line + vbCr)
                'It waits in Sleep, not in a read: Mono cannot end the program while a thread waits in a serial read.
                If port.BytesToRead = 0 Then    'Throws where the line has gone away
                    Threading.Thread.Sleep(50)
                    Continue Do
                End If
                Try
                    line = port.ReadLine().Trim()
                Catch ex As TimeoutException
                    Continue Do
                End Try
                If line = "NO SIM" Then
                    RaiseEvent NoSIM(True)
                ElseIf line = "SIM OK" Then
                    RaiseEvent NoSIM(False)
                ElseIf line <> "" Then
                    RaiseEvent NewDataReceived(line)
                End If
            Loop
        Catch ex As Exception
            If port Is MySerialPort Then RaiseEvent ComNotOpen()
        End Try
    End Sub
End Class
