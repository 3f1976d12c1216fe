Imports System.IO
Imports Microsoft.Win32

Public Class ReceiveTests
    <Fact>
    Public Sub ReceivedDataAppearsInTheTerminal()
        Dim data = Path.Combine(RunFolder, "measured.bin")
        Dim bytes As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("Puu 1" & vbCrLf & "Koivu "))
        ' The bytes after the ASCII prefix are written as they are, with no conversion. The exact
        ' terminal text asserted below is what the program must make of them, so any change in how
        ' received bytes are converted fails that check.
        bytes.AddRange({14, &H8E, &H99, &H8F, &H84, &H94, &H86, 15, 17, 18, 20, 13, 10})
        File.WriteAllBytes(data, bytes.ToArray())
        Using line As New Caliper()
            StartProgram(firstRun:=True)
            OnUi(Sub() Forms.frmStart.btnReceive.PerformClick())
            ' Waiting until a speed is selected keeps the test from using the receive form before
            ' its speed list has been filled.
            WaitFor(Function() Forms.frmReceive.cboNopeus.SelectedIndex >= 0)
            Dim receive = OnUi(Function() Forms.frmReceive)
            OnUi(Sub()
                     PickCom3(receive.Combo1)
                     receive.cboNopeus.SelectedItem = "19200"
                     receive.cmdStart.PerformClick()
                 End Sub)
            Assert.Equal("Status: Receiving", OnUi(Function() receive.lblStatus.Text))
            Assert.True(OnUi(Function() Forms.frmTerminaali.Visible))
            ' The data is sent only after the status and terminal checks pass, so the terminal is
            ' already showing when bytes arrive.
            line.Start("send", data)
            Dim expected = "Puu 1" & vbCrLf & "Koivu ÄÖÅäöå" & vbCrLf
            ' The comparison is exact, trailing line break included, so the wait goes on while
            ' only part of the text has arrived.
            WaitFor(Function() Forms.frmTerminaali.Text1.Text = expected, 10)
            OnUi(Sub() receive.cmdCancel.PerformClick())
            Assert.Equal("Status: Stopped", OnUi(Function() receive.lblStatus.Text))
            Assert.False(OnUi(Function() receive.SerialPortReceive.IsOpen))
            OnUi(Sub() receive.Close())
            ' After cancel and close, the chosen speed and port number are expected in the
            ' registry as strings.
            Assert.Equal({"19200", "3"}, {Registry.GetValue(SettingsKey, "ReceiveSpeed", Nothing), Registry.GetValue(SettingsKey, "Port", Nothing)})
        End Using
    End Sub
End Class
