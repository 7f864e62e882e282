Option Compare Text

Public Class Room_N
    Event RoomButtonClick(ByVal Sector As UInt16, ByVal Room As UInt16, ByVal Button As UInt16)

    Private Sub Buttons_Click(sender As Object, e As EventArgs) Handles Button1.Click, Button2.Click, Button3.Click, Button4.Click, Button5.Click, Button6.Click
        ' Form1.Redrow puts the room's Form1.RoomDesript in Tag.
        Dim Room As Form1.RoomDesript = Tag
        ' The six buttons are listed in order, so Button1 gives 1 and Button6 gives 6; a sender
        ' outside the list would give 0.
        Dim Nomber As Integer = Array.IndexOf(New Button() {Button1, Button2, Button3, Button4, Button5, Button6}, sender) + 1
        RaiseEvent RoomButtonClick(Room.RSector, Room.RNomber, Nomber)
    End Sub

End Class
