' Runs the start window, from which the user opens the loader, receive and terminal forms, a
' manuals menu and a companion program. When the window is shown it loads settings, sets the
' captions from resource strings, builds the manuals menu from file patterns and shows the
' companion button only if that program is found. A first command-line argument is stored in
' CmdLine and opens the loader at once. The shared start flag stays True during this setup so that
' menu clicks made meanwhile are ignored. Closing the window sets stopTransfer and closes the
' other forms.
Imports System.Management
Imports System.IO.Ports
Imports Microsoft.Win32

Public Class frmStart
    Dim indata As String = ""

    ''' <summary>
    ''' Called again after the settings dialog closes so the captions follow any change made there;
    ''' the version label joins major, minor and build, such as "1.4.12".
    ''' </summary>
    Public Sub setHeaders()
        btnReceive.Text = LoadResString(200)
        btnLoadProgram.Text = LoadResString(201)
        btnOpenFile.Text = LoadResString(209)
        btnExit.Text = LoadResString(203)
        SettingsToolStripMenuItem.Text = LoadResString(204)
        ManualToolStripMenuItem.Text = LoadResString(205)
        lblVersio.Text = LoadResString(206) & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        OpenFileToolStripMenuItem.Text = LoadResString(207)
    End Sub

    Private caliperBuffer As Byte()
    ''' <summary>
    ''' Only checks for the program when start is False, and also launches it when start is True;
    ''' the result tells whether the file exists.
    ''' </summary>
    Private Function checkLantevanCaliperControl(start As Boolean) As Boolean
        Dim ret As Boolean = False
        Dim path As String = Application.StartupPath
        Dim go_path As String = ""
        Dim location As Integer = InStrRev(path, IO.Path.DirectorySeparatorChar)
        ' The companion program is looked for in a sibling folder of the startup folder. For
        ' example, "C:\Apps\TalvoLin" gives "C:\Apps\Lantevan Caliper Control\Lantevan Caliper
        ' Control.exe".
        go_path = Mid(path, 1, location - 1) & "\Lantevan Caliper Control\Lantevan Caliper Control.exe"

        If System.IO.File.Exists(go_path) Then
            ret = True
            If start Then
                System.Diagnostics.Process.Start(go_path)
            End If
        End If
        Return ret
    End Function

    Public Sub frmStart_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'https://docs.microsoft.com/en-us/visualstudio/deployment/how-to-read-command-line-arguments-clickonce?view=vs-2017
        Dim args As String() = System.Environment.GetCommandLineArgs
        gEncoding = System.Text.Encoding.Default
        ' start stays True until setup ends, so ManualClick ignores any click made before the menu
        ' is complete.
        start = True
        stopTransfer = 0
        Text = PROGRAM_NAME_TEXT
        createOpenWith()
        LSettings = LueAsetukset(0)
        If LSettings.SettingsForm = "0" Then
            SettingsToolStripMenuItem.Visible = False
        End If
        setHeaders()
        btnOpenFile.Visible = checkLantevanCaliperControl(False)
        MuodostaOhjeValikko()
        TopMost = False
        start = False

        ' args(0) is the program's own path, so a second entry is the first real argument, such as
        ' a file name passed by an "open with" launch.
        If args.Count > 1 Then
            CmdLine = args(1).ToString
            btnLoadProgram_Click(sender, e)
        Else
            CmdLine = ""
        End If
    End Sub

    ''' <summary>
    ''' Fills OhjeV from the comma-separated file patterns in the Manual setting and adds one menu
    ''' item per matching file; any error is shown in an error box.
    ''' </summary>
    Sub MuodostaOhjeValikko()

        Dim i As Integer, indx As Integer

        On Error GoTo VirheKasittely

        For i = 1 To MAXOHJE
            OhjeV(i).Nimi = ""
            OhjeV(i).Tiedosto = ""
        Next
        Dim h As String = LSettings.Manual
        If Trim(h) <> "" Then
            ' Each entry is used as a search pattern in the startup folder, so "*.pdf,guide*.txt"
            ' lists every matching file under both patterns.
            Dim h1 = h.Split(",")

            For Each k As String In h1
                Dim e() = System.IO.Directory.GetFiles(Application.StartupPath, k)
                For Each t As String In e
                    OhjeV(indx).Nimi = t
                    OhjeV(indx).Tiedosto = System.IO.Path.GetFileName(t)
                    indx = indx + 1
                Next
            Next k

        End If
        ' The menu is cleared and rebuilt only when at least one file matched; with none, its
        ' existing items and visibility are left as they are.
        If indx > 0 Then
            ManualToolStripMenuItem.Visible = True
            ManualToolStripMenuItem.DropDownItems.Clear()
            For i = 0 To indx - 1
                Dim itm As New ToolStripMenuItem
                itm.Text = OhjeV(i).Tiedosto
                ManualToolStripMenuItem.DropDownItems.Add(itm)
                ' The Tag keeps the file's OhjeV index as text, which ManualClick uses to look up
                ' the full path.
                ManualToolStripMenuItem.DropDownItems(i).Tag = CStr(i)
                AddHandler itm.Click, AddressOf ManualClick
            Next i
        End If
        Exit Sub
