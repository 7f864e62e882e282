''' <summary>
''' Drives the program through Harness to check the GSM Settings dialog and the GSM status box on
''' the main window. Most tests start Form1, log in and wait for TEL_READ before they open the
''' dialog, because opening it earlier shows a wait message instead. Menu clicks that open modal
''' windows are posted, and the windows are then answered on the UI thread through Harness.Dialog or
''' Harness.MessageText. What reaches the dialer is checked by waiting for lines printed by the
''' Devices process.
''' </summary>
Public Class GsmTests
    Private Shared Sub OpenGsmSettings(ByVal h As Harness)
        ' Posted, not invoked: the click opens a modal dialog, and a blocking call would not
        ' return until that dialog closed.
        Harness.Post(Sub() h.Form.GSMSettingsToolStripMenuItem.PerformClick())
    End Sub

    'Starts the program, logs in and, once the dialer's entries are read, opens GSM Settings for sector 1.
    Private Shared Sub StartAndOpenSector1(ByVal h As Harness, ByVal answer As Action(Of GSMSettings))
        h.Start()
        h.Login()
        ' TEL_READ is a private Form1 field read by reflection, and it turns true once the
        ' dialer's entries are read. Waiting for it avoids the wait message that
        ' GsmSettingsWaitsUntilTheEntriesAreRead expects.
        Harness.WaitFor(Function() CBool(h.GetField("TEL_READ")), "the dialer's entries")
        OpenGsmSettings(h)
        Harness.Dialog(Of GSMSettings)(Sub(d)
                                           ' The sector is set before answer runs, so the
                                           ' assertions in answer see sector 1's values.
                                           d.SectorTextBox.Text = "1"
                                           answer(d)
                                       End Sub)
    End Sub

    'A sector's number and flags are written to the dialer, read back on the next start,
    'and a call from that sector rings and texts it.
    <Fact>
    Public Sub SavedEntryIsWrittenReadBackAndCalledOnAnAlarm()
        Using h As New Harness()
            ' Room folder 01_5 is sector 1, room 5, and the file 1_5A31D ties code 5A31D to button
            ' 1 of that room. A press of that code therefore raises an alarm in sector 1.
            Directory.CreateDirectory(Path.Combine(h.Data, "ButtonCodes", "01_5"))
            File.WriteAllText(Path.Combine(h.Data, "ButtonCodes", "01_5", "1_5A31D"), " ")
            StartAndOpenSector1(h, Sub(d)
                                       Assert.Equal("", d.TelBox.Text)
                                       d.TelBox.Text = "0888123456"
                                       d.DialBox.Checked = True
                                       d.AlarmSMSBox.Checked = True
                                       d.SaveButton.PerformClick()
                                   End Sub)
            ' Dial and alarm SMS ticked give the flags 1100. ReceiverTests writes 0010 for an
            ' entry that gets the system SMS.
            h.DevicesSay("entry 1: 0888123456 1100")

            ' Groups waits until the devices confirm each receiver's group, and only then is the
            ' press below sent.
            h.Groups(1)
            ' Receiver 1 reports code 5A31D with last field 0, which the program matches to room
            ' 01_5's file and so to sector 1's entry.
            h.OperatorLine("press 1 5A31D 0")
            h.DevicesSay("ring 0888123456")
            h.DevicesSay("SMS 0888123456: alarm sector 1: 5,")

            ' The dialog and both ports are closed so the second Start can reopen the same pty
            ' links. Start also replaces Form1 with a new default instance.
            Harness.OnUi(Sub() h.Form.MyGSMSettings.Dispose())
            h.Form.MyCom.PortClose()
            h.Form.GSMcom.PortClose()
            StartAndOpenSector1(h, Sub(d)
                                       Assert.Equal("0888123456", d.TelBox.Text)
                                       Assert.True(d.DialBox.Checked And d.AlarmSMSBox.Checked And Not d.SysSMSBox.Checked)
                                   End Sub)
        End Using
    End Sub

    'A sector past 9, or one that is no number, is refused and leaves Save disabled.
    <Fact>
    Public Sub SectorOutsideZeroToNineCannotBeSaved()
        Using h As New Harness()
            StartAndOpenSector1(h, Sub(g) Assert.True(g.SaveButton.Enabled))
            Dim d As GSMSettings = h.Form.MyGSMSettings
            For Each typed As String In {"10", "1a"}
                ' Posted because the refusal shows a modal message box from inside the text
                ' change. typedIn completes only after MessageText closes the box.
                Dim typedIn As IAsyncResult = Harness.Post(Sub() d.SectorTextBox.Text = typed)
                ' "10" fails the range check and "1a" is not a number, and both give the same
                ' message.
                Assert.Equal("Chose Sector from 1 to 9 or Sector 0 for the instaler", Harness.MessageText())
                Harness.WaitFor(Function() typedIn.IsCompleted, "the sector typed")
                ' This is read only after the posted change has completed, so the handler has
                ' already finished setting Save.
                Assert.False(Harness.OnUi(Function() d.SaveButton.Enabled), typed)
                ' A valid sector is set back before the next value is typed.
                Harness.OnUi(Sub() d.SectorTextBox.Text = "1")
            Next
        End Using
    End Sub

    'GSM Settings waits for the entries.
    <Fact>
    Public Sub GsmSettingsWaitsUntilTheEntriesAreRead()
        Using h As New Harness()
            h.Start()
            h.Login()
            Harness.WaitFor(Function() CBool(h.GetField("TEL_READ")), "the dialer's entries")
            ' Clearing the flag after the read makes the menu act as if the entries were still
            ' being read, without racing the dialer.
            h.SetField("TEL_READ", False)
            OpenGsmSettings(h)
            ' MessageText also closes the box, which lets the posted click return.
            Assert.Equal("Wait to read tel numbers from GSM dialer", Harness.MessageText())
        End Using
    End Sub

    'The GSM box shows the SIM's state and a line that has gone away.
    <Fact>
    Public Sub GsmBoxShowsSimAndLineProblems()
        Using h As New Harness()
            h.Start()
            ' The box is a UI control, so each read goes through OnUi.
            Dim box As Func(Of String) = Function() Harness.OnUi(Function() h.Form.GSMToolStripTextBox.Text)
            ' Right after Start the dialer already answers, so no wait is needed here.
            Assert.Equal("GSM OK!", box())
            h.OperatorLine("sim out")
            Harness.WaitFor(Function() box() = "GSM SIM PROBLEM!", "the SIM problem")
            h.OperatorLine("sim in")
            Harness.WaitFor(Function() box() = "GSM OK!", "GSM OK")
            ' Killing socat removes both pty ends, so the program's GSM port fails.
            h.CloseLine("gsm")
            Harness.WaitFor(Function() box() = "GSM COM PROBLEM!", "the COM problem")
        End Using
    End Sub
End Class
