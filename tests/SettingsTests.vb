Imports Microsoft.Win32

Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' Arms a handler that checks three options on the settings form and presses Command1. It also
    ''' arms an answer to the confirmation message before the menu click that brings both up. It
    ''' returns the text of the message that was answered with the given button.
    ''' </summary>
    Private Function ChooseInSettings(button As String) As String
        Dim start = StartProgram(firstRun:=True)
        Answer(Function(f)
                   If Not TypeOf f Is frmSettings Then Return False
                   Dim s = CType(f, frmSettings)
                   s.Option8.Checked = True
                   s.Option2.Checked = True
                   s.Option5.Checked = True
                   s.Command1.PerformClick()
                   Return True
               End Function)
        Dim question = AnswerMessage(button)
        OnUi(Sub() start.SettingsToolStripMenuItem.PerformClick())
        Return question()
    End Function

    <Fact>
    Public Sub SavedOnYesAndCaptionsFollowTheLanguage()
        ' Yes stores the choices: the start button caption changes at once and Language becomes 1,
        ' with separator TAB and codepage 2.
        Assert.Equal("Save the changes?", ChooseInSettings("Yes"))
        Assert.Equal("Vastaanota", OnUi(Function() Forms.frmStart.btnReceive.Text))
        Assert.Equal("1", Registry.GetValue(SettingsKey, "Language", Nothing))
        Dim stored = LueAsetukset()
        Assert.Equal({"1", "TAB", "2"}, {stored.Language, stored.ExcelEM, stored.TWCodepage})
        ' At the next start the stored language is read again.
        OnUi(Sub() Forms.frmStart.Close())
        Assert.Equal("Vastaanota", OnUi(Function() StartProgram().btnReceive.Text))
    End Sub

    <Fact>
    Public Sub NothingSavedOnNo()
        ' On No the caption stays English and the stored values keep the first-run defaults.
        ChooseInSettings("No")
        Assert.Equal("Receive", OnUi(Function() Forms.frmStart.btnReceive.Text))
        Dim stored = LueAsetukset()
        Assert.Equal({"2", ",", "1"}, {stored.Language, stored.ExcelEM, stored.TWCodepage})
    End Sub

    <Fact>
    Public Sub MissingStringsReadAsQuestionMarks()
        StartProgram(firstRun:=True)
        ' String 900 exists and 999 does not. An unknown language such as 9 also gives question
        ' marks, while language 3 has its own text for 900.
        Assert.Equal("Error", LoadResString(900))
        Assert.Equal("???", LoadResString(999))
        LSettings.Language = "9"
        Assert.Equal("???", LoadResString(900))
        LSettings.Language = "3"
        Assert.Equal("Fehler", LoadResString(900))
    End Sub

    ''' <summary>The other tests read English captions.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes each test instance, so every test here ends with first-run settings
        ' again, even after Yes stored language 1.
        StartProgram(firstRun:=True)
    End Sub
End Class
