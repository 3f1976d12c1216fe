Imports System.IO
Imports Microsoft.Win32

Public Class LoaderTests
    ''' <summary>
    ''' Every test shares this folder under RunFolder; MakeFile overwrites files of the same name,
    ''' which is harmless because tests run one at a time.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(RunFolder, "files")).FullName

    Private Function MakeFile(name As String, ParamArray lines As String()) As String
        Dim file = Path.Combine(folder, name)
        ' Lines are joined by CR LF and the last line is ended too, so ("a", "b") becomes a CR LF
        ' b CR LF.
        IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf)
        Return file
    End Function

    ''' <summary>text encoded with the program's own puraSuojaus, as the hex file format has it.</summary>
    Private Shared Function Encode(text As String) As String
        ' PWD is a private shared field of frmLoader, read by reflection; the encoding runs on the
        ' UI thread because Forms belongs to that thread.
        Dim password = CStr(GetType(frmLoader).GetField("PWD", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        Return OnUi(Function() Forms.frmLoader.puraSuojaus(text, password, True))
    End Function

    ''' <summary>An S5 record holding serial.</summary>
    Private Shared Function S5(serial As String) As String
        ' Each character of the serial is followed by "x" before encoding, so "12345" becomes
        ' "1x2x3x4x5x".
        Return "S5" & Encode(String.Concat(serial.Select(Function(c) c & "x")))
    End Function

    ''' <summary>Opens the Load window from the start window with history, COM3 picked.</summary>
    Friend Shared Function OpenLoader(history As String, Optional settings As Action = Nothing) As frmLoader
        StartProgram()
        OnUi(Sub()
                 ' Closing the default instance makes the click below open a fresh loader that
                 ' reads the settings set here; settings runs last, so it can override History and
                 ' LastHex.
                 Forms.frmLoader.Close()
                 LSettings.History = history
                 LSettings.LastHex = 0
                 settings?.Invoke()
                 Forms.frmStart.btnLoadProgram.PerformClick()
             End Sub)
        ' Waits, for at most WaitFor's 20 s, until cmdAsenna has a Tag, and only then picks the
        ' port on the form.
        WaitFor(Function() Forms.frmLoader.cmdAsenna.Tag IsNot Nothing)
        Return OnUi(Function()
                        PickCom3(Forms.frmLoader.cmbSerialPort)
                        Return Forms.frmLoader
                    End Function)
    End Function

    Private Shared Function Load(loader As frmLoader) As String
        ' The click and the label read are two UI calls, so the label is read after the click's
        ' handler has returned.
        OnUi(Sub() loader.cmdAsenna.PerformClick())
        Return OnUi(Function() loader.Label1.Text)
    End Function

    <Fact>
    Public Sub PortComboListsCom3()
        Using New Caliper("12345")
            Dim loader = OpenLoader("")
            Assert.Equal("COM3 /dev/ttyUSB3", OnUi(Function() loader.cmbSerialPort.Text))
        End Using
    End Sub

    <Fact>
    Public Sub ModeFollowsTheFirstLine()
        ' The first lines are S3, S0, an Intel ":" record, SI14BT and SI14CA; the expected modes
        ' are 0, 1, 2, 4 and 0, so SI14CA gets the same mode as S3.
        Dim files = {MakeFile("mode-s3.hex", "S3"), MakeFile("mode-s0.hex", "S0"), MakeFile("mode-intel.hex", ":00"),
                     MakeFile("mode-bt.hex", "SI14BT"), MakeFile("mode-ca.hex", "SI14CA")}
        Dim loader = OpenLoader(String.Join(";", files))
        Dim modes = OnUi(Function() files.Select(Function(f)
                                                     ' Selecting a history entry sets LSettings.LoadMode,
                                                     ' which is read back right after each selection.
                                                     loader.cmdPolku.SelectedItem = f
                                                     Return LSettings.LoadMode
                                                 End Function).ToArray())
        Assert.Equal({"0", "1", "2", "4", "0"}, modes)
    End Sub

    <Fact>
    Public Sub HistoryOpenDeleteAndSavedOnClosing()
        Dim a = MakeFile("a.hex", "S3"), b = MakeFile("b.hex", "S0"), c = MakeFile("c.hex", ":00")
        Using New Caliper("12345")
            Dim loader = OpenLoader(a & ";" & b)
            ' Answers the file dialog with c; the opened file goes to the front of the history
            ' and, as Intel hex, sets mode 2.
            Answer(Function(f) FileDialogAnswer(f, c))
            OnUi(Sub() loader.cmdOpen.PerformClick())
            Assert.Equal({c, a, b}, OnUi(Function() loader.cmdPolku.Items.Cast(Of String)().ToArray()))
            Assert.Equal("2", OnUi(Function() LSettings.LoadMode))
            OnUi(Sub()
                     ' Index 1 is a, and Delete sent through the protected OnKeyDown removes it;
                     ' after that index 1 is b, the selection saved on closing.
                     loader.cmdPolku.SelectedIndex = 1
                     GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(loader.cmdPolku, {New KeyEventArgs(Keys.Delete)})
                     loader.cmdPolku.SelectedIndex = 1
                     loader.Close()
                 End Sub)
            ' The history is saved with a trailing ";"; LastHex 1 is b's index, LoadMode 1 is b's
            ' S0 mode, and LastPath is the folder c was opened from.
            Assert.Equal(c & ";" & b & ";", Registry.GetValue(SettingsKey, "History", Nothing))
            Assert.Equal({"1", "1", "9600", "3"}, {"LastHex", "LoadMode", "LoadingSpeed", "Port"}.Select(Function(n) CStr(Registry.GetValue(SettingsKey, n, Nothing))))
            Assert.Equal(folder, Registry.GetValue(SettingsKey, "LastPath", Nothing))
            ' Reopening with the settings read back from the registry restores b and COM3.
            loader = OpenLoader(LueAsetukset().History, Sub() LSettings = LueAsetukset())
            Assert.Equal(b, OnUi(Function() loader.cmdPolku.Text))
            Assert.Equal("COM3 /dev/ttyUSB3", OnUi(Function() loader.cmbSerialPort.Text))
        End Using
    End Sub

    Private Const Sent = vbCr & "S3000001" & vbCr & "S1001122" & vbCr & "S9030000FC" & vbCr & "?"

    Private Function WiredFile() As String
        ' The file holds two serials and, after S9, an S1 record that Sent leaves out.
        Return MakeFile("wired.hex", "S3000001", "S0HEADER", "SVversion", S5("54321"), S5("12345"), "S1001122", "SPprogram", "S8param", "S9030000FC", "S1AFTER")
    End Function

    <Fact>
    Public Sub HexToWiredCalipersWithAcceptedSerial()
        Using caliper As New Caliper("12345")
            Dim loader = OpenLoader(WiredFile())
            Assert.Equal("Transfer complete", Load(loader))
            ' After the serial is answered, eleven "1" characters follow, because 12345 is among
            ' the file's S5 records.
            Assert.Equal(Sent & New String("1"c, 11), caliper.Log)
            Assert.Equal(100, OnUi(Function() loader.ProgressBar1.Value))
        End Using
    End Sub

    <Fact>
    Public Sub HexToCalipersWithSerialNotInTheFileIsRefused()
        ' 99998 is not among the file's serials, so eleven "0" characters are sent and a message
        ' box appears instead of completion.
        Using caliper As New Caliper("99998")
            Dim loader = OpenLoader(WiredFile())
            ' The answer is set up before Load, because the box appears while the click is being
            ' handled and would hold up Load until answered.
            Dim message = AnswerMessage("OK")
            Assert.Equal("Transfer stopped", Load(loader))
            Assert.Equal("The serial number of these calipers is not accepted for this file.", message())
            Assert.Equal(Sent & New String("0"c, 11), caliper.Log)
        End Using
    End Sub

    <Fact>
    Public Sub IntelHexEndsAfterTheSecondEndRecord()
        Using caliper As New Caliper("12345")
            ' Only the first three records reach the line: sending ends at the second end record,
            ' each line goes after a CR, and a final CR follows.
            Dim loader = OpenLoader(MakeFile("intel.hex", ":0400000001020304F2", ":00000001FF", ":00000001FF", ":0100000055AA"))
            Assert.Equal("Transfer complete", Load(loader))
            Assert.Equal(vbCr & ":0400000001020304F2" & vbCr & ":00000001FF" & vbCr & ":00000001FF" & vbCr, caliper.Log)
        End Using
    End Sub

    <Fact>
    Public Sub HexToBluetoothCalipersWithChecksums()
        Using caliper As New Caliper("bt")
            Dim loader = OpenLoader(MakeFile("bt.hex", "SI14BT01", "S1ABCD"))
            Assert.Equal("Transfer complete", Load(loader))
            ' "SI14BT01" Xor-ed is &H08, "S1ABCD" &H66.
            Assert.Equal(vbCr & "SI14BT01*08" & vbCr & "S1ABCD*66" & vbCr, caliper.Log)
        End Using
    End Sub

    <Fact>
    Public Sub LineNakedIsSentAgainUntilStopped()
        ' "ä" goes on the line as "?", so the checksum never matches.
        Using caliper As New Caliper("bt")
            Dim loader = OpenLoader(MakeFile("nak.hex", "SI14BT01", "S1ä"))
            ' Presses Stop once four or more "*" have arrived, that is, the header once and the
            ' bad line at least three times.
            Answer(Function(f) f Is loader AndAlso caliper.Received.Split("*"c).Length > 4 AndAlso loader.cmdAsenna.Text = "Stop" AndAlso Press(loader, "Stop"))
            Load(loader)
            Assert.StartsWith(vbCr & "SI14BT01*08" & vbCr & "S1?*", caliper.Log)
            ' Only the NAKed line is repeated, so the header appears exactly once.
            Assert.Equal(1, caliper.Log.Split({"SI14BT01"}, StringSplitOptions.None).Length - 1)
            ' The program's own stopTransfer ends at 2 after Stop.
            Assert.Equal(2, stopTransfer)
            ' After the stop, the button reads Load again with Tag "1", and cmdOpen is enabled
            ' again.
            Assert.Equal({"Load", "1", "True"}, OnUi(Function() {loader.cmdAsenna.Text, CStr(loader.cmdAsenna.Tag), CStr(loader.cmdOpen.Enabled)}))
        End Using
    End Sub

    <Fact>
    Public Sub TextFileIsSentAndShownInInfo()
        Dim text = MakeFile("notes.txt", "first line", "toinen rivi")
        Using caliper As New Caliper("12345")
            ' LoadMode 3 sends the file as it stands, CR LF endings included.
            Dim loader = OpenLoader(text, Sub() LSettings.LoadMode = "3")
            Assert.Equal("Transfer complete", Load(loader))
            Assert.Equal("first line" & vbCrLf & "toinen rivi" & vbCrLf, caliper.Log)
            Dim shown As String = Nothing
            Answer(Function(f)
                       If Not TypeOf f Is frmInfo Then Return False
                       ' frmInfo shows the file name as its caption and the sent text in txtInfo;
                       ' closing it ends the answering.
                       shown = f.Text & "|" & CType(f, frmInfo).txtInfo.Text
                       f.Close()
                       Return True
                   End Function)
            OnUi(Sub() loader.cmdInfo.PerformClick())
            Assert.Equal("notes.txt|first line" & vbCrLf & "toinen rivi" & vbCrLf, shown)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterFilesSentInTheirOrder()
        Dim parFolder = Directory.CreateDirectory(Path.Combine(folder, "par")).FullName
        ' TIIMI.PAR holds an empty line, which is sent as it stands.
        File.WriteAllText(Path.Combine(parFolder, "TIIMI.PAR"), "1;Tiimi A" & vbCrLf & vbCrLf & "2;Tiimi B" & vbCrLf)
        ' PTL.PAR is written in code page 1252; its ö has the same byte in ISO-8859-1, the
        ' encoding Received reads the log with, so the match shows that the bytes passed through
        ' unchanged.
        File.WriteAllText(Path.Combine(parFolder, "PTL.PAR"), "3;Pöllö" & vbCrLf, Text.Encoding.GetEncoding(1252))
        Using caliper As New Caliper("12345")
            ' Choosing PTL.PAR sends the register files of its folder in a fixed order, starting
            ' with TIIMI.PAR.
            Dim loader = OpenLoader(Path.Combine(parFolder, "PTL.PAR"))
            Assert.Equal("Transfer complete", Load(loader))
            Dim eot = Chr(4)
            ' Each file ends with EOT; each absent file is sent as a Tab followed by EOT (TOIMP,
            ' then six more after PTL), and one more EOT closes the transfer.
            Assert.Equal("1;Tiimi A" & vbCrLf & vbCrLf & "2;Tiimi B" & vbCrLf & eot & vbTab & eot & "3;Pöllö" & vbCrLf & eot &
                         String.Concat(Enumerable.Repeat(vbTab & eot, 6)) & eot, caliper.Log)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterFilesTooLargeAreRefused()
        Dim big = Directory.CreateDirectory(Path.Combine(folder, "big")).FullName
        ' One set has a single file of 10001 bytes, the other five files of 9000 bytes, 45000
        ' together; the message names the single size or the total.
        File.WriteAllText(Path.Combine(big, "KONE.PAR"), New String("k"c, 10001))
        Dim many = Directory.CreateDirectory(Path.Combine(folder, "many")).FullName
        For Each name In {"TIIMI", "TOIMP", "PTL", "PIIRI", "KONE"}
            File.WriteAllText(Path.Combine(many, name & ".PAR"), New String("m"c, 9000))
        Next
        Using caliper As New Caliper("12345")
            For Each setFolder In {big, many}
                Dim loader = OpenLoader(Path.Combine(setFolder, "KONE.PAR"))
                Dim message = AnswerMessage("OK")
                Load(loader)
                Assert.Contains(If(setFolder = big, "10001", "45000"), message())
            Next
            ' Neither set sends anything to the calipers.
            Assert.Equal("", caliper.Log)
        End Using
    End Sub

    Private Function SppFile(name As String) As String
        ' Records are "code index value" separated by "~"; in the whole parts field 2 is -2, and
        ' in the fractions field 1 is 5 and field 2 is 250000000.
        Dim whole = Enumerable.Range(1, 48).Select(Function(i) If(i = 2, "-2", CStr(i)))
        Dim fractions = Enumerable.Range(1, 48).Select(Function(i) If(i = 1, "5", If(i = 2, "250000000", "0")))
        Return MakeFile(name, "2 5 PROFILE7~2 6 12~5 2 0.75~200 2 40~170 11 " & String.Join(" ", whole) &
                        "~170 12 " & String.Join(" ", fractions) & "~999 0 end~")
    End Function

    <Fact>
    Public Sub StemProfileCoefficientsSentOnOk()
        Using caliper As New Caliper("12345")
            Dim loader = OpenLoader(SppFile("ok.SPP"))
            Dim question = AnswerMessage("OK")
            Assert.Equal("Transfer complete", Load(loader))
            ' The confirmation lists the header records as code_index = value; line endings are
            ' turned into CR LF before the check.
            Assert.Contains("2_5 = PROFILE7" & vbCrLf & "2_6 = 12" & vbCrLf & "5_2 = 0.75" & vbCrLf & "200_2 = 40", question().Replace(vbLf, vbCrLf).Replace(vbCr & vbCr, vbCr))
            Dim values As New List(Of String)
            Dim field = 1
            For slot = 0 To 59
                ' Of the 60 slots, those at 9, 13 and 14 within each group of 15 are zero, 12 in
                ' all, which leaves 48 for the fields.
                If {9, 13, 14}.Contains(slot Mod 15) Then
                    values.Add("0.0")
                Else
                    ' Whole part 1 with fraction 5 gives 1.000000005, -2 with 250000000 gives
                    ' -2.25, and every other field n gives n.0.
                    values.Add(If(field = 1, "1.000000005", If(field = 2, "-2.25", field & ".0")))
                    field += 1
                End If
            Next
            ' PROFILE7 and 12 come from records 2 5 and 2 6, and every value is followed by ";".
            Dim line = "PROFILE7;12;" & String.Join(";", values) & ";"
            Dim sum = 0
            For Each ch In line
                ' The checksum is the XOR of every character of the line, written as three decimal
                ' digits before it.
                sum = sum Xor AscW(ch)
            Next
            ' Mono's SerialPort.Close right after the last byte may drop that LF from the line.
            Assert.StartsWith(sum.ToString("000") & ";" & line & vbCr, caliper.Log)
        End Using
    End Sub

    <Fact>
    Public Sub StemProfileCoefficientsNotSentOnCancel()
        Using caliper As New Caliper("12345")
            Dim loader = OpenLoader(SppFile("cancel.spp"))
            ' Cancel on the confirmation means nothing reaches the calipers.
            AnswerMessage("Cancel")
            Load(loader)
            Assert.Equal("", caliper.Log)
        End Using
    End Sub

    <Fact>
    Public Sub HexInfoListsProgramsSerialsLicenceAndParameters()
        ' SP and SV records are listed as original programs and SB and SA as protected; the S5
        ' serials are joined by commas in file order, and the licence follows the "x" after S6,
        ' with the S8 parameters last.
        Dim file = MakeFile("info.hex", "S3000001", "SPMAIN", "SV1.2", "SBPROT", "SA3.4", S5("12345"), S5("54321"),
                            "S6x" & Encode("LICENCE1"), "S8" & Encode("P1;P2"), "S9030000FC")
        ' With Info "1", cmdInfo shows the file's contents in a message box.
        Dim loader = OpenLoader(file, Sub() LSettings.Info = "1")
        Dim info = AnswerMessage("OK")
        OnUi(Sub() loader.cmdInfo.PerformClick())
        Dim text = info().Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
        Assert.Contains("Original hex programs: " & vbLf & "- MAIN" & vbLf & "- 1.2" & vbLf, text)
        Assert.Contains("Protected hex programs: " & vbLf & "- PROT" & vbLf & "- 3.4" & vbLf, text)
        Assert.Contains("Serialnumbers: " & vbLf & "12345,54321" & vbLf, text)
        Assert.Contains("License: " & vbLf & "- LICENCE1" & vbLf, text)
        Assert.Contains("Parameters:" & vbLf & "P1;P2", text)
    End Sub
End Class
