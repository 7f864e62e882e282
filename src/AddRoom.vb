Option Compare Text

''' <summary>
''' MyRoom stays 0 until Button1 accepts a valid entry, so GetRoom means something only after the
''' dialog returns OK.
''' </summary>
Public Class AddRoom

    Private MyRoom As UInt16
    Public ReadOnly Property GetRoom() As UInt16
        Get
            Return MyRoom
        End Get
    End Property

    Public ReadOnly Property GetSector() As UInt16
        Get
            Return ComboBox1.SelectedIndex + 1
        End Get
    End Property

    Private Sub AddRoom_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Load selects the first entry, so GetSector is 1 unless the user picks another sector.
        ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim R As Integer
        ' "12" gives room 12 and closes the dialog with OK; "0", "1000" or "abc" shows the message
        ' and keeps the dialog open.
        If Integer.TryParse(TextBox2.Text, R) AndAlso R >= 1 AndAlso R <= 999 Then
            MyRoom = R
            Me.DialogResult = DialogResult.OK
        Else
            MessageBox.Show("Room: a number from 1 to 999")
        End If
    End Sub

End Class
