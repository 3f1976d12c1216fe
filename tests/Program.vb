Imports System.IO
Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's windows on one UI thread for the whole test run (its default form instances
''' belong to the thread that uses them), answers its dialogs as a user would, and gives a test the
''' caliper stand-in at the other end of a pseudo-terminal seen as /dev/ttyUSB3, COM3.
''' </summary>
Friend Module Program
    Public ReadOnly Errors As New List(Of Exception)
    ''' <summary>Where the program keeps its settings.</summary>
    Public Const SettingsKey = "HKEY_CURRENT_USER\SOFTWARE\Lantevan\Loader"
    Public ReadOnly RunFolder As String = Path.Combine(Path.GetTempPath(), "talvolin-tests-" & Process.GetCurrentProcess().Id)
    Private ReadOnly host As Control = StartUiThread()

    ''' <summary>The program's default form instances (My.Forms); on the UI thread only.</summary>
    Public ReadOnly Property Forms As Global.TalvoLin.My.MyProject.MyForms
        Get
            Return Global.TalvoLin.My.MyProject.Forms
        End Get
    End Property

    Private Function StartUiThread() As Control
        Directory.CreateDirectory(RunFolder)
        ' The program opens "COM3" relative to the working folder.
        Environment.CurrentDirectory = RunFolder
        Process.Start("ln", "-sfn /dev/ttyUSB3 " & Path.Combine(RunFolder, "COM3")).WaitForExit()
        Dim ready As New ManualResetEventSlim()
        Dim c As Control = Nothing
        Dim t As New Thread(Sub()
                                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
                                AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception)
                                c = New Control()
                                c.CreateControl()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.Wait()
        Return c
    End Function

    Public Function OnUi(Of T)(f As Func(Of T)) As T
        Dim result As T
        Dim err As Exception = Nothing
        host.Invoke(New Action(Sub()
                                   Try
                                       result = f()
                                   Catch ex As Exception
                                       err = ex
                                   End Try
                               End Sub))
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
        Return result
    End Function

    Public Sub OnUi(a As Action)
        OnUi(Function()
                 a()
                 Return True
             End Function)
    End Sub

    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim until = DateTime.Now.AddSeconds(seconds)
        Do Until OnUi(condition)
            If DateTime.Now > until Then Throw New TimeoutException("Waited in vain")
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Shows the start window as the program does, with the settings of the registry.</summary>
    Public Function StartProgram(Optional firstRun As Boolean = False) As frmStart
        OnUi(Sub()
                 If firstRun Then
                     Forms.frmStart.Close()
                     Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Lantevan\Loader", False)
                 End If
                 Forms.frmStart.Show()
             End Sub)
        ' The test host's own arguments reach the start window as a file for the Load window.
        WaitFor(Function() Forms.frmStart.lblVersio.Text.StartsWith(LoadResString(206)))
        Return OnUi(Function() Forms.frmStart)
    End Function

    ''' <summary>Picks COM3, the caliper stand-in's line, in a port combo; on the UI thread.</summary>
    Public Sub PickCom3(ports As ComboBox)
        ports.SelectedIndex = ports.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToList().FindIndex(Function(p) p.StartsWith("COM3 "))
    End Sub

    ''' <summary>Every 100 ms, hands each open window to answer until it says it has answered.</summary>
    Public Sub Answer(answer As Func(Of Form, Boolean))
        OnUi(Sub()
                 Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                 AddHandler timer.Tick, Sub()
                                            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                                If f.Visible AndAlso answer(f) Then
                                                    timer.Stop()
                                                    Exit For
                                                End If
                                            Next
                                        End Sub
                 timer.Start()
             End Sub)
    End Sub

    ''' <summary>The text of a message box, or Nothing for another window.</summary>
    Public Function MessageOf(f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, Nothing, CStr(field.GetValue(f)))
    End Function

    ''' <summary>Clicks the button of the window captioned text.</summary>
    Public Function Press(f As Control, text As String) As Boolean
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then
                CType(c, Button).PerformClick()
                Return True
            End If
            If Press(c, text) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Whether f is the window of a common dialog (file or print dialog).</summary>
    Public Function IsDialog(f As Form) As Boolean
        Return f.GetType().Name = "DialogForm"
    End Function

    ''' <summary>Types file into a file dialog's name box and presses Open or Save.</summary>
    Public Function FileDialogAnswer(f As Form, file As String) As Boolean
        If Not IsDialog(f) Then Return False
        Dim name = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
        If name Is Nothing Then Return False
        name.Text = file
        Return Press(f, "Open") OrElse Press(f, "Save")
    End Function

    ''' <summary>Answers a message box with the button captioned button, keeping its text.</summary>
    Public Function AnswerMessage(button As String) As Func(Of String)
        Dim seen As String = Nothing
        Answer(Function(f)
                   Dim text = MessageOf(f)
                   If text Is Nothing Then Return False
                   seen = text
                   Return Press(f, button)
               End Function)
        Return Function() seen
    End Function
End Module

''' <summary>The caliper stand-in at the other end of the line that the program sees as COM3.</summary>
Public Class Caliper
    Implements IDisposable
    Private ReadOnly socat As Process
    Public ReadOnly LogFile As String = Path.Combine(RunFolder, "caliper.log")

    Private caliper As Process
    Private ReadOnly device As String = Path.Combine(RunFolder, "caliper")

    ''' <summary>Makes the line; with args, starts the stand-in on it at once.</summary>
    Public Sub New(ParamArray args As String())
        File.Delete(LogFile)
        socat = Process.Start("socat", "pty,rawer,echo=0,link=/dev/ttyUSB3 pty,rawer,echo=0,link=" & device)
        Dim until = DateTime.Now.AddSeconds(10)
        Do Until File.Exists(device) AndAlso File.Exists("/dev/ttyUSB3") OrElse DateTime.Now > until
            Thread.Sleep(50)
        Loop
        If args.Length > 0 Then Start(args)
    End Sub

    Public Sub Start(ParamArray args As String())
        caliper = Process.Start("mono", String.Join(" ", {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Caliper.exe"), device, LogFile}.Concat(args)))
        Thread.Sleep(500)
    End Sub

    ''' <summary>What the stand-in has received, once the line has been quiet for 300 ms.</summary>
    Public ReadOnly Property Log As String
        Get
            Dim text = Received, before As String
            Do
                before = text
                Thread.Sleep(300)
                text = Received
            Loop Until text = before
            Return text
        End Get
    End Property

    Public ReadOnly Property Received As String
        Get
            Return If(File.Exists(LogFile), File.ReadAllText(LogFile, Text.Encoding.GetEncoding(28591)), "")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In {caliper, socat}.Where(Function(x) x IsNot Nothing)
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
        Next
    End Sub
End Class
