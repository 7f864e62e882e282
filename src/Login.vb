' No Option Compare Text here: the password check is case-sensitive.
Public Class Login

    Public Property SetPassword() As String

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If TextBox1.Text = SetPassword Then Me.DialogResult = DialogResult.OK Else Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
