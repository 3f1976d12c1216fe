' Windows form that sends a chosen file to a device over a serial port and can show what a chosen
' file holds. The path combo box keeps a history of recent files in LSettings. Selecting a file
' guesses the load mode from the file's first line, and the mode sets the serial speed.
' cmdAsenna_Click opens the port and hands the file to a transfer routine picked by file extension
' and load mode. Handlers share the stopTransfer flag: 0 while a transfer runs, 1 when it
' completed and 2 when it was stopped or failed. The info button decodes protected records with a
' character-substitution routine, and settings are saved when the form closes.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Management
Imports VB = Microsoft.VisualBasic
Imports System.Text

Public Class frmLoader
    ''' <summary>
    ''' Upper limit on how many path entries Write_History saves.
    ''' </summary>
    Public Const MAXHISTORY = 20
    ''' <summary>
    ''' hexInfo fills these from S5, S6 and S8 records: serial numbers as a comma-separated list,
    ''' license lines each starting with "- ", and the last parameters record. cmdAsenna_Click
    ''' clears the first two before a hex load.
    ''' </summary>
    Public gSarjaNumerot As String = ""
    Public gLisenssi As String = ""
    Public gParameters As String = ""
    ''' <summary>
    ''' Key given to puraSuojaus when decoding protected records.
    ''' </summary>
    Private Const PWD = "sermas"


    ''' <summary>
    ''' One coefficient, rebuilt as sign &amp; kok &amp; "." &amp; des by TyviKertoimienSiirto.
    ''' </summary>
    Public Structure parameters_t
        Dim etumerkki As String
        Dim kok As String
        Dim des As String
    End Structure

    ''' <summary>
    ''' One "~"-separated record of an SPP file as parsed by readSPPFile; dataTyyppi holds the
    ''' character used to split data into fields in etsi.
    ''' </summary>
    Public Structure sppData
        Dim muuttuja As Integer
        Dim tyyppi As Integer
        Dim data As String
        Dim dataTyyppi As String
    End Structure


    ''' <summary>
    ''' Stores the combo entries as one ";"-terminated string, dropping everything past the first
    ''' MAXHISTORY items, so three paths become "a;b;c;".
    ''' </summary>
    Private Sub Write_History()
        Dim histstr As String
        Dim i As Integer

        'Liian laajan listan katkaisu
        histstr = ""

        For i = 0 To cmdPolku.Items.Count - 1
            If i < MAXHISTORY Then histstr = histstr + cmdPolku.Items(i).ToString + ";"
        Next
        LSettings.History = histstr
    End Sub

    ''' <summary>
    ''' Rebuilds the combo list with the command-line path first, then the stored history with empty
    ''' and duplicate entries skipped. Setting SelectedIndex raises cmdPolku_SelectedIndexChanged,
    ''' which may change the load mode.
    ''' </summary>
    Private Sub Read_History(cmdStr As String)
        Dim TempStr() As String
        Dim i As Integer

        TempStr = Split(LSettings.History, ";")
        cmdPolku.Items.Clear()

        If cmdStr <> "" Then
            cmdPolku.Items.Add(cmdStr)
            cmdPolku.SelectedIndex = 0
        End If

        For i = 0 To TempStr.Length - 1
            If TempStr(i) <> "" Then
                If Not cmdPolku.Items.Contains(TempStr(i)) Then
                    cmdPolku.Items.Add(TempStr(i))
                End If
            End If
        Next

        If cmdPolku.Items.Count > 0 Then
            If cmdStr = "" Then
                ' The saved LastHex index is used only if it still points inside the rebuilt list;
                ' otherwise the first entry is selected.
                If cmdPolku.Items.Count > LSettings.LastHex Then
                    cmdPolku.SelectedIndex = LSettings.LastHex
                Else
                    cmdPolku.SelectedIndex = 0
                End If
            Else
                cmdPolku.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub SetHeaders()
        Me.Text = PROGRAM_NAME_TEXT

        Label4.Text = LoadResString(300)
        Frame3.Text = LoadResString(301)
        Frame2.Text = LoadResString(302)

        cmdOpen.Text = LoadResString(303)
        cmdAsenna.Text = LoadResString(304)
        cmdClose.Text = LoadResString(305)
        OptionLataus3.Text = LoadResString(114)
        OptionLataus3.Visible = False

        Label1.Text = ""
    End Sub

    ''' <summary>
    ''' Adds (Encrypt) or subtracts the character code of a cycling password character to each
    ''' character's 1-based position in strvalues, wrapping inside that alphabet. Characters not in
    ''' strvalues pass through unchanged, and an empty password returns the input as is.
    ''' </summary>
    Public Function puraSuojaus(MyString As String, MyPassword As String, Encrypt As Boolean) As String
        Dim i As Integer
        Dim p_Index As Integer
        Dim p_Letter As String
        Dim p_Addition As Integer
        Dim p_NewLetter As Integer
        Dim EncryptedString As String = ""

        Dim strvalues As String = "&0123456789;ABCDEFGHIJKLMNOPQRSTUVWXYZ\abcdefghijklmnopqrstuvwxyz"

        If Len(MyPassword) > 0 Then
            For i = 1 To Len(MyString)
                p_Letter = Mid(MyString, i, 1)
                p_Index = InStr(strvalues, p_Letter, CompareMethod.Binary)
                If p_Index > 0 Then
                    ' The password index is (i Mod length) + 1, so with a 6-character password,
                    ' input position 1 uses password character 2 and position 6 uses character 1.
                    p_Addition = Asc(Mid(MyPassword, ((i Mod Len(MyPassword)) + 1), 1))
                    If Encrypt Then
                        p_NewLetter = p_Index + p_Addition
                    Else
                        p_NewLetter = p_Index - p_Addition
                    End If
                    ' VB Mod keeps the sign of the dividend, so a negative difference gives a
                    ' remainder from -(L-1) to 0. Adding L then maps every result into 1..L, the
                    ' valid Mid positions.
                    p_NewLetter = p_NewLetter Mod Len(strvalues)
                    If p_NewLetter <= 0 Then
                        p_NewLetter = p_NewLetter + Len(strvalues)
                    End If
                    EncryptedString = EncryptedString + Mid(strvalues, p_NewLetter, 1)
                Else
                    EncryptedString = EncryptedString + p_Letter
                End If
            Next
        Else
            EncryptedString = MyString
        End If

        puraSuojaus = EncryptedString
    End Function

    ''' <summary>
    ''' Skips the two-character record prefix, decodes the rest and keeps only the odd-position
    ''' characters: a decoded "A1B2C3" yields "ABC".
    ''' </summary>
    Public Function puraSarjanumero(s As String) As String
        Dim t As String = ""
        Dim u As String = ""
        Dim i As Integer
        t = puraSuojaus(Mid(s, 3), PWD, False)
        For i = 1 To Len(t)
            If ((i Mod 2) = 1) Then
                u = u + Mid(t, i, 1)
            End If
        Next
        Return u
    End Function


    Private Sub hexInfo()
        Dim jatko As String = ""
        Dim ohjelma As String = ""
        Dim jatkoP As String = ""
        Dim ohjelmaP As String = ""
        Dim vanha As Boolean = False

        gSarjaNumerot = ""
        gLisenssi = ""
        gParameters = ""

        ' Text mode shows the whole file in frmInfo. Any other mode scans the file as S-records
        ' and builds one message box summary.
        If IO.File.Exists(cmdPolku.Text) Then

            If OptionLataus3.Checked = True Then
                ' Avaa ja lataa teksti-tiedoston
                Dim s As String = ""
                Dim lines() As String = File.ReadAllLines(cmdPolku.Text, gEncoding)
                For i As Integer = 0 To lines.Count - 1
                    s += lines(i) + vbCrLf
                Next
                frmInfo.Text = Path.GetFileName(cmdPolku.Text)
                frmInfo.txtInfo.Text = s
                frmInfo.ShowDialog()
            Else
                ' Seuraava hex-lause ja ohjelma
                Dim hex As New FileInfo(cmdPolku.Text)
                Dim tulos As String = ""
                tulos = "Hex-file:" & vbCrLf & hex.Name & vbCrLf & "- " & hex.LastWriteTime & vbCrLf
                Try

                    Dim r As System.IO.StreamReader = New System.IO.StreamReader(hex.FullName)
                    Dim rivi As String
                    Do
                        rivi = r.ReadLine()
                        If Not rivi Is Nothing Then

                            ' An "SI" line makes every later line be ignored, itself included.
                            If Mid(rivi, 1, 2) = "SI" Then vanha = True
                            If Not vanha Then
                                If Mid(rivi, 1, 2) = "SV" Then
                                    jatko = jatko & "- " & Mid(rivi, 3) & vbCrLf
                                End If

                                If Mid(rivi, 1, 2) = "SP" Then
                                    ohjelma = ohjelma + Mid(rivi, 3) + vbCrLf
                                End If

                                If Mid(rivi, 1, 2) = "SA" Then
                                    jatkoP = jatkoP & "- " & Mid(rivi, 3) & vbCrLf
                                End If

                                If Mid(rivi, 1, 2) = "SB" Then
                                    ohjelmaP = ohjelmaP + Mid(rivi, 3) + vbCrLf
                                End If

                                If Mid(rivi, 1, 2) = "S5" Then
                                    ' Each S5 line adds one decoded serial number followed by a
                                    ' comma; the last comma is removed after the scan.
                                    gSarjaNumerot = gSarjaNumerot & puraSarjanumero(rivi) & ","
                                End If

                                If Mid(rivi, 1, 2) = "S6" Then
                                    ' License records skip three leading characters, not two,
                                    ' before decoding.
                                    gLisenssi = gLisenssi & "- " & puraSuojaus(Mid(rivi, 4), PWD, False) & vbCrLf
                                End If

                                If Mid(rivi, 1, 2) = "S8" Then
                                    ' Each S8 record replaces the previous one, so only the last
                                    ' is shown.
                                    gParameters = puraSuojaus(Mid(rivi, 3), PWD, False) & vbCrLf
                                End If
                            End If

                        End If
                    Loop Until rivi Is Nothing

                    r.Close()


                    ' The original and protected sections appear only when both SV and SP lines
                    ' were found.
                    If jatko <> "" And ohjelma <> "" Then
                        tulos = tulos + vbCrLf + "Original hex programs: " + vbCrLf
                        tulos = tulos + "- " + ohjelma
                        tulos = tulos + jatko

                        tulos = tulos + vbCrLf + "Protected hex programs: " + vbCrLf
                        tulos = tulos + "- " + ohjelmaP
                        tulos = tulos + jatkoP

                    End If

                    If gSarjaNumerot <> "" Then
                        ' Drops the trailing comma added after the last serial number.
                        gSarjaNumerot = gSarjaNumerot.Trim().Remove(gSarjaNumerot.Length - 1)
                        tulos = tulos & vbCrLf & "Serialnumbers: " & vbCrLf & gSarjaNumerot & vbCrLf & vbCrLf
                    End If

                    If gLisenssi <> "" Then
                        ' Removing two characters drops the final vbCrLf after the last license
                        ' line.
                        gLisenssi = gLisenssi.Remove(gLisenssi.Length - 2)
                        tulos = tulos & "License: " & vbCrLf & gLisenssi & vbCrLf
                    End If

                    If gParameters <> "" Then
                        tulos = tulos & vbCrLf & "Parameters:" & vbCrLf & gParameters

                    End If

                    tulos += vbCrLf
                    MsgBox(tulos, MsgBoxStyle.Information, PROGRAM_NAME_TEXT)

                Catch ex As Exception
                    UIErrorBox(hex.Name,, ex)
                End Try

            End If
        End If

    End Sub

    ''' <summary>
    ''' Tag "1" makes cmdAsenna start a transfer. Tag "0" turns it into a stop button while the rest
    ''' of the UI is locked.
    ''' </summary>
    Public Sub EnableButtons(s As Boolean)

        If s Then
            cmdAsenna.Text = LoadResString(304)
            cmdAsenna.Tag = "1"

            cmdOpen.Enabled = True
            cmdClose.Enabled = True
            cmdPolku.Enabled = True

            Frame2.Enabled = True
            cmbSerialPort.Enabled = True
            cmdInfo.Enabled = True
        Else
            cmdAsenna.Text = LoadResString(306)
            cmdAsenna.Tag = "0"

            cmdOpen.Enabled = False
            cmdClose.Enabled = False
            cmdPolku.Enabled = False

            Frame2.Enabled = False
            cmbSerialPort.Enabled = False
            cmdInfo.Enabled = False

            Me.Focus()
        End If


    End Sub

    ''' <summary>
    ''' Saves the history, port, last selected path index and load mode before closing the port.
    ''' stopTransfer = 2 ends any transfer loop that is still pumping events.
    ''' </summary>
    Private Sub frmLoader_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dim loadmode As String = "0"


        ' suljetaan hex-lataus ikkuna (jos on avoinna)


        stopTransfer = 2
        Write_History()

        ' Kirjoitetaan valitun portin rekisteri-arvo (yhteensopivuus)

        If cmbSerialPort.SelectedIndex > -1 Then
            ' serialports is indexed in step with the combo box items, so the combo index picks
            ' the matching stored port value.
            LSettings.Port = serialports(cmbSerialPort.SelectedIndex).rekisteri
        End If

        ' Kirjoitetaan viimeisin ladattu hex-tiedoston index
        If cmdPolku.SelectedIndex <> -1 Then
            LSettings.LastHex = cmdPolku.SelectedIndex
        Else
            LSettings.LastHex = 0
        End If

        ' Kirjoitetaan isäntä-ohjelmassa valittu latausmoodi
        If OptionLataus0.Checked Then loadmode = "0"
        If OptionLataus1.Checked Then loadmode = "1"
        If OptionLataus2.Checked Then loadmode = "2"
        If OptionLataus3.Checked Then loadmode = "3"
        If OptionLataus4.Checked Then loadmode = "4"
        LSettings.LoadMode = loadmode
        TallennaAsetukset(LSettings, 4422)

        suljeSarjaportti(SerialPort1)
    End Sub

    Private Sub frmLoader_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'suljetaan hex-lataus ikkuna (jos on avoinna)
        stopTransfer = 2
    End Sub

    Private Sub frmLoader_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        start = True

        setProgressBar(ProgressBar1, 0, False)

        SetHeaders()

        txtSerialNumber.Text = ""

        ' Debug-tila: showServiceMode
        ' Loader.exe service
        If LSettings.serviceMode = "1" Then
            GroupBoxService.Visible = True
        End If

        ' muodostetaan liitäntä(Serial Port)-yhdistelmälaatikko
        muodostaSarjaporttiCombo(cmbSerialPort, LSettings.Port, 0)
        ' Checking a radio button raises OptionLataus_CheckedChanged, which also sets
        ' LSettings.LoadingSpeed.
        EnableButtons(True)

        ' asetetaan isäntä-ohjelmassa valittu latausmoodi
        If LSettings.LoadMode = "0" Then OptionLataus0.Checked = True
        If LSettings.LoadMode = "1" Then OptionLataus1.Checked = True
        If LSettings.LoadMode = "2" Then OptionLataus2.Checked = True
        If LSettings.LoadMode = "3" Then OptionLataus3.Checked = True
        If LSettings.LoadMode = "4" Then OptionLataus4.Checked = True

        Dim s As String

        If CmdLine <> "" Then
            CmdLine = Trim(CmdLine)
            s = CmdLine
        Else
            s = ""
        End If

        ' Noudetaan yleisristä danat
        ' Lisätään paneliin viimeksi ladattu hex-tiedosto
        Read_History(s)
        ' Cleared so the command-line path is only put into the history once.
        CmdLine = ""

        start = False
    End Sub

    Private Sub cmdPolku_KeyDown1(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmdPolku.KeyDown
        ' Delete removes the selected path only while more than one remains, so the list never
        ' becomes empty this way.
        If e.KeyCode = Keys.Delete And cmdPolku.Items.Count > 1 Then
            cmdPolku.Items.Remove(cmdPolku.SelectedItem)
            If cmdPolku.Items.Count > 0 Then cmdPolku.SelectedIndex = 0
        End If
    End Sub

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        Dim initialPath As String
        Dim i As Integer

        initialPath = LSettings.LastPath
        If Not Directory.Exists(initialPath) Then
            initialPath = Application.StartupPath
        End If

        OpenFileDialog1.InitialDirectory = initialPath
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = LoadResString(307) & "(*.hex)|*.hex|(*.*)|*.*|(*.txt)|*.txt"
        If OptionLataus3.Checked = True Then
            OpenFileDialog1.DefaultExt = ".txt"
        Else
            OpenFileDialog1.DefaultExt = ".hex"
        End If

        On Error GoTo Handler
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
DoAgain:
            ' Removing an item changes the collection being looped over, so the scan restarts from
            ' DoAgain until no copy of the chosen path is left.
            For i = 0 To cmdPolku.Items.Count - 1
                If cmdPolku.Items(i).ToString = OpenFileDialog1.FileName Then
                    cmdPolku.Items.Remove(OpenFileDialog1.FileName)
                    GoTo DoAgain
                End If
            Next

            ' Going through -1 makes the selection change to 0 raise SelectedIndexChanged even
            ' when index 0 was already selected, so the new file's load mode gets detected.
            cmdPolku.SelectedIndex = -1
            cmdPolku.Items.Insert(0, OpenFileDialog1.FileName)
            cmdPolku.SelectedIndex = 0

            LSettings.LastPath = Path.GetDirectoryName(OpenFileDialog1.FileName)
            TallennaAsetukset(LSettings, 128)
        End If

        Exit Sub
Handler:
        UIErrorBox("File open error", Err(), Nothing)
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        stopTransfer = 2
        Me.Close()
    End Sub

    Private Sub OptionLataus_CheckedChanged(sender As Object, e As EventArgs) Handles OptionLataus1.CheckedChanged, OptionLataus2.CheckedChanged, OptionLataus3.CheckedChanged, OptionLataus0.CheckedChanged, OptionLataus4.CheckedChanged
        Dim mode As Integer = 0
        ' The Tag of each radio button holds its mode digit, which is stored as the load mode and
        ' mapped to a serial speed below.
        LSettings.LoadMode = CType(sender, RadioButton).Tag.ToString()
        mode = CType(CType(sender, RadioButton).Tag, Integer)
        ' Mode 4 uses 115200, mode 0 uses 38400 and modes 1 to 3 use 9600; cmdAsenna_Click opens
        ' the port at this speed.
        If mode = 4 Then
            LSettings.LoadingSpeed = "115200"
            Frame3.Text = LoadResString(301)
        End If
        If mode = 0 Then
            LSettings.LoadingSpeed = "38400"
            Frame3.Text = LoadResString(301)
        End If
        If mode = 1 Or mode = 2 Or mode = 3 Then
            LSettings.LoadingSpeed = "9600"
            Frame3.Text = LoadResString(301)
        End If

    End Sub


    ''' <summary>
    ''' Splits the file on "~" and parses each record as "&lt;muuttuja&gt; &lt;tyyppi&gt;
    ''' &lt;data&gt;". The piece after the last "~" is ignored, and parsing stops after the first
    ''' record whose muuttuja is above 900. A record without a leading space and integer makes the
    ''' Substring or CType call throw.
    ''' </summary>
    Private Sub readSPPFile(filename As String, k As List(Of sppData))
        Dim tiedosto As String
        Dim rivit() As String
        Dim i As Integer
        Dim sepIndex As Integer
        Dim sep2Index As Integer
        Dim r As sppData
        Dim tyyppi As String

        Dim sr As New IO.StreamReader(filename, gEncoding)
        tiedosto = sr.ReadToEnd()
        sr.Close()
        rivit = tiedosto.Split("~"c)
        For i = 0 To rivit.Count - 2
            r = New sppData()
            sepIndex = rivit(i).IndexOf(" ")
            r.muuttuja = CType(rivit(i).Substring(0, sepIndex), Integer)
            sep2Index = rivit(i).IndexOf(" ", sepIndex + 1)
            If sep2Index > 0 Then
                r.tyyppi = CType(rivit(i).Substring((sepIndex + 1), (sep2Index - sepIndex - 1)), Integer)
                tyyppi = rivit(i).Substring(sep2Index + 1, 1)

                ' Mika ihme merkki CR-LF tuloksena?, sitten kun edelliset on muutettu (string-parser)
                If tyyppi <> vbLf Then tyyppi = " "

                ' Because tyyppi is forced to " " unless it is a line feed, data starts right
                ' after the second space, or right after the line feed. For example, "170 11 1 2
                ' 3" gives muuttuja 170, tyyppi 11, data "1 2 3" and dataTyyppi " ".
                If tyyppi = " " Or tyyppi = vbLf Then
                    If tyyppi = " " Then
                        sep2Index = sep2Index - 1

                    End If

                    r.data = rivit(i).Substring(sep2Index + 2)
                    r.dataTyyppi = tyyppi
                Else
                    r.data = ""
                    r.dataTyyppi = ""
                End If
            Else
                ' With only one space, as in "5 2", the whole rest becomes data ("2") and tyyppi
                ' is 0.
                r.tyyppi = 0
                r.dataTyyppi = ""
                r.data = rivit(i).Substring(sepIndex + 1)
            End If
            k.Add(r)
            If r.muuttuja > 900 Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Linear search for the first record with muuttuja m and tyyppi t, where t = 0 accepts any
    ''' type. With l = 0 the whole data is returned; with l &gt; 0 the l-th field split on
    ''' dataTyyppi is returned, so data "1 2 3" with l = 2 gives "2". It returns "" when nothing
    ''' matches, and then currentIndex is left unchanged.
    ''' </summary>
    Private Function etsi(startIndex As Integer, endIndex As Integer, lista As List(Of sppData), m As Integer, t As Integer, Optional l As Integer = 0, Optional ByRef currentIndex As Integer = 0) As String
        Dim i As Integer
        Dim r As String = ""
        For i = startIndex To endIndex

            If lista(i).muuttuja = m And (lista(i).tyyppi = t Or t = 0) Then
                If l = 0 Then
                    r = lista(i).data
                End If
                If l > 0 Then
                    r = lista(i).data.Split(CChar(lista(i).dataTyyppi))(l - 1)
                End If
                currentIndex = i

                Exit For
            End If
        Next
        Return r
    End Function

    ''' <summary>
    ''' Only ".SPP" files produce output, so ".SPI" returns "". After the user confirms four
    ''' looked-up values, it builds "profile;counter;" followed by 60 "signint.dec;" coefficients.
    ''' An empty result tells cmdAsenna_Click not to send anything.
    ''' </summary>
    Private Function TyviKertoimienSiirto(filename As String, paate As String) As String
        Dim i, j As Integer

        Dim Tulos As String
        'tehdaskertoimet
        Dim kertoimet(3, 11) As String
        Dim nimat(11) As String
        Dim temp As parameters_t

        Dim lista As New List(Of parameters_t)

        nimat = {"a00", "a01", "a02", "a03", "a04", "a10", "a11", "a12", "a13", "a20", "a21", "a22"}
        lista.Clear()
        Tulos = ""

        For i = 0 To 3
            For j = 0 To 11
                kertoimet(i, j) = ""
            Next
        Next

        If paate = ".SPP" Then
            Dim k As New List(Of sppData)
            Dim indexA As Integer
            Dim profiiliArvo As String
            Dim laskuriArvo As String
            Dim pVerokerroin As String
            Dim pNollakohta As String

            k.Clear()

            readSPPFile(filename, k)
            profiiliArvo = etsi(0, k.Count - 1, k, 2, 5, , indexA)
            laskuriArvo = etsi(0, k.Count - 1, k, 2, 6, , indexA)
            pVerokerroin = etsi(0, k.Count - 1, k, 5, 2, , indexA)
            pNollakohta = etsi(0, k.Count - 1, k, 200, 2, , indexA)


            ' Cancel leaves Tulos empty, so nothing is sent.
            If MsgBox("Tyviprofiili funktion kertoimien siirto mittasaksiin" & vbNewLine & "2_5 = " & profiiliArvo & vbNewLine & "2_6 = " & laskuriArvo & vbNewLine & "5_2 = " & pVerokerroin & vbNewLine & "200_2 = " & pNollakohta, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim indextype As Integer = 1
                Dim lkmIndex As Integer
                For lkmIndex = 0 To 59
                    temp = New parameters_t
                    Dim lkm170 As String = ""
                    Dim lkm171 As String = ""

                    ' In each block of 15 positions, offsets 9, 13 and 14 are fixed to 0.0 and use
                    ' no field. The other 48 positions read fields 1..48 of records 170/11
                    ' (integer part) and 170/12 (decimal part) in order.
                    Select Case lkmIndex

                        'Ei mutkia
                        Case 9, 13, 14, 24, 28, 29, 39, 43, 44, 54, 58, 59
                            temp.kok = "0"
                            temp.des = "0"
                            temp.etumerkki = ""
                        Case Else
                            ' A leading "-" is moved into etumerkki so kok holds only the digits.
                            lkm170 = etsi(0, k.Count - 1, k, 170, 11, indextype, indexA)
                            temp.etumerkki = ""
                            If Mid(lkm170, 1, 1) = "-" Then
                                temp.etumerkki = "-"
                                lkm170 = Mid(lkm170, 2)
                            End If
                            temp.kok = lkm170
                            lkm171 = etsi(0, k.Count - 1, k, 170, 12, indextype, indexA)
                            ' The decimal field is taken as nine digits: "5000000" is padded to "
                            ' 5000000", trailing zeros are trimmed to "  5", and the spaces become
                            ' zeros, giving "005", so kok "3" becomes 3.005. A "0" field gives
                            ' "3.0".
                            If lkm171 <> "0" Then
                                lkm171 = Space(9 - Len(lkm171)) + lkm171
                                lkm171 = lkm171.TrimEnd("0"c)
                            End If
                            temp.des = lkm171.Replace(" ", "0")

                            indextype += 1
                    End Select

                    lista.Add(temp)
                Next
                ' pVerokerroin and pNollakohta only appear in the confirmation dialog and are not
                ' part of the result.
                Tulos = profiiliArvo & ";" & laskuriArvo & ";"
                For Each l In lista
                    Tulos = Tulos & l.etumerkki & l.kok & "." & l.des & ";"
                Next
            End If

        End If

        Return Tulos
    End Function


    Private Sub cmdAsenna_Click(sender As Object, e As EventArgs) Handles cmdAsenna.Click

        Dim Ehto As String
        Dim str As String
        Dim b As Boolean

        ' Tag "0" means a transfer is running. The click is reached while the transfer routines
        ' call Application.DoEvents, and it stops the transfer through stopTransfer = 2.
        If cmdAsenna.Tag.ToString = "1" Then

            b = avaaSarjaportti(SerialPort1, cmbSerialPort, LSettings.LoadingSpeed)

            If b = True Then

                stopTransfer = 0
                EnableButtons(False)

                Label1.Text = LoadResString(311)


                ' The last four characters, upper-cased, choose the transfer, so "x.par" and
                ' "X.PAR" both match ".PAR".
                Ehto = VB.UCase(VB.Right(cmdPolku.Text, 4))


                ' Lataus PACE_II caliper ".par"
                If Ehto = ".PAR" Then
                    ParSiirto(cmdPolku.Text, ProgressBar1, SerialPort1)
                    My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
                    If stopTransfer = 2 Then
                        Label1.Text = ""
                    Else
                        Label1.Text = LoadResString(312)
                    End If

                    Application.DoEvents()

                ElseIf Ehto = ".SPI" OrElse Ehto = ".SPP" Then
                    str = TyviKertoimienSiirto(cmdPolku.Text, Ehto)
                    If str <> "" Then
                        TyvikertoimetToCaliper(str, ProgressBar1, SerialPort1)
                        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
                        Label1.Text = LoadResString(312)
                        Application.DoEvents()
                    End If

                Else
                    ' Mode 4 uses the BT hex loader, mode 3 sends a text file line by line, and
                    ' any other mode goes to loadHexToCaliper with the mode as a byte and the
                    ' serial number typed in the box.
                    If LSettings.LoadMode <> "4" Then
                        If LSettings.LoadMode = "3" Then
                            sendTXTFile(cmdPolku.Text, ProgressBar1, SerialPort1)
                        Else
                            gSarjaNumerot = ""
                            gLisenssi = ""
                            SerialNumber = txtSerialNumber.Text
                            loadHexToCaliper(cmdPolku.Text, CByte(LSettings.LoadMode), ProgressBar1, SerialPort1)
                        End If
                    Else
                        hexToBTCaliper(cmdPolku.Text, CByte(LSettings.LoadMode), ProgressBar1, SerialPort1)
                    End If

                    ' Success is reported only when the routine left stopTransfer at 1; the serial
                    ' number box is then cleared for the next device.
                    If stopTransfer = 1 Then
                        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
                        Label1.Text = LoadResString(312)
                        txtSerialNumber.Text = ""
                        Application.DoEvents()
                    End If
                End If


                EnableButtons(True)

            End If

            suljeSarjaportti(SerialPort1)

        Else
            ' inData is cleared when stopping.
            stopTransfer = 2
            inData = ""
            EnableButtons(True)
        End If

        ' A stopped or failed transfer resets the progress bar.
        If stopTransfer = 2 Then setProgressBar(ProgressBar1, 0, True)

    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click
        hexInfo()
    End Sub

    Private Sub cmbSerialPort_DropDown(sender As Object, e As EventArgs) Handles cmbSerialPort.DropDown
        Frame3.Text = LoadResString(301) + " ..."
        muodostaSarjaporttiCombo(cmbSerialPort, LSettings.Port, 0)
        Frame3.Text = LoadResString(301)
    End Sub

    ''' <summary>
    ''' Only the first line of the file is examined. An empty file counts as one empty line.
    ''' </summary>
    Public Sub tunnistaSaksienMalli(hexFile As String)
        Dim s() As String
        Dim r As String

        If File.Exists(hexFile) Then
            'Tutkitaan ladattava ohjelma

            s = File.ReadAllLines(hexFile)
            r = If(s.Length > 0, s(0), "")

            ' The first line's prefix picks at most one mode: S3 or S4 and SI14CA pick 0, S0 or S2
            ' pick 1, ":" picks 2 and SI14BT picks 4. Any other first line leaves the current mode
            ' as it was.
            If r.Length > 1 Then
                If r.Substring(0, 2) = "S4" Or r.Substring(0, 2) = "S3" Then OptionLataus0.Checked = True
            End If
            If r.Length > 5 Then
                If r.Substring(0, 6) = "SI14CA" Then OptionLataus0.Checked = True
            End If

            If r.Length > 1 Then
                If r.Substring(0, 2) = "S2" Or r.Substring(0, 2) = "S0" Then OptionLataus1.Checked = True
            End If

            If r.Length > 0 Then
                If r.Substring(0, 1) = ":" Then OptionLataus2.Checked = True
            End If
            If r.Length > 5 Then
                If r.Substring(0, 6) = "SI14BT" Then OptionLataus4.Checked = True
            End If
        End If

    End Sub

    Private Sub cmdPolku_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmdPolku.SelectedIndexChanged
        ' tunnistetaan hexin ja mittasaksien malli
        tunnistaSaksienMalli(cmdPolku.Text)

        ' The info button is shown when LSettings.Info is "1", or when it is "0" and text mode is
        ' selected; any other value hides it.
        cmdInfo.Visible = False
        If LSettings.Info = "1" Then cmdInfo.Visible = True
        If LSettings.Info = "0" And OptionLataus3.Checked = True Then cmdInfo.Visible = True

    End Sub

    ''' <summary>
    ''' Sends each line with a CR-LF at 10 ms intervals and returns -1 if the file does not exist.
    ''' Because lineCount stays 0, every line advances the bar by its length plus 2. For a
    ''' single-byte encoding with CR-LF line ends, this adds up to the file's byte length used as
    ''' the bar maximum.
    ''' </summary>
    Private Function sendTXTFile(fileName As String, b As ProgressBar, sp As SerialPort) As Integer

        Dim sr As StreamReader
        Dim s As String
        Dim maxPituus As Integer = 0
        Dim rivinPituus As Integer = 0
        Dim lineCount As Integer = 0

        If Not IO.File.Exists(fileName) Then
            sendTXTFile = -1
            Exit Function
        End If

        Dim content() As String = File.ReadAllLines(fileName)
        Dim FI As New IO.FileInfo(fileName)
        lineCount = 0

        maxPituus = CInt(FI.Length)

        setProgressBar(b, maxPituus, False)
        updateProgressBar(b, 0, False)
        stopTransfer = 0

        sr = My.Computer.FileSystem.OpenTextFileReader(fileName, gEncoding)
        sp.Encoding = gEncoding

        Try
            Do

                s = sr.ReadLine()
                Application.DoEvents()
                ' DoEvents lets a stop click set stopTransfer to 2, which ends the loop. End of
                ' file sets 1, the success value cmdAsenna_Click checks.
                If stopTransfer = 0 Then
                    If s Is Nothing Then
                        stopTransfer = 1
                    Else
                        sp.Write(s + vbNewLine)
                        Thread.Sleep(10)
                        If lineCount = 0 Then
                            rivinPituus = s.Length + 2  ' crlf
                        Else
                            rivinPituus = 1
                        End If
                        updateProgressBar(b, rivinPituus, True)
                    End If
                End If
            Loop While stopTransfer = 0

        Catch ex As Exception
            UIErrorBox(LoadResString(414), Nothing, ex)
            stopTransfer = 2
        End Try

        sr.Close()
        sp.Close()
        setProgressBar(b, 0, True)
        sendTXTFile = Ok

    End Function


End Class
