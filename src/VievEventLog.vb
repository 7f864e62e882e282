' Shows a window that reads a tab-delimited EventLog.txt from the folder given through LogPath and
' lists the rows that match a date range, a sector and a minimum event status. Matching rows go
' into an owner-drawn list box colored by status. The date picker is used twice: the first pick
' sets the start date, and the second sets the end date and reloads the list. GenerateReport turns
' the list into ReportString with "$HDG" marking bold lines. The PrintPage handler prints that
' string page by page, using field t as the index of the next line to print.
Option Compare Text

Public Class VievEventLog
    ''' <summary>
    ''' Inclusive day bounds; both come from the picker's .Date, so any time part is dropped before
    ''' comparing.
    ''' </summary>
    Dim t1, t2 As Date 'Start, End date
    ''' <summary>
    ''' Minimum status a row needs in order to be listed: 1 admits every status, and 3 admits only
    ''' status 3 and above.
    ''' </summary>
    Dim MyCode As Short = 1 'Event Status
    ''' <summary>
    ''' 0 means any sector; any other value must equal the row's sector code.
    ''' </summary>
    Dim MySec As Short 'Event Sector
    ''' <summary>
    ''' Lines separated by vbCrLf, written by GenerateReport and consumed across pages by
    ''' logPrintDoc_PrintPage.
    ''' </summary>
    Dim ReportString As String 'Report Parameters String
    Dim BolnicaPath As String 'Where to get the log?
    Public WriteOnly Property LogPath As String
        Set(value As String)
            BolnicaPath = value
        End Set
    End Property

    Private Sub VievEventLog_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Label2.ForeColor = Color.Blue

        ' The item order added here must match the index mapping in ComboBox1_SelectedIndexChanged
        ' (0 = all, 1 = expired).
        If Form1.MyLang = 1 Then
            Label2.Text = "Начална дата"

            ComboBox1.Items.Add("Всички")
            ComboBox1.Items.Add("Просрочени")

            Label3.Text = "Сектор"
            FileToolStripMenuItem.Text = "Печат"
            Label1.Text = "Избор събития"

        Else
            Label2.Text = "Start date"

            ComboBox1.Items.Add("All events")
            ComboBox1.Items.Add("Time expired")

            Label3.Text = "Sector"
            FileToolStripMenuItem.Text = "Print"
            Label1.Text = "Select Events"
        End If

        ' Owner drawing makes listBox1_DrawItem paint every row, which is where the status colors
        ' come from.
        ListBox1.DrawMode = DrawMode.OwnerDrawFixed
        Me.Controls.Add(ListBox1)
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' With no selection MyCode keeps its default of 1, so every status is listed.
        If ComboBox1.SelectedIndex = 0 Then MyCode = 1
        If ComboBox1.SelectedIndex = 1 Then MyCode = 3
    End Sub
    Private Sub ComboBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' Item 0 means all sectors; any other item is converted implicitly to Short, so it must
        ' hold a numeric sector code.
        If ComboBox2.SelectedIndex = 0 Then MySec = 0 Else MySec = ComboBox2.SelectedItem
    End Sub
    Private Sub DateTimePicker1_CloseUp(sender As System.Object, e As System.EventArgs) Handles DateTimePicker1.CloseUp
        ' Label2's caption doubles as the state flag deciding whether this pick is the start or
        ' the end date, so both language captions are checked.
        If Label2.Text = "Start date" Or Label2.Text = "Начална дата" Then
            t1 = DateTimePicker1.Value
            t1 = t1.Date
            If Form1.MyLang = 1 Then Label2.Text = "Крайна дата" Else Label2.Text = "Еnd date"
            Label2.ForeColor = Color.Red
        Else
            t2 = DateTimePicker1.Value
            t2 = t2.Date
            If Form1.MyLang = 1 Then Label2.Text = "Начална дата" Else Label2.Text = "Start date"
            Label2.ForeColor = Color.Blue
            ' An end date before the start leaves the old list in place, and the user must pick
            ' both dates again.
            If t2 < t1 Then Exit Sub
            ListBox1.Items.Clear()
            Call LoadListBox()
        End If
    End Sub

    Private Sub LoadListBox()
        Dim dateString As String 'String Date
        Dim dateUsed As Date 'Date used for parsing
        Dim Sic As UShort 'Sector Code
        Dim Evc As UShort 'Event Status

        'Set path to EventLog to be read
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(IO.Path.Combine(BolnicaPath, "EventLog.txt"))
            MyReader.SetDelimiters(vbTab) 'Text Column vbTab

            While Not MyReader.EndOfData
                Try

                    'Read events from log
                    Dim currentRow As String() = MyReader.ReadFields()
                    dateString = currentRow(0) 'Gets dates

                    ' Column 0 looks like "05,03,24,14,30" for 5 March 2024 14:30. If parsing
                    ' fails, dateUsed becomes Date.MinValue and the row falls outside any picked
                    ' range.
                    Date.TryParseExact(dateString, "dd,MM,yy,HH,mm", Nothing, Globalization.DateTimeStyles.None, dateUsed)

                    ' Column 3 holds the sector and column 2 the status; both are mapped to
                    ' numbers through Form1.IndexE.
                    Sic = Form1.IndexE(currentRow(3)).val1
                    Evc = Form1.IndexE(currentRow(2)).val1

                    'Start criteria
                    If Sic = MySec Or MySec = 0 Then
                        If dateUsed.Date >= t1 And dateUsed.Date <= t2 And Evc >= MyCode Then
                            ' The status is appended right after the text, for example "...Door
                            ' open3". DrawItem and GenerateReport read it back from the last
                            ' character.
                            ListBox1.Items.Add(dateUsed.ToString & currentRow(1) & Evc.ToString)
                        End If
                    End If

                Catch ex As Exception
                    ' A bad row, such as one with too few columns, only shows a message; reading
                    ' then continues with the next row.
                    MsgBox("Line" & ex.Message & "is invalid. Skipping")
                End Try
            End While
        End Using
    End Sub

    'Change listbox color depeding on event status
    Private Sub listBox1_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox1.DrawItem
        ListBox1.DrawMode = DrawMode.OwnerDrawFixed       'Yes you have to state this again here!
        e.DrawBackground()                          'Draws the background color.
        ' Index is -1 when the list has no items, so nothing more is drawn.
        If e.Index < 0 Then Exit Sub
        Dim myBrush As Brush = Brushes.Black        'Sets the default brush color

        ' Reversing puts the trailing status first, and Val reads the leading digits: "...open3"
        ' becomes "3nepo..." and draws red. Any other value stays black.
        Select Case Val(StrReverse(ListBox1.Items.Item(e.Index)))
            Case 1
                myBrush = Brushes.Blue
            Case 2
                myBrush = Brushes.Orange
            Case 3
                myBrush = Brushes.Red
        End Select


        e.Graphics.DrawString(ListBox1.Items(e.Index), e.Font, _
        myBrush, New RectangleF(e.Bounds.X, e.Bounds.Y, _
        e.Bounds.Width, e.Bounds.Height))
        e.DrawFocusRectangle()
    End Sub
    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Print.Click
        ReportString = GenerateReport()

        ' Nothing here means the list was empty, so no dialog opens.
        If ReportString = Nothing Then Exit Sub

        With prnDialog
            .Document = logPrintDoc
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    ' Print raises logPrintDoc_PrintPage once per page until HasMorePages is
                    ' False.
                    logPrintDoc.Print()
                Catch ex As Exception
                    MessageBox.Show("Print ERROR!")
                End Try
            End If
        End With
    End Sub
    Private Sub PrintPreviewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintPreview.Click
        ReportString = GenerateReport()

        If ReportString = Nothing Then Exit Sub

        With prnprvDialog
            .Document = logPrintDoc
            .ShowDialog()
        End With
    End Sub

    Private Function GenerateReport() As String
        ' Reset first so repeated prints do not append to the previous report.
        ReportString = Nothing
        Try
            For Each lstBoxItems In ListBox1.Items
                ' Asc of the reversed item is the last character's code, and 49 is "1", so rows
                ' with status 2 or 3 get the bold heading marker.
                If Asc(StrReverse(lstBoxItems)) > 49 Then ReportString += "$HDG"
                ' Mid drops the trailing status digit so it does not appear on paper.
                ReportString += Mid(lstBoxItems, 1, Len(lstBoxItems) - 1).Trim & vbCrLf
            Next
        Catch ex As Exception
            MessageBox.Show("Report Error!")
        End Try
        GenerateReport = ReportString
    End Function 'Produce and print report
    ''' <summary>
    ''' Index of the first report line for the next page; it is reset to 0 after the last page so
    ''' the next print starts over.
    ''' </summary>
    Dim t As Short
    Private Sub logPrintDoc_PrintPage(ByVal sender As System.Object, _
                              ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
                              Handles logPrintDoc.PrintPage
        Try
            Dim pHeight, pWidth, lft, top As Short 'Paper parameters and margins
            With logPrintDoc.DefaultPageSettings()
                'Calculate bounds
                pHeight = .PaperSize.Height - .Margins.Top - .Margins.Bottom
                pWidth = .PaperSize.Width - .Margins.Left - .Margins.Right
                lft = .Margins.Left : top = .Margins.Top
            End With
            Dim boundaries = New RectangleF(lft, top, pWidth, pHeight) 'Prepare bounds
            Dim z = New StringFormat(StringFormatFlags.LineLimit) 'Prepare string format
            ' The trailing vbCrLf leaves an empty last element in strAry.
            Dim strAry() As String = Split(ReportString, vbCrLf) 'Create array of strings
            Dim LinesFilled As Short 'Text lines filled on page;
            Dim R, Cs As Integer 'Rows lines filled
            Dim PrntFont As Font 'Printing font
            Dim stringSize As SizeF
            For i As Short = t To strAry.GetUpperBound(0)
                ' The marker is stripped and the line is printed bold.
                If strAry(i).Length > 4 AndAlso strAry(i).Substring(0, 4) = "$HDG" Then
                    strAry(i) = strAry(i).Substring(4)
                    PrntFont = New Font("Times New Roman", 12, FontStyle.Bold)
                Else
                    PrntFont = New Font("Times New Roman", 12)
                End If
                ' LineLimit makes the measured height include any wrapped lines, so pHeight tracks
                ' the space actually used.
                stringSize = e.Graphics.MeasureString(strAry(i), PrntFont, New SizeF(pWidth, pHeight), z, Cs, R)
                ' A line that does not fit ends the page uncounted, so the next page starts with
                ' it.
                If (pHeight - stringSize.Height) > 0 Then

                    e.Graphics.DrawString(strAry(i), PrntFont, Brushes.Black, boundaries, z)

                    pHeight -= System.Math.Round(stringSize.Height)
                    top += System.Math.Round(stringSize.Height)
                    boundaries = New RectangleF(lft, top, pWidth, pHeight)
                    LinesFilled += 1
                Else
                    PrntFont.Dispose()
                    Exit For
                End If
                PrntFont.Dispose()
            Next
            t += LinesFilled
            ' With 3 report lines strAry has upper bound 3 (the empty tail); once all 3 print, t =
            ' 3 is not below 3, so printing stops and t resets.
            If t < strAry.GetUpperBound(0) Then e.HasMorePages = True Else e.HasMorePages = False : t = 0

        Catch ex As Exception

            ' Any failure while printing the page is reported as a missing printer.
            MessageBox.Show("No Printer Installed!")

        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Dispose()
        Me.Close()
    End Sub

End Class
