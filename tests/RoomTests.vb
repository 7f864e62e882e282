''' <summary>
''' Checks login locking and the rooms of the main window: adding and removing a room and teaching a
''' room's buttons. A room is a folder sector_room under ButtonCodes, with the sector padded to two
''' digits (e.g. 02_14), plus a Room_N control whose six buttons show silver or green. A learned
''' button is a file named button_code in that folder. Learn drives one cycle: the room's button
''' opens LearnButton, the devices send a press, and the dialog's Button1 writes the file.
''' </summary>
Public Class RoomTests
    Private Shared Function Enabled(ByVal h As Harness) As Boolean()
        ' The order is view, edit button, system settings and GSM settings, all read together on
        ' the UI thread.
        Return Harness.OnUi(Function() {h.Form.VievToolStripMenuItem.Enabled, h.Form.EditButtonToolStripMenuItem.Enabled, h.Form.SystemSetingsToolStripMenuItem.Enabled, h.Form.GSMSettingsToolStripMenuItem.Enabled})
    End Function

    <Fact>
    Public Sub OnlyThePasswordUnlocksAndLogoutLocks()
        Using h As New Harness()
            h.Start()
            ' A wrong password leaves all four menus disabled.
            h.Login("4321")
            Assert.Equal({False, False, False, False}, Enabled(h))
            h.Login()
            Assert.Equal({True, True, True, True}, Enabled(h))
            ' ADD_RCV_ENABLE follows the login state, and NewReceiverJoinsWhileLoggedIn depends on
            ' it.
            Assert.True(h.Form.MyCom.ADD_RCV_ENABLE)
            Harness.OnUi(Sub() h.Form.LogoffToolStripMenuItem.PerformClick())
            Assert.Equal({False, False, False, False}, Enabled(h))
            Assert.False(h.Form.MyCom.ADD_RCV_ENABLE)
        End Using
    End Sub

    Private Shared Sub AddRoom(ByVal h As Harness, ByVal sector As Integer, ByVal room As String)
        Harness.Post(Sub() h.Form.AddRoomToolStripMenuItem.PerformClick())
        Harness.Dialog(Of AddRoom)(Sub(d)
                                       ' Sectors are listed from 1, so sector 2 is index 1.
                                       d.ComboBox1.SelectedIndex = sector - 1
                                       d.TextBox2.Text = room
                                       d.Button1.PerformClick()
                                   End Sub)
    End Sub

    'A room folder and a control with six silver buttons; an existing room is refused; Remove takes both away.
    <Fact>
    Public Sub AddRoomThenRefuseItAgainThenRemoveIt()
        Using h As New Harness()
            h.Start()
            h.Login()
            ' Sector 2, room 14 gives the folder 02_14, with the sector padded to two digits and
            ' the room not padded.
            AddRoom(h, 2, "14")
            Dim folder As String = Path.Combine(h.Data, "ButtonCodes", "02_14")
            ' The folder is polled, since it may appear only after the dialog returns.
            Harness.WaitFor(Function() Directory.Exists(folder), "the room's folder")
            Dim room As Room_N = h.Room(2, 14)
            Assert.Equal("Room 14", room.Label2.Text)
            Assert.All({room.Button1, room.Button2, room.Button3, room.Button4, room.Button5, room.Button6}, Sub(b) Assert.Equal(Color.Silver, b.BackColor))

            AddRoom(h, 2, "14")
            Assert.Contains("already exist", Harness.MessageText())
            ' The refused room added no second folder.
            Assert.Single(Directory.GetDirectories(Path.Combine(h.Data, "ButtonCodes")))

            ' The click is posted and its handle kept, so the test can wait for the whole removal
            ' before checking the disk and controls.
            Dim clicked As IAsyncResult = Harness.Post(Sub() h.Form.RemoveRoomToolStripMenuItem.PerformClick())
            Harness.Dialog(Of RemoveRoom)(Sub(d)
                                              ' Entries read "Sector s,Room r", with no space
                                              ' after the comma.
                                              Assert.Equal("Sector 2,Room 14", d.ComboBox1.Items(0))
                                              d.ComboBox1.SelectedIndex = 0
                                              d.Button1.PerformClick()
                                          End Sub)
            Harness.WaitFor(Function() clicked.IsCompleted, "Remove Room")
            Assert.False(Directory.Exists(folder))
            Assert.Empty(Harness.OnUi(Function() h.Form.Controls.OfType(Of Room_N)().ToList()))
        End Using
    End Sub

    'Clicks a room's button and answers the dialog: the action chosen and, unless Remove, the code of a button pressed on receiver 1.
    Private Shared Sub Learn(ByVal h As Harness, ByVal button As Integer, ByVal action As String, ByVal code As String)
        ' Posted because the click opens LearnButton modally. clicked completes once the dialog is
        ' answered and the click handler returns.
        Dim clicked As IAsyncResult = Harness.Post(Sub() CType(h.Room(1, 5).Controls("Button" & button), Button).PerformClick())
        Dim d As LearnButton = Harness.Dialog(Of LearnButton)(Sub(f) f.ComboBox1.SelectedItem = action)
        If code IsNot Nothing Then
            ' The press comes from receiver 1 with last field 0, the same format GsmTests uses.
            h.OperatorLine("press 1 " & code & " 0")
            ' Button1 is clicked only once it is enabled and the dialog shows the pressed code.
            Harness.WaitFor(Function() Harness.OnUi(Function() d.TextBox1.Text = code And d.Button1.Enabled), "the code in the dialog")
        End If
        Harness.OnUi(Sub() d.Button1.PerformClick())
        Harness.WaitFor(Function() clicked.IsCompleted, "the button to be written")
    End Sub

    <Fact>
    Public Sub LearnReplaceAndRemoveABedButton()
        Using h As New Harness()
            Dim folder As String = Directory.CreateDirectory(Path.Combine(h.Data, "ButtonCodes", "01_5")).FullName
            h.Start()
            Harness.Post(Sub() h.Room(1, 5).Button2.PerformClick())
            ' Half a second for a dialog that must not appear.
            Threading.Thread.Sleep(500)
            ' While logged out, the room's button opens no dialog.
            Assert.Empty(Harness.OnUi(Function() Application.OpenForms.OfType(Of LearnButton)().ToList()))

            h.Login()
            Learn(h, 2, "Add Button", "5A31D")
            ' The file is named button number and code: 2_5A31D.
            Assert.Equal({"2_5A31D"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
            ' Polled, since the control may turn green only after the file is written.
            Harness.WaitFor(Function() Harness.OnUi(Function() h.Room(1, 5).Button2.BackColor = Color.Green), "a green button")

            Learn(h, 2, "Replace", "6B42D")
            ' Replace swaps the code and leaves one file for button 2.
            Assert.Equal({"2_6B42D"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))

            Learn(h, 2, "Remove", Nothing)
            ' Remove takes no press and deletes the button's file.
            Assert.Empty(Directory.GetFiles(folder))
            Harness.WaitFor(Function() Harness.OnUi(Function() h.Room(1, 5).Button2.BackColor = Color.Silver), "a silver button")
        End Using
    End Sub
End Class
