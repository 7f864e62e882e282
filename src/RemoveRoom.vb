Option Compare Text

Public Class RemoveRoom

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' No room is preselected: OK removes only a room that was chosen.
        If ComboBox1.SelectedIndex >= 0 Then Me.DialogResult = DialogResult.OK
    End Sub

End Class
