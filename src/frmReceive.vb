''' <summary>
''' Receives text over a serial port chosen from Combo1 at the speed chosen in cboNopeus and appends
''' it to the terminal form's text box. Shown fills both lists from LSettings, and cmdStart opens
''' the port and locks the controls. DataReceived then reads on the port's thread and passes the
''' text to ReceivedText, which moves onto the UI thread. Cancel, Exit and closing the form shut the
''' port, and closing also saves the speed and port back to LSettings. The start flag stops speed
''' changes from being saved while the lists are being filled.
''' </summary>
Public Class frmReceive
  Private bLF As Boolean
  Private iCount As Long
  Private showTerminal As Boolean
  Private start As Boolean
  Public charCount As Long

  ''' <summary>
  ''' Reads only the bytes waiting when the event fires; if none are waiting, the buffer is empty
  ''' and nothing is appended.
  ''' </summary>
  Private Sub SerialPortReceive_DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPortReceive.DataReceived
    Dim bytes As Integer = SerialPortReceive.BytesToRead
    Dim readBuffer(bytes - 1) As Byte
    SerialPortReceive.Read(readBuffer, 0, bytes)
    ReceivedText(frmTerminaali.ConvertBytesToString(readBuffer))

  End Sub

  Public Delegate Sub SetTextCallback(text As String)

  ''' <summary>
  ''' On the port's thread this re-queues itself with BeginInvoke so the reader never waits on the
  ''' UI; on the UI thread it filters the text.
  ''' </summary>
  Private Sub ReceivedText(text As String)
    If Me.InvokeRequired Then
      Dim d = New SetTextCallback(AddressOf ReceivedText)
      Me.BeginInvoke(d, New Object() {text})
    Else
      Dim newtext As String = ""
      ' Empty Case branches drop characters 14, 15, 17, 18 and 20, so "A" & ChrW(17) & "B" is
      ' appended as "AB".
      For i = 0 To text.Count - 1
        Select Case text(i)
          Case ChrW(14)
          Case ChrW(15)
          Case ChrW(17)
          Case ChrW(18)
          Case ChrW(20)
          Case Else
            newtext &= (text(i))
        End Select
      Next

      frmTerminaali.Text1.AppendText(newtext)
    End If

  End Sub

  ''' <summary>
  ''' True restores the idle layout, and False is the receiving layout where only Cancel stays
  ''' usable.
  ''' </summary>
  Public Sub EnableButtons(ByVal state As Boolean)
    If state Then
      cmdStart.Enabled = True
      cmdCancel.Enabled = False
      Combo1.Enabled = True
      cboNopeus.Enabled = True
    Else
      cmdStart.Enabled = False
      cmdCancel.Enabled = True
      Combo1.Enabled = False
      cboNopeus.Enabled = False
    End If
  End Sub

  Private Sub SetHeaders()
    Me.Text = LoadResString(400)
    cmdStart.Text = LoadResString(401)
    cmdCancel.Text = LoadResString(402)
    cmdExit.Text = LoadResString(403)
    frame1.Text = LoadResString(404)
    Frame2.Text = LoadResString(405)

    Label1.Text = LoadResString(406)
    Label2.Text = LoadResString(407)
    lblStatus.Text = LoadResString(408)
  End Sub


  Private Sub frmReceive_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    suljeSarjaportti(SerialPortReceive)
    If frmTerminaali.Visible = True Then
      frmTerminaali.Close()
    End If

    LSettings.ReceiveSpeed = cboNopeus.Text
    ' With nothing selected, SelectedIndex is -1 and the previously saved port is kept.
    If Combo1.SelectedIndex > (-1) Then
      LSettings.Port = serialports(Combo1.SelectedIndex).rekisteri
    End If

    TallennaAsetukset(LSettings, 5)

  End Sub

  Private Sub frmReceive_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
    ' Stays True until the lists are filled, so setting cboNopeus.SelectedIndex below does not
    ' overwrite the saved speed.
    start = True
    iCount = 0&

    SetHeaders()
    lblInput.Text = LoadResString(409) & ": " & Str(iCount)
    frmTerminaali.Text1.Text = ""
    Application.DoEvents()

    gAsetusTapa = 1
    muodostaSarjaporttiCombo(Combo1, LSettings.Port, 0)

    cboNopeus.Items.Clear()
    cboNopeus.Items.Add("1200")
    cboNopeus.Items.Add("2400")
    cboNopeus.Items.Add("4800")
    cboNopeus.Items.Add("9600")
    cboNopeus.Items.Add("19200")
    cboNopeus.Items.Add("38400")

    Dim i As Integer
    ' Finds the saved speed, so "9600" stops at i = 3; with no match the loop ends with i = 6,
    ' which is reset to 0 so 1200 is selected.
    For i = 0 To 5
      If cboNopeus.Items(i).ToString = LSettings.ReceiveSpeed Then
        Exit For
      End If
    Next i
    If i > 5 Then i = 0
    cboNopeus.SelectedIndex = i

    bLF = False
    showTerminal = True
    start = False

  End Sub

  Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
    suljeSarjaportti(SerialPortReceive)

    EnableButtons(True)
    Me.Close()

  End Sub

  Private Sub cboNopeus_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboNopeus.SelectedIndexChanged
    ' Only user changes made after Shown has finished are stored.
    If Not start Then
      LSettings.ReceiveSpeed = cboNopeus.Text
    End If
  End Sub


  Private Sub cmdStart_Click(sender As System.Object, e As System.EventArgs) Handles cmdStart.Click
    ' Only a successful open resets the count, locks the controls and shows the terminal; a
    ' failure leaves the idle layout.
    If avaaSarjaportti(SerialPortReceive, Combo1, LSettings.ReceiveSpeed) Then
      charCount = 0
      EnableButtons(False)
      lblStatus.Text = LoadResString(408) & ": " & LoadResString(410)
      frmStart.formStatus(frmTerminaali)
    Else
      EnableButtons(True)
    End If

  End Sub

  Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click

    suljeSarjaportti(SerialPortReceive)

    EnableButtons(True)
    lblStatus.Text = LoadResString(408) & ": " & LoadResString(412)

  End Sub

  Private Sub Combo1_DropDown(sender As System.Object, e As System.EventArgs) Handles Combo1.DropDown
    Label1.Text = LoadResString(406) & " ..."
    ' Rebuilds the port list every time it opens, and the label shows " ..." while the rebuild
    ' runs.
    muodostaSarjaporttiCombo(Combo1, LSettings.Port, 0)
    Label1.Text = LoadResString(406)

  End Sub


End Class
