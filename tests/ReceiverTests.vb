''' <summary>
''' Checks how the program manages receivers on the RS-485 bus: setting groups, resetting addresses,
''' taking in a new receiver, reporting a silent one, and handling a failed port. Each receiver is a
''' folder named number_group under Receivers, so the tests read the program's state from those
''' names and from the lines the Devices process prints. Menu clicks that open dialogs are posted,
''' and the dialogs are answered through Harness.
''' </summary>
Public Class ReceiverTests
    Private Shared Function Receivers(ByVal h As Harness) As String()
        ' Sorted, so comparisons do not depend on the order the file system lists folders in.
        Return Directory.GetDirectories(Path.Combine(h.Data, "Receivers")).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d).ToArray()
    End Function

    'Edit Receiver's Groups, then Reset Receiver's Addresses.
    <Fact>
    Public Sub EditGroupsThenResetAddresses()
        Using h As New Harness()
            h.Start()
            h.Login()
            h.Groups(3)
            Assert.Equal({"1_3", "2_3"}, Receivers(h))
            Harness.OnUi(Sub() h.Form.ResetReceiversToolStripMenuItem.PerformClick())
            ' Reset leaves a single folder, 1_0, even though two receivers were on disk before.
            Assert.Equal({"1_0"}, Receivers(h))
            h.DevicesSay("receiver 2: reset, group 0")
        End Using
    End Sub

    'A receiver whose dialog is closed stays in group 0, and the next one is still set.
    <Fact>
    Public Sub ReceiverLeftInGroupZeroDoesNotStopTheNext()
        Using h As New Harness()
            For r As Integer = 1 To 2
                ' Both folders are renamed to group 0 before Start, so the Edit Receiver dialogs
                ' begin from group 0.
                Directory.Move(Path.Combine(h.Data, "Receivers", r & "_1"), Path.Combine(h.Data, "Receivers", r & "_0"))
            Next
            h.Start()
            h.Login()
            Harness.Post(Sub() h.Form.EditReceiverToolStripMenuItem.PerformClick())
            ' Which receiver's dialog comes first is not fixed, so the number is read from the
            ' dialog that was closed.
            Dim closed As Integer = Harness.Dialog(Of AddRcvForm)(Sub(d) d.Close()).RcvNomber
            ' The receivers are 1 and 2, so 3 - closed gives the other one, e.g. closed = 1 gives
            ' 2.
            Dim other As Integer = 3 - closed
            ' Waiting by number ensures the closed dialog, if still listed, is not answered
            ' instead.
            Harness.WaitFor(Function() Harness.OnUi(Function() Application.OpenForms.OfType(Of AddRcvForm)().Any(Function(f) f.Visible And f.RcvNomber = other)), "the next receiver")
            ' MyGroup is left unset, and the devices and the folder both show group 1 as the
            ' result.
            Harness.Dialog(Of AddRcvForm)(Sub(d) d.Button1.PerformClick())
            h.DevicesSay("receiver " & other & ": group 1")
            Assert.Equal({closed & "_0", other & "_1"}.OrderBy(Function(d) d), Receivers(h))
        End Using
    End Sub

    'A new receiver is taken in only while logged in.
    <Fact>
    Public Sub NewReceiverJoinsWhileLoggedIn()
        Using h As New Harness()
            h.Start()
            ' "add" makes the devices put a third receiver on the bus.
            h.OperatorLine("add")
            h.DevicesSay("receiver 3 joined the bus")
            ' For two seconds while logged out, the folders must stay unchanged.
            Threading.Thread.Sleep(2000)
            Assert.Equal({"1_1", "2_1"}, Receivers(h))
            h.Login()
            Harness.WaitFor(Function() Receivers(h).Contains("3_0"), "the new receiver's folder")
            h.DevicesSay("receiver 3 (group 0): display ""03""")
            ' After login the program counts the new receiver, so the bus now has three.
            Assert.Equal(3, h.Form.MyCom.NomberReceivers)
        End Using
    End Sub

    'A receiver that stops answering is reported once to the dialer's system SMS numbers.
    <Fact>
    Public Sub MissedReceiverThenConnectedAgain()
        Using h As New Harness()
            h.Start()
            ' Entry 0 with flags 0010 is written straight through the dialer port, and the missed
            ' message is expected at that number.
            h.Form.GSMcom.PostWrite("TLW0=0888000000:0010")
            h.DevicesSay("entry 0: 0888000000 0010")
            Dim status As Func(Of String) = Function() Harness.OnUi(Function() h.Form.ToolStripTextBox1.Text)
            ' "stop 2" silences receiver 2 on the bus.
            h.OperatorLine("stop 2")
            Harness.WaitFor(Function() status() = "Receiver 2 missed!", "the missed receiver")
            h.DevicesSay("SMS 0888000000: Receiver 2 missed!")
            h.OperatorLine("start 2")
            Harness.WaitFor(Function() status() = "Connected", "Connected")
        End Using
    End Sub

    'The RS-485 line going away is logged and reported, and System Settings opens.
    <Fact>
    Public Sub FailedPortOpensSystemSettings()
        Using h As New Harness()
            h.Start()
            ' Killing the rs485 socat makes the program's RS-485 port fail.
            h.CloseLine("rs485")
            Assert.Equal("COM Port problem", Harness.MessageText())
            Assert.Contains("Port Problem!", h.Log())
            ' The dialog is prefilled with the port name that failed.
            Harness.Dialog(Of SysSettings)(Sub(d) Assert.Equal(h.Port("rs485"), d.ComName))
        End Using
    End Sub
End Class
