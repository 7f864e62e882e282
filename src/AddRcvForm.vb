Option Compare Text

Public Class AddRcvForm

    ' Both properties write straight to the controls, because Form1 shows this same form once per receiver.
    Private MyRcv As UInt16
    Public Property RcvNomber() As UInt16
        Get
            Return MyRcv
        End Get
        Set(value As UInt16)
            MyRcv = value
            Label1.Text = "Receiver " + value.ToString
        End Set
    End Property

    Public Property MyGroup() As UInt16
        Get
            Return ComboBox1.SelectedIndex + 1
        End Get
        Set(value As UInt16)
            ' A new receiver has group 0; it shows as group 1.
            If value >= 1 And value <= 9 Then ComboBox1.SelectedIndex = value - 1 Else ComboBox1.SelectedIndex = 0
        End Set
    End Property

    Private Sub AddRcvForm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Mono keeps the last DialogResult between ShowDialog calls, so closing the window after an OK would give OK again.
        If Visible Then Me.DialogResult = DialogResult.None
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
