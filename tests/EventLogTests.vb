Imports System.Reflection

Public Class EventLogTests
    'Picks the start and then the end date, as two picks in the date box do.
    Private Shared Sub Pick(ByVal v As VievEventLog, ByVal start As Date, ByVal finish As Date)
        ' Setting Value raises no CloseUp, so the private handler is called by reflection on the
        ' UI thread: once after the start date is set and once after the end date.
        Harness.OnUi(Sub()
                         Dim picked As MethodInfo = GetType(VievEventLog).GetMethod("DateTimePicker1_CloseUp", BindingFlags.NonPublic Or BindingFlags.Instance)
                         v.DateTimePicker1.Value = start
                         picked.Invoke(v, {v.DateTimePicker1, EventArgs.Empty})
                         v.DateTimePicker1.Value = finish
                         picked.Invoke(v, {v.DateTimePicker1, EventArgs.Empty})
                     End Sub)
    End Sub

    Private Shared Function Listed(ByVal v As VievEventLog) As String()
        ' The items are copied on the UI thread so the test never enumerates the list while the
        ' form changes it.
        Return Harness.OnUi(Function() v.ListBox1.Items.Cast(Of String)().ToArray())
    End Function

    'The lines Form1.AddLog wrote, by sector, kind and dates; printed to the PDF printer and previewed.
    <Fact>
    Public Sub ViewEventsBySectorKindAndDateThenPrint()
        Using h As New Harness()
            Directory.CreateDirectory(Path.Combine(h.Data, "ButtonCodes", "01_5"))
            Directory.CreateDirectory(Path.Combine(h.Data, "ButtonCodes", "02_7"))
            h.Start()
            h.Login()
            Harness.OnUi(Sub()
                             ' These are three log lines: a kind 2 for sector 1, a kind 3 for
                             ' sector 1 and a kind 2 for sector 2.
                             h.Form.AddLog(" - Sector 1 Room 5 Bed 1 ", 2, 1)
                             h.Form.AddLog(" - Duty Time Sector 1 !", 3, 1)
                             h.Form.AddLog(" - Sector 2 Room 7 Bed 1 ", 2, 2)
                         End Sub)
            ' The click is posted rather than run with OnUi because it shows the viewer as a
            ' dialog. Harness.Dialog then gets the open dialog and applies the filters.
            Harness.Post(Sub() h.Form.VievToolStripMenuItem.PerformClick())
            Dim v As VievEventLog = Harness.Dialog(Of VievEventLog)(Sub(d)
                                                                         d.ComboBox1.SelectedIndex = 1
                                                                         ' The items of ComboBox2 are UInt16 sector numbers,
                                                                         ' so the selected item has to be a UShort to match
                                                                         ' one.
                                                                         d.ComboBox2.SelectedItem = CUShort(1)
                                                                     End Sub)
            Pick(v, Today, Today)
            ' With the kind and sector filters set, only the duty-time line is left. Its listed
            ' text ends with the kind number 3.
            Assert.Equal(1, Listed(v).Length)
            Assert.Contains("Duty Time Sector 1 !3", Listed(v)(0))

            Harness.OnUi(Sub()
                             v.ComboBox1.SelectedIndex = 0
                             v.ComboBox2.SelectedIndex = 0
                         End Sub)
            Pick(v, Today, Today)
            ' With both filters back at their first entry, four lines are listed, one more than
            ' the test added.
            Assert.Equal(4, Listed(v).Length)
            ' An end date before the start date still lists the same four lines.
            Pick(v, Today, Today.AddDays(-1))
            Assert.Equal(4, Listed(v).Length)

            Harness.Post(Sub() v.PrintPreview.PerformClick())
            ' The preview is closed as soon as it shows.
            Harness.Dialog(Of PrintPreviewDialog)(Sub(d) d.Close())

            Dim pdfs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
            ' Files are counted first, so the wait below looks for a new PDF rather than any PDF.
            Dim before As Integer = If(Directory.Exists(pdfs), Directory.GetFiles(pdfs).Length, 0)
            Harness.Post(Sub() v.Print.PerformClick())
            Dim printDialog As Form = Nothing
            Harness.WaitFor(Function()
                                ' The print dialog is taken to be the visible open form whose type
                                ' comes from the Windows Forms assembly itself, not from the
                                ' program.
                                printDialog = Harness.OnUi(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible And f.GetType().Assembly Is GetType(Form).Assembly))
                                Return printDialog IsNot Nothing
                            End Function, "the print dialog")
            ' AcceptButton is the dialog's default button, which starts printing.
            Harness.OnUi(Sub() printDialog.AcceptButton.PerformClick())
            Harness.WaitFor(Function() Directory.Exists(pdfs) AndAlso Directory.GetFiles(pdfs).Length > before, "the printed PDF", 30)

            Harness.OnUi(Sub() v.ExitToolStripMenuItem.PerformClick())
            ' Exit closes the viewer and leaves it disposed.
            Assert.True(v.IsDisposed)
        End Using
    End Sub
End Class
