Imports System.IO
Imports System.Threading

''' <summary>
''' The program as its users start it, mono TalvoLin.exe in a folder of its own, on the test's
''' display, driven with xdotool at the places its windows have their controls.
''' </summary>
Public Class DesktopTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets a folder of its own: it is the program's working folder and holds
    ''' the program's copy, home, registry and the files a test makes.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(RunFolder, "desktop" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly app As String = Directory.CreateDirectory(Path.Combine(folder, "app")).FullName
    Private program As Process
    Private startWindow As String

    Public Sub New()
        ' The windows of the other tests would lie over this program's.
        OnUi(Sub() Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) f.Close()))
        ' Copies every assembly of the test run and each file whose name contains the executable's
        ' name, so the program runs from app rather than from the test host's folder.
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(Function(n) n.EndsWith(".dll") OrElse n.Contains("TalvoLin.exe"))
            File.Copy(f, Path.Combine(app, Path.GetFileName(f)))
        Next
    End Sub

    Private Sub Start(Optional argument As String = "")
        ' The executable's path is quoted and the optional argument goes after it; files the
        ' program makes relative to its working folder land in folder.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(app, "TalvoLin.exe") & """ " & argument) With {.UseShellExecute = False, .WorkingDirectory = folder}
        ' With HOME and MONO_REGISTRY_PATH inside folder, the current user's registry is kept
        ' under home/.mono/registry and ClassesRoot under registry, the paths Stored reads.
        info.EnvironmentVariables("HOME") = Directory.CreateDirectory(Path.Combine(folder, "home")).FullName
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Directory.CreateDirectory(Path.Combine(folder, "registry")).FullName
        program = Process.Start(info)
        ' Start returns once the first visible window with the main title appears; with a file
        ' argument a second window follows, and tests wait for that one themselves.
        WaitUntil(Function() Windows().Length > 0)
        startWindow = Windows().First()
    End Sub

    Private Shared Function Run(command As String, args As String) As String
        Dim p = Process.Start(New ProcessStartInfo(command, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' All output is read before WaitForExit, so a full pipe cannot hold up the child.
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ''' <summary>The started program's windows titled title.</summary>
    Private Function Windows(Optional title As String = "^TalvoLin$") As String()
        ' xdotool prints one window id per line; title is a regular expression, by default the
        ' main title exactly.
        Return Run("xdotool", "search --onlyvisible --pid " & program.Id & " --name """ & title & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Sub Click(window As String, x As Integer, y As Integer)
        ' Coordinates are relative to the window, and the half-second pause gives the program time
        ' to react before the next step.
        Run("xdotool", "mousemove --window " & window & " " & x & " " & y & " click 1")
        Thread.Sleep(500)
    End Sub

    Private Shared Sub WaitUntil(condition As Func(Of Boolean))
        ' Polls every 200 ms for at most 20 s; unlike Program.WaitFor it does not run the
        ' condition on the UI thread, because this program runs as a separate process.
        Dim until = DateTime.Now.AddSeconds(20)
        Do Until condition()
            If DateTime.Now > until Then Throw New TimeoutException("Waited in vain")
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>A value as Mono's registry holds it for the program started here.</summary>
    Private Function Stored(key As String, name As String) As String
        ' Mono keeps each key as a folder with a values.xml; a missing file means the key has not
        ' been written yet, and the name "" picks the key's default value.
        Dim file = Path.Combine(folder, key, "values.xml")
        If Not IO.File.Exists(file) Then Return Nothing
        Return Xml.Linq.XDocument.Load(file).Root.Elements("value").Where(Function(v) v.Attribute("name").Value = name).Select(Function(v) v.Value).FirstOrDefault()
    End Function

    <Fact>
    Public Sub FileArgumentOpensTheLoadWindowWithIt()
        Dim hex = Path.Combine(folder, "given.hex")
        File.WriteAllText(hex, "S0HEADER" & vbCrLf)
        Start(hex)
        ' A file argument opens the load window beside the start window, so the window that is not
        ' startWindow is the load window.
        WaitUntil(Function() Windows().Length = 2)
        Click(Windows().Single(Function(w) w <> startWindow), 579, 152)
        Dim loader = "home/.mono/registry/CurrentUser/software/lantevan/loader"
        ' The click's effect shows only once the program writes its settings, so the test polls
        ' for History.
        WaitUntil(Function() Not String.IsNullOrEmpty(Stored(loader, "History")))
        ' The history holds the single path followed by ";"; LoadMode 1 matches the S0 first line,
        ' as in ModeFollowsTheFirstLine.
        Assert.Equal({hex & ";", "1", "0"}, {Stored(loader, "History"), Stored(loader, "LoadMode"), Stored(loader, "LastHex")})
        ' The file type and its open command are stored under ClassesRoot; the command is the
        ' executable's path, then a quoted %1 and a trailing space.
        Assert.Equal("Lantevan Caliper File", Stored("registry/ClassesRoot/.hex", ""))
        Assert.Equal(Path.Combine(app, "TalvoLin.exe") & " ""%1"" ", Stored("registry/ClassesRoot/lantevan caliper file/shell/open/command", ""))
    End Sub

    <Fact>
    Public Sub CompanionProgramStartedFromItsButton()
        ' The companion sits in a folder of its own name under the working folder; a shell script
        ' with that name takes its place and leaves a marker file when run.
        Dim companion = Path.Combine(Directory.CreateDirectory(Path.Combine(folder, "Lantevan Caliper Control")).FullName, "Lantevan Caliper Control.exe")
        File.WriteAllText(companion, "#!/bin/sh" & vbLf & "touch """ & folder & "/companion-ran""" & vbLf)
        ' Without the execute bit the script could not be started.
        Run("chmod", "+x """ & companion & """")
        Start()
        Click(startWindow, 258, 193)
        WaitUntil(Function() File.Exists(Path.Combine(folder, "companion-ran")))
    End Sub

    <Fact>
    Public Sub ManualMenuItemOfAMissingFileGivesTheErrorBox()
        Dim manual = Path.Combine(app, "manual.pdf")
        ' The manual exists while the program starts and is deleted before its menu item is
        ' clicked, so opening it then fails on a missing file.
        File.WriteAllText(manual, "%PDF-1.4")
        Start()
        File.Delete(manual)
        ' Two clicks at fixed points of the start window: the menu first, then its item.
        Click(startWindow, 195, 13)
        Click(startWindow, 240, 37)
        WaitUntil(Function() Windows("TalvoLin - Error").Length > 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills the program if a test left it running, so its windows do not lie over the next
        ' test's.
        If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
    End Sub
End Class