VirheKasittely:
        UIErrorBox(LoadResString(900), Err)
    End Sub

    Private Sub ManualClick(sender As Object, e As EventArgs)
        If Not start Then
            Dim i As ToolStripMenuItem = sender
            On Error GoTo VirheKasittely

            ' The string Tag is converted to an index into OhjeV; a missing file raises an error
            ' so the error box reports it.
            Dim file As String = OhjeV(i.Tag).Nimi
            If My.Computer.FileSystem.FileExists(file) Then
                System.Diagnostics.Process.Start(file)
            Else
                Throw New System.IO.FileNotFoundException
            End If
            Exit Sub

VirheKasittely:
            UIErrorBox(LoadResString(900), Err)
        End If
    End Sub

    Private Sub Label3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Label3.LinkClicked
        Process.Start("http://www.vendor.example")
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        frmSettings.ShowDialog()
        setHeaders()
    End Sub

    Private Sub btnLoadProgram_Click(sender As Object, e As EventArgs) Handles btnLoadProgram.Click
        formStatus(frmLoader)
    End Sub

    Private Sub btnReceive_Click(sender As Object, e As EventArgs) Handles btnReceive.Click
        formStatus(frmReceive)
    End Sub

    Private Sub frmStart_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        stopTransfer = 2
        ' Errors are ignored so that closing one form that fails does not stop the rest from
        ' closing.
        On Error Resume Next
        frmLoader.Close()
        frmReceive.Close()
        frmTerminaali.Close()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns off TopMost before showing the form, so it does not stay above other windows.
    ''' </summary>
    Public Sub formStatus(f As Form)
        f.TopMost = False
        f.Show()
    End Sub

    Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
        checkLantevanCaliperControl(True)
    End Sub

    Private Sub btnVirtualStatus_Click(sender As Object, e As EventArgs) Handles btnVirtualStatus.Click

    End Sub

    Private Sub OpenFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenFileToolStripMenuItem.Click
        Dim path As String = LSettings.LastSavePath

        ' Falls back to the startup folder when the saved folder no longer exists.
        If Not IO.Directory.Exists(path) Then
            path = Application.StartupPath
        End If
        OpenFileDialog1.InitialDirectory = path
        OpenFileDialog1.Title = LoadResString(207)
        OpenFileDialog1.Filter = "(*.*)|*.*"
        OpenFileDialog1.FileName = ""
        Try
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Dim s As String = My.Computer.FileSystem.ReadAllText(OpenFileDialog1.FileName, gEncoding)
                frmTerminaali.Text1.Text = s
                frmTerminaali.Text1.SelectionStart = 0
                ' The folder is saved only after a successful read, so the next dialog opens
                ' there.
                LSettings.LastSavePath = System.IO.Path.GetDirectoryName(OpenFileDialog1.FileName)
                TallennaAsetukset(LSettings, 512)
                formStatus(frmTerminaali)
            End If

        Catch ex As Exception
            MsgBox("Error opening file " & OpenFileDialog1.FileName & vbNewLine & ex.Message, MsgBoxStyle.Critical)

        End Try
    End Sub

End Class
