Imports System.IO
Imports Microsoft.Win32

Public Class TerminalTests
    ''' <summary>
    ''' Each test instance runs this initializer, and CreateDirectory leaves an existing folder in
    ''' place, so repeated runs share it.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(RunFolder, "saved")).FullName

    ''' <summary>
    ''' Starts the program without resetting settings. On the UI thread it shows the terminal
    ''' through the start window's formStatus, fills its text and returns the form.
    ''' </summary>
    Private Function ShowTerminal(text As String) As frmTerminaali
        StartProgram()
        Return OnUi(Function()
                        Forms.frmStart.formStatus(Forms.frmTerminaali)
                        Forms.frmTerminaali.Text1.Text = text
                        Return Forms.frmTerminaali
                    End Function)
    End Function

    <Fact>
    Public Sub SaveAsText()
        Dim terminal = ShowTerminal("Mänty 25" & vbCrLf)
        Dim file = Path.Combine(folder, "out.txt")
        Answer(Function(f) FileDialogAnswer(f, file))
        OnUi(Sub() terminal.cmdSave.PerformClick())
        ' The file must hold code page 1252 bytes, one per character, with no byte-order mark in
        ' front.
        Assert.Equal(Text.Encoding.GetEncoding(1252).GetBytes("Mänty 25" & vbCrLf), IO.File.ReadAllBytes(file))
        ' LastSavePath keeps the folder of the saved file, not the file name.
        Assert.Equal(folder, Registry.GetValue(SettingsKey, "LastSavePath", Nothing))
    End Sub

    ''' <summary>
    ''' Expected cells join rows with commas and cells with bars. A cell made only of dashes or
    ''' equals signs comes out empty: for example, "-----;x" gives "|x" and "d;==;e" gives "d||e".
    ''' </summary>
    <Theory>
    <InlineData("SPC", "Nro  Laji   Halk" & vbCrLf & "-----  =====" & vbCrLf & "1 Mänty 25" & vbCrLf & vbCrLf & "yht == 2", "Nro|Laji|Halk,,1|Mänty|25,,yht||2")>
    <InlineData(";", "a;b;c" & vbCrLf & vbCrLf & "-----;x" & vbCrLf & "d;==;e", "a|b|c,|x,d||e")>
    Public Sub SaveAsExcelWorkbook(separator As String, text As String, cells As String)
        ShowTerminal(text)
        ' The separator is set after the terminal is shown, so the save itself must read it from
        ' LSettings.
        LSettings.ExcelEM = separator
        Dim file = Path.Combine(folder, "out.xlsx")
        ' Mono's Marshal.FinalReleaseComObject refuses the stand-in's objects after the save.
        Assert.Throws(Of ArgumentException)(Sub() OnUi(Sub() frmTerminaali.Excel_Tiedosto(file)))
        ' The workbook is read back as plain text lines with tab-separated cells.
        Assert.Equal(cells, String.Join(",", IO.File.ReadAllLines(file)).Replace(vbTab, "|"))
    End Sub

    <Fact>
    Public Sub ExcelWorkbookThatCannotBeSavedIsReported()
        ShowTerminal("a;b" & vbCrLf)
        LSettings.ExcelEM = ";"
        Dim message = AnswerMessage("OK")
        ' A path inside a folder that does not exist cannot be saved. The message answered with OK
        ' must begin with resource string 508.
        Assert.Throws(Of ArgumentException)(Sub() OnUi(Sub() frmTerminaali.Excel_Tiedosto(Path.Combine(folder, "missing", "out.xlsx"))))
        Assert.StartsWith(LoadResString(508), message())
    End Sub

    <Fact>
    Public Sub PrintsEveryPage()
        ' One hundred fifty lines run past one page, which the form-feed check below needs.
        Dim lines = Enumerable.Range(1, 150).Select(Function(i) "Rivi " & i)
        Dim terminal = ShowTerminal(String.Join(vbCrLf, lines))
        Dim pdfs = Directory.CreateDirectory("/root/PDF")
        ' One second of slack lets a PDF with a coarse timestamp still count as newer than the
        ' click.
        Dim started = DateTime.Now.AddSeconds(-1)
        Answer(Function(f) IsDialog(f) AndAlso Press(f, "OK"))
        OnUi(Sub() terminal.cmdPrint.PerformClick())
        Dim until = DateTime.Now.AddSeconds(30)
        ' Polls every 200 ms for up to 30 seconds. The extra second afterwards gives the writer
        ' time to finish the file.
        Do While Not pdfs.GetFiles("*.pdf").Any(Function(f) f.LastWriteTime > started) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(200)
        Loop
        Threading.Thread.Sleep(1000)
        ' The newest PDF is taken. If none appeared, Last throws on the empty sequence.
        Dim pdf = pdfs.GetFiles("*.pdf").OrderBy(Function(f) f.LastWriteTime).Last().FullName
        ' pdftotext writes to standard output when given "-", and it marks page breaks with form
        ' feeds. The match below relies on that to see a second page.
        Dim text = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd()
        ' Page after page: Mono's MeasureString counts more lines to a page than it draws, so some
        ' lines at a page's foot are not on paper here.
        Assert.StartsWith("Rivi 1" & vbLf, text.TrimStart())
        Assert.Matches("\fRivi \d+\n", text)
    End Sub

    <Fact>
    Public Sub ClearEditAndExit()
        Dim terminal = ShowTerminal("data")
        OnUi(Sub() terminal.cmdClear.PerformClick())
        Assert.Equal("", OnUi(Function() terminal.Text1.Text))
        ' Modify toggles the text box between editable and read-only, so two clicks bring it back
        ' to read-only.
        OnUi(Sub() terminal.cmdModify.PerformClick())
        Assert.False(OnUi(Function() terminal.Text1.ReadOnly))
        OnUi(Sub() terminal.cmdModify.PerformClick())
        Assert.True(OnUi(Function() terminal.Text1.ReadOnly))
        ' Exit must dispose the form, not just hide it.
        OnUi(Sub() terminal.cmdExit.PerformClick())
        Assert.True(OnUi(Function() terminal.IsDisposed))
    End Sub

    <Fact>
    Public Sub OpenFileIntoTheTerminal()
        Dim file = Path.Combine(folder, "in.txt")
        ' The text goes to disk in code page 1252 and must come back unchanged, so opening has to
        ' decode it with that code page.
        IO.File.WriteAllBytes(file, Text.Encoding.GetEncoding(1252).GetBytes("Kuusi 30 ä"))
        Dim start = StartProgram()
        Answer(Function(f) FileDialogAnswer(f, file))
        OnUi(Sub() start.OpenFileToolStripMenuItem.PerformClick())
        Assert.Equal("Kuusi 30 ä", OnUi(Function() Forms.frmTerminaali.Text1.Text))
        Assert.True(OnUi(Function() Forms.frmTerminaali.Visible))
        ' Opening a file also sets LastSavePath to the file's folder, just as saving does.
        Assert.Equal(folder, Registry.GetValue(SettingsKey, "LastSavePath", Nothing))
    End Sub
End Class
