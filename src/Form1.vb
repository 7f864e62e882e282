Option Compare Text
Imports System.IO
Public Class Form1                          'Main Program Form Class
    ''' <summary>
    ''' Copied into MyCom.Debug_Enabled and GSMcom.Debug_Enabled before each port is opened, so both
    ''' serial wrappers run in the same mode.
    ''' </summary>
    Private Const Debug As Boolean = False  'In debug mode we send new events without requeest from RS485
    ''' <summary>
    ''' Sectors are numbered 1 to 9. MyLCD and TimeCouner are ReDim'd to this bound, so sector
    ''' numbers index them directly. SecPointPosition has nine entries and is indexed by sector - 1.
    ''' Setting and the SPP= parser both loop 0 to MaxSector - 1.
    ''' </summary>
    Private Const MaxSector As Byte = 9
    '----------------------------------------------------------------------------------------------------------------------
    'Display Data Structures
    Private RoomNomber As UInt16            'current Room Nomber
    ''' <summary>
    ''' A value of 1 selects the Bulgarian texts and any other value selects English. It is read
    ''' from Lang= in the settings file. Setting changes it only while Tag is 0, which is during
    ''' first-time configuration.
    ''' </summary>
    Public MyLang As UInt16 = 1
    ''' <summary>
    ''' Holds one entry per room panel. Redrow clears and refills it in the order the room
    ''' directories are enumerated. CheckLog and GetButton find a room by scanning it linearly for a
    ''' matching Sector and Room pair.
    ''' </summary>
    Public B_R As New List(Of ButtonRooms)(500) ' list of rooms buttons
    ''' <summary>
    ''' Returned by IndexE. val1 receives the first run of decimal digits in a name and val2
    ''' receives the second run.
    ''' </summary>
    Structure MyVal                                 'Structure MyVal to extract NN from XnnX...X strings
        Dim val1 As UInt16
        Dim val2 As UInt64
    End Structure
    ''' <summary>
    ''' Holds references to the six Button controls of one room panel. Button is a reference type,
    ''' so changing BackColor through a copy of this structure taken from B_R recolours the control
    ''' on screen.
    ''' </summary>
    Public Structure ButtonRooms                        'Structure to keep data
        Dim Room As UInt16
        Dim Sector As UInt16
        Dim Butt1 As Button
        Dim Butt2 As Button
        Dim Butt3 As Button
        Dim Butt4 As Button
        Dim Butt5 As Button
        Dim Butt6 As Button
    End Structure
    ''' <summary>
    ''' Stored in each room panel's Tag. Redrow disposes every control whose Tag is not Nothing, and
    ''' that is how old panels are found and removed.
    ''' </summary>
    Structure RoomDesript
        Dim RSector As UInt16         'Current Sector
        Dim RNomber As UInt16         'Currrent Room Nomber
    End Structure
    '----------------------------------------------------------------------------------------------------------------------
    Private ListString As String = Nothing
    ''' <summary>
    ''' LBContent and LBCode pass one log line from AddLog to AddItem. AddItem runs through Invoke,
    ''' so these fields are the only channel between the two.
    ''' </summary>
    Private LBContent As String         'Content of list box 
    Private LBCode As UInt16                  'Content of list box codes
    ''' <summary>
    ''' Passes text from PrepareText to TextInfo, which writes it into the status box through
    ''' Invoke.
    ''' </summary>
    Private ToolStripTextBox1Text As String = Nothing
    ''' <summary>
    ''' Computed in Redrow from the screen width. It is the number of 64-point room panels that fit
    ''' beside ListBox1 on one row.
    ''' </summary>
    Private MyRooms2Row As UInt16           'Maximum Rooms in a Row
    Private RoomsCount As UInt16            'Number of Rooms
    ''' <summary>
    ''' LearnButton sets this when an empty slot 6 is being learned. CheckLog clears it the first
    ''' time a known room-end code arrives while Learn is true, and captures that code for the
    ''' dialog.
    ''' </summary>
    Private LearnResetButton As Boolean = False
    '----------------------------------------------------------------------------------------------------------------------
    'Data for Receivers and buttons handling
    Private MyLearnButton As New LearnButton  ' Data form
    Private MyForm As Form
    Private MyAddRcv As New AddRcvForm   ' New Receiver data form

    ''' <summary>
    ''' Its NewDataReceived, ComNotOpen, NewRcvAdded, NewRSSend and ReceiverMissed events are
    ''' handled below. Handlers that touch dialogs or list boxes go through Invoke.
    ''' </summary>
    Public WithEvents MyCom As New RS_485          ' Here we are creating instance to open serial port later
    Private MyComName As String = Nothing
    ''' <summary>
    ''' The GSM dialer link. NewTel parses its NewDataReceived lines, MyGSMDied handles ComNotOpen,
    ''' and MyGSMNOSIM handles NoSIM.
    ''' </summary>
    Public WithEvents GSMcom As New GSM_RS         ' Here we are creating instance to open GSM serial port later
    Private GSMComName As String = ""
    ''' <summary>
    ''' When the dialog raises GetTel for a sector, the GetTel handler below fills it from the Tel
    ''' array.
    ''' </summary>
    Public WithEvents MyGSMSettings As New GSMSettings
    Private PortsAvailable() As String      'Available COM ports on PC
    Private ButtMsg As String
    ''' <summary>
    ''' Last accepted button code. NewMsgReceived drops a code equal to this, so a burst of
    ''' identical frames is processed once.
    ''' </summary>
    Private MemButtMsg As String
    ''' <summary>
    ''' Set to 3 when a new code is accepted and decremented once per timer tick. When it reaches 0,
    ''' MemButtMsg is cleared, so the same code is accepted again about three ticks later.
    ''' </summary>
    Private MemButtCount As UInt16              'Counter for same button repeating
    ''' <summary>
    ''' Set to 1 by Setting and by Died_Procedure.
    ''' </summary>
    Private SystemState As UInt16 = 0
    Private Index As UInt16 = 0
    Private MemRcv As UInt16 = 0          'Memory for receiver
    Private Count As UInt16 = 0           'Rcv Counter
    Private retvalue As UInt16 = 0         'Vad len etc
    ''' <summary>
    ''' Filled by CheckLog with the full code string, direction letter included, while learning.
    ''' LearnButton writes it as a file name and then clears it to "".
    ''' </summary>
    Private NewButtonCode As String         'Button string used for add new buttons
    Private MyWeekDay As String = Nothing ' = 1 for Sunday ... ,7 = Saturday used to handle vacation(work) calendar
    Private MyTime As Double          'Current time Ticks (0-24 hrs global static)
    ''' <summary>
    ''' AddItem removes the oldest line once ListBox1 holds more than this many entries.
    ''' </summary>
    Private Const ListItems As UInt16 = 20             'Max listbox list
    ''' <summary>
    ''' Walk time in minutes, read from WalkTime= or taken from the settings dialog.
    ''' </summary>
    Private MyWT As UInt16 = 0            'Common time to walk for each room
    ''' <summary>
    ''' Duty limit in timer ticks. Here it starts at 0 because MyWT is still 0. Load and Setting
    ''' recompute it as MyWT * (1000 / MyTimer.Interval) * 60. For example, MyWT = 3 with a 250 ms
    ''' interval gives 3 * 4 * 60 = 720 ticks.
    ''' </summary>
    Private MyWalkTime As Integer = MyWT * 4 * 60            'Common time to walk for each room
    ''' <summary>
    ''' Counted at load as the number of subdirectories under Receivers, then handed to
    ''' MyCom.NomberReceivers when the port opens.
    ''' </summary>
    Private MyNomberReceiver As UInt16 = 0 'Number of Receivers
    ''' <summary>
    ''' Default used when the settings file has no PassWord= value. It is handed to the Login dialog
    ''' as SetPassword.
    ''' </summary>
    Private MyPassword As String = "1234" 'Password
    ''' <summary>
    ''' True only while the LearnButton dialog is open. During that time CheckLog hands unknown
    ''' button codes to the dialog instead of ignoring them.
    ''' </summary>
    Private Learn As Boolean = False        'true if we are in Learn process
    Private WorkFlag As Boolean = False     'True if system is working day time
    ''' <summary>
    ''' Set when the RS-485 port opens and cleared by Died_Procedure. This way the port-problem log
    ''' line, sound and message box appear once per failure rather than on every ComNotOpen.
    ''' </summary>
    Private MyComFlag As Boolean = False    'True if rs485 is connected
    ''' <summary>
    ''' Per-sector queue of rooms waiting for a visit, stored as concatenated 3-character slots.
    ''' Room 7 becomes "FF7" and room 42 becomes "F42". The timer shows the head slot and rotates it
    ''' to the tail each tick.
    ''' </summary>
    Private MyLCD() As String                'Content of display
    ''' <summary>
    ''' Per-sector tick count since the sector's queue became non-empty. 0 means idle, and
    ''' MyTimer_Tick caps the count at MyWalkTime + 10.
    ''' </summary>
    Private TimeCouner() As UInt16                'Content of display
    ''' <summary>
    ''' One digit (0-9) per sector, indexed by sector - 1. It is appended to every "LC1" display
    ''' command as Chr(value + 48), which turns digit 3 into '3'. It is persisted as the SPP= field.
    ''' </summary>
    Private SecPointPosition() As Byte
    ''' <summary>
    ''' One phone entry as reported by the GSM dialer. Each Boolean comes from a '1' or other
    ''' character after the ':' in the dialer's reply.
    ''' </summary>
    Structure OneTel
        Dim TelNumber As String
        Dim Dial_E As Boolean
        Dim SMS_E As Boolean
        Dim SysSMS_E As Boolean
        Dim Rele_E As Boolean
    End Structure
    ''' <summary>
    ''' Declared with bound 10, giving 11 entries (0..10). NewTel fills only entries 0..9, because
    ''' it takes the index from a single leading digit.
    ''' </summary>
    Dim Tel(10) As OneTel

    '----------------------------------------------------------------------------------------------------------------------
    'System Constants

    Private BolnicaPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BolnicaNew")
    ''' <summary>
    ''' EventLog.txt is appended to by AddLog. It receives one tab-separated line per event: time,
    ''' text, colour code and sector.
    ''' </summary>
    Private EventLogFile As String = Path.Combine(BolnicaPath, "EventLog.txt")
    ''' <summary>
    ''' Plain text of comma-terminated Key=value pairs. The parser in Load finds each key with
    ''' InStr, so the order of the pairs does not matter.
    ''' </summary>
    Private SystemSetFile As String = Path.Combine(BolnicaPath, "SystemSet.txt")
    ''' <summary>
    ''' Holds one subdirectory per receiver, named "&lt;receiver&gt;_&lt;group&gt;". Folder names
    ''' are the only store of receiver groups.
    ''' </summary>
    Private ReceiversDir As String = Path.Combine(BolnicaPath, "Receivers")
    ''' <summary>
    ''' Holds one subdirectory per room, named "&lt;2-digit sector&gt;_&lt;room&gt;". Each file in
    ''' it is named "&lt;bed&gt;_&lt;button code&gt;" and its content is the last zone character
    ''' written by CheckLog.
    ''' </summary>
    Private ButtonCodesDir As String = Path.Combine(BolnicaPath, "ButtonCodes")

    ''' <summary>
    ''' Set when the dialer reports entry 9, the last of the TLR0..TLR9 requests. The GSM settings
    ''' menu refuses to open until then, so Tel is not edited half-loaded.
    ''' </summary>
    Private TEL_READ As Boolean = False
    ''' <summary>
    ''' These three fields are staged by the GSM event handlers and by Setting, then applied to
    ''' GSMToolStripTextBox by GSMTextBoxUpdate on the form's thread.
    ''' </summary>
    Private GSMTextBoxColor As Color
    Private GSMTextBoxText As String = ""
    Private GSMTextBoxVisible As Boolean = False
    ''' <summary>
    ''' One-shot flag so that only one "SYS=" SMS is sent per missed-receiver episode. PrepareText
    ''' resets it when it is called with receiver 0.
    ''' </summary>
    Private RcvProblemSent As Boolean = False
    ''' <summary>
    ''' One-shot flag for the RS-485 failure SMS. It is reset each time the port is opened
    ''' successfully.
    ''' </summary>
    Private ComProblemSent As Boolean = False

    '---------------------------------------------------------------------------------
    Private MyGSMCALL As Boolean = True
    ''' <summary>
    ''' Startup order: read or create SystemSet.txt, log the start, size the sector buffers and
    ''' count receivers. If the configuration is incomplete, Setting runs next. Then the menus are
    ''' localised, the room panels are built, the RS-485 and GSM ports are opened and primed, and
    ''' owner drawing is enabled on the event list.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every sector defaults to digit 1. A valid SPP= field below overrides these defaults, and
        ' the default settings file has no SPP= field at all.
        SecPointPosition = New Byte() {1, 1, 1, 1, 1, 1, 1, 1, 1}


        ' Stays hidden, but still receives every raw RS-485 line through NewRS and DoUpdate.
        ListBox2.Visible = False
        '======================================================================================
        'Try to read system file or create it
        If (Directory.Exists(BolnicaPath) = True) Then
            'System file exist
            If (File.Exists(SystemSetFile) = True) Then
                Dim MyFileData As String = ""

                ' The whole file is read once. Each key below is located in it independently.
                MyFileData = My.Computer.FileSystem.ReadAllText(SystemSetFile)
                Try
                    ' InStr returns 1-based positions, while indexing a String with MyFileData(n)
                    ' is 0-based. That is why some keys below subtract 1.
                    Dim pos1, pos2 As Int16
                    Dim i As UInt16
                    ' The value runs from just after "Key=" to the next comma. In "WalkTime=3,
                    ' PassWord=1234,", pos1 = 1 + 9 = 10 and pos2 = 11, so Mid(...,10,1) = "3". If
                    ' there is no comma after the key, pos2 is 0, Mid gets a negative length and
                    ' throws, and the catch sets Tag = 0.
                    pos1 = InStr(1, MyFileData, "WalkTime=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        pos1 = pos1 + Len("WalkTime=")
                        pos2 = InStr(pos1, MyFileData, ",", CompareMethod.Text)
                        ' Implicit string-to-number conversion. A non-numeric walk time throws
                        ' into the catch below.
                        MyWT = Mid(MyFileData, pos1, pos2 - pos1)        'Get WT
                        ' Converts minutes into timer ticks so that MyTimer_Tick can compare
                        ' TimeCouner directly with MyWalkTime.
                        MyWalkTime = MyWT * (1000 / MyTimer.Interval) * 60
                    End If
                    pos1 = InStr(1, MyFileData, "PassWord=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        pos1 = pos1 + Len("PassWord=")
                        pos2 = InStr(pos1, MyFileData, ",", CompareMethod.Text)
                        ' Everything up to the next comma is taken, so a password containing a
                        ' comma cannot be stored.
                        MyPassword = Mid(MyFileData, pos1, pos2 - pos1)     'Get Password
                    End If
                    pos1 = InStr(1, MyFileData, "ComName=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        pos1 = pos1 + Len("ComName=")
                        pos2 = InStr(pos1, MyFileData, ",", CompareMethod.Text)
                        ' The default file writes "ComName=," which yields an empty name. That
                        ' keeps Tag from becoming 1, so Setting is opened further down in Load.
                        MyComName = Mid(MyFileData, pos1, pos2 - pos1)          'Get ComName
                    End If
                    pos1 = InStr(1, MyFileData, "GSMName=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        pos1 = pos1 + Len("GSMName=")
                        pos2 = InStr(pos1, MyFileData, ",", CompareMethod.Text)
                        GSMComName = Mid(MyFileData, pos1, pos2 - pos1)          'Get GSM ComName
                    End If
                    pos1 = InStr(1, MyFileData, "GSMCALL=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        ' The -1 converts the 1-based InStr result into the 0-based index of the
                        ' first character after '='. If "GSMCALL=" starts at position 50, pos1 =
                        ' 50 + 8 - 1 = 57, and MyFileData(57) is the 58th character. Any character
                        ' other than '1' or '0' leaves MyGSMCALL unchanged.
                        pos1 = pos1 + Len("GSMCALL=") - 1
                        If (MyFileData(pos1) = "1") Then MyGSMCALL = True
                        If (MyFileData(pos1) = "0") Then MyGSMCALL = False
                    End If
                    pos1 = InStr(1, MyFileData, "Lang=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        pos1 = pos1 + Len("Lang=")
                        pos2 = InStr(pos1, MyFileData, ",", CompareMethod.Text)
                        MyLang = Mid(MyFileData, pos1, pos2 - pos1)          'Get Lang
                    End If
                    pos1 = InStr(1, MyFileData, "SPP=", CompareMethod.Text)
                    If (pos1 > 0) Then
                        ' pos1 becomes the 0-based index of the first digit, and the loop reads
                        ' nine consecutive characters with Val. The comma test looks only at the
                        ' first position, so "SPP=," keeps all the defaults.
                        pos1 = pos1 + Len("SPP=") - 1
                        For i = 0 To MaxSector - 1
                            If (MyFileData(pos1) <> ",") Then SecPointPosition(i) = Val(MyFileData(pos1 + i))
                        Next
                    End If

                    ' Tag = 1 marks a usable configuration: walk time above 0, non-empty password
                    ' and non-empty RS-485 port name. Otherwise Tag stays unset, and Setting is
                    ' then shown with the language choice.
                    If ((MyWT > 0) And (Len(MyPassword) > 0) And (Len(MyComName) > 0)) Then Tag = 1
                Catch ex As Exception
                    ' Any parse failure leaves Tag at 0, so the settings dialog opens later in
                    ' Load.
                    Tag = 0 'There is problem with data
                End Try
            Else
                ' Writes a default file when the folder exists but the file does not. Tag is not
                ' set here, so Setting follows and fills in the port.
                Dim A As String = "WalkTime=3, PassWord=1234, ComName=, Lang=1, GSMName=, GSMCALL=1," + vbCrLf
                My.Computer.FileSystem.WriteAllText(SystemSetFile, A, False)
                'write default system setting file
            End If
        Else
            Try
                ' First run: create the data folder and default settings. If the disk cannot be
                ' written, the form is disposed and End terminates the process.
                Directory.CreateDirectory(BolnicaPath)
                Dim A As String = "WalkTime=3, PassWord=1234, ComName=, Lang=1, GSMName=, GSMCALL=1," + vbCrLf
                'write default system setting file
                My.Computer.FileSystem.WriteAllText(SystemSetFile, A, False)
            Catch ex As Exception
                MessageBox.Show("Program can't Read/Write to disk!" + ex.ToString)
                Me.Events.Dispose()
                Me.Dispose()
                End
            End Try
        End If
        If (MyLang = 1) Then
            ' Log code 3 is drawn in red by listBox1_DrawItem. Sector 0 marks a system event.
            AddLog(" - Системата Включена ", 3, 0)
        Else
            AddLog(" - System Started     ", 3, 0)
        End If

        ' Bound MaxSector gives indices 0..9, so sector numbers 1..9 index directly. Index 0 is
        ' never written by the timer.
        ReDim MyLCD(MaxSector) 'LCD buffer clear
        ReDim TimeCouner(MaxSector)
        '======================================================================================
        'Try to read Receivers Data
        Try
            Dim rdir = New DirectoryInfo(ReceiversDir)
            If Directory.Exists(ReceiversDir) Then
                ' Each receiver has its own folder, so the count of subdirectories is the receiver
                ' count handed to MyCom.
                MyNomberReceiver = rdir.GetDirectories().Count
            Else
                rdir.Create()
            End If
        Catch ex As Exception
            MessageBox.Show("System Receivers not found" + ex.ToString)
        End Try
        '=======================================================================================
        'Try to read COM setting data
        If (Tag = 0) Then Setting() 'If there is no data we need to define com port

        If (MyLang = 1) Then
            ' Bulgarian menu captions for MyLang = 1. The Else branch below sets the English
            ' captions.
            Me.Text = "Болнична система"
            ToolsToolStripMenuItem.Text = "Инструменти"
            LoginToolStripMenuItem.Text = "Вход"
            LogoffToolStripMenuItem.Text = "Изход"
            VievToolStripMenuItem.Text = "Справки"
            EditButtonToolStripMenuItem.Text = "Стаи и приемници"
            AddRoomToolStripMenuItem.Text = "Добави стая"
            RemoveRoomToolStripMenuItem.Text = "Изтрий стая"
            EditReceiverToolStripMenuItem.Text = "Редактиране групите на приемниците"
            ResetReceiversToolStripMenuItem.Text = "Нулиране адресите на приемниците"
            SystemSetingsToolStripMenuItem.Text = "Системни настройки"
            GSMSettingsToolStripMenuItem.Text = "GSM настройки"
        Else
            Me.Text = "Nurce system"
            ToolsToolStripMenuItem.Text = "Tools"
            LoginToolStripMenuItem.Text = "Login"
            LogoffToolStripMenuItem.Text = "Logout"
            VievToolStripMenuItem.Text = "View events"
            EditButtonToolStripMenuItem.Text = "Rooms & Receivers"
            AddRoomToolStripMenuItem.Text = "Add Room"
            RemoveRoomToolStripMenuItem.Text = "Remove Room"
            EditReceiverToolStripMenuItem.Text = "Edit Receiver's Groups"
            ResetReceiversToolStripMenuItem.Text = "Reset Receivers"
            SystemSetingsToolStripMenuItem.Text = "System Settings"
            GSMSettingsToolStripMenuItem.Text = "GSM Settings"

        End If

        '=======================================================================================
        If ((GSMComName <> "NONE") And (GSMComName <> "НЯМА")) Then
            ' The GSM indicator and menu are shown unless the name is one of the two "none"
            ' labels, English or Bulgarian, that Setting stores when no GSM port is chosen.
            GSMToolStripTextBox.Visible = True
            GSMToolStripTextBox.Text = "GSM OK!"
            GSMSettingsToolStripMenuItem.Visible = True
        Else
            GSMSettingsToolStripMenuItem.Visible = False
            GSMToolStripTextBox.Visible = False
        End If
        ' Builds the room panels and B_R from the ButtonCodes folders before any port traffic can
        ' arrive, because CheckLog depends on B_R.
        Redrow()        'Build form
        '=======================================================================================
        'Open RS485 port for receivers communication
        If (MyCom.MySerialPort.IsOpen = False) Then
            Try
                ' RS-485 runs at 19200 baud. MyTimer is started only after a successful open, so
                ' without the port no sector timing happens at all.
                MyCom.Debug_Enabled = Debug
                MyCom.PortOpen(MyComName, 19200)
                MyComFlag = True
                ' MyCom is given the receiver count and group 0 before traffic starts.
                MyCom.NomberReceivers = MyNomberReceiver 'No receivers connected to port
                MyCom.Group = 0
                MyTimer.Start()
                ComProblemSent = False
            Catch ex As Exception
                ' A failed open offers the settings dialog so that another port can be chosen.
                If (MessageBox.Show("Can't open port " + MyComName) = DialogResult.OK) Then Setting()
            End Try
        End If
        If (MyCom.MySerialPort.IsOpen = True) Then
            ' The same "PY00" / "LC1FFF" pair, addressed to 0,0, is also sent before and after
            ' editing receivers and resets the displays and buzzers to a common state.
            MyCom.PostWrite(0, 0, "PY00")
            MyCom.PostWrite(0, 0, "LC1FFF")
        End If
        My.Computer.Audio.Stop()
        '=======================================================================================
        'Open GSM port for GSM Dialer
        If ((GSMcom.MySerialPort.IsOpen = False) And (GSMComName <> "NONE") And (GSMComName <> "НЯМА")) Then
            Try
                GSMcom.Debug_Enabled = Debug
                ' The GSM dialer is opened at 9600 baud, only when a real port name is configured.
                GSMcom.PortOpen(GSMComName, 9600)
            Catch ex As Exception
                MessageBox.Show("Can't open GSM port ")
                Setting()
            End Try
        Else
        End If
        '=========================================================================================
        'Write GSM settings to the Dialer
        If (GSMcom.MySerialPort.IsOpen = True) Then
            ' Requests phone entries 0 to 9 from the dialer. Each reply comes back through
            ' GSMcom.NewDataReceived into NewTel, and the reply for entry 9 sets TEL_READ.
            GSMToolStripTextBox.BackColor = Color.Lime
            GSMcom.PostWrite("TLR0")
            GSMcom.PostWrite("TLR1")
            GSMcom.PostWrite("TLR2")
            GSMcom.PostWrite("TLR3")
            GSMcom.PostWrite("TLR4")
            GSMcom.PostWrite("TLR5")
            GSMcom.PostWrite("TLR6")
            GSMcom.PostWrite("TLR7")
            GSMcom.PostWrite("TLR8")
            GSMcom.PostWrite("TLR9")
        End If
        '=========================================================================================
        'Enable Listbox to use DrawMode
        ListBox1.DrawMode = DrawMode.OwnerDrawFixed
        Me.Controls.Add(ListBox1) 'Front

    End Sub

    '==========================================================================================================================
    Private Sub NewTel(ByVal GSMData As String) Handles GSMcom.NewDataReceived
        ' Parses dialer replies of the form "<digit>=<number>:<four flag chars>". For
        ' "3=123:1011", x = 3 and ':' is at 1-based 6, so p = 5 and TelNumber = Mid(s,3,3) =
        ' "123". The flags are then read from 0-based indices 6..9, giving Dial on, SMS off,
        ' SysSMS on, Relay on.
        If (IsNumeric(GSMData(0)) = True) Then
            Dim x As UInt16 = Val(GSMData(0))
            ' Entry 9 is the last one requested, so its arrival counts as the whole table having
            ' been read.
            If (x = 9) Then TEL_READ = True

            If (GSMData(1) = "=") Then
                Dim p As Integer
                p = InStr(GSMData, ":", CompareMethod.Text)
                ' After this step p is the 0-based index of ':'. The number therefore spans
                ' 1-based positions 3..p, and the four flag characters sit at p+1..p+4.
                If (p > 1) Then p = p - 1
                With Tel(x)
                    .TelNumber = Mid(GSMData, 3, p - 2)
                    If (GSMData(p + 1) = "1") Then .Dial_E = True Else .Dial_E = False
                    If (GSMData(p + 2) = "1") Then .SMS_E = True Else .SMS_E = False
                    If (GSMData(p + 3) = "1") Then .SysSMS_E = True Else .SysSMS_E = False
                    If (GSMData(p + 4) = "1") Then .Rele_E = True Else .Rele_E = False
                End With
            End If
        End If

    End Sub

    '=========================================================================================================================================
    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick

        '*******************************************************
        '***** This section write a point in the lcd array *****
        '*******************************************************
        Try
            ' Each tick does the following: expire the duplicate-button memory, then for every
            ' sector rotate its queue onto the display, start the alarm on the first tick,
            ' escalate once the walk time is reached, and reset once the queue has emptied.
            If (MemButtCount > 0) Then
                MemButtCount = MemButtCount - 1
                ' Clearing MemButtMsg lets NewMsgReceived accept the same code again.
                If (MemButtCount = 0) Then MemButtMsg = Nothing
            End If
            Dim i As UInt16
            For i = 1 To MaxSector
                Dim NC As UInt16
                ' NC is the queue length in characters, three per waiting room.
                NC = Len(MyLCD(i)) 'Current ns
                '********************************************
                '***** This section print buffered room *****
                '********************************************
                If (NC > 2) Then
                    Dim A1 As String
                    ' A1 is the room at the head of the queue. It is sent to sector i's display
                    ' together with that sector's point digit, e.g. "LC1F42,1".
                    A1 = Mid(MyLCD(i), 1, 3)
                    MyCom.PostWrite(i, 0, "LC1" + A1 + "," + Chr(SecPointPosition(i - 1) + 48))

                    ' With two or more rooms queued, the head slot moves to the tail so that each
                    ' tick shows the next room. "FF7F42" becomes "F42FF7". A single room, NC = 3,
                    ' is left as it is.
                    If (NC > Len("XXX") + 1) Then MyLCD(i) = Mid(MyLCD(i), Len("XXX") + 1, NC) + A1
                    '**********************************************************************************
                    '***** This section outputs a sound when a sector first room is placed in menu ****
                    '**********************************************************************************
                    If (TimeCouner(i) = 0) Then
                        ' First tick of a new alarm: send "PY40" to the sector and start the
                        ' looping ring sound. When MyGSMCALL is set, the dialer is alerted at
                        ' once.
                        MyCom.PostWrite(i, 0, "PY40")
                        My.Computer.Audio.Play(My.Resources.Windows_Ringin, AudioPlayMode.BackgroundLoop)
                        '**********************************************************
                        '***** This section sends calls for each room added *******
                        '**********************************************************
                        If MyGSMCALL = True Then
                            If (GSMcom.MySerialPort.IsOpen = True) Then
                                Dim j As UInt16 = 1
                                Dim MStr As String
                                ' This runs after the rotation. A queue that held "FF7F42" is now
                                ' "F42FF7", so sector 2 yields "AL2:42, 7, " with the F padding
                                ' removed.
                                MStr = String.Format("AL{0}:", i)
                                While (j < NC)
                                    MStr = MStr + Mid(MyLCD(i), j, 3).Replace("F", "") + ", "
                                    j = j + 3

                                End While
                                GSMcom.PostWrite(MStr)
                            End If
                        End If
                    End If
                    '*************************************************************************
                    '***** This section outputs a sound when a Duty time is past      ********
                    '*************************************************************************
                    If (TimeCouner(i) = MyWalkTime) Then
                        ' Reached once per alarm, when the counter hits MyWalkTime. It sends
                        ' "PY10", switches to the emergency sound and logs a red duty-time event
                        ' for the sector.
                        MyCom.PostWrite(i, 0, "PY10")
                        My.Computer.Audio.Play(My.Resources.emergency022, AudioPlayMode.BackgroundLoop)
                        If (MyLang = 1) Then
                            AddLog(" - Просрочие Сектор " + i.ToString + " !", 3, i)
                        Else
                            AddLog(" - Duty Time Sector " + i.ToString + " !", 3, i)
                        End If
                        '********************************************************************
                        '***** This section calls Duty time past messages sent ***************
                        '********************************************************************
                        If MyGSMCALL = False Then
                            ' With MyGSMCALL off, the dialer is alerted only now, when the duty
                            ' time has passed, instead of on the first tick.
                            If (GSMcom.MySerialPort.IsOpen = True) Then
                                Dim j As UInt16 = 1
                                Dim MStr As String
                                MStr = String.Format("AL{0}:", i)
                                While (j < NC)
                                    MStr = MStr + Mid(MyLCD(i), j, 3).Replace("F", "") + ", "
                                    j = j + 3
                                End While
                                GSMcom.PostWrite(MStr)
                            End If
                        End If
                    End If
                    ' The counter stops at MyWalkTime + 10, so the "= 0" and "= MyWalkTime"
                    ' branches fire only once per episode. If MyWalkTime is 0, both fire on the
                    ' same first tick.
                    If (TimeCouner(i) < (MyWalkTime + 10)) Then TimeCouner(i) += 1
                Else
                    If (TimeCouner(i) > 0) Then
                        ' The queue emptied since the last tick: reset the counter, clear the
                        ' buffer and send "PY00". Sound stops only when every sector is idle.
                        ' Index 0 is always 0, so it does not block this.
                        TimeCouner(i) = 0
                        MyLCD(i) = ""
                        MyCom.PostWrite(i, 0, "PY00")
                        If TimeCouner.All(Function(c) c = 0) Then My.Computer.Audio.Stop()
                    End If
                End If
            Next
        Catch ex As Exception
            ' Exceptions are logged with code 0, which is drawn in black.
            AddLog(ex.ToString, 0, 0)
        End Try

    End Sub

    '=========================================================================================================================================
    'Receivers and button handling part
    Private Sub NewMsgReceived(ByVal port As String, ByVal receiver As UInt16) Handles MyCom.NewDataReceived
        'New Message received 
        ButtMsg = MyCom.Part.Code 'Read new button data
        ' Duplicate filter. A code identical to the last accepted one is ignored until
        ' MyTimer_Tick has counted MemButtCount down from 3 to 0.
        If (ButtMsg <> MemButtMsg) Then
            MemButtMsg = ButtMsg
            MemButtCount = 3            'Check for same button
            ' The zone character travels with the code and is written into the matching button
            ' files by CheckLog.
            CheckLog(ButtMsg, MyCom.Part.Zone)
        End If
    End Sub
    Private Sub Com_Died(ByVal sender As String) Handles MyCom.ComNotOpen
        Dim ReInit As New EventHandler(AddressOf Died_Procedure)
        ' Died_Procedure is run through Invoke so that its message box and the settings dialog
        ' execute on the form's thread.
        Invoke(ReInit)
    End Sub
    Private Sub Died_Procedure()
        SystemState = 1
        Index = 1
        ' At most one "SYS=" SMS per failure. ComProblemSent is cleared only when the port
        ' reopens.
        If ((GSMcom.MySerialPort.IsOpen = True) And (ComProblemSent = False)) Then
            GSMcom.PostWrite("SYS=RS-485 Com-port problem!")
            ComProblemSent = True
        End If
        ' MyComFlag limits the log entry, sound and message box to the first ComNotOpen after a
        ' successful open.
        If (MyComFlag = True) Then
            AddLog(" -  Port Problem!      ", 3, 0)
            MyComFlag = False

            My.Computer.Audio.Play(My.Resources.Windows_Print_complete, AudioPlayMode.BackgroundLoop)
            If (MessageBox.Show("COM Port problem") = DialogResult.OK) Then My.Computer.Audio.Stop()
        End If
        Try
            ' Close errors are ignored because the port is already failing. Setting then offers a
            ' port and tries to reopen it.
            MyCom.PortClose()
        Catch ex As Exception

        End Try
        Setting()
    End Sub
    '==========================================================================================================================
    'Check New Button and update Display
    Private Sub CheckLog(ByVal ButtonString As String, ByVal Zone As Char)
        Dim ButtonCondition As Boolean = False
        Dim KE As Boolean = False
        Dim ButtonRoom As New ButtonRooms
        '------------------------------------------------------------------------------------------------
        'Try to get Room nomber from directory button
        Dim ButtDir = New DirectoryInfo(ButtonCodesDir)
        Try
            ' s is the code without its final direction letter. "12345D" gives "12345", so the
            ' wildcard below finds the bed file whichever direction letter it was learned with.
            Dim s As String = Mid(ButtonString, 1, ButtonString.Length - 1)
            ' Searches every room folder for any file name containing s. One code can therefore
            ' match files in several rooms, and each match is handled in turn.
            Dim f = ButtDir.EnumerateFiles("*" + s + "*", SearchOption.AllDirectories)

            If f IsNot Nothing Then
                If f.Count > 0 Then
                    For Each file In f
                        Dim myroom As UInt16 = 0
                        Dim MyDir = file.DirectoryName
                        ' The parent folder name gives the sector and room. "02_15" yields val1 =
                        ' 2, val2 = 15.
                        Dim myMyVal As MyVal = IndexE(MyDir.Substring(MyDir.LastIndexOf(Path.DirectorySeparatorChar) + 1))
                        Try
                            ' The zone character of this press becomes the file content. On later
                            ' reads, a content of exactly "1" shows yellow and anything else shows
                            ' green.
                            My.Computer.FileSystem.WriteAllText(file.FullName, Zone.ToString, False)
                        Catch ex As Exception
                            MessageBox.Show(ex.ToString)
                        End Try
                        ' Linear search of B_R for the folder's sector and room. It stops on a
                        ' match or at the end of the list, so the If below must re-test for a
                        ' match. An empty B_R throws here, and the outer catch handles it.
                        Do
                            ButtonRoom = B_R(myroom)
                            myroom += 1
                        Loop Until (ButtonRoom.Room = myMyVal.val2 And ButtonRoom.Sector = myMyVal.val1 Or myroom >= B_R.Count)
                        If (ButtonRoom.Room = myMyVal.val2 And ButtonRoom.Sector = myMyVal.val1) Then    'Room found
                            ' D is the sector number and indexes MyLCD, so it must be in 1..9.
                            Dim D As UInt16 = myMyVal.val1
                            Dim nd As String = Nothing
                            ' Pads the room number to three characters for the queue. 7 gives
                            ' "FF7", 42 gives "F42" and 123 gives "123". Rooms must stay below
                            ' 1000 to fit the 3-character slots the timer rotates.
                            If (myMyVal.val2 < 10) Then
                                nd = "FF" + myMyVal.val2.ToString
                            ElseIf (myMyVal.val2 < 100) Then
                                nd = "F" + myMyVal.val2.ToString
                            Else
                                nd = myMyVal.val2.ToString
                            End If

                            ' The file name gives the bed number. "3_12345D" yields val1 = 3.
                            Dim DirFile As MyVal = IndexE(file.Name)
                            ' The last character of the received code selects between the "D"
                            ' branch and the restore branch.
                            Dim c As Char = ButtonString(ButtonString.Length - 1) 'D-down, U-up
                            Dim DirS As String = MyDir + Path.DirectorySeparatorChar
                            '- Bed1 --------------------------------------------------------------------
                            If ((DirFile.val1 = 1)) Then
                                ' Bed call: the bed turns red and the room is queued once for its
                                ' sector. The InStr test prevents a second copy when another bed
                                ' in the same room calls.
                                If (c = "D") Then   'Added new name and color of button for occupied room
                                    ButtonRoom.Butt1.BackColor = Color.Red
                                    If InStr(MyLCD(D), nd, CompareMethod.Text) = 0 Then
                                        MyLCD(D) += nd
                                    End If
                                    If (MyLang = 1) Then
                                        AddLog(" - Сектор " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 1 ", 2, ButtonRoom.Sector)
                                    Else
                                        AddLog(" - Sector " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 1 ", 2, ButtonRoom.Sector)
                                    End If
                                Else

                                    Dim State As String = ""
                                    ' Reads the file for the "D" form of this bed's code. If that
                                    ' file does not exist, ReadAllText throws, the error is shown
                                    ' and KE stays False, so the room stays queued.
                                    DirS = DirS + "1_" + s + "D"
                                    Try
                                        State = My.Computer.FileSystem.ReadAllText(DirS)
                                        If ((State.Length > 0) And (State = "1")) Then
                                            ButtonRoom.Butt1.BackColor = Color.Yellow
                                        Else
                                            ButtonRoom.Butt1.BackColor = Color.Green
                                        End If
                                        If (MyLang = 1) Then
                                            AddLog(" - Сек. " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 1 OK ", 1, ButtonRoom.Sector)
                                        Else
                                            AddLog(" - Sec. " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 1 OK ", 1, ButtonRoom.Sector)
                                        End If
                                        ' KE asks the check after the bed branches to unqueue the
                                        ' room if no bed of it is still red.
                                        KE = True
                                    Catch ex As Exception
                                        MessageBox.Show(ex.ToString)
                                    End Try
                                End If

                                '- Bed2 --------------------------------------------------------------------
                            ElseIf ((DirFile.val1 = 2)) Then    'Valid Button Press
                                If (c = "D") Then ' Down Added new color of button for occupied room
                                    ButtonRoom.Butt2.BackColor = Color.Red
                                    If InStr(MyLCD(D), nd, CompareMethod.Text) = 0 Then
                                        MyLCD(D) += nd
                                    End If
                                    If (MyLang = 1) Then
                                        AddLog(" - Сектор " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 2 ", 2, ButtonRoom.Sector)
                                    Else
                                        AddLog(" - Sector " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 2 ", 2, ButtonRoom.Sector)
                                    End If
                                Else
                                    Dim State As String = ""
                                    DirS = DirS + "2_" + s + "D"
                                    Try
                                        State = My.Computer.FileSystem.ReadAllText(DirS)
                                        If ((State.Length > 0) And (State = "1")) Then
                                            ButtonRoom.Butt2.BackColor = Color.Yellow
                                        Else
                                            ButtonRoom.Butt2.BackColor = Color.Green
                                        End If
                                        If (MyLang = 1) Then
                                            AddLog(" - Сек. " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 2 OK ", 1, ButtonRoom.Sector)
                                        Else
                                            AddLog(" - Sec. " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 2 OK ", 1, ButtonRoom.Sector)
                                        End If
                                        KE = True

                                    Catch ex As Exception
                                        MessageBox.Show(ex.ToString)
                                    End Try

                                End If

                                '- Bed3 --------------------------------------------------------------------
                            ElseIf ((DirFile.val1 = 3)) Then 'Valid Button Press
                                ' Bed 3 call: same as bed 1, with Butt3.
                                If (c = "D") Then 'Added new color of button for occupied room
                                    ButtonRoom.Butt3.BackColor = Color.Red
                                    If InStr(MyLCD(D), nd, CompareMethod.Text) = 0 Then
                                        MyLCD(D) += nd
                                    End If
                                    If (MyLang = 1) Then
                                        AddLog(" - Сектор " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 3 ", 2, ButtonRoom.Sector)
                                    Else
                                        AddLog(" - Sector " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 3 ", 2, ButtonRoom.Sector)
                                    End If
                                Else
                                    Dim State As String = ""
                                    DirS = DirS + "3_" + s + "D"
                                    Try
                                        State = My.Computer.FileSystem.ReadAllText(DirS)
                                        If ((State.Length > 0) And (State = "1")) Then
                                            ButtonRoom.Butt3.BackColor = Color.Yellow
                                        Else
                                            ButtonRoom.Butt3.BackColor = Color.Green
                                        End If
                                        If (MyLang = 1) Then
                                            AddLog(" - Сек. " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 3 OK ", 1, ButtonRoom.Sector)
                                        Else
                                            AddLog(" - Sec. " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 3 OK ", 1, ButtonRoom.Sector)
                                        End If
                                        KE = True
                                    Catch ex As Exception
                                        MessageBox.Show(ex.ToString)
                                    End Try

                                End If
                                '- Bed4 --------------------------------------------------------------------
                            ElseIf ((DirFile.val1 = 4)) Then 'Valid Button Press
                                ' Bed 4 call: same as bed 1, with Butt4.
                                If (c = "D") Then 'Added new color of button for occupied room
                                    ButtonRoom.Butt4.BackColor = Color.Red
                                    If InStr(MyLCD(D), nd, CompareMethod.Text) = 0 Then
                                        MyLCD(D) += nd
                                    End If
                                    If (MyLang = 1) Then
                                        AddLog(" - Сектор " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 4 ", 2, ButtonRoom.Sector)
                                    Else
                                        AddLog(" - Sector " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 4 ", 2, ButtonRoom.Sector)
                                    End If
                                Else
                                    Dim State As String = ""
                                    DirS = DirS + "4_" + s + "D"
                                    Try
                                        State = My.Computer.FileSystem.ReadAllText(DirS)
                                        If ((State.Length > 0) And (State = "1")) Then
                                            ButtonRoom.Butt4.BackColor = Color.Yellow
                                        Else
                                            ButtonRoom.Butt4.BackColor = Color.Green
                                        End If
                                        If (MyLang = 1) Then
                                            AddLog(" - Сек. " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 4 OK ", 1, ButtonRoom.Sector)
                                        Else
                                            AddLog(" - Sec. " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 4 OK ", 1, ButtonRoom.Sector)
                                        End If
                                        KE = True
                                    Catch ex As Exception
                                        MessageBox.Show(ex.ToString)
                                    End Try
                                End If
                                '- Bed5 --------------------------------------------------------------------
                            ElseIf ((DirFile.val1 = 5)) Then 'Valid Button Press
                                ' Bed 5 call: same as bed 1, with Butt5.
                                If (c = "D") Then 'Added new color of button for occupied room
                                    ButtonRoom.Butt5.BackColor = Color.Red
                                    If InStr(MyLCD(D), nd, CompareMethod.Text) = 0 Then
                                        MyLCD(D) += nd
                                    End If
                                    If (MyLang = 1) Then
                                        AddLog(" - Сектор " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 5 ", 2, ButtonRoom.Sector)
                                    Else
                                        AddLog(" - Sector " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 5 ", 2, ButtonRoom.Sector)
                                    End If

                                Else
                                    Dim State As String = ""
                                    DirS = DirS + "5_" + s + "D"

                                    Try
                                        State = My.Computer.FileSystem.ReadAllText(DirS)
                                        If ((State.Length > 0) And (State = "1")) Then
                                            ButtonRoom.Butt5.BackColor = Color.Yellow
                                        Else
                                            ButtonRoom.Butt5.BackColor = Color.Green
                                        End If
                                        If (MyLang = 1) Then
                                            AddLog(" - Сек. " + ButtonRoom.Sector.ToString + " Стая " + ButtonRoom.Room.ToString + " Легло 5 OK ", 1, ButtonRoom.Sector)
                                        Else
                                            AddLog(" - Sec. " + ButtonRoom.Sector.ToString + " Room " + ButtonRoom.Room.ToString + " Bed 5 OK ", 1, ButtonRoom.Sector)
                                        End If
                                        KE = True
                                    Catch ex As Exception
                                        MessageBox.Show(ex.ToString)
                                    End Try
                                End If
                                '- Room-end --------------------------------------------------------------------
                            ElseIf ((DirFile.val1 = 6)) Then 'Valid Button Press
                                Dim DirInf As New DirectoryInfo(MyDir)
                                Dim finf() As FileInfo = DirInf.GetFiles
                                Dim State As String
                                Dim fi As FileInfo
                                ' A file is assigned to a bed when its name contains "<n>_", the
                                ' same test Redrow uses to colour the panels.
                                For Each fi In finf
                                    State = ""
                                    '--------------------------------------------
                                    '----- Display room end button ----------
                                    '--------------------------------------------

                                    If (InStr(fi.Name, "1_", CompareMethod.Text) > 0) Then
                                        Try
                                            State = My.Computer.FileSystem.ReadAllText(fi.FullName)
                                            If ((State.Length > 0) And (State = "1")) Then
                                                ButtonRoom.Butt1.BackColor = Color.Yellow
                                            Else
                                                ButtonRoom.Butt1.BackColor = Color.Green
                                            End If
                                        Catch ex As Exception
                                            MessageBox.Show(ex.ToString)
                                        End Try
                                    End If

                                    If (InStr(fi.Name, "2_", CompareMethod.Text) > 0) Then
                                        Try
                                            State = My.Computer.FileSystem.ReadAllText(fi.FullName)

                                            If ((State.Length > 0) And (State = "1")) Then
                                                ButtonRoom.Butt2.BackColor = Color.Yellow
                                            Else
                                                ButtonRoom.Butt2.BackColor = Color.Green
                                            End If
                                        Catch ex As Exception
                                            MessageBox.Show(ex.ToString)
                                        End Try
                                    End If

                                    If (InStr(fi.Name, "3_", CompareMethod.Text) > 0) Then
                                        Try
                                            State = My.Computer.FileSystem.ReadAllText(fi.FullName)
                                            If ((State.Length > 0) And (State = "1")) Then
                                                ButtonRoom.Butt3.BackColor = Color.Yellow
                                            Else
                                                ButtonRoom.Butt3.BackColor = Color.Green
                                            End If

                                        Catch ex As Exception
                                            MessageBox.Show(ex.ToString)
                                        End Try

                                    End If

                                    If (InStr(fi.Name, "4_", CompareMethod.Text) > 0) Then
                                        Try
                                            State = My.Computer.FileSystem.ReadAllText(fi.FullName)

                                            If ((State.Length > 0) And (State = "1")) Then
                                                ButtonRoom.Butt4.BackColor = Color.Yellow
                                            Else
                                                ButtonRoom.Butt4.BackColor = Color.Green
                                            End If

                                        Catch ex As Exception
                                            MessageBox.Show(ex.ToString)
                                        End Try
                                    End If

                                    If (InStr(fi.Name, "5_", CompareMethod.Text) > 0) Then
                                        Try
                                            State = My.Computer.FileSystem.ReadAllText(fi.FullName)
                                            If ((State.Length > 0) And (State = "1")) Then
                                                ButtonRoom.Butt5.BackColor = Color.Yellow
                                            Else
                                                ButtonRoom.Butt5.BackColor = Color.Green
                                            End If

                                        Catch ex As Exception
                                            MessageBox.Show(ex.ToString)
                                        End Try
                                    End If

                                    If (InStr(fi.Name, "6_", CompareMethod.Text) > 0) Then
                                        Try
                                            State = My.Computer.FileSystem.ReadAllText(fi.FullName)
                                            If ((State.Length > 0) And (State = "1")) Then
                                                ButtonRoom.Butt6.BackColor = Color.Yellow
                                            Else
                                                ButtonRoom.Butt6.BackColor = Color.Green
                                            End If

                                        Catch ex As Exception
                                            MessageBox.Show(ex.ToString)
                                        End Try

                                    End If
                                Next
                                ' KE is cleared so the red-bed check is skipped. ButtonCondition
                                ' forces the room out of the queue whatever colour the beds had.
                                KE = False
                                ButtonCondition = True
                                If (MyLang = 1) Then
                                    AddLog(" - Сектор " + ButtonRoom.Sector.ToString + " Стая" + ButtonRoom.Room.ToString + " посетена", 1, ButtonRoom.Sector)
                                Else
                                    AddLog(" - Sector " + ButtonRoom.Sector.ToString + " Room" + ButtonRoom.Room.ToString + " visited", 1, ButtonRoom.Sector)
                                End If
                                ' While bed 6 is being learned on an empty slot, an
                                ' already-registered room-end code is captured as well. This lets
                                ' one code end several rooms. The flag is cleared so that only the
                                ' first such press is taken.
                                If ((LearnResetButton) And (Learn = True)) Then 'Add button to the room for learning new buttons
                                    LearnResetButton = False
                                    NewButtonCode = ButtonString
                                    MyLearnButton.OutString = NewButtonCode
                                End If

                            End If
                            ' A bed release unqueues the room only when none of beds 1 to 5 is
                            ' still red.
                            If (KE = True) Then
                                If ((ButtonRoom.Butt1.BackColor <> Color.Red) And (ButtonRoom.Butt2.BackColor <> Color.Red) And (ButtonRoom.Butt3.BackColor <> Color.Red) And (ButtonRoom.Butt4.BackColor <> Color.Red) And (ButtonRoom.Butt5.BackColor <> Color.Red)) Then
                                    ButtonCondition = True
                                End If
                            End If
                            If (ButtonCondition = True) Then
                                If (InStr(MyLCD(D), nd, CompareMethod.Text) > 0) Then
                                    ' Replace removes every occurrence of the room's slot. When
                                    ' the sector queue becomes empty, its display is reset
                                    ' immediately, and the next tick sends "PY00" and zeroes the
                                    ' counter.
                                    MyLCD(D) = MyLCD(D).Replace(nd, Nothing)
                                    If Len(MyLCD(D)) = 0 Then
                                        'update led color
                                        MyCom.PostWrite(D, 0, "LC1FFF," + Chr(SecPointPosition(D - 1) + 48))
                                    End If
                                End If
                            End If

                        End If

                    Next
                Else

                    ' An unknown code is used only while learning. It is shown in the open
                    ' LearnButton dialog and kept for LearnButton to write.
                    If (Learn = True) Then 'Add button to the room for learning new buttons
                        NewButtonCode = ButtonString
                        MyLearnButton.OutString = NewButtonCode
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Data Problem!")
        End Try

    End Sub

    '=========================================================================================================================================
    Public Sub AddLog(ByVal Content As String, ByVal Code As UInt16, ByVal ESector As UInt16)
        ' The timestamp is in "dd,MM,yy,HH,mm" form, and the same text starts both the file line
        ' and the list entry.
        Dim myT As String = Format(Now, "dd,MM,yy,HH,mm")


        Try
            ' File line layout: time, text, colour code and sector, separated by tabs. The viewer
            ' form is given BolnicaPath to find this file.
            Dim MyString As String = myT + vbTab + Content + vbTab + Code.ToString + vbTab + ESector.ToString + vbCrLf
            My.Computer.FileSystem.WriteAllText(EventLogFile, MyString, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Log Problem")
        End Try

        ' The code is appended to the list text after "          |" so that listBox1_DrawItem can
        ' recover it. Invoke is synchronous, so AddItem has used these two fields before AddLog
        ' returns.
        LBContent = myT + Content
        LBCode = Code
        Dim ListUpdate As New EventHandler(AddressOf AddItem)
        Invoke(ListUpdate)
    End Sub
    '=========================================================================================================================================
    Private Sub listBox1_DrawItem(ByVal sender As Object,
    ByVal e As System.Windows.Forms.DrawItemEventArgs) _
    Handles ListBox1.DrawItem

        ListBox1.DrawMode = DrawMode.OwnerDrawFixed

        e.DrawBackground()
        Dim br As System.Drawing.Brush = System.Drawing.Brushes.Black

        ' Reversing the item puts the code digit first, and Val stops at the '|'. "...|2" becomes
        ' "2|..." and then 2. Code 1 is drawn blue, 2 orange, 3 red and anything else black.
        Select Case Val(StrReverse(CStr(ListBox1.Items(e.Index))))
            Case 1
                br = System.Drawing.Brushes.Blue
            Case 2
                br = System.Drawing.Brushes.Orange
            Case 3
                br = System.Drawing.Brushes.Red
        End Select

        e.Graphics.DrawString(CStr(ListBox1.Items(e.Index)), e.Font, br,
                              New System.Drawing.RectangleF(e.Bounds.X, e.Bounds.Y,
                              e.Bounds.Width, e.Bounds.Height))

        e.DrawFocusRectangle()

    End Sub
    '=========================================================================================================================================
    Private Sub LoginToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoginToolStripMenuItem.Click
        ' The stored password is handed to the Login dialog. Only an OK result unlocks the menus.
        Dim MyLogin As New Login

        MyLogin.SetPassword = MyPassword
        If MyLang = 1 Then
            MyLogin.Text = "Вход"
            MyLogin.Label1.Text = "Въведете парола:"
        Else
            MyLogin.Text = "Login"
            MyLogin.Label1.Text = "Enter Password:"
        End If
        If (MyLogin.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            VievToolStripMenuItem.Enabled = True        'Add Edit menu
            EditButtonToolStripMenuItem.Enabled = True
            SystemSetingsToolStripMenuItem.Enabled = True
            GSMSettingsToolStripMenuItem.Enabled = True
            If (MyLang = 1) Then
                Label1.Text = "Не забравяйте да излезете!"
            Else
                Label1.Text = "Don't forget to logout!"
            End If
            ' Login also lets MyCom accept new receivers. Logoff clears this flag again.
            MyCom.ADD_RCV_ENABLE = True
        End If

    End Sub

    Private Sub LogoffToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogoffToolStripMenuItem.Click
        VievToolStripMenuItem.Enabled = False
        EditButtonToolStripMenuItem.Enabled = False
        SystemSetingsToolStripMenuItem.Enabled = False
        GSMSettingsToolStripMenuItem.Enabled = False
        Label1.Text = ""
        MyCom.ADD_RCV_ENABLE = False
    End Sub

    ''' <summary>
    ''' Opens the event viewer with the data folder and a sector filter list. The list holds "All"
    ''' and each distinct sector number taken from the room folder names.
    ''' </summary>
    Private Sub VievToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VievToolStripMenuItem.Click
        Dim ev As New VievEventLog
        If (MyLang = 1) Then ev.ComboBox2.Items.Add("Всички") Else ev.ComboBox2.Items.Add("All") 'add All in the rooms

        ev.LogPath = BolnicaPath
        Dim myT As MyVal
        Try
            Dim ButtDir As New DirectoryInfo(ButtonCodesDir)
            Dim ButtSector() As DirectoryInfo = ButtDir.GetDirectories
            For Each sectDir In ButtSector
                myT = IndexE(sectDir.Name)
                ' Folders "02_15" and "02_16" both yield sector 2, so Contains keeps the list free
                ' of duplicates.
                If (ev.ComboBox2.Items.Contains(myT.val1) = False) Then ev.ComboBox2.Items.Add(myT.val1) 'Add Current sector+ No dublication
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Data Problem")
        End Try

        ev.Show()
    End Sub


    ''' <summary>
    ''' Walks every receiver folder "&lt;receiver&gt;_&lt;group&gt;". For each one it makes the
    ''' receiver show its number and sound, lets the user choose a group, and stores the group in
    ''' the folder name. It then writes the group to the receiver and restores its display.
    ''' </summary>
    Private Sub EditReceiverToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditReceiverToolStripMenuItem.Click
        Dim MyAddRcv As New AddRcvForm

        MyCom.PostWrite(0, 0, "PY00")
        MyCom.PostWrite(0, 0, "LC1FFF")
        Try
            Dim RcvDir = New DirectoryInfo(ReceiversDir)
            Dim SectorRcv() As DirectoryInfo = RcvDir.GetDirectories
            For Each s In SectorRcv
                Dim A As MyVal = IndexE(s.Name)
                Dim RcvRoom, RcvGroup As UInt16
                Dim RcvX As String
                RcvRoom = A.val1
                RcvGroup = A.val2
                MyAddRcv.RcvNomber = RcvRoom
                MyAddRcv.MyGroup = RcvGroup
                ' The receiver is addressed by number, with sector 0. "LC1" followed by the
                ' receiver number makes it identifiable on site while its dialog is open.
                MyCom.PostWrite(0, RcvRoom, "LC1" + RcvRoom.ToString)
                MyCom.PostWrite(0, RcvRoom, "PY40")
                If (MyAddRcv.ShowDialog = DialogResult.OK) Then
                    Try
                        ' The group is stored only in the folder name, so the folder is deleted
                        ' and recreated under the new name.
                        s.Delete(True)
                        RcvGroup = MyAddRcv.MyGroup
                        Directory.CreateDirectory(ReceiversDir + Path.DirectorySeparatorChar + RcvRoom.ToString + "_" + RcvGroup.ToString)
                    Catch ex As Exception
                        MessageBox.Show("Receivers Data Error!" + ex.ToString)
                    End Try

                End If

                '------------------------------Change group-------------------------------------
                RcvX = String.Format("WR3E{0,2:X2}", RcvGroup)
                MyCom.PostWrite(0, RcvRoom, RcvX)
                MyCom.PostWrite(0, RcvRoom, "PY00")
                RcvX = String.Format("WRFE{0,2:X2}", RcvGroup)
                MyCom.PostWrite(0, RcvRoom, RcvX)
                ' Group 0 is skipped. Other groups index SecPointPosition by group - 1, so the
                ' group must be 1..9.
                If (RcvGroup > 0) Then MyCom.PostWrite(RcvGroup, RcvRoom, "LC1FFF," + Chr(SecPointPosition(RcvGroup - 1) + 48))
                '-------------------------------------------------------------------------------
            Next

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Data Problem")
        End Try
        MyCom.PostWrite(0, 0, "PY00")
        MyCom.PostWrite(0, 0, "LC1FFF")
    End Sub
    'Receiver add
    Private Sub AddReceiver(ByVal NRcv As UInt16) Handles MyCom.NewRcvAdded
        ' Raised by MyCom when a new receiver number is assigned. The receiver is recorded in
        ' group 0, and its number is sent back to it as two hex digits: receiver 12 gives "LC10C".
        Try
            Directory.CreateDirectory(ReceiversDir + Path.DirectorySeparatorChar + NRcv.ToString + "_0")
            Dim db As String = String.Format("LC1{0,2:X2}", NRcv)
            MyCom.PostWrite(0, NRcv, db)
        Catch ex As Exception
            Dim GetText As New EventHandler(AddressOf DataProblem)
            ' The error message goes through Invoke so that it is shown on the form's thread.
            Invoke(GetText)
        End Try
    End Sub
    Private Sub DataProblem()
        MessageBox.Show("Data Problem!")
    End Sub
    '================================================================================================================================
    Private Sub ResetReceiversToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetReceiversToolStripMenuItem.Click
        ' Deletes every receiver folder and leaves only "1_0", then sends "SS0" broadcast to
        ' address 0,0.
        Try
            Dim RcvDir = New DirectoryInfo(ReceiversDir)
            Dim sectorrcv() As DirectoryInfo = RcvDir.GetDirectories
            For Each s In sectorrcv
                s.Delete(True)
            Next
            Directory.CreateDirectory(ReceiversDir + Path.DirectorySeparatorChar + "1_0")
            MyCom.PostWrite(0, 0, "SS0")
        Catch ex As Exception
            MessageBox.Show("Data Problem" + ex.ToString)
        End Try

    End Sub

    '================================================================================================================================
    Private Sub AddRoomToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddRoomToolStripMenuItem.Click
        ' Adds a room folder after checking B_R for an existing sector and room pair. Redrow then
        ' rebuilds the panels to include it.
        Dim AR As New AddRoom

        AR.TextBox2.Enabled = True

        If (AR.ShowDialog = DialogResult.OK) Then
            For Each myroom In B_R
                If (AR.GetRoom = myroom.Room And AR.GetSector = myroom.Sector) Then
                    If (MyLang = 1) Then
                        MessageBox.Show("Стая Сектор " + AR.GetSector.ToString + " номер " + AR.GetRoom.ToString + " вече съществува!")
                    Else
                        MessageBox.Show("Room Sector " + AR.GetSector.ToString + " Nomber" + AR.GetRoom.ToString + " already exist!")
                    End If
                    Return
                End If
            Next
            Try
                Dim NS As String
                ' The sector is zero-padded to two digits, e.g. "02_15". LearnButton and
                ' RemoveRoom rebuild folder names the same way.
                If (AR.GetSector < 10) Then NS = "0" + AR.GetSector.ToString Else NS = AR.GetSector.ToString
                Directory.CreateDirectory(ButtonCodesDir + Path.DirectorySeparatorChar + NS + "_" + AR.GetRoom.ToString)
                Redrow()
            Catch ex As Exception
                MessageBox.Show("DataBase problem " + ex.ToString)
            End Try
        End If
    End Sub
    Private Sub RemoveRoomToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveRoomToolStripMenuItem.Click
        Dim RR As New RemoveRoom
        Dim myrooms As List(Of String)
        Try
            ' The combo box is filled from the folder names, not from B_R, so folders that failed
            ' to draw can still be removed.
            myrooms = New List(Of String)(System.IO.Directory.EnumerateDirectories(ButtonCodesDir))
            Dim Room As String
            For Each Room In myrooms
                Dim a = IndexE(Room.Substring(Room.LastIndexOf(Path.DirectorySeparatorChar) + 1))
                If (MyLang = 1) Then
                    RR.ComboBox1.Items.Add("Сектор " + a.val1.ToString + ",Стая " + a.val2.ToString)
                Else
                    RR.ComboBox1.Items.Add("Sector " + a.val1.ToString + ",Room " + a.val2.ToString)
                End If

            Next
            If (RR.ShowDialog = DialogResult.OK) Then
                Dim MyString As String = RR.ComboBox1.SelectedItem
                Try
                    ' The selected text contains no "\", so LastIndexOf returns -1 and the whole
                    ' text is parsed. "Sector 2,Room 15" yields sector 2 and room 15, which become
                    ' folder "02_15".
                    Dim DN = IndexE(MyString.Substring(MyString.LastIndexOf("\") + 1))
                    Dim NS As String
                    If (DN.val1 < 10) Then NS = "0" + DN.val1.ToString Else NS = DN.val1.ToString

                    Dim MD = New DirectoryInfo(ButtonCodesDir + Path.DirectorySeparatorChar + NS + "_" + DN.val2.ToString)
                    If (MD.Exists = True) Then
                        ' Recursive delete: the room's learned button files go with the room.
                        MD.Delete(True)
                        Redrow()
                    End If
                Catch ex As Exception
                    MessageBox.Show("Data Problem." + ex.ToString)
                End Try
            End If

        Catch ex As Exception
            MessageBox.Show("DataBase Problem" + ex.ToString)
        End Try

    End Sub

    ' Others
    '================================================================================================================================
    Private Sub SystemSetingsToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SystemSetingsToolStripMenuItem.Click
        Setting()

    End Sub
    '=================================================================================================================================
    Private Sub MyGSMDied() Handles GSMcom.ComNotOpen
        GSMTextBoxColor = Color.Red
        GSMTextBoxText = "GSM COM PROBLEM!"
        GSMTextBoxVisible = True
        Dim ReDraw As New EventHandler(AddressOf GSMTextBoxUpdate)
        Invoke(ReDraw)
    End Sub
    ''' <summary>
    ''' Stages the SIM status for the indicator: red on a SIM problem, lime "GSM OK!" otherwise.
    ''' Both cases go through Invoke.
    ''' </summary>
    Private Sub MyGSMNOSIM(ByVal NOSIM As Boolean) Handles GSMcom.NoSIM
        If NOSIM = True Then
            GSMTextBoxColor = Color.Red
            GSMTextBoxText = "GSM SIM PROBLEM!"
            GSMTextBoxVisible = True
            Dim ReDraw As New EventHandler(AddressOf GSMTextBoxUpdate)
            Invoke(ReDraw)
        Else
            GSMTextBoxColor = Color.Lime
            GSMTextBoxText = "GSM OK!"
            GSMTextBoxVisible = True
            Dim ReDraw As New EventHandler(AddressOf GSMTextBoxUpdate)
            Invoke(ReDraw)

        End If
    End Sub

    ''' <summary>
    ''' Edits one dialer entry. The dialog's Sector selects the Tel index, and a command is sent
    ''' only when one of its five values actually changed.
    ''' </summary>
    Private Sub GSMSettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GSMSettingsToolStripMenuItem.Click
        MyGSMSettings.Lang = MyLang
        If (TEL_READ = True) Then
            If (MyGSMSettings.ShowDialog() = DialogResult.OK) Then
                Dim i As UInt16 = MyGSMSettings.Sector
                If ((Tel(i).TelNumber <> MyGSMSettings.TelString) Or (Tel(i).Dial_E <> MyGSMSettings.DialE) Or (Tel(i).SMS_E <> MyGSMSettings.SMS_E) Or (Tel(i).SysSMS_E <> MyGSMSettings.SysSMS_E) Or (Tel(i).Rele_E <> MyGSMSettings.Rele_E)) Then
                    Tel(i).TelNumber = MyGSMSettings.TelString
                    Tel(i).Dial_E = MyGSMSettings.DialE
                    Tel(i).SMS_E = MyGSMSettings.SMS_E
                    Tel(i).SysSMS_E = MyGSMSettings.SysSMS_E
                    Tel(i).Rele_E = MyGSMSettings.Rele_E
                    ' Builds "TLW<index>=<number>:" followed by the four flags. This is the layout
                    ' NewTel parses from the dialer's replies.
                    Dim X As String = String.Format("TLW{0}=" + Tel(i).TelNumber + ":{1}{2}{3}{4}", i, -Val(Tel(i).Dial_E), -Val(Tel(i).SMS_E), -Val(Tel(i).SysSMS_E), -Val(Tel(i).Rele_E))
                    If (GSMcom.MySerialPort.IsOpen = True) Then GSMcom.PostWrite(X)
                End If
            End If
        Else
            If MyLang = 1 Then
                MessageBox.Show("Изчакайте да се заредят телефоните от GSM дайлера")
            Else
                MessageBox.Show("Wait to read tel numbers from GSM dialer")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Answers the settings dialog's request for one entry by copying the stored number and flags
    ''' into it.
    ''' </summary>
    Private Sub GetTel(ByVal Sector As UInt16) Handles MyGSMSettings.GetTel
        With MyGSMSettings
            If (Tel(Sector).Dial_E = True) Then .DialE = True Else .DialE = False
            If (Tel(Sector).SMS_E = True) Then .SMS_E = True Else .SMS_E = False
            If (Tel(Sector).SysSMS_E = True) Then .SysSMS_E = True Else .SysSMS_E = False
            If (Tel(Sector).Rele_E = True) Then .Rele_E = True Else .Rele_E = False
            .TelString = Tel(Sector).TelNumber
        End With
    End Sub
    '=============================================================================================================================
    'Get int number from string then get number from after string part
    Function IndexE(ByRef myString As String) As MyVal
        Dim starting As UInt16
        Dim mychar As Char
        Dim idx As New MyVal

        idx.val1 = 0
        idx.val2 = 0
        starting = 0
        'first get sector index
        While starting < myString.Length AndAlso (Not IsNumeric(myString(starting)))
            starting = starting + 1
        End While
        While starting < myString.Length AndAlso (IsNumeric(myString(starting)))
            mychar = myString(starting)
            starting = starting + 1
            ' Builds the number digit by digit. For "15", 0*10+1 = 1, then 1*10+5 = 15.
            idx.val1 = idx.val1 * 10 + (Asc(mychar) - Asc("0"))
        End While
        'after that get room
        While starting < myString.Length AndAlso (Not IsNumeric(myString(starting)))
            starting = starting + 1
        End While
        While starting < myString.Length AndAlso (IsNumeric(myString(starting)))
            mychar = myString(starting)
            starting = starting + 1
            idx.val2 = idx.val2 * 10 + (Asc(mychar) - Asc("0"))
        End While

        Return idx
    End Function
    '======================================================================================================================
    'Here we are defining new button and process learning
    Private Sub LearnButton(ByVal SectorSender As UInt16, ByVal RoomSender As UInt16, ByVal ButtonSender As UInt16)
        Dim NS As String

        If (EditButtonToolStripMenuItem.Enabled = True) Then
            MyLearnButton = New LearnButton()  ' Data form
            Learn = True
            MyLearnButton.Tag = "Button"
            MyLearnButton.Label2.Text = ""           'Clear previous string
            If (MyLang = 1) Then
                MyLearnButton.Text = "Сектор: " + SectorSender.ToString + ",Стая: " + RoomSender.ToString
                MyLearnButton.Label1.Text = "Бутон " + ButtonSender.ToString
            Else
                MyLearnButton.Text = "Sector: " + SectorSender.ToString + ",Room: " + RoomSender.ToString
                MyLearnButton.Label1.Text = "Button " + ButtonSender.ToString
            End If
            MyLearnButton.ComboBox1.Items.Clear()
            MyLearnButton.ComboBox1.Text = ""
            ' Silver means the button kept the colour Room_N gives it, i.e. Redrow found no file
            ' for that bed. Empty beds therefore offer Add, and learned beds offer Remove or
            ' Replace.
            If GetButton(SectorSender, RoomSender, ButtonSender).BackColor = Color.Silver Then
                If (MyLang = 1) Then
                    MyLearnButton.ComboBox1.Items.Add("Добави бутон")
                    MyLearnButton.ComboBox1.Text = "Добави бутон"
                Else
                    MyLearnButton.ComboBox1.Items.Add("Add Button")
                    MyLearnButton.ComboBox1.Text = "Add Button"
                End If

                ' Arms CheckLog to capture a code that is already another room's end button, so
                ' one end button can serve several rooms.
                If (ButtonSender = 6) Then LearnResetButton = True
            Else
                If (MyLang = 1) Then
                    MyLearnButton.ComboBox1.Items.Add("Изтрий")
                    MyLearnButton.ComboBox1.Items.Add("Смени")
                Else
                    MyLearnButton.ComboBox1.Items.Add("Remove")
                    MyLearnButton.ComboBox1.Items.Add("Replace")
                End If

            End If
            MyLearnButton.TextBox1.Text = ""

            If (MyLang = 0) Then MyLearnButton.Button1.Text = "Write" Else MyLearnButton.Button1.Text = "Запиши"
            MyLearnButton.Button1.Enabled = False

            If (SectorSender < 10) Then NS = "0" + SectorSender.ToString Else NS = SectorSender.ToString
            Try
                Dim ButtDir = New DirectoryInfo(ButtonCodesDir + Path.DirectorySeparatorChar + NS + "_" + RoomSender.ToString)
                ' EnumerateFiles is lazy. The file list is built when it is first enumerated,
                ' after the dialog closes, so it reflects the folder at that moment.
                Dim f = ButtDir.EnumerateFiles(ButtonSender.ToString + "_*", SearchOption.TopDirectoryOnly)

                If (MyLearnButton.ShowDialog = DialogResult.OK) Then

                    If f IsNot Nothing Then
                        If f.Count > 0 Then
                            For Each file In f
                                Dim fd As DoDelete = AddressOf FileDelete
                                Invoke(fd, file.FullName)
                            Next
                        End If
                    End If
                    ' add new code to exist room dir

                    If (Not ((MyLearnButton.ComboBox1.SelectedItem = "Remove") Or (MyLearnButton.ComboBox1.SelectedItem = "Изтрий")) And (NewButtonCode <> "")) Then
                        ' The file name carries the full code including its direction letter, and
                        ' a single space is the initial content.
                        File.WriteAllText(ButtonCodesDir + Path.DirectorySeparatorChar + NS + "_" + RoomSender.ToString + Path.DirectorySeparatorChar + ButtonSender.ToString + "_" + NewButtonCode, " ")
                        NewButtonCode = ""
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show("DataBase Problem" + ex.ToString)
            End Try
            ' The panels are redrawn so the bed's new colour appears, and Learn is cleared so that
            ' later unknown codes are ignored again.
            Redrow()
            Learn = False
        End If

    End Sub
    Private Sub FileDelete(ByVal myFile As String)
        Try
            My.Computer.FileSystem.DeleteFile(myFile)
        Catch ex As Exception
            MessageBox.Show("Wait a while and try again!")
        End Try
    End Sub
    Public Delegate Sub DoDelete(ByVal myFile As String)
    '======================================================================================================================
    'Setting data
    Private Sub Setting()
        ' The settings dialog is shown repeatedly until every chosen port opens. Continue Do
        ' re-shows it after a failure, and Cancel leaves the loop with nothing changed.
        Do
            'Global value to keep system state 1- Need to setup system data
            SystemState = 1
            Dim MySysSettings As New SysSettings
            'Common time o walk
            MySysSettings.ComName = MyComName
            MySysSettings.WalkTime = MyWT
            MySysSettings.Password = MyPassword
            MySysSettings.Lang = MyLang

            ' An empty GSM name is shown as the language's "none" label. When saved, that label is
            ' what keeps the GSM features hidden.
            If (GSMComName <> "") Then
                MySysSettings.GSMName = GSMComName
            Else
                If (MyLang = 1) Then
                    MySysSettings.GSMName = "НЯМА"
                Else
                    MySysSettings.GSMName = "NONE"
                End If
            End If
            MySysSettings.GSMCALL = MyGSMCALL

            ' The language choice is shown only during first-time setup (Tag = 0), and MyLang is
            ' taken from the dialog only then.
            If Tag = 0 Then
                MySysSettings.RadioButton1.Visible = True
                MySysSettings.RadioButton2.Visible = True
            Else
                MySysSettings.RadioButton1.Visible = False
                MySysSettings.RadioButton2.Visible = False
            End If
            MySysSettings.DecPoint = SecPointPosition

            If (MySysSettings.ShowDialog = DialogResult.OK) Then
                MyComName = MySysSettings.ComName
                GSMComName = MySysSettings.GSMName
                MyGSMCALL = MySysSettings.GSMCALL

                MyWT = MySysSettings.WalkTime
                ' Same minutes-to-ticks conversion as in Load.
                MyWalkTime = MyWT * (1000 / MyTimer.Interval) * 60 '60 Min convert to 1 sec -00,010
                MyPassword = MySysSettings.Password
                MyGSMCALL = MySysSettings.GSMCALL
                SecPointPosition = MySysSettings.DecPoint

                If Tag = 0 Then MyLang = MySysSettings.Lang
                Try
                    Dim SetStr As String = ""
                    If MyGSMCALL = True Then SetStr = "1" Else SetStr = "0"
                    ' The line is written in the format Load parses. Each value ends with a comma,
                    ' and SPP holds nine digit characters, e.g. "SPP=111111111,".
                    Dim N As String = "WalkTime=" + MyWT.ToString + ", PassWord=" + MyPassword + ", ComName=" + MyComName + ", Lang=" + MyLang.ToString + ", GSMName=" + GSMComName + ",GSMCALL=" + SetStr + ",SPP="
                    Dim I As UInt16
                    For I = 0 To MaxSector - 1
                        N = N + Chr(SecPointPosition(I) + 48)
                    Next
                    N = N + "," + vbCrLf
                    My.Computer.FileSystem.WriteAllText(SystemSetFile, N, False)
                    ' Once the file has been saved, the configuration counts as complete, so later
                    ' calls hide the language choice.
                    Tag = 1
                Catch ex As Exception
                    MessageBox.Show("Data not updated!")
                End Try
                ' A changed port name closes the open port, so the block below reopens it under
                ' the new name.
                If ((MyCom.MyPortName <> MyComName) And (MyCom.MySerialPort.IsOpen = True)) Then MyCom.PortClose()
                '==========================================================================================================================================
                'Open RS485 com port
                If (MyCom.MySerialPort.IsOpen = False) Then
                    Try
                        MyCom.Debug_Enabled = Debug
                        MyCom.PortOpen(MyComName, 19200)
                        MyComFlag = True
                        MyCom.NomberReceivers = MyNomberReceiver 'No receivers connected to port
                        MyCom.Group = 0
                        MyTimer.Start()
                        ComProblemSent = False

                    Catch ex As Exception
                        MessageBox.Show("Can't open port " + MyComName)
                        ' A failed open shows a message and then the dialog again.
                        Continue Do

                    End Try
                End If
                ' If the GSM port name changed, the old GSM port is closed so that it is reopened
                ' under the new name below.
                If ((GSMcom.MyPortName <> GSMComName) And (GSMcom.MySerialPort.IsOpen = True)) Then GSMcom.PortClose()
                If ((GSMComName <> "NONE") And (GSMComName <> "НЯМА")) Then
                    GSMTextBoxColor = Color.Lime
                    GSMTextBoxText = "GSM OK!"
                    GSMTextBoxVisible = True
                    GSMToolStripTextBox.Visible = True
                    GSMSettingsToolStripMenuItem.Visible = True
                Else
                    GSMSettingsToolStripMenuItem.Visible = False
                    GSMTextBoxVisible = False
                End If
                ' The indicator is updated through Invoke, because Setting is also reached from
                ' Died_Procedure.
                Dim ReDraw As New EventHandler(AddressOf GSMTextBoxUpdate)
                Invoke(ReDraw)

                '=====================================================================================================================================
                If ((GSMcom.MySerialPort.IsOpen = False) And (GSMComName <> "NONE") And (GSMComName <> "НЯМА")) Then
                    Try
                        GSMcom.Debug_Enabled = Debug
                        GSMcom.PortOpen(GSMComName, 9600)
                        GSMcom.PostWrite("TLR0")
                        GSMcom.PostWrite("TLR1")
                        GSMcom.PostWrite("TLR2")
                        GSMcom.PostWrite("TLR3")
                        GSMcom.PostWrite("TLR4")
                        GSMcom.PostWrite("TLR5")
                        GSMcom.PostWrite("TLR6")
                        GSMcom.PostWrite("TLR7")
                        GSMcom.PostWrite("TLR8")
                        GSMcom.PostWrite("TLR9")

                    Catch ex As Exception
                        MessageBox.Show("Can't open GSM port ")
                        Continue Do

                    End Try
                End If
                '======================================================================================================================================
            End If
            Exit Do
        Loop
    End Sub
    '=======================================================================================================================================
    'Initialization and build form code
    Private Sub Redrow()
        Try
            ' Throws if ButtonCodes does not exist. The catch at the end reports "No Rooms
            ' defined" and sets RoomsCount to 0.
            Dim Folders = New List(Of String)(System.IO.Directory.EnumerateDirectories(ButtonCodesDir))
            RoomsCount = Folders.Count
            If RoomsCount > 0 Then
                ' Panels are 64 points wide. With a 1920-point screen and a 400-point list, (1920
                ' - 400 - 25) \ 64 = 23 rooms fit on a row.
                MyRooms2Row = (Screen.PrimaryScreen.Bounds.Width - ListBox1.Width - 25) \ 64   'Maximum Rooms in a row with buttons lenght 64 points each with 5 point between 

                ' Disposes every control that has a Tag. Only the room panels get one here,
                ' through RoomDesript.
                For Each control As Control In Me.Controls.OfType(Of Control)().ToList()   'Clear all controls with boxes
                    If control.Tag IsNot Nothing Then
                        control.Dispose()
                    End If
                Next
                B_R.Clear()                                     'Clear List from button data
                If RoomsCount > MyRooms2Row Then                'Define form hegith
                    Me.Width = Screen.PrimaryScreen.Bounds.Width
                    ' Multi-row height. For 30 rooms at 23 per row, rows = 29 \ 23 + 1 = 2, giving
                    ' 2 * 218 + 68 = 504.
                    Me.Height = ((RoomsCount - 1) \ MyRooms2Row + 1) * (85 + 133) + 64 + 4
                Else
                    ' A single row is sized to the rooms plus the list and margins. For 5 rooms
                    ' that is 320 + 50 + ListBox1.Width.
                    Me.Width = (RoomsCount * 64 + 25 + ListBox1.Width + 25)
                    Me.Height = 295 '245 + 50
                End If
                ListBox1.Height = Me.Height - 70                'Define List hegith

                Dim i As UInt16
                Dim lt, PosT As UInt16          'lt = Left Position; tp = Top Position for each room button group
                For i = 0 To RoomsCount - 1
                    'Create new group button
                    Dim MyRN As New Room_N
                    Dim MyRoomDir As String = Folders(i)
                    ' PosT is the row index and lt the row gap. On the first row PosT = 0, so lt
                    ' has no effect there.
                    If i < MyRooms2Row Then         'First line
                        PosT = 0
                        lt = 28
                    Else
                        PosT = i \ MyRooms2Row      'Next line
                        lt = 3
                    End If
                    'Add name and data in the new form from the current room dir
                    With MyRN
                        Dim myMyVal As MyVal = IndexE(MyRoomDir.Substring(MyRoomDir.LastIndexOf(Path.DirectorySeparatorChar) + 1))
                        .Name = "Room" + myMyVal.val2.ToString
                        .Top = 28 + (.Height + lt) * PosT
                        ' The column is i - PosT * MyRooms2Row. Panels are placed right of the
                        ' list with a 3-point gap, so i = 25 with 23 per row lands in row 1,
                        ' column 2.
                        .Left = ((i - PosT * MyRooms2Row) * (3 + MyRN.Width)) + (ListBox1.Width + 25) '3-Left Pos, 5-Separate,64Form Width
                        Dim myDescript As New RoomDesript
                        myDescript.RSector = myMyVal.val1
                        myDescript.RNomber = myMyVal.val2
                        .Tag = myDescript
                        'Write room text
                        If MyLang = 1 Then
                            .Label1.Text = "Сектор " + myMyVal.val1.ToString
                            .Label2.Text = "Стая " + myMyVal.val2.ToString
                        Else
                            .Label1.Text = "Sector " + myMyVal.val1.ToString
                            .Label2.Text = "Room " + myMyVal.val2.ToString
                        End If
                        '
                        Dim dir As DirectoryInfo = New DirectoryInfo(MyRoomDir)
                        Dim fArr() As FileInfo = dir.GetFiles
                        '-------------------------------------------------------------------------
                        ' Define Buttons color
                        ' In room directory should be several files Bed1_Button BedNN_ButtonNN, ..., Rm_End ( .txt - files) which represent the PULL, Bed Current state
                        '
                        Dim State As String
                        Dim F As FileInfo

                        ' Only beds that have a file are coloured: yellow for content "1", green
                        ' otherwise. The other beds keep Room_N's colour, which LearnButton reads
                        ' as "not learned".
                        For Each F In fArr
                            State = ""
                            'Check File Name to define button color disply for every room
                            If (InStr(F.Name, "1_", CompareMethod.Text) > 0) Then
                                Try
                                    State = My.Computer.FileSystem.ReadAllText(F.FullName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.ToString)
                                End Try
                                If ((State.Length > 0) And (State = "1")) Then
                                    .Button1.BackColor = Color.Yellow
                                Else
                                    .Button1.BackColor = Color.Green
                                End If
                            End If
                            If (InStr(F.Name, "2_", CompareMethod.Text) > 0) Then
                                Try
                                    State = My.Computer.FileSystem.ReadAllText(F.FullName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.ToString)
                                End Try
                                If ((State.Length > 0) And (State = "1")) Then
                                    .Button2.BackColor = Color.Yellow
                                Else
                                    .Button2.BackColor = Color.Green
                                End If

                            End If
                            If (InStr(F.Name, "3_", CompareMethod.Text) > 0) Then
                                Try
                                    State = My.Computer.FileSystem.ReadAllText(F.FullName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.ToString)
                                End Try
                                If ((State.Length > 0) And (State = "1")) Then
                                    .Button3.BackColor = Color.Yellow
                                Else
                                    .Button3.BackColor = Color.Green
                                End If

                            End If
                            If (InStr(F.Name, "4_", CompareMethod.Text) > 0) Then
                                Try
                                    State = My.Computer.FileSystem.ReadAllText(F.FullName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.ToString)
                                End Try
                                If ((State.Length > 0) And (State = "1")) Then
                                    .Button4.BackColor = Color.Yellow
                                Else
                                    .Button4.BackColor = Color.Green
                                End If
                            End If
                            If (InStr(F.Name, "5_", CompareMethod.Text) > 0) Then
                                Try
                                    State = My.Computer.FileSystem.ReadAllText(F.FullName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.ToString)
                                End Try
                                If ((State.Length > 0) And (State = "1")) Then
                                    .Button5.BackColor = Color.Yellow
                                Else
                                    .Button5.BackColor = Color.Green
                                End If

                            End If
                            If (InStr(F.Name, "6_", CompareMethod.Text) > 0) Then
                                Try
                                    State = My.Computer.FileSystem.ReadAllText(F.FullName)
                                Catch ex As Exception
                                    MessageBox.Show(ex.ToString)
                                End Try
                                If ((State.Length > 0) And (State = "1")) Then
                                    .Button6.BackColor = Color.Yellow
                                Else
                                    .Button6.BackColor = Color.Green
                                End If
                            End If
                        Next
                        '-------------------------------------------------------------------------
                        ' Write new room data to the buttons list
                        '-------------------------------------------------------------------------
                        Dim NewAdd As New ButtonRooms
                        ' B_R entries are appended in panel order, and CheckLog and GetButton
                        ' search them by sector and room.
                        NewAdd.Sector = myMyVal.val1
                        NewAdd.Room = myMyVal.val2
                        NewAdd.Butt1 = MyRN.Button1
                        NewAdd.Butt2 = MyRN.Button2
                        NewAdd.Butt3 = MyRN.Button3
                        NewAdd.Butt4 = MyRN.Button4
                        NewAdd.Butt5 = MyRN.Button5
                        NewAdd.Butt6 = MyRN.Button6
                        B_R.Add(NewAdd)
                        '--------------------------------------------------------------------------

                    End With
                    '--------------------------------------------------------------------------
                    'Add current room button to the Form1
                    Me.Controls.Add(MyRN)
                    '==========================================
                    'Add Hendler for new rooms
                    '==========================================
                    AddHandler MyRN.RoomButtonClick, AddressOf LearnButton

                    ' BringToFront keeps the new panel above the list box when the two overlap.
                    MyRN.Show()
                    MyRN.BringToFront()
                Next
            Else
                For Each control As Control In Me.Controls.OfType(Of Control)().ToList()   'Clear all controls with boxes
                    If control.Tag IsNot Nothing Then
                        control.Dispose()
                    End If
                Next
                B_R.Clear()                                     'Clear List from button data
                Me.Width = 25 + ListBox1.Width + 25
                Me.Height = 295 '245 + 50
                ListBox1.Height = Me.Height - 70
            End If

        Catch ex As Exception
            MessageBox.Show("No Rooms defined")
            RoomsCount = 0
        End Try

    End Sub
    '=======================================================================================================================================
    'Find button in the B_R list by Sector Number and Room Nomber
    Private Function GetButton(ByVal SSector As UInt16, ByVal SRoom As UInt16, ByVal SButton As UInt16) As Button
        Dim I As UInt16 = 0
        While ((B_R(I).Sector <> SSector) Or (B_R(I).Room <> SRoom))
            I = I + 1
        End While
        Select Case SButton
            Case 1
                Return B_R(I).Butt1
            Case 2
                Return B_R(I).Butt2
            Case 3
                Return B_R(I).Butt3
            Case 4
                Return B_R(I).Butt4
            Case 5
                Return B_R(I).Butt5
            Case 6
                Return B_R(I).Butt6
            Case Else
                Return B_R(I).Butt6
        End Select
    End Function
    '=======================================================================================================================================
    Private Sub GSMTextBoxUpdate()
        ' Applies the staged GSM indicator fields. It is called only through Invoke.
        GSMToolStripTextBox.Visible = GSMTextBoxVisible
        GSMToolStripTextBox.BackColor = GSMTextBoxColor
        GSMToolStripTextBox.Text = GSMTextBoxText
    End Sub
    '=======================================================================================================================================
    'Add received data to the ListBox
    'String is protected from BG thread to Main thread
    Private Sub NewRS(ByVal MyString As String) Handles MyCom.NewRSSend
        ' Stages one raw RS-485 line for DoUpdate and runs DoUpdate on the form's thread.
        ListString = MyString
        Dim GetText As New EventHandler(AddressOf DoUpdate)
        Invoke(GetText)
    End Sub
    '=======================================================================================================================================
    'Add data inti the List Box VAlue from BG thread is protected from 
    Private Sub DoUpdate()
        ' Appends to the hidden raw-traffic list and selects the new line so it scrolls into view.
        ListBox2.Items.Add(ListString)
        ListBox2.SetSelected(ListBox2.Items.Count - 1, True)
    End Sub
    '=======================================================================================================================================
    'Add data inti the List Box VAlue from BG thread is protected from 
    Private Sub AddItem()

        ListBox1.Items.Add(LBContent + "          |" + LBCode.ToString)
        ListBox1.SetSelected(ListBox1.Items.Count - 1, True)

        ' Keeps at most ListItems lines by dropping the oldest one after each add.
        If (ListBox1.Items.Count > ListItems) Then ListBox1.Items.RemoveAt(0)

    End Sub
    '=======================================================================================================================================
    Private Sub PrepareText(ByVal port As String, ByVal receiver As UInt16) Handles MyCom.ReceiverMissed
        ' A receiver number above 0 means that receiver missed, and one SMS is sent per episode.
        ' Receiver 0 means all answered, which resets the status text and re-arms the SMS.
        If (receiver > 0) Then
            ToolStripTextBox1Text = "Receiver " + receiver.ToString + " missed!"
            If (GSMcom.MySerialPort.IsOpen = True) And (RcvProblemSent = False) Then
                RcvProblemSent = True
                GSMcom.PostWrite("SYS=" + ToolStripTextBox1Text)
            End If
        Else
            ToolStripTextBox1Text = "Connected"
            RcvProblemSent = False
        End If
        Dim GetText As New EventHandler(AddressOf TextInfo)
        Invoke(GetText)
    End Sub
    '=======================================================================================================================================
    Private Sub TextInfo()
        ToolStripTextBox1.Text = ToolStripTextBox1Text
    End Sub
    '========================================================================================================================================
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Logs the stop, closes the RS-485 port ignoring errors, and ends the process with End.
        If MyLang = 1 Then
            AddLog(" - Системата Спряня   ", 3, 0)
        Else
            AddLog(" - System Stopped     ", 3, 0)
        End If
        Try
            MyCom.PortClose()
        Catch ex As Exception
        End Try
        End
    End Sub
End Class
