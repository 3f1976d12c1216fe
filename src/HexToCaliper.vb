' Sends files and command strings from the PC to a caliper over a serial port while driving a
' shared progress bar. The two file loaders attach dataReceivedHandler, reset inData and
' stopTransfer, then poll in loops that call Application.DoEvents while the handler appends
' incoming text to inData. Each loop sends the next line only after finding an acknowledgement in
' inData, and clears inData before waiting again. stopTransfer is 0 while running, 1 on normal
' completion and 2 on abort, and each loop ends on any non-zero value. When they finish, the
' loaders detach the handler and close the port they were given.
Imports System.IO.Ports
Imports System.Threading
Imports System.Timers
Module HexToCaliper
#Region "Common"
    ''' <summary>
    ''' Because this is Public, a 2 written elsewhere during DoEvents ends the running loop, and
    ''' updateProgressBar ignores updates from then on.
    ''' </summary>
    Public stopTransfer As Integer
    Public transferMax As Long                      'transferredMax Max value of progressbar
    Public transferCur As Long                      'transferredCur Current value of progressbar
    Private gTransferType As Integer = 0            'Service/Traffic
    Public SerialNumber As String
    Private sp As SerialPort
    ''' <summary>
    ''' Appended to by dataReceivedHandler and cleared by the transfer loops before each wait, so
    ''' each check sees only replies that arrived after the last send.
    ''' </summary>
    Public inData As String
    Private transferStatus As Integer

    ''' <summary>
    ''' Line feed followed by a dash; the loader only tests whether it appears anywhere in inData.
    ''' </summary>
    Private Const CALIPER_ACK As String = vbLf & "-"
    ''' <summary>
    ''' ASCII ACK, NAK and EOT control codes used by hexToBTCaliper, where NAK also signals that the
    ''' caliper is ready to start.
    ''' </summary>
    Private Const BTCALIPER_ACK As Integer = 6
    Private Const BTCALIPER_NAK As Integer = 21
    Private Const BTCALIPER_EOT As Integer = 4
    Private timerStop As Boolean

    ''' <summary>
    ''' The bar itself always runs from 0 to 100; the real units (bytes, lines or characters) are
    ''' kept in transferMax and transferCur, which are reset here.
    ''' </summary>
    Public Sub setProgressBar(ByVal b As ProgressBar, ByVal max As Long, showPercent As Boolean)
        transferMax = max
        transferCur = 0
        b.Maximum = 100
        b.Minimum = 0
        b.Value = 0
    End Sub

    ''' <summary>
    ''' Adds value to transferCur and rounds the ratio to a percent with CInt. For example, with max
    ''' 2000, adding 500 and then 300 shows 25 and then 40. Once stopTransfer is 2 the bar keeps its
    ''' last value.
    ''' </summary>
    Public Sub updateProgressBar(ByVal b As ProgressBar, ByVal value As Long, showPercent As Boolean)
        If stopTransfer = 2 Then Exit Sub
        Dim val As Integer

        transferCur = transferCur + value
        val = CInt((transferCur / transferMax) * 100)
        b.Value = val

        If showPercent Then
            frmLoader.Label1.Text = val.ToString & "%"
        End If

    End Sub

    ''' <summary>
    ''' Sends a text file line by line, each line only after the caliper acknowledges the previous
    ''' one. Types 0, 1, 2 and 4 run the transfer, and other types go straight to cleanup. Returns
    ''' -1 for a missing file and Ok on every other path, so an abort is visible only as
    ''' stopTransfer 2.
    ''' </summary>
    Public Function loadHexToCaliper(ByVal hexFile As String, ByVal type As Byte, ByVal b As ProgressBar, ByVal sp As SerialPort) As Integer
        Dim outStream As IO.StreamReader
        Dim data As String
        Dim outByte As String = ""
        Dim HexLineCount As Integer = 0
        Dim bMax As Integer = 0
        Dim bCur As Integer = 0
        Dim type7Transfer As Integer = 0
        Dim ZeroByte As Boolean = False

        If Not IO.File.Exists(hexFile) Then Return -1 : Exit Function
        Dim data2() As String = System.IO.File.ReadAllLines(hexFile)

        ' A first line starting with "SI" counts progress as one unit per sent line and sets
        ' ZeroByte, so V, P, A, B and 6 to 8 lines are sent rather than skipped. Otherwise
        ' progress is measured against the file's byte length.
        If Left(data2(0), 2) = "SI" Then
            type7Transfer = 1
            bMax = data2.Count
            ZeroByte = True
        Else
            Dim X As IO.FileInfo = New IO.FileInfo(hexFile)
            type7Transfer = 0
            bMax = X.Length
        End If

        setProgressBar(b, bMax, False)
        updateProgressBar(b, 0, False)

        inData = ""
        AddHandler sp.DataReceived, AddressOf dataReceivedHandler
        stopTransfer = 0
        transferStatus = 0

        ' Open the file.
        outStream = My.Computer.FileSystem.OpenTextFileReader(hexFile)

        Dim time1 As DateTime = Now
        Dim spCheckCount As Integer = 0

        ' A write that cannot finish within 10 seconds throws, and the Catch below turns that into
        ' an abort.
        sp.WriteTimeout = 10000
        gTransferType = 0
        Try
            If type = 0 Or type = 1 Or type = 2 Or type = 4 Then
                ' A lone CR prompts the caliper for its first acknowledgement.
                sp.Write(vbCr)
                transferStatus = 1
                inData = ""

                Do
                    ' DoEvents keeps the UI and a stop request alive while waiting, and is skipped
                    ' when data is already pending.
                    If inData = "" Then Application.DoEvents()
                    If inData.Contains(CALIPER_ACK) Then
                        ' Restarting time1 at each acknowledgement makes the timeout below measure
                        ' the silence since the last acknowledgement, not the whole transfer.
                        time1 = Now
                        inData = ""
                        ' Blank lines and lines whose second character is "0" are skipped. With
                        ' type 2 every line is sent and the loop exits after one line.
                        Do
                                data = outStream.ReadLine
                            If data Is Nothing Then
                                stopTransfer = 1
                                Exit Do
                            End If
                            If type = 2 Then
                                sp.Write(data & vbCr)
                                updateProgressBar(b, data.Length + 2, True)
                                If data.Contains(":00") Then HexLineCount += 1
                                If HexLineCount = 2 Then stopTransfer = 1 'One byte transfer json lukee yli tason (Line counter)
                                Exit Do
                            Else
                                outByte = Mid(data, 2, 1)
                            End If
                        Loop Until outByte <> "0" AndAlso data <> ""
                        If data <> vbNullString And type <> 2 Then
                            ' Kind 5 lines are not sent. Putting CALIPER_ACK into inData makes the
                            ' next pass read the following line without waiting for the device.
                            If (outByte = "5") Then
                                'Sarjanumeroita kerätään talteen jos halutaan lähettää vaatimus "rekisterien tyhjennys" jälkeen kaikille
                                'joille siirretty rekisteritiedostot. Sovellus tarkistaa löytyykö lähetettävä rekisteri tallennettujen
                                'sarjanumeroiden listasta (gSarjaNumerot)
                                gTransferType = 1
                                frmLoader.gSarjaNumerot = frmLoader.gSarjaNumerot & frmLoader.puraSarjanumero(data) & ","

                                inData = CALIPER_ACK
                            ElseIf ZeroByte = False AndAlso (outByte = "V" Or outByte = "P" Or outByte = "A" Or outByte = "B" Or outByte = "5" Or outByte = "6" Or outByte = "7" Or outByte = "8") Then
                                'VERSIO, PAKKAUSPÄIVÄ, APIDATA0/1(Jatkossa ei siirreta pakettina vaan ohitetaan kokonaan. Antotieto:näyte:Basic(Uusi)),
                                '<TOIMISTON LÄPIVIENTI> puretaan vain <HeU Generator> ohjelmalla.
                                inData = CALIPER_ACK
                            ElseIf outByte = "9" AndAlso IsNumeric(SerialNumber) Then
                                'Lisätään etunollat sarjanumeroon:
                                SerialNumber = StrDup(5 - SerialNumber.Length, "0") & SerialNumber
                                'Lisätään linjaan sarjanumero tarkastusta varten (sarjanumero löytyy siirron jälkeen saksistä):
                                data = data & "0" & SerialNumber
                                ' The serial number has just been padded to five digits, e.g. "42"
                                ' becomes "00042", and the line goes out with "0" and that number
                                ' appended.
                                sp.Write(data & vbCr)
                                ' The +2 counts a two-byte line ending, so for CR LF files the sum
                                ' approaches the FileInfo length used as transferMax.
                                If type7Transfer = 0 Then
                                    bCur = data.Length + 2
                                Else
                                    bCur = 1
                                End If
                                updateProgressBar(b, bCur, True)
                            Else
                                sp.Write(data & vbCr)
                                If type7Transfer = 0 Then
                                    bCur = data.Length + 2
                                Else
                                    bCur = 1
                                End If
                                updateProgressBar(b, bCur, True)
                            End If
                            ' A kind 9 or E line is the last one; the loop ends with stopTransfer
                            ' 1 once it has been written.
                            If outByte = "9" Or outByte = "E" Then stopTransfer = 1
                        End If
                    End If
                    Dim dif As TimeSpan = Now - time1
                    ' Aborts when more than 30 seconds have passed since the last acknowledgement.
                    If dif.Seconds > 30 Then stopTransfer = 2
                    ' While bCur is still 0, CR is resent whenever the elapsed seconds exceed the
                    ' last resend point by more than 2, e.g. at 3, 6 and 9 seconds.
                    If bCur = 0 And dif.Seconds > spCheckCount + 2 Then
                        spCheckCount = dif.Seconds
                        sp.Write(vbCr)
                    End If
                Loop Until stopTransfer <> vbFalse
                'Rerase (kaikki rekisterit) jaa yksittäinen rekisteri
                If stopTransfer = 1 And type <> 2 Then
                    ' This check runs only if a kind 5 line was seen or the serial number is
                    ' "99999". The caliper's reply decides whether ans becomes "1".
                    If gTransferType = 1 Or SerialNumber = "99999" Then
                        Dim ans As String = "0" ' (0=Cancel transfer, 1=>, 2>>)
                        frmLoader.Label1.Text = Loader.LoadResString(315)
                        inData = ""
                        Do
                            Application.DoEvents()
                        Loop Until stopTransfer = 2 Or inData.Contains("*") Or inData.Contains("EE")
                        'Sarjanumeron tarkastus
                        If Not inData.Contains("EE") Then
                            ' A "*" reply is answered with "?" after 100 ms, which requests the
                            ' "#...&" reply. An "EE" reply leaves ans at "0".
                            If inData.Contains("*") Then
                                Thread.Sleep(100)
                                sp.Write("?")
                                inData = ""
                            End If
                            If stopTransfer <> 2 Then
                                Do
                                    Application.DoEvents()
                                Loop Until (inData.Contains("#") And inData.Contains("&")) Or (inData.Contains("EE")) Or (stopTransfer = 2)
                                If inData.Contains("EE") Then stopTransfer = 2
                                If stopTransfer <> 2 Then
                                    Try
                                        Dim start As Integer = InStr(inData, "#")
                                        Dim fin As Integer = InStr(inData, "&")
                                        Dim vastaus As String = Mid(inData, start + 1, fin - start - 1)
                                        ' Only a reply with "#" first and "&" at position 9, i.e.
                                        ' exactly seven characters between them, is decoded. The
                                        ' characters at offsets 0, 2, 4, 5 and 6 are each shifted
                                        ' by a fixed amount into five characters, and offsets 1
                                        ' and 3 are ignored.
                                        If start = 1 And fin = 9 And vastaus.Length = 7 Then
                                            Dim Arvo As Integer() = New Integer(5) {}
                                            Arvo(0) = Asc(vastaus.Chars(0))
                                            Arvo(1) = Asc(vastaus.Chars(2)) - 20
                                            Arvo(2) = Asc(vastaus.Chars(4)) - 27
                                            Arvo(3) = Asc(vastaus.Chars(5))
                                            Arvo(4) = Asc(vastaus.Chars(6)) - 59
                                            vastaus = Chr(Arvo(0)) & Chr(Arvo(1)) & Chr(Arvo(2)) & Chr(Arvo(3)) & Chr(Arvo(4))
                                            If LSettings.serviceMode = "1" Then frmLoader.Label2.Text = vastaus
                                            ' The decoded text is accepted if it appears in the
                                            ' list built from kind 5 lines, and always accepted
                                            ' when the serial number is "99999".
                                            If frmLoader.gSarjaNumerot.Contains(vastaus) Then ans = "1"
                                            If SerialNumber = "99999" Then ans = "1"
                                        End If
                                    Catch
                                        ' A malformed reply, e.g. "&" before "#", which gives Mid
                                        ' a negative length, counts as a rejection.
                                        ans = "0"
                                    End Try
                                End If
                            End If
                        End If
                        ' Sends the verdict eleven times, 25 ms apart.
                        For x As Integer = 0 To 10
                            sp.Write(ans)
                            Thread.Sleep(25)
                        Next
                        If ans = "0" Then
                            stopTransfer = 2
                            MsgBox(Loader.LoadResString(316), MsgBoxStyle.Critical)
                        End If
                        ' On acceptance the bar is filled by adding the remaining transferMax -
                        ' transferCur.
                        If ans = "1" Then updateProgressBar(b, transferMax - transferCur, True)
                    End If
                    ' If no kind 5 line was handled, fifty CRs follow the completed transfer.
                    If gTransferType = 0 Then
                        For x As Integer = 1 To 50
                            sp.Write(vbCr)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a write timeout, is reported and marks the transfer as
            ' aborted; the cleanup below still runs.
            UIErrorBox(Loader.LoadResString(414),, ex)
            stopTransfer = 2
        End Try
        loadHexToCaliper = Ok
        ' The reader, the handler and the port are all released here, so the caller must reopen
        ' the port before the next transfer.
        outStream.Close()

        RemoveHandler sp.DataReceived, AddressOf dataReceivedHandler
        sp.Close()

        If stopTransfer = 2 Then
            frmLoader.Label1.Text = Loader.LoadResString(310)
        End If
    End Function

    ''' <summary>
    ''' SerialPort raises this on its own event thread. It appends whatever is buffered to inData
    ''' for the polling loops to read and clear.
    ''' </summary>
    Private Sub dataReceivedHandler(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        Dim sp As SerialPort = CType(sender, SerialPort)
        inData &= sp.ReadExisting
    End Sub

    ''' <summary>
    ''' Because AutoReset is False, this fires once per timer1.Start and only sets timerStop.
    ''' </summary>
    Private Sub lahetaTimerEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
        timerStop = True
    End Sub

    ''' <summary>
    ''' The event is never signalled, so WaitOne simply blocks the calling thread for ms
    ''' milliseconds.
    ''' </summary>
    Private Sub Wait(ByVal ms As Integer)
        Dim completed As New ManualResetEvent(False)
        completed.WaitOne(ms)
    End Sub

    ''' <summary>
    ''' XOR of the character codes of s, e.g. "AB" gives 65 Xor 66 = 3; an empty string gives 0.
    ''' </summary>
    Public Function nmeaCheckSum(ByVal s As String) As Integer
        Dim Pituus As Integer, CheckSum As Integer
        Dim Indeksi As Integer
        CheckSum = 0
        Pituus = Len(s)
        For Indeksi = 1 To Pituus
            CheckSum = CheckSum Xor Asc(Mid$(s, Indeksi, 1))
        Next
        nmeaCheckSum = CheckSum
    End Function

    ''' <summary>
    ''' Sends a text file with a checksum on each line, using ACK/NAK/EOT handshaking, and counts
    ''' progress in lines of the file. Returns -1 for a missing file and Ok otherwise. At the end
    ''' the port is closed and the bar is reset.
    ''' </summary>
    Public Function hexToBTCaliper(ByVal hexFile As String, ByVal type As Byte, ByVal b As ProgressBar, ByVal sp As SerialPort) As Integer
        Dim outStream As IO.StreamReader
        Dim data As String
        Dim cs As String = ""
        Dim cp As String = ""

        If Not IO.File.Exists(hexFile) Then Return -1 : Exit Function
        Dim data2() As String = System.IO.File.ReadAllLines(hexFile)
        Dim bMax As Integer = data2.Length

        setProgressBar(b, bMax, False)
        updateProgressBar(b, 0, False)

        inData = ""
        AddHandler sp.DataReceived, AddressOf dataReceivedHandler
        stopTransfer = 0
        transferStatus = 0

        ' Open the file.
        outStream = My.Computer.FileSystem.OpenTextFileReader(hexFile)

        Dim timer1 As New System.Timers.Timer
        AddHandler timer1.Elapsed, AddressOf lahetaTimerEvent
        timer1.AutoReset = False
        timer1.Interval = 5000

        Dim time1 As DateTime = Now
        Dim zeroByte As Boolean = True
        Dim timerCount As Integer = 0

        stopTransfer = 0
        ' Start phase: a CR is sent and repeated after each window of more than 4 seconds. Twelve
        ' repeats without a NAK abort the transfer, and a NAK moves on to the data phase.
        Do
            If zeroByte Then
                sp.Write(vbCr)
                zeroByte = False
            Else
                Application.DoEvents()
            End If
            If (Now - time1).Seconds > 4 Then
                zeroByte = True
                time1 = Now
                timerCount += 1
            End If
            If timerCount > 11 Then 'Liian monta retry:tä
                stopTransfer = 2
            End If
            If inData.Contains(Chr(BTCALIPER_NAK)) Then 'Saksista alkanut vastaanottamaan dataa (1:n kerran)
                stopTransfer = 1
            End If
        Loop Until stopTransfer <> vbFalse 'Odotellaan siirron alkamista (stopTransfer = 1) tai käyttäjän siirron lopetusta (stopTransfer = 2)
        If stopTransfer <> 2 Then
            stopTransfer = 0
            timer1.Start()
            inData = ""
            timerCount = 0
            ' last forces the first line out without waiting for an ACK.
            Dim last As Boolean = True
            Try
                Do
                    If inData = "" Then Application.DoEvents()
                    ' On a NAK the previous frame, kept in cp, is resent unchanged.
                    If inData.Contains(Chr(BTCALIPER_NAK)) Then
                        inData = ""
                        sp.Write(cp)
                        timerCount += 1
                    End If
                    If inData.Contains(Chr(BTCALIPER_ACK)) Or last Then
                        last = False
                        timer1.Stop()
                        inData = ""
                        ' Blank lines are skipped, and end of file ends the transfer with
                        ' stopTransfer 1.
                        Do
                            data = outStream.ReadLine
                        Loop While data IsNot Nothing AndAlso data = ""
                        If data Is Nothing Then
                            stopTransfer = 1
                        Else
                            ' Each frame is the line, "*", a two-digit hex checksum and CR, e.g.
                            ' "AB" becomes "AB*03" plus CR. The zero is added because Hex returns
                            ' a single digit for values below 16.
                            cs = Hex(nmeaCheckSum(data))
                            If Len(cs) = 1 Then cs = "0" & cs
                                data = data & "*" & cs & vbCr
                                cp = data
                                sp.Write(data)
                                updateProgressBar(b, 1, True)
                            End If
                        timer1.Start()
                    End If
                    ' An EOT from the caliper ends the transfer even if lines remain.
                    If inData.Contains(Chr(BTCALIPER_EOT)) Then stopTransfer = 1
                Loop Until stopTransfer <> vbFalse
            Catch ex As Exception
                UIErrorBox(Loader.LoadResString(414),, ex)
            End Try
        End If
        hexToBTCaliper = Ok
        outStream.Close()

        RemoveHandler sp.DataReceived, AddressOf dataReceivedHandler
        RemoveHandler timer1.Elapsed, AddressOf lahetaTimerEvent
        sp.Close()
        ' Sets transferMax and transferCur to 0 and empties the bar.
        setProgressBar(b, 0, True)     'Kun siirto on loppunut asetetaan emulaattorin progressbar nollatilaan
    End Function

    ''' <summary>
    ''' Same XOR as nmeaCheckSum but taken over Char values; Convert.ToByte throws for characters
    ''' above 255.
    ''' </summary>
    Public Function calculateNmeaChecksum(ByVal str As String) As Integer
        Dim checksum As Integer = 0

        For Each c As Char In str
            checksum = checksum Xor Convert.ToByte(c)
        Next

        Return (checksum)
    End Function

    ''' <summary>
    ''' Sends str at 4800 baud as a three-digit decimal checksum, ";", str and CR LF, e.g. "AB"
    ''' becomes "003;AB". Characters go out one at a time, 10 ms apart, and the bar advances per
    ''' character. The previous baud rate is restored afterwards.
    ''' </summary>
    Public Sub TyvikertoimetToCaliper(ByVal str As String, ByVal b As ProgressBar, ByVal sp As SerialPort)
        Dim oldBaudRate As Integer = sp.BaudRate
        sp.BaudRate = 4800
        str = Format(calculateNmeaChecksum(str), "000") & ";" & str & vbNewLine
        setProgressBar(b, str.Count, True)
        updateProgressBar(b, 0, True)
        For x As Integer = 0 To str.Count - 1
            sp.Write(str(x))
            updateProgressBar(b, 1, True)
            Application.DoEvents()
            Thread.Sleep(10)
        Next
        sp.BaudRate = oldBaudRate
    End Sub

    Public Sub PrintBytes(ByVal s As String, ByVal sp As SerialPort)
        Dim p1() As Integer = {&HC4, &HD6, &HC5, &HE4, &HF6, &HE5}
        Dim p2() As Integer = {&H8E, &H99, &H8F, &H84, &H94, &H86}
        Dim i As Integer = 0
        ' Code page 1252 bytes are filtered: zero bytes are dropped, and bytes above 195 are
        ' replaced by the p2 entry at the same index as their match in p1.
        Dim bytes As Byte() = System.Text.Encoding.GetEncoding(1252).GetBytes(s)
        Dim bus() As Byte = New Byte(0) {}

        Array.Resize(bus, bytes.Count)

        For x As Integer = 0 To bytes.Count - 1
            If bytes(x) > 0 Then
                ' A byte above 195 that has no match in p1 leaves a zero at that position in bus.
                If bytes(x) > 195 Then
                    For y As Integer = 0 To p1.Count - 1
                        If bytes(x) = p1(y) Then
                            bus(i) = CByte(p2(y))
                        End If
                    Next
                Else
                    bus(i) = bytes(x)
                End If
                i += 1
            End If
        Next
        ' Trims bus to the i bytes kept, e.g. three input bytes that include one zero send two.
        Array.Resize(bus, i)
        sp.Write(bus, 0, bus.Length)
    End Sub

    ''' <summary>
    ''' Sends up to nine fixed-name files from the directory of filename at 4800 baud, each followed
    ''' by byte 4 and a two-second pause, with one more byte 4 at the end. A missing file is sent as
    ''' a single TAB so each slot keeps its position.
    ''' </summary>
    Public Sub ParSiirto(ByVal filename As String, ByVal b As ProgressBar, ByVal sp As SerialPort)
        Dim parts As String() = New String() {"TIIMI.PAR", "TOIMP.PAR", "PTL.PAR", "PIIRI.PAR", "SYYKOODI.PAR", "KONE.PAR", "URAKOI.PAR", "RAJAARVO.PAR", "OSATEKI.PAR"}

        Dim path As String = IO.Path.GetDirectoryName(filename)
        Dim BusSize As Long = 0
        Dim bus() As Byte = New Byte(1) {}
        Dim oldBaud As Integer = sp.BaudRate
        Dim oldNewLine As String = sp.NewLine

        sp.NewLine = vbCrLf
        bus(0) = 4
        sp.BaudRate = 4800
        sp.Encoding = System.Text.Encoding.GetEncoding(1252)

        'First loop to check total size of the files
        For Each p As String In parts
            ' Sizes are checked before anything is sent. A single file over 10000 bytes, or a
            ' total over 40000, cancels with a message and nothing is written.
            Dim filez As String = path & "\" & p

            If IO.File.Exists(filez) Then
                Dim parFile As IO.FileInfo = New IO.FileInfo(filez)
                If parFile.Length > 10000 Then
                    MsgBox(parFile.FullName & "-tiedoston koko on " & parFile.Length & " merkkiä." & vbCrLf & vbCrLf _
                           & "Mittasakset voivat ottaa vastaan tiedoston jonka koko on maksimissaan 10000 merkkiä." & vbCrLf & vbCrLf _
                           & "Rekisterien siirtoa ei voi aloittaa.")
                    Exit Sub
                End If
                BusSize += parFile.Length
            End If
        Next
        If BusSize > 40000 Then 'Max eeprom size
            MsgBox("Rekisteritiedostojen yhteiskoko " & BusSize & " on merkkiä." & vbCrLf & vbCrLf _
                   & "Saksien muistiin mahtuu 40000 merkkiä." & vbCrLf & vbCrLf _
                   & "Rekisterien siirtoa ei voi aloittaa.")
            Exit Sub
        End If

        ' If none of the files exist, nothing is sent and only the port settings are restored.
        If BusSize > 0 Then
            setProgressBar(b, BusSize, True)
            updateProgressBar(b, 0, True)

            For Each p As String In parts
                Dim strDataIn As String
                Dim filez As String = path & "\" & p

                If IO.File.Exists(filez) Then
                    Dim inStream As New IO.StreamReader(filez, System.Text.Encoding.GetEncoding(1252))
                    ' Reset for each file. End of file sets 1, while a 2 set elsewhere during
                    ' DoEvents stops the remaining files.
                    stopTransfer = 0

                    Do
                        strDataIn = inStream.ReadLine()
                        If strDataIn Is Nothing Then
                            stopTransfer = 1
                        Else
                            ' Progress counts each line plus CR LF, which matches the sizes summed
                            ' in BusSize for files that use CR LF endings.
                            sp.Write(strDataIn & vbCrLf)
                            updateProgressBar(b, strDataIn.Length + 2, True)
                            Application.DoEvents()
                        End If
                    Loop Until stopTransfer > 0
                    inStream.Close()
                    If stopTransfer = 2 Then Exit For
                Else
                    sp.Write(vbTab)
                End If

                ' Only bus(0), value 4, is written as the separator after each entry.
                sp.Write(bus, 0, 1)
                Thread.Sleep(2000)
            Next
            sp.Write(bus, 0, 1)
        End If
        sp.BaudRate = oldBaud
        sp.NewLine = oldNewLine
    End Sub
#End Region

End Module
