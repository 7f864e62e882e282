' Provides a dialog for viewing and editing GSM alarm settings (phone number plus dial, alarm SMS,
' system SMS and relay flags) one sector at a time. Typing a sector from 0 to 9 raises GetTel. A
' handler can then set the flag properties and TelString, whose setter runs UpdateTextBox on the
' form's thread to copy every stored value into the controls. UpdateTextBox reads the flags at
' that moment, so they must be assigned before TelString. Save copies the controls back into the
' fields and sets DialogResult to OK for the caller to read.
Option Compare Text

Public Class GSMSettings
    Event GetTel(ByVal Sector As UInt16)

    '*******Properties***************
    Private MyLang As UInt16 = 1
    ''' <summary>
    ''' Load reads this to choose label text: 1 gives Bulgarian and any other value gives English,
    ''' so it must be set before the form loads.
    ''' </summary>
    Public Property Lang() As UInt16
        Get
            Return MyLang
        End Get
        Set(value As UInt16)
            MyLang = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until a sector is typed, and holds &amp;HFFFF after input that fails to parse.
    ''' </summary>
    Private MySector As UInt16 = 0
    Public ReadOnly Property Sector() As UInt16
        Get
            Return MySector
        End Get
    End Property

    Private MyTel As String
    Public Property TelString() As String
        Get
            Return MyTel
        End Get
        Set(value As String)
            MyTel = value
            ' Invoke blocks until UpdateTextBox has run on the form's thread, so this setter can
            ' be called from another thread and the controls are refreshed before it returns.
            Me.Invoke(New EventHandler(Sub() UpdateTextBox()))
        End Set
    End Property

    Private MyD_E As Boolean
    Public Property DialE() As Boolean
        Get
            Return MyD_E
        End Get
        Set(value As Boolean)
            MyD_E = value
        End Set
    End Property

    Private MySMS_E As Boolean
    Public Property SMS_E() As Boolean
        Get
            Return MySMS_E
        End Get
        Set(value As Boolean)
            MySMS_E = value
        End Set
    End Property

    Private MySysSMS_E As Boolean
    Public Property SysSMS_E() As Boolean
        Get
            Return MySysSMS_E
        End Get
        Set(value As Boolean)
            MySysSMS_E = value
        End Set
    End Property

    Private MyRele_E As Boolean
    Public Property Rele_E() As Boolean
        Get
            Return MyRele_E
        End Get
        Set(value As Boolean)
            MyRele_E = value
        End Set
    End Property


    Private Sub GSMSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If MyLang = 1 Then   ''Български
            SectorLabel.Text = "Сектор(0...9)"
            TelLabel.Text = "Тел.№"
            DialBox.Text = "Аларма Звъни"
            AlarmSMSBox.Text = "Алармен SMS"
            SysSMSBox.Text = "Системен SMS"
            ReleBox.Text = "Релета"
        Else    ''English
            SectorLabel.Text = "Sector(0...9)"
            TelLabel.Text = "Tel.№"
            DialBox.Text = "Alarm Ring"
            AlarmSMSBox.Text = "Alarm SMS"
            SysSMSBox.Text = "System SMS"
            ReleBox.Text = "Releys"
        End If

        TelBox.Text = ""
        SectorTextBox.Text = ""
        DialBox.Checked = False
        SysSMSBox.Checked = False
        AlarmSMSBox.Checked = False
        ReleBox.Checked = False
        ' The relay option is shown only for sector 0, so it stays hidden until that sector is
        ' entered.
        ReleBox.Visible = False

        SaveButton.Enabled = False

        SectorTextBox.Focus()

    End Sub

    Private Sub SectorTextBox_TextChanged(sender As Object, e As EventArgs) Handles SectorTextBox.TextChanged
        If SectorTextBox.Text <> "" Then
            ' 0xFFFF marks "no valid sector". If the parse below throws (not a number, or a value
            ' that does not fit), it stays set and GetTel is not raised. Save waits for a valid sector.
            MySector = &HFFFF
            SaveButton.Enabled = False
            Try
                ' CShort throws on non-numeric text, and a negative result throws when it is
                ' stored in the unsigned field, so "-1" lands in the Catch. "12" parses to 12 and
                ' reaches the range check below.
                MySector = CShort(SectorTextBox.Text)
                If MySector = 0 Then
                    ReleBox.Visible = True
                Else
                    ReleBox.Visible = False
                End If

                If MySector >= 0 And MySector < 10 Then
                    SaveButton.Enabled = True
                Else
                    If Form1.MyLang = 1 Then
                        If MessageBox.Show("Изберете Сектор от 1 до 9 или Сектор 0 за администратора") = vbOK Then
                            ' Clearing the text raises TextChanged again, which does nothing for
                            ' empty text.
                            SectorTextBox.Text = ""
                            SectorTextBox.Focus()
                        End If
                    Else
                        If MessageBox.Show("Chose Sector from 1 to 9 or Sector 0 for the instaler") = vbOK Then
                            SectorTextBox.Text = ""
                            SectorTextBox.Focus()
                        End If
                    End If
                    ' Leaves before GetTel, so an out-of-range sector is never reported.
                    Exit Sub
                End If
            Catch ex As Exception
                If Form1.MyLang = 1 Then
                    MessageBox.Show("Изберете Сектор от 1 до 9 или Сектор 0 за администратора")
                Else
                    MessageBox.Show("Chose Sector from 1 to 9 or Sector 0 for the instaler")
                End If
            End Try

            If MySector <> &HFFFF Then ''Sector ok
                RaiseEvent GetTel(MySector)
            End If
        End If
    End Sub

    Private Sub UpdateTextBox()
        TelBox.Text = MyTel
        DialBox.Checked = MyD_E
        AlarmSMSBox.Checked = MySMS_E
        SysSMSBox.Checked = MySysSMS_E
        ReleBox.Checked = MyRele_E
        SectorTextBox.Focus()
        ' Selecting the sector text lets the next typed digit replace it to switch sectors.
        SectorTextBox.SelectAll()
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

        ' Assigns the field rather than TelString, so saving does not trigger another
        ' UpdateTextBox refresh.
        MyTel = TelBox.Text
        MyD_E = DialBox.Checked
        SMS_E = AlarmSMSBox.Checked
        SysSMS_E = SysSMSBox.Checked
        Rele_E = ReleBox.Checked
        ' For a form shown with ShowDialog this closes it and returns OK. The caller can then read
        ' Sector and the other properties.
        Me.DialogResult = DialogResult.OK

    End Sub

End Class
