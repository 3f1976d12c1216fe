''' <summary>
''' Lets the user view and change the shared LSettings values through option buttons and a text box.
''' When the form is shown, setHeaders fills the captions from resource strings, SetSettings turns
''' each stored code into a checked option, and Command1 gets focus. Any close, through Command1 or
''' otherwise, asks a yes/no question, and only Yes runs SaveSettings. SaveSettings turns the
''' checked options back into codes and passes LSettings to TallennaAsetukset. The code mappings in
''' SetSettings and SaveSettings must stay matched so that a stored value survives a round trip.
''' </summary>
Public Class frmSettings


    Public Sub setHeaders()
        Me.Text = LoadResString(101) 'Asetukset
        Frame1.Text = LoadResString(102) ' Exceltiedoston erotin
        Frame2.Text = LoadResString(103) ' Kvitti tulostus
        Frame4.Text = LoadResString(105) ' Kieli
        Option1.Text = LoadResString(106) ' Välilyönti kentän erotin
        Option2.Text = LoadResString(107) ' Tab
        Option3.Text = LoadResString(108) ' Muu
        Option4.Text = LoadResString(109) 'Latin
        Option5.Text = LoadResString(110) 'Kyrillinen
        Command1.Text = LoadResString(111) ' Sulje
    End Sub

    Public Sub SetSettings()

        ' A codepage other than "2", even an empty one, checks Option4 and is saved back as "1".
        If LSettings.TWCodepage = "2" Then
            Option5.Checked = True
        Else
            Option4.Checked = True
        End If

        If LSettings.ExcelEM = "SPC" Then
            Option1.Checked = True
        ElseIf LSettings.ExcelEM = "TAB" Then
            Option2.Checked = True
        Else
            ' Any other separator, such as ";", checks Option3 and appears in Text1 for editing.
            Option3.Checked = True
            Text1.Text = LSettings.ExcelEM
        End If

        If LSettings.Language = "1" Then
            Option8.Checked = True
        ElseIf LSettings.Language = "3" Then
            Option11.Checked = True
        ElseIf LSettings.Language = "4" Then
            Option10.Checked = True
        Else
            ' Unknown language codes check Option9, which SaveSettings writes back as "2".
            Option9.Checked = True
        End If
        Command1.Top = 237
        Me.Height = 330

        VirtualGroup.Visible = False

    End Sub

    Public Sub SaveSettings()

        If Option5.Checked Then
            LSettings.TWCodepage = "2"
        Else
            LSettings.TWCodepage = "1"
        End If

        If Option1.Checked Then
            LSettings.ExcelEM = "SPC"
        ElseIf Option2.Checked Then
            LSettings.ExcelEM = "TAB"
        Else
            ' Text1 is stored as typed, so empty text becomes an empty separator.
            LSettings.ExcelEM = Text1.Text
        End If


        Dim languageCode As String
        If Option8.Checked = True Then
            languageCode = "1"
        ElseIf Option11.Checked Then
            languageCode = "3"
        ElseIf Option10.Checked Then
            languageCode = "4"
        Else
            languageCode = "2"
        End If
        LSettings.Language = languageCode

        ' LSettings is passed only after all three fields have been updated.
        TallennaAsetukset(LSettings, 8248)

    End Sub

    Private Sub frmSettings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim TeksttiInfo As String
        Dim TeksttiOteOtsikko As String
        Dim Ok_to As Integer

        TeksttiInfo = LoadResString(112)
        TeksttiOteOtsikko = LoadResString(113)

        Ok_to = MsgBox(TeksttiInfo, MsgBoxStyle.YesNo, TeksttiOteOtsikko)

        ' Any answer other than Yes closes the form and leaves LSettings unchanged.
        If Ok_to = MsgBoxResult.Yes Then
            SaveSettings()

        End If
    End Sub

    Public Sub frmSettings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        setHeaders()
        SetSettings()
        Command1.Select()
    End Sub

    Private Sub Command1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Command1.Click
        ' Close raises FormClosed, so the save prompt also appears here.
        Me.Close()
    End Sub
End Class
