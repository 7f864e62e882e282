Public Class CallTests
    'Room 5 of sector 1 with bed 1 and its room-end button learned, the receivers in group 1.
    <Fact>
    Public Sub CallCancelVisitAndDutyTime()
        Using h As New Harness()
            Dim folder As String = Directory.CreateDirectory(Path.Combine(h.Data, "ButtonCodes", "01_5")).FullName
            ' The file names hold the button number and its code, e.g. "1_5A31D" for button 1 and
            ' "6_77E0D" for button 6; the same codes are pressed below.
            File.WriteAllText(Path.Combine(folder, "1_5A31D"), " ")
            File.WriteAllText(Path.Combine(folder, "6_77E0D"), " ")
            h.Start()
            h.Login()
            h.Groups(1)
            Dim room As Room_N = h.Room(1, 5)
            ' Colours are read through Harness.OnUi on the UI thread, which owns the controls.
            Dim bed As Func(Of Color) = Function() Harness.OnUi(Function() room.Button1.BackColor)

            h.OperatorLine("press 1 5A31D 0")
            Harness.WaitFor(Function() bed() = Color.Red, "a red bed button")
            Assert.Contains("Sector 1 Room 5 Bed 1 ", h.Log())
            h.DevicesSay("(group 1): display ""  5"" point 1")
            h.DevicesSay("(group 1): buzzer call")

            h.OperatorLine("press 1 5A31U 1")
            Harness.WaitFor(Function() bed() = Color.Yellow, "a yellow bed button (zone 1)")
            Assert.Contains("Room 5 Bed 1 OK", h.Log())
            h.DevicesSay("(group 1): display blank")

            h.OperatorLine("press 1 5A31D 0")
            Harness.WaitFor(Function() bed() = Color.Red, "a red bed button")
            h.OperatorLine("press 1 77E0D 0")
            Harness.WaitFor(Function() h.Log().Contains("Room5 visited"), "the visit logged")
            Assert.Equal(Color.Green, bed())
            Assert.Equal(Color.Green, Harness.OnUi(Function() room.Button6.BackColor))

            ' A short walk time lets the duty-time line appear within the 20-second wait below.
            h.SetField("MyWalkTime", 2)
            h.OperatorLine("press 1 5A31D 0")
            Harness.WaitFor(Function() h.Log().Contains("Duty Time Sector 1 !"), "the walk time to pass", 20)
            h.DevicesSay("(group 1): buzzer duty time")
        End Using
    End Sub
End Class
