Option Compare Text

Public Class SysSettings

    ' The properties read and write the controls directly.
    Public Property ComName() As String
        Get
            Return ComboBox1.Text
        End Get
        Set(value As String)
            ComboBox1.Text = value
        End Set
    End Property

    Public Property GSMName() As String
        Get
            ' Form1 reads an empty GSM port as a port name, so a cleared box means no dialer.
            If ComboBox2.Text = "" Then Return NoneName()
            Return ComboBox2.Text
        End Get
        Set(value As String)
            ComboBox2.Text = value
        End Set
    End Property

    Public Property WalkTime() As UInt16
        Get
            Dim WT As UInt16
            ' A text that is not a whole number from 0 to 65535 leaves WT at 0, which Button1
            ' reports as a missing walk time.
            UInt16.TryParse(TextBox1.Text, WT)
            Return WT
        End Get
        Set(value As UInt16)
            TextBox1.Text = value.ToString
        End Set
    End Property

    Public Property Password() As String
        Get
            Return TextBox2.Text
        End Get
        Set(value As String)
            TextBox2.Text = value
        End Set
    End Property

    ''' <summary>1 = Bulgarian (RadioButton1), 0 = English (RadioButton2).</summary>
    Public Property Lang() As UInt16
        Get
            ' Any state other than RadioButton1 checked, including neither being checked, reads as
            ' 0.
            If RadioButton1.Checked Then Return 1 Else Return 0
        End Get
        Set(value As UInt16)
            ' Any value other than 1 selects English, so setting 2 reads back as 0.
            RadioButton1.Checked = (value = 1)
            RadioButton2.Checked = (value <> 1)
        End Set
    End Property

    Public Property GSMCALL() As Boolean
        Get
            Return CheckBox1.Checked
        End Get
        Set(value As Boolean)
            CheckBox1.Checked = value
        End Set
    End Property

    ''' <summary>Decimal point position for sectors 1 to 9, one digit each.</summary>
    Public Property DecPoint() As Byte()
        Get
            ' Val turns each character into one byte, so "123000000" gives 1,2,3,0,0,0,0,0,0; a
            ' non-digit gives 0, and the array is as long as the text, not always nine.
            Return TextBox3.Text.Select(Function(c) CByte(Val(c))).ToArray()
        End Get
        Set(value As Byte())
            ' Byte b becomes the character with code b + 48, so digits 0 to 9 round-trip; a byte
            ' above 9 writes a non-digit, which Button1 then rejects.
            TextBox3.Text = String.Concat(value.Select(Function(b) Chr(b + 48)))
        End Set
    End Property

    ''' <summary>
    ''' The text follows Lang at the moment of the call, so the list entry added in Load uses the
    ''' language set before the form loads.
    ''' </summary>
    Private Function NoneName() As String
        If Lang = 1 Then Return "НЯМА" Else Return "NONE"
    End Function

    Private Sub SysSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ports are read once at load. Only ComboBox2 gets the none entry, so an RS-485 port has
        ' to be chosen or typed.
        Dim Ports() As String = System.IO.Ports.SerialPort.GetPortNames()
        ComboBox1.Items.AddRange(Ports)
        ComboBox2.Items.Add(NoneName())
        ComboBox2.Items.AddRange(Ports)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Missing As String = ""
        If WalkTime = 0 Then Missing += vbCrLf + "Walk time (minutes, above 0)"
        If Password = "" Then Missing += vbCrLf + "Password"
        If ComName = "" Then Missing += vbCrLf + "RS-485 port"
        ' Like "#########" matches exactly nine digits: "123456789" passes, while "12345678" and
        ' "1234a6789" fail.
        If Not TextBox3.Text Like "#########" Then Missing += vbCrLf + "Decimal points (nine digits)"
        ' All failed checks are gathered into one message, one per line, and the dialog stays open
        ' until every check passes.
        If Missing = "" Then
            Me.DialogResult = DialogResult.OK
        Else
            MessageBox.Show("Missing:" + Missing)
        End If
    End Sub

End Class
