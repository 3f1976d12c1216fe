' Stand-in for the calipers at the other end of the serial line (a pty). Every byte it receives is
' appended to the log file.
'   mono Caliper.exe DEVICE LOG SERIAL     wired calipers with that serial number
'   mono Caliper.exe DEVICE LOG bt         Bluetooth calipers
'   mono Caliper.exe DEVICE LOG send FILE  sends FILE to the program, then exits
Module Caliper
    ' Reading and writing go through two streams: a write on a shared stream drops what it had read ahead.
    Private port, input As IO.FileStream

    Private Sub Send(answer As String)
        Dim bytes = Text.Encoding.GetEncoding(28591).GetBytes(answer)
        port.Write(bytes, 0, bytes.Length)
        port.Flush()
    End Sub

    Sub Main(args As String())
        port = New IO.FileStream(args(0), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        input = New IO.FileStream(args(0), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        If args(2) = "send" Then
            Dim data = IO.File.ReadAllBytes(args(3))
            port.Write(data, 0, data.Length)
            port.Flush()
            Threading.Thread.Sleep(1000)
            Return
        End If
        Dim line As New Text.StringBuilder()
        Using log As New IO.FileStream(args(1), IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            Do
                Dim b = input.ReadByte()
                If b < 0 Then Return
                log.WriteByte(CByte(b))
                log.Flush()
                Dim c = ChrW(b)
                If c <> vbCr Then
                    line.Append(c)
                    If c = "?" AndAlso line.Length = 1 AndAlso args(2) <> "bt" Then
                        line.Clear()
                        Dim s = args(2)
                        Send("#" & s(0) & "x" & ChrW(AscW(s(1)) + 20) & "x" & ChrW(AscW(s(2)) + 27) & s(3) & ChrW(AscW(s(4)) + 59) & "&")
                    End If
                    Continue Do
                End If
                Dim text = line.ToString()
                line.Clear()
                If args(2) = "bt" Then
                    Dim star = text.LastIndexOf("*"c)
                    Dim ok = star >= 0 AndAlso text.Substring(star + 1) = Checksum(text.Substring(0, star)).ToString("X2")
                    Send(ChrW(If(ok, 6, 21)))
                Else
                    Send(vbLf & "-")
                    If text.Length > 1 AndAlso (text(1) = "9"c OrElse text(1) = "E"c) Then
                        Threading.Thread.Sleep(500)
                        Send("*")
                    End If
                End If
            Loop
        End Using
    End Sub

    Private Function Checksum(text As String) As Integer
        Dim sum = 0
        For Each c In text
            sum = sum Xor AscW(c)
        Next
        Return sum
    End Function
End Module
