Option Compare Text

Public Class LearnButton

    Private MyOut As String = ""
    Public Property OutString() As String
        Get
            Return MyOut
        End Get
        Set(value As String)
            MyOut = value
            ' Set from the RS-485 thread; a code that comes before the handle exists is only stored.
            If IsHandleCreated Then Me.Invoke(New EventHandler(Sub() UpdateTextBox()))
        End Set
    End Property

    Private Sub UpdateTextBox()
        TextBox1.Text = MyOut
        Button1.Enabled = True
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Remove needs no code; Add and Replace wait for a pressed button.
        Dim Item As String = CStr(ComboBox1.SelectedItem)
        Button1.Enabled = (Item = "Remove" Or Item = "Изтрий" Or TextBox1.Text <> "")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
