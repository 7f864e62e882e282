Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'One program as its user runs it: Form1 (the My.Forms default instance) on a UI thread of its own,
'a data folder of the test's own, and the devices' stand-in on pty pairs joined by socat.
Public Class Harness
    Implements IDisposable

    ''' <summary>
    ''' This hidden control owns the UI thread's message loop, and OnUi and Post marshal all UI work
    ''' through it. The field is Shared, so one UI thread serves every Harness in the process.
    ''' </summary>
    Private Shared Ui As Control
    ''' <summary>
    ''' The path goes four levels up from the test binary folder and then into the built Devices
    ''' project.
    ''' </summary>
    Public Shared ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../stubs/Devices/bin/Debug/net48"))
    ''' <summary>
    ''' Each Harness gets a random 8-hex-digit folder, which keeps its data and pty links apart from
    ''' other tests. Dispose deletes it.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "nursecall-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Public ReadOnly Data As String = Path.Combine(Dir, "data")
    Public Form As Form1
    Public ReadOnly Devices As Process
    ''' <summary>
    ''' The output-reading thread appends to this list, so every access locks it.
    ''' </summary>
    Private ReadOnly Printed As New List(Of String)
    ''' <summary>
    ''' The socat processes are kept by line name (rs485, gsm), so CloseLine can kill one of them
    ''' and Dispose can kill all.
    ''' </summary>
    Private ReadOnly Lines As New Dictionary(Of String, Process)

    ''' <summary>
    ''' Reading the control's Handle on the new thread binds the control to it, so Invoke from other
    ''' threads runs there. The event is set even on failure, and the error is then rethrown on the
    ''' caller's thread instead of waiting out the minute.
    ''' </summary>
    Private Shared Sub StartUi()
        Dim ready As New Threading.ManualResetEvent(False)
        Dim failure As Exception = Nothing
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              Dim control As New Control()
                                              Dim handle As IntPtr = control.Handle
                                              Ui = control
                                          Catch ex As Exception
                                              failure = ex
                                          End Try
                                          ready.Set()
                                          ' Application.Run with no form keeps pumping messages,
                                          ' and the thread is a background one, so it does not
                                          ' keep the process alive.
                                          If failure Is Nothing Then Application.Run()
                                      End Sub)
        ' WinForms controls and dialogs need a single-threaded apartment.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        If Not ready.WaitOne(60000) Then Throw New TimeoutException("The UI thread did not start")
        If failure IsNot Nothing Then Throw failure
    End Sub

    'The settings file of a configured program (English, walk time 1) and the receivers 1..n in group 1.
    Public Sub New(Optional ByVal receivers As Integer = 2, Optional ByVal configured As Boolean = True)
        ' Only the first Harness starts the UI thread, and later ones reuse it.
        If Ui Is Nothing Then StartUi()
        Directory.CreateDirectory(Data)
        ' Folder names are receiver_group, so receivers = 2 gives 1_1 and 2_1.
        For r As Integer = 1 To receivers
            Directory.CreateDirectory(Path.Combine(Data, "Receivers", r & "_1"))
        Next
        Directory.CreateDirectory(Path.Combine(Data, "ButtonCodes"))
        ' ComName and GSMName are the pty link paths under Dir. When configured is false no file
        ' is written, and the program takes its first-start path.
        If configured Then File.WriteAllText(Path.Combine(Data, "SystemSet.txt"), "WalkTime=1, PassWord=1234, ComName=" & Port("rs485") & ", Lang=0, GSMName=" & Port("gsm") & ",GSMCALL=1,SPP=111111111," & vbCrLf)
        ' The lines open before Devices starts, because Devices is given their -dev ends on its
        ' command line.
        OpenLine("rs485")
        OpenLine("gsm")
        Dim exe As String = Path.Combine(Stubs, "Devices.exe")
        ' Devices.exe runs under mono. For two receivers, its arguments are the quoted exe path,
        ' the rs485-dev path, the gsm-dev path and 2.
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}-dev"" ""{2}-dev"" {3}", exe, Port("rs485"), Port("gsm"), receivers))
        info.UseShellExecute = False
        ' Standard input carries OperatorLine commands, and standard output fills Printed.
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        Devices = Process.Start(info)
        AddHandler Devices.OutputDataReceived, Sub(s, e)
                                                   SyncLock Printed
                                                       If e.Data IsNot Nothing Then Printed.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        ' Reading starts only after the handler is attached, so no early line is dropped.
        Devices.BeginOutputReadLine()
        ' A fixed pause gives Devices time to open its ends before the program may use the lines.
        Threading.Thread.Sleep(1500)
    End Sub

    Public Function Port(ByVal name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    'A pty pair joined by socat: the program opens link, the far end link-dev.
    Public Shared Function PtyPair(ByVal link As String) As Process
        ' With raw and echo=0 on both ends, bytes pass through unchanged, and what one side writes
        ' is read once by the other.
        Dim info As New ProcessStartInfo("socat", String.Format("pty,link={0},raw,echo=0 pty,link={0}-dev,raw,echo=0", link))
        info.UseShellExecute = False
        Dim pair As Process = Process.Start(info)
        ' socat creates the links asynchronously, so both paths must exist before either side
        ' opens them.
        WaitFor(Function() File.Exists(link) And File.Exists(link & "-dev"), "the line " & link)
        Return pair
    End Function

    Private Sub OpenLine(ByVal name As String)
        Lines(name) = PtyPair(Port(name))
    End Sub

    'The line goes away, as when the cable is pulled.
    Public Sub CloseLine(ByVal name As String)
        Lines(name).Kill()
        ' Waiting for the exit makes sure the line is gone before the test waits for the program's
        ' reaction.
        Lines(name).WaitForExit()
    End Sub

    'Starts the program: Form1 with this test's data folder, shown as the main form is.
    Public Sub Start()
        OnUi(Sub()
                 ' Clearing the My.Forms instance makes the next read build a new Form1, so even a
                 ' second Start in one test gets a fresh form.
                 WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
                 Form = WindowsApplication1.My.MyProject.Forms.Form1
                 ' The paths are set by reflection before the form is shown, so its loading reads
                 ' and writes only under Data.
                 SetField("BolnicaPath", Data)
                 SetField("EventLogFile", Path.Combine(Data, "EventLog.txt"))
                 SetField("SystemSetFile", Path.Combine(Data, "SystemSet.txt"))
                 SetField("ReceiversDir", Path.Combine(Data, "Receivers"))
                 SetField("ButtonCodesDir", Path.Combine(Data, "ButtonCodes"))
             End Sub)
        ' Posted because showing the form may open a modal dialog, such as System Settings on a
        ' first start.
        Post(Sub() Form.Show())
        WaitFor(Function() OnUi(Function() Form.Visible), "the main window")
    End Sub

    'The room's control on the main window.
    Public Function Room(ByVal sector As Integer, ByVal number As Integer) As Room_N
        Dim found As Room_N = Nothing
        WaitFor(Function()
                    ' Polls until a live Room_N with the given sector and number exists, skipping
                    ' disposed controls. A Tag that is not a RoomDesript makes the cast throw.
                    found = OnUi(Function() Form.Controls.OfType(Of Room_N)().FirstOrDefault(Function(r) Not r.IsDisposed AndAlso CType(r.Tag, Form1.RoomDesript).RSector = sector AndAlso CType(r.Tag, Form1.RoomDesript).RNomber = number))
                    Return found IsNot Nothing
                End Function, "room " & number)
        Return found
    End Function

    Public Sub SetField(ByVal name As String, ByVal value As Object)
        ' Unlike GetField, this does not marshal to the UI thread, which is why Start calls it
        ' inside OnUi. If there is no such private instance field, GetField returns Nothing and
        ' SetValue throws.
        GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, value)
    End Sub

    Public Function GetField(ByVal name As String) As Object
        Return OnUi(Function() GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form))
    End Function

    Public Shared Sub OnUi(ByVal a As Action)
        ' Invoke blocks until the action has run on the UI thread and rethrows any exception it
        ' raised.
        Ui.Invoke(a)
    End Sub

    Public Shared Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Return DirectCast(Ui.Invoke(f), T)
    End Function

    'For what opens a modal dialog: the test goes on while the dialog waits; IsCompleted once all is done.
    Public Shared Function Post(ByVal a As Action) As IAsyncResult
        Return Ui.BeginInvoke(a)
    End Function

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal seconds As Integer = 15)
        Dim until As Date = Now.AddSeconds(seconds)
        ' The condition runs on the test thread, so UI state must be read through OnUi inside it.
        ' With the default 15 seconds and 100 ms sleeps, that is about 150 polls before the
        ' TimeoutException.
        Do Until condition()
            If Now > until Then Throw New TimeoutException("Waited in vain for " & what)
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    'Waits for the program's open form of type T (a dialog) and answers it on the UI thread.
    Public Shared Function Dialog(Of T As Form)(ByVal answer As Action(Of T)) As T
        Dim found As T = Nothing
        WaitFor(Function()
                    ' Only visible forms count, so a form that is created but not yet shown is not
                    ' answered.
                    found = OnUi(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible))
                    Return found IsNot Nothing
                End Function, "a " & GetType(T).Name)
        ' answer runs on the UI thread, where clicking a button that closes the dialog lets the
        ' posted call return.
        OnUi(Sub() answer(found))
        Return found
    End Function

    'Waits for the program's message box, then closes it; gives back its text.
    Public Shared Function MessageText() As String
        Dim box As Form = Nothing
        WaitFor(Function()
                    ' The message box is found by its internal type name, and its text by a
                    ' private field, both through reflection.
                    box = OnUi(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" And f.Visible))
                    Return box IsNot Nothing
                End Function, "a message box")
        Return OnUi(Function()
                        Dim text As String = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                        ' Closing the box lets the code that showed it go on.
                        box.Close()
                        Return text
                    End Function)
    End Function

    Public Sub Login(Optional ByVal password As String = "1234")
        ' clicked completes once the whole click handler has returned, including the modal Login
        ' dialog.
        Dim clicked As IAsyncResult = Post(Sub() Form.LoginToolStripMenuItem.PerformClick())
        Dialog(Of Login)(Sub(d)
                             ' The first TextBox in the dialog is taken as the password field.
                             d.Controls.OfType(Of TextBox)().First().Text = password
                             d.AcceptButton.PerformClick()
                         End Sub)
        ' Waiting for the handler ensures the menus' enabled state is final before the caller
        ' checks it.
        WaitFor(Function() clicked.IsCompleted, "the login")
    End Sub

    'Edit Receiver's Groups: every receiver to the group given (the program's first job on a new ward).
    Public Sub Groups(ByVal group As Integer)
        ' Holds the receiver numbers already answered, so each wait finds a dialog not yet
        ' handled.
        Dim done As New List(Of Integer)
        Post(Sub() Form.EditReceiverToolStripMenuItem.PerformClick())
        ' The folders serve only as a count of the dialogs to expect, one per receiver in turn.
        For Each r As String In Directory.GetDirectories(Path.Combine(Data, "Receivers"))
            Dim d As AddRcvForm = Nothing
            WaitFor(Function()
                        ' Excluding numbers already done keeps a dialog that is still visible
                        ' after its click from being answered twice.
                        d = OnUi(Function() Application.OpenForms.OfType(Of AddRcvForm)().FirstOrDefault(Function(f) f.Visible And Not done.Contains(f.RcvNomber)))
                        Return d IsNot Nothing
                    End Function, "the next receiver")
            OnUi(Sub()
                     done.Add(d.RcvNomber)
                     d.MyGroup = group
                     d.Button1.PerformClick()
                 End Sub)
            ' Waits for the devices to confirm each receiver, e.g. "receiver 1: group 3", before
            ' looking for the next dialog.
            DevicesSay("receiver " & done.Last() & ": group " & group)
        Next
    End Sub

    'An operator line typed on the devices' console.
    Public Sub OperatorLine(ByVal line As String)
        Devices.StandardInput.WriteLine(line)
        ' Flushed so the command is not held in the pipe buffer.
        Devices.StandardInput.Flush()
    End Sub

    'Waits for the devices' stand-in to print a line holding text.
    Public Sub DevicesSay(ByVal text As String, Optional ByVal seconds As Integer = 15)
        WaitFor(Function()
                    SyncLock Printed
                        ' Any line printed so far can match, not only new ones, so text that was
                        ' already printed passes at once.
                        Return Printed.Any(Function(l) l.Contains(text))
                    End SyncLock
                End Function, "the devices to say " & text, seconds)
    End Sub

    Public Function Log() As String
        Dim file As String = Path.Combine(Data, "EventLog.txt")
        ' Before any event is logged there is no file, and an empty string is returned.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Without Start there is no form, and only the processes and the folder are cleaned up.
        If Form IsNot Nothing Then
            OnUi(Sub()
                     ' Other open forms, such as dialogs and message boxes, are disposed first.
                     ' ToList copies them because disposing changes OpenForms.
                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot Form).ToList()
                         f.Dispose()
                     Next
                     ' The timer and ports stop before disposal, so nothing fires or reads after
                     ' the form is gone.
                     Form.MyTimer.Stop()
                     Form.MyCom.PortClose()
                     Form.GSMcom.PortClose()
                     Form.Dispose()
                 End Sub)
        End If
        ' Only processes still running are killed, because CloseLine may already have ended a
        ' line.
        If Not Devices.HasExited Then Devices.Kill()
        For Each line As Process In Lines.Values
            If Not line.HasExited Then line.Kill()
        Next
        ' An IOException on delete is swallowed, which leaves the folder in the temp path.
        Try
            Directory.Delete(Dir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
