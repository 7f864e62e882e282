Public Class StartTests
    'A first start creates the settings file and opens System Settings; what is entered is
    'saved, the ports open, the dialer's ten entries are read and "System Started" is logged; the next
    'start takes the saved settings.
    <Fact>
    Public Sub FirstStartAsksForTheSettingsAndSavesThem()
        Using h As New Harness(configured:=False)
            h.Start()
            Assert.Contains("ComName=,", File.ReadAllText(Path.Combine(h.Data, "SystemSet.txt")))
            Harness.Dialog(Of SysSettings)(Sub(d)
                                               d.RadioButton2.Checked = True
                                               d.ComName = h.Port("rs485")
                                               d.GSMName = h.Port("gsm")
                                               d.WalkTime = 7
                                               d.Password = "4321"
                                               d.Button1.PerformClick()
                                           End Sub)
            Harness.WaitFor(Function() CBool(h.GetField("TEL_READ")), "the dialer's entries")
            Dim settings As String = File.ReadAllText(Path.Combine(h.Data, "SystemSet.txt"))
            Assert.Contains("WalkTime=7, PassWord=4321, ComName=" & h.Port("rs485") & ", Lang=0, GSMName=" & h.Port("gsm") & ",", settings)
            Assert.Contains("Системата Включена", h.Log())
            Assert.True(h.Form.MyCom.MySerialPort.IsOpen)

            h.Form.MyCom.PortClose()
            h.Form.GSMcom.PortClose()
            h.Start()
            Assert.Equal(CUShort(7), h.GetField("MyWT"))
            h.Login("4321")
            Assert.True(Harness.OnUi(Function() h.Form.SystemSetingsToolStripMenuItem.Enabled))
        End Using
    End Sub
End Class
