Imports System.Runtime.InteropServices

Public Class CloseTests
    'The window manager's close button: a WM_DELETE_WINDOW message to the window (Xvfb has no window manager).
    <StructLayout(LayoutKind.Sequential)>
    Private Structure XClientMessageEvent
        ''' <summary>
        ''' The fields follow Xlib's XClientMessageEvent on 64-bit Linux, with IntPtr for long. Data
        ''' holds 17 pointers, not 5, so the structure is 192 bytes, the full size of an XEvent,
        ''' which XSendEvent reads in full.
        ''' </summary>
        Dim Type, Serial As IntPtr
        Dim SendEvent As Integer
        Dim Display, Window, MessageType As IntPtr
        Dim Format As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Dim Data() As IntPtr
    End Structure
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal propagate As Boolean, ByVal mask As IntPtr, ByRef e As XClientMessageEvent) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer

    Private Shared Sub CloseWindow(ByVal window As IntPtr)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' Type 33 is ClientMessage in X.h, and Format 32 makes the receiver read Data as longs.
        Dim e As New XClientMessageEvent With {.Type = New IntPtr(33), .Window = window, .Format = 32, .Data = New IntPtr(16) {}}
        ' Passing False for onlyIfExists creates the atoms if the server has none yet.
        ' WM_PROTOCOLS with WM_DELETE_WINDOW in Data(0) is the message a window manager sends for
        ' its close button.
        e.MessageType = XInternAtom(display, "WM_PROTOCOLS", False)
        e.Data(0) = XInternAtom(display, "WM_DELETE_WINDOW", False)
        ' With an empty event mask and no propagation, X delivers the event to the client that
        ' created the window, here the program under test.
        XSendEvent(display, window, False, IntPtr.Zero, e)
        ' XCloseDisplay flushes the output buffer, so the event has been sent before CloseWindow
        ' returns.
        XCloseDisplay(display)
    End Sub

    Private Shared Function Windows(ByVal title As String) As String()
        ' xdotool prints one decimal window id per line for each window whose name matches the
        ' pattern, which the caller anchors with ^ and $.
        Dim info As New ProcessStartInfo("xdotool", "search --name """ & title & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim p As Process = Process.Start(info)
        Dim found As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        ' No match gives empty output and so an empty array.
        Return found.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    'The program as its user starts it (My.Application with Form1 as the main form,
    'the data folder in the common application data), then closed: "System Stopped" is logged.
    <Fact>
    Public Sub StartedProgramLogsItsStopWhenClosed()
        Using h As New Harness()
            Dim common As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BolnicaNew")
            Directory.CreateDirectory(common)
            Dim exe As String = Path.Combine(AppContext.BaseDirectory, "WindowsApplication1.exe")
            ' unshare -m gives the program its own mount namespace. In it, the harness data folder
            ' is bind-mounted over the common application data folder, so the program uses the
            ' test's data without touching the real folder. exec makes mono take over the shell's
            ' process.
            Dim info As New ProcessStartInfo("unshare", String.Format("-m sh -c ""mount --bind '{0}' '{1}' && exec mono '{2}'""", h.Data, common, exe))
            info.UseShellExecute = False
            Using program As Process = Process.Start(info)
                ' Mono can take a while to start, so the test waits up to 30 seconds.
                Harness.WaitFor(Function() Windows("^Nurce system$").Length > 0, "the main window", 30)
                Assert.Contains("System Started", h.Log())
                h.DevicesSay("buzzer off")
                ' Every window with the main title gets the close message.
                For Each w As String In Windows("^Nurce system$")
                    CloseWindow(New IntPtr(Long.Parse(w)))
                Next
                Assert.True(program.WaitForExit(15000), "the program ends")
            End Using
            ' The log is read after the process has ended, so the stop line has been written.
            Assert.Contains("System Stopped", h.Log())
        End Using
    End Sub
End Class
