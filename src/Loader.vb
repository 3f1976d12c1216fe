' Shared module for a Windows Forms serial-port loader. It keeps user settings under a per-user
' registry key, looks up localized strings, shows error and info dialogs, and finds, lists and
' opens COM ports. LoadResString and the port routines read the global LSettings, so LueAsetukset
' must fill it before they run. Port discovery fills the shared serialports list,
' muodostaSarjaporttiCombo copies that list into a ComboBox, and avaaSarjaportti maps the combo's
' selected index back into serialports. The list and the combo must therefore stay in the same
' order. WMI queries on Win32_PnPEntity supply device display names and COM numbers.
Imports System.IO.Ports
Imports System.Management
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Module Loader
#Region "Compiler options"
    Public Const PROGRAM_NAME_TEXT As String = "TalvoLin"
    Public Const PROGRAM_NAME_SCALER As String = "Scaler Loader"
    Public Const SERIALPORT_MAX = 16
#End Region
    Public start As Boolean = False
    ''' <summary>
    ''' NOT_OK and NOT_FOUND share the value 1, so a caller comparing a result against them cannot
    ''' tell the two apart.
    ''' </summary>
    Public Const Ok = 0
    Public Const NOT_OK = 1
    Public Const NOT_FOUND = 1

    Public Const TMPFILE As String = "input.tmp"
    Public Const MAXCHAR As Integer = 6
    Public Const MAXOHJE As Integer = 20

    ''' <summary>
    ''' Semicolon-separated list used as the default for the BT_FriendlyNames setting, both on first
    ''' run and when the registry value is missing.
    ''' </summary>
    Private Const BT_FRIENDLY_NAMES As String = "BT CALIPER;SONAR CALIPER;Lantevan RC3;LANTEVAN BLUETOOTH"
    Private Const userRoot As String = "HKEY_CURRENT_USER"
    Private Const subkey As String = "SOFTWARE\Lantevan\Loader"

    ' Global settings
    Public LSettings As SettingsType
    Public gAsetusTapa As Integer
    Public gEncoding As System.Text.Encoding
    Public gTotal As Long
    Public CmdLine As String

    ''' <summary>
    ''' Filled by muodostaSarjaporttiTaulukko and indexed by combo position in avaaSarjaportti, so
    ''' its order must match the items in the port ComboBox.
    ''' </summary>
    Public serialports As New List(Of defSerialPort)
    ''' <summary>
    ''' VB arrays are declared by upper bound, so this holds MAXOHJE + 1 = 21 entries, indices 0 to
    ''' 20.
    ''' </summary>
    Public OhjeV(MAXOHJE) As Ohje_t

    ''' <summary>
    ''' Declarations for the Windows COM port database functions exported by Msports.dll.
    ''' </summary>
    Public Declare Function ComDBOpen Lib "Msports.dll" (ByVal hComPortDatabase As Integer) As Long
    Public Declare Function ComDBClaimNextFreePort Lib "Msports.dll" (ByVal hComPortDatabase As Integer,
                                                                      ByVal ComNumber As Integer
                                                                     ) As Long

    ''' <summary>
    ''' Adds a .hex file association under HKEY_CLASSES_ROOT only when no .hex key exists yet, so an
    ''' existing association is never overwritten. Any failure, such as lacking write access to the
    ''' classes root, is swallowed silently.
    ''' </summary>
    Public Sub createOpenWith()
        Try
            ' Check to see if application has created the requisite
            '   extension/file type association in the registry. 
            '   This only needs to be done once to register the app
            '   on the machine.
            If My.Computer.Registry.ClassesRoot.OpenSubKey(".hex") Is Nothing Then
                ' The default value of the extension key names the file type key that the next
                ' line creates, which links the extension to its open command.
                My.Computer.Registry.ClassesRoot.CreateSubKey(".hex").SetValue("", "Lantevan Caliper File", RegistryValueKind.String)
                ' %1 is wrapped in quotes so that a file path containing spaces reaches the
                ' program as a single command-line argument.
                My.Computer.Registry.ClassesRoot.CreateSubKey("Lantevan Caliper File\shell\open\command", RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("", Application.ExecutablePath & " " & Chr(34) & "%1" & Chr(34) & " ", RegistryValueKind.String)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a SettingsType from the registry. If defaultSettings says defaults are still pending,
    ''' it fills hard-coded defaults and writes them all back, so later calls take the Else branch.
    ''' The iTapa argument does not affect what is read.
    ''' </summary>
    Function LueAsetukset(Optional ByVal iTapa As Integer = 0) As SettingsType

        Dim RType As New SettingsType

        Dim sSubKey As String = "HKEY_CURRENT_USER\SOFTWARE\Lantevan\Loader"

        With RType
            ' On first run the whole key is absent, so Registry.GetValue returns Nothing rather
            ' than the "1" default. VB's string comparison treats Nothing as "", which is why the
            ' next line also tests for the empty string.
            .defaultSettings = Registry.GetValue(sSubKey, "defaultSettings", "1")

            If .defaultSettings = "1" Or .defaultSettings = "" Then
                .ReceiveSpeed = "9600"                                  ' Lue nopeus
                .LoadingSpeed = "38400"                                 ' Lataus nopeus
                .Port = "1"                                             ' Com portti
                .LoadMode = "0"                                         ' Latausmoodi
                .ExcelEM = ","                                          ' Excel erotin merkki
                .Language = "2"                                         ' Kieli
                .TWCodepage = "1"
                .LastHex = 0                                            ' Viimeisin hex
                .LastPath = ""                                          ' Viimeisin polku
                .LastSavePath = ""                                      ' Viimeisen tallennuksen polku
                .Manual = "*.pdf"                                       ' Käyttäjän ohjeen tiedoston nimi
                .Info = "0"                                             ' Info
                .SettingsForm = "1"                                     ' Näytä suljetuissa asetuksissa
                .autoscan = "1"
                .friendlyName = "prolific"
                ' Set to "0" before saving, so the next call reads the stored values instead of
                ' resetting them.
                .defaultSettings = "0"      ' defaults set
                .History = ""               ' empty history
                .serviceMode = "0"          ' skipServiceCode dialog
                .BT_FriendlyNames = BT_FRIENDLY_NAMES

                ' Called with iTapa 0, which writes every field and creates the registry key if it
                ' does not exist.
                TallennaAsetukset(RType)
            Else

                ' Each read passes the same default as the first-run branch, so a single missing
                ' value falls back to its default without resetting the others.
                .ReceiveSpeed = Registry.GetValue(sSubKey, "ReceiveSpeed", "9600")
                .LoadingSpeed = Registry.GetValue(sSubKey, "LoadingSpeed", "38400")
                .Port = Registry.GetValue(sSubKey, "Port", "1")
                .LoadMode = Registry.GetValue(sSubKey, "LoadMode", "0")
                .ExcelEM = Registry.GetValue(sSubKey, "ExcelEM", ",")
                .Language = Registry.GetValue(sSubKey, "Language", "2")
                .TWCodepage = Registry.GetValue(sSubKey, "TWCodepage", "1")
                ' The stored string is converted implicitly to the Integer field on assignment.
                .LastHex = Registry.GetValue(sSubKey, "LastHex", "0")
                .LastPath = Registry.GetValue(sSubKey, "LastPath", "")
                .LastSavePath = Registry.GetValue(sSubKey, "LastSavePath", "")
                .Manual = Registry.GetValue(sSubKey, "Manual", "*.pdf")
                .Info = Registry.GetValue(sSubKey, "Info", "0")
                .SettingsForm = Registry.GetValue(sSubKey, "SettingsForm", "1")
                .autoscan = Registry.GetValue(sSubKey, "autoscan", "1")
                .friendlyName = Registry.GetValue(sSubKey, "friendlyName", "prolific")
                .History = Registry.GetValue(sSubKey, "History", "")
                .serviceMode = Registry.GetValue(sSubKey, "ServiceMode", "0")
                .BT_FriendlyNames = Registry.GetValue(sSubKey, "BT_FriendlyNames", BT_FRIENDLY_NAMES)
            End If

        End With

        Return RType

    End Function
    ''' <summary>
    ''' iTapa is a bit mask selecting which values to write, and 0 means write all of them. For
    ''' example, iTapa = 6 (2 + 4) writes only LoadingSpeed and Port. Info and serviceMode have no
    ''' bit and are not written by this routine.
    ''' </summary>
    Sub TallennaAsetukset(ByVal a As SettingsType, Optional ByVal iTapa As Integer = 0)

        Dim sSubKey As String = "HKEY_CURRENT_USER\SOFTWARE\Lantevan\Loader"

        ' "Or" here is VB's non-short-circuit logical Or, while "And" with a number is a bitwise
        ' test of that single flag.
        If iTapa = 0 Or (iTapa And 1) = 1 Then
            Registry.SetValue(sSubKey, "ReceiveSpeed", a.ReceiveSpeed)
        End If
        If iTapa = 0 Or (iTapa And 2) = 2 Then
            Registry.SetValue(sSubKey, "LoadingSpeed", a.LoadingSpeed)
        End If
        If iTapa = 0 Or (iTapa And 4) = 4 Then
            Registry.SetValue(sSubKey, "Port", a.Port)
        End If
        If iTapa = 0 Or (iTapa And 8) = 8 Then
            Registry.SetValue(sSubKey, "ExcelEM", a.ExcelEM)
        End If
        If iTapa = 0 Or (iTapa And 16) = 16 Then
            Registry.SetValue(sSubKey, "Language", a.Language)
        End If
        If iTapa = 0 Or (iTapa And 32) = 32 Then
            Registry.SetValue(sSubKey, "TWCodepage", a.TWCodepage)
        End If
        If iTapa = 0 Or (iTapa And 64) = 64 Then
            Registry.SetValue(sSubKey, "LastHex", CStr(a.LastHex))
        End If
        If iTapa = 0 Or (iTapa And 128) = 128 Then
            Registry.SetValue(sSubKey, "LastPath", a.LastPath)
        End If
        If iTapa = 0 Or (iTapa And 256) = 256 Then
            Registry.SetValue(sSubKey, "LoadMode", a.LoadMode)
        End If
        If iTapa = 0 Or (iTapa And 512) = 512 Then
            Registry.SetValue(sSubKey, "LastSavePath", a.LastSavePath)
        End If
        ' Bit 4096 writes History alone, so a caller can store the history list without touching
        ' any other setting.
        If iTapa = 0 Or (iTapa And 4096) = 4096 Then
            Registry.SetValue(sSubKey, "History", a.History)
        End If
        ' Bit 1024 writes a group of six values together, including defaultSettings, so a
        ' first-run save must use iTapa 0 or include 1024.
        If iTapa = 0 Or (iTapa And 1024) = 1024 Then
            Registry.SetValue(sSubKey, "Manual", a.Manual)
            Registry.SetValue(sSubKey, "SettingsForm", a.SettingsForm)
            Registry.SetValue(sSubKey, "autoscan", a.autoscan)
            Registry.SetValue(sSubKey, "friendlyName", a.friendlyName)
            Registry.SetValue(sSubKey, "defaultSettings", a.defaultSettings)
            Registry.SetValue(sSubKey, "BT_FriendlyNames", a.BT_FriendlyNames)
        End If

    End Sub
    ''' <summary>
    ''' Builds a resource key from "str", an optional language suffix and the index, then looks it
    ''' up in the embedded string table. Any failure or missing entry yields "???" instead of
    ''' Nothing or an exception.
    ''' </summary>
    Function LoadResString(ByVal index As Integer) As String
        Dim st As String = ""
        Try
            Dim str As String = "str"
            Dim rm As New System.Resources.ResourceManager("TalvoLin.sanasto", System.Reflection.Assembly.GetExecutingAssembly())
            ' Language "1" gives LCID 0, so no suffix is added and index 900 becomes "str900".
            ' Language "2" gives LCID 1 and the key "str1900". A non-numeric Language makes CInt
            ' throw, which returns "???".
            Dim LCID As Integer = CInt(LSettings.Language) - 1
            If LCID > 0 Then
                str = str & LCID
            End If
            str = str & index.ToString
            st = rm.GetString(str)
        Catch ex As Exception
            st = "???"
        End Try
        ' ResourceManager.GetString returns Nothing for an unknown key rather than throwing, so
        ' that case is mapped to "???" here.
        If st Is Nothing Then
            st = "???"
        End If
        Return st
    End Function
    ''' <summary>
    ''' The title is the product name plus localized string 900. An ErrObject adds its description
    ''' and number on a new line. An Exception adds its message after a blank line. Both may be
    ''' given together.
    ''' </summary>
    Sub UIErrorBox(ByVal Msg As String, Optional ByVal e As ErrObject = Nothing, Optional ByVal e2 As Exception = Nothing)
        Dim sTitle As String = Application.ProductName & " - " & LoadResString(900)


        If Not e Is Nothing Then
            Msg &= vbLf & e.Description & " (#" & e.Number & ")"
        End If
        If Not e2 Is Nothing Then
            Msg &= vbLf & vbLf & e2.Message
        End If

        MsgBox(Msg, MsgBoxStyle.Critical, sTitle)
    End Sub

    ''' <summary>
    ''' The title gets " - " and fttitle appended only when fttitle is non-empty; otherwise it is
    ''' just the product name.
    ''' </summary>
    Sub UIMessageBox(ByVal Msg As String, Optional ByVal fttitle As String = "")
        Dim sTitle As String = Application.ProductName
        If fttitle = "" Then
        Else
            sTitle &= " - " & fttitle
        End If
        MsgBox(Msg, MsgBoxStyle.Information, sTitle)
    End Sub

    ''' <summary>
    ''' Closes the port only if it is open, so callers may call this whatever the port's current
    ''' state is.
    ''' </summary>
    Sub suljeSarjaportti(ByVal sender As SerialPort)
        If sender.IsOpen Then
            sender.Close()
        End If
    End Sub

    ''' <summary>
    ''' Tries to open the port only when it is closed and the combo has a selection. It returns
    ''' IsOpen afterwards, so the result is True when the port was already open and False when the
    ''' open failed.
    ''' </summary>
    Function avaaSarjaportti(ByVal sender As SerialPort, ByVal cmb As ComboBox, ByVal baudrate As String) As Boolean
        If Not sender.IsOpen And Not cmb.SelectedIndex = -1 Then
            Try
                ' The combo index is used directly as an index into serialports. This matches only
                ' when the combo was filled from serialports in the same order, as modes 0 and 1
                ' of muodostaSarjaporttiCombo do.
                sender.PortName = serialports(cmb.SelectedIndex).com
                ' The baud rate string is converted implicitly to Integer, so a non-numeric value
                ' throws and reaches the Catch below.
                sender.BaudRate = baudrate
                sender.Open()
                raiseDataReceivedOnMono(sender)
            Catch ex As Exception
                ' Exact match on the message text, including its trailing CrLf. Any other
                ' exception text falls through to the generic localized error box.
                If ex.Message = "The semaphore timeout period has expired." & vbCrLf Then
                    ' The Bluetooth hint is chosen by the visible combo text, which contains the
                    ' device's friendly name in mode 0.
                    If cmb.Text.Contains("Bluetooth") Then
                        MsgBox("Unable to open serial port (" & sender.PortName & ")" & vbCrLf & _
                               "Bluetooth connection not established.")
                    Else
                        MsgBox("Unable to open serial port (" & sender.PortName & ")")
                    End If
                Else
                    UIErrorBox(LoadResString(411), Nothing, ex)
                End If


            End Try
        End If
        Return sender.IsOpen
    End Function

    ''' <summary>
    ''' Mono's SerialPort never raises DataReceived. On Mono, while the port stays open, a background
    ''' thread raises it whenever bytes are waiting, as Windows does.
    ''' </summary>
    Private Sub raiseDataReceivedOnMono(ByVal sender As SerialPort)
        ' "Mono.Runtime" resolves only under Mono, so on other runtimes this returns at once and
        ' the platform's own event raising is used.
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' Looks up the non-public OnDataReceived(SerialDataReceivedEventArgs) method, whose
        ' invocation fires the DataReceived event to its subscribers.
        Dim raise = GetType(SerialPort).GetMethod("OnDataReceived", flags, Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing)
        ' The event args are built once through their non-public constructor with
        ' SerialData.Chars, and that same instance is passed on every raise.
        Dim args = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), flags, Nothing, New Object() {SerialData.Chars}, Nothing)
        Dim poll As New Threading.Thread(Sub()
                                              Do While sender.IsOpen
                                                  Try
                                                      ' Exceptions from BytesToRead or from a handler are
                                                      ' swallowed so the loop keeps polling. The loop ends
                                                      ' on the first check after the port is closed.
                                                      If sender.BytesToRead > 0 Then raise.Invoke(sender, New Object() {args})
                                                  Catch
                                                  End Try
                                                  Threading.Thread.Sleep(10)
                                              Loop
                                          End Sub)
        ' A background thread does not keep the process alive at exit. The 10 ms sleep limits how
        ' often the port is polled.
        poll.IsBackground = True
        poll.Start()
    End Sub

    ''' <summary>
    ''' Returns the COM number (e.g. "5") of the first working PnP serial device whose Description
    ''' contains friendlyName, or "" when none matches or the query fails.
    ''' </summary>
    Public Function searchAuditorCaliperSerialPort(ByVal friendlyName As String) As String
        Dim comPort As String = ""          ' return value
        Dim s As String
        Dim nn As Integer = 1

        Try
            ' ConfigManagerErrorCode = 0 limits the results to devices that the Windows device
            ' manager reports as working.
            Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(
                "root\CIMV2", "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0")

            For Each queryObj As ManagementObject In searcher.Get()
                Try
                    ' Only devices whose Caption shows a COM assignment are examined. A device
                    ' whose Caption is Nothing throws here and is skipped by the inner Catch.
                    If queryObj("Caption").ToString.Contains("(COM") Then
                        s = ""
                        If (Not queryObj("Availability") Is Nothing) Then
                            s &= "Availability: " & queryObj("Availability").ToString & vbCrLf
                        Else
                            s &= "Availability: " & vbCrLf
                        End If
                        If (Not queryObj("Caption") Is Nothing) Then
                            s &= "Caption: " & queryObj("Caption").ToString & vbCrLf
                        Else
                            s &= "Caption: " & vbCrLf
                        End If
                        If (Not queryObj("ClassGuid") Is Nothing) Then
                            s &= "ClassGuid: " & queryObj("ClassGuid").ToString & vbCrLf
                        Else
                            s &= "ClassGuid: " & vbCrLf
                        End If
                        If (Not queryObj("CompatibleID") Is Nothing) Then
                            s &= "CompatibleID: " & queryObj("CompatibleID").ToString & vbCrLf
                        Else
                            s &= "CompatibleID: " & vbCrLf
                        End If
                        If (Not queryObj("ConfigManagerErrorCode") Is Nothing) Then
                            s &= "ConfigManagerErrorCode: " & queryObj("ConfigManagerErrorCode").ToString & vbCrLf
                        Else
                            s &= "ConfigManagerErrorCode: " & vbCrLf
                        End If
                        If (Not queryObj("ConfigManagerUserConfig") Is Nothing) Then
                            s &= "ConfigManagerUserConfig: " & queryObj("ConfigManagerUserConfig").ToString & vbCrLf
                        Else
                            s &= "ConfigManagerUserConfig: " & vbCrLf
                        End If
                        If (Not queryObj("CreationClassName") Is Nothing) Then
                            s &= "CreationClassName: " & queryObj("CreationClassName").ToString & vbCrLf
                        Else
                            s &= "CreationClassName: " & vbCrLf
                        End If
                        If (Not queryObj("Description") Is Nothing) Then
                            s &= "Description: " & queryObj("Description").ToString & vbCrLf
                        Else
                            s &= "Description: " & vbCrLf
                        End If
                        If (Not queryObj("DeviceID") Is Nothing) Then
                            s &= "DeviceID: " & queryObj("DeviceID").ToString & vbCrLf
                        Else
                            s &= "DeviceID: " & vbCrLf
                        End If
                        If (Not queryObj("ErrorCleared") Is Nothing) Then
                            s &= "ErrorCleared: " & queryObj("ErrorCleared").ToString & vbCrLf
                        Else
                            s &= "ErrorCleared: " & vbCrLf
                        End If
                        If (Not queryObj("ErrorDescription") Is Nothing) Then
                            s &= "ErrorDescription: " & queryObj("ErrorDescription").ToString & vbCrLf
                        Else
                            s &= "ErrorDescription: " & vbCrLf
                        End If
                        If (Not queryObj("HardwareID") Is Nothing) Then
                            s &= "HardwareID: " & queryObj("HardwareID").ToString & vbCrLf
                        Else
                            s &= "HardwareID: " & vbCrLf
                        End If
                        If (Not queryObj("InstallDate") Is Nothing) Then
                            s &= "InstallDate: " & queryObj("InstallDate").ToString & vbCrLf
                        Else
                            s &= "InstallDate: " & vbCrLf
                        End If
                        If (Not queryObj("LastErrorCode") Is Nothing) Then
                            s &= "LastErrorCode: " & queryObj("LastErrorCode").ToString & vbCrLf
                        Else
                            s &= "LastErrorCode: " & vbCrLf
                        End If
                        If (Not queryObj("Manufacturer") Is Nothing) Then
                            s &= "Manufacturer: " & queryObj("Manufacturer").ToString & vbCrLf
                        Else
                            s &= "Manufacturer: " & vbCrLf
                        End If
                        If (Not queryObj("Name") Is Nothing) Then
                            s &= "Name: " & queryObj("Name").ToString & vbCrLf
                        Else
                            s &= "Name: " & vbCrLf
                        End If
                        If (Not queryObj("PNPClass") Is Nothing) Then
                            s &= "PNPClass: " & queryObj("PNPClass").ToString & vbCrLf
                        Else
                            s &= "PNPClass: " & vbCrLf
                        End If
                        If (Not queryObj("PNPDeviceID") Is Nothing) Then
                            s &= "PNPDeviceID: " & queryObj("PNPDeviceID").ToString & vbCrLf
                        Else
                            s &= "PNPDeviceID: " & vbCrLf
                        End If
                        If (Not queryObj("PowerManagementCapabilities") Is Nothing) Then
                            s &= "PowerManagementCapabilities: " & queryObj("PowerManagementCapabilities").ToString & vbCrLf
                        Else
                            s &= "PowerManagementCapabilities: " & vbCrLf
                        End If
                        If (Not queryObj("PowerManagementSupported") Is Nothing) Then
                            s &= "PowerManagementSupported: " & queryObj("PowerManagementSupported").ToString & vbCrLf
                        Else
                            s &= "PowerManagementSupported: " & vbCrLf
                        End If
                        If (Not queryObj("Present") Is Nothing) Then
                            s &= "Present: " & queryObj("Present").ToString & vbCrLf
                        Else
                            s &= "Present: " & vbCrLf
                        End If
                        If (Not queryObj("Service") Is Nothing) Then
                            s &= "Service: " & queryObj("Service").ToString & vbCrLf
                        Else
                            s &= "Service: " & vbCrLf
                        End If
                        If (Not queryObj("Status") Is Nothing) Then
                            s &= "Status: " & queryObj("Status").ToString & vbCrLf
                        Else
                            s &= "Status: " & vbCrLf
                        End If
                        If (Not queryObj("StatusInfo") Is Nothing) Then
                            s &= "StatusInfo: " & queryObj("StatusInfo").ToString & vbCrLf
                        Else
                            s &= "StatusInfo: " & vbCrLf
                        End If
                        If (Not queryObj("SystemCreationClassName") Is Nothing) Then
                            s &= "SystemCreationClassName: " & queryObj("SystemCreationClassName").ToString & vbCrLf
                        Else
                            s &= "SystemCreationClassName: " & vbCrLf
                        End If
                        If (Not queryObj("SystemName") Is Nothing) Then
                            s &= "SystemName: " & queryObj("SystemName").ToString & vbCrLf
                        Else
                            s &= "SystemName: " & vbCrLf
                        End If

                        ' Shows the collected property text of each COM device in a message box
                        ' titled with its running count nn, before the match test.
                        MsgBox(s, , CStr(nn))

                        nn += 1
                        ' A device with a COM Caption but a Nothing Description throws on ToString
                        ' here and is skipped by the inner Catch.
                        If queryObj("Caption").ToString.Contains("(COM") And queryObj("Description").ToString.Contains(friendlyName) Then
                            ' Splits on both parentheses. A Caption ending in "(COM5)" yields the
                            ' piece "COM5", and Mid from position 4 returns "5".
                            Dim stringS() As String = queryObj("Caption").ToString().Split("("c, ")"c)
                            Dim n As Integer
                            ' If more than one piece contains "COM", the last one wins.
                            For n = 0 To stringS.Count - 1
                                If stringS(n).Contains("COM") Then
                                    comPort = Mid(stringS(n), 4)
                                End If
                            Next
                            ' Stops at the first matching device, so later devices with the same
                            ' description are never considered.
                            Exit For
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch err As ManagementException
            ' Only a ManagementException from the query itself reaches here. After the message
            ' box, execution stops in the debugger when one is attached.
            MsgBox("VIRHE")
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Return comPort
    End Function


    ' Perustetaan COM-port taulukko
    Public Sub muodostaSarjaporttiTaulukko(ByVal autoscan As Integer, Optional ByVal getFriendlyNames As Boolean = False)
        ' Rebuilds the global serialports list. With autoscan = 1 it starts from the OS port names
        ' and, when getFriendlyNames is True, keeps only ports that a WMI entry matches. Otherwise
        ' it lists COM1 to COM99 without checking them.
        Dim i As Integer = 0
        Dim SP, SP2 As defSerialPort
        Dim SPtmp As New List(Of defSerialPort)


        ' In this branch serialports is cleared, and entries are added to it only inside the
        ' getFriendlyNames block. With getFriendlyNames False the list is left empty and SPtmp is
        ' discarded.
        If autoscan = 1 Then
            Dim PortNames As String() = SerialPort.GetPortNames()
            serialports.Clear()
            SPtmp.Clear()
            For Each device As String In PortNames

                ' Keeps only the digits after the first three characters, so a reported name like
                ' "COM12" becomes "COM12" again and any stray non-digit characters are dropped.
                Dim p As Char() = device.Substring(3).ToCharArray()

                device = "COM"
                For Each num As Char In p
                    If Char.IsDigit(num) Then
                        device &= num.ToString
                    End If
                Next

                SP.com = device
                SP.rekisteri = Mid(device, 4)                               ' COM3 => 3
                SP.fName = ""                                               ' Tyhjä nimi
                ' The numeric form of rekisteri, converted implicitly, is kept separately so the
                ' list can be sorted by number rather than by text.
                SP.serialPortNumber = SP.rekisteri
                SPtmp.Add(SP)

            Next
            If getFriendlyNames Then
                ' Substrings of device names that mark a device as the caliper, separated by
                ' semicolons. This uses the friendlyName setting, not BT_FriendlyNames.
                Dim a As String() = Split(LSettings.friendlyName, ";")
                Dim pcaption As Integer
                Dim s As String
                Dim scope As New System.Management.EnumerationOptions()
                ' DirectRead and ReturnImmediately make the WMI enumeration start returning
                ' objects at once, without waiting for the full result set.
                scope.DirectRead = True
                scope.ReturnImmediately = True

                Try

                    Dim searcher As New System.Management.ManagementObjectSearcher("root\cimv2",
                   "SELECT * FROM Win32_PnPEntity WHERE Name LIKE '%(COM%'", scope)
                    For Each queryObj As ManagementObject In searcher.Get()
                        s = queryObj("Name").ToString
                        ' For Name "USB Serial Port (COM5)", InStr gives the 1-based position 17
                        ' of "(COM". Mid from 21 gives "5)", and dropping the last character
                        ' leaves "5".
                        pcaption = InStr(s, "(COM")
                        If pcaption > 0 Then
                            Dim comp As String = Mid(s, pcaption + 4)
                            comp = comp.Substring(0, Len(comp) - 1)
                            For i = 0 To SPtmp.Count - 1
                                If comp = SPtmp(i).rekisteri Then

                                    SP2 = SPtmp(i)
                                    ' With the same name, Substring(0, 17 - 2) gives "USB Serial
                                    ' Port": the 1-based position, less one for the parenthesis
                                    ' and one for the space before it.
                                    SP2.fName = s.Substring(0, pcaption - 2)
                                    Dim q As Integer = InStr(UCase(SP2.fName), "BLUETOOTH")
                                    ' If any configured substring appears in the full name,
                                    ' compared case-insensitively, the display name is replaced by
                                    ' a fixed caliper label. Later matches set the same label
                                    ' again.
                                    For j As Integer = 0 To a.Count - 1
                                        Dim k As Integer = InStr(UCase(s), UCase(a(j)))
                                        If k > 0 Then
                                            SP2.fName = "Lantevan Caliper"
                                        Else

                                        End If
                                    Next
                                    ' Only ports found both by GetPortNames and by WMI are added.
                                    ' Exit For keeps one entry per WMI device.
                                    serialports.Add(SP2)
                                    Exit For
                                End If
                            Next

                        End If

                    Next
                    ' Järjestetään porttien numero mukaiseen järjestykseen
                    If serialports.Count > 0 Then
                        ' serialPortNumber is an Integer, so COM3 sorts before COM10, which a
                        ' plain text sort would reverse.
                        serialports.Sort(Function(x, y) x.serialPortNumber.CompareTo(y.serialPortNumber))
                    End If

                Catch ex As Exception
                    ' Any WMI failure shows the message and leaves serialports holding only the
                    ' entries added before the error.
                    System.Windows.Forms.MessageBox.Show(ex.Message)
                End Try
            End If

        Else        ' Jos automaattinen skanausta ei ole
            ' Without autoscan, COM1 to COM99 are listed whether or not they exist.
            ' serialPortNumber is not assigned in this loop.
            serialports.Clear()
            i = 1
            Do
                SP.com = "COM" & i
                SP.rekisteri = i
                SP.fName = ""                                               ' Tyhjä nimi
                serialports.Add(SP)

                i = i + 1

            Loop While (i < 100)
        End If
    End Sub

    ''' <summary>
    ''' Three strings grouped as a caliper port, a virtual port and a permanent flag, all kept as
    ''' text.
    ''' </summary>
    Public Structure VirtualType
        Dim CaliperPort As String
        Dim VirtualPort As String
        Dim permanent As String
    End Structure

    ''' <summary>
    ''' One row of the port table: com is the full name ("COM5"), rekisteri is the number as text
    ''' ("5"), serialPortNumber is the same number for sorting, and fName is the display name (""
    ''' until WMI supplies one).
    ''' </summary>
    Public Structure defSerialPort
        Dim com As String
        Dim rekisteri As String
        Dim serialPortNumber As Integer
        Dim fName As String
    End Structure

    ''' <summary>
    ''' Entry type of the OhjeV array, pairing a display name with a file name.
    ''' </summary>
    Public Structure Ohje_t
        Dim Nimi As String
        Dim Tiedosto As String
    End Structure

    ''' <summary>
    ''' Refreshes the port table with friendly names, then fills the ComboBox. iTapa 2 lists fixed
    ''' names COM1 to COM99, and sarjaPortti is then a full name such as "COM4". iTapa 0 and 1 list
    ''' serialports, and sarjaPortti is a number such as "4". Any other iTapa leaves the combo
    ''' empty.
    ''' </summary>
    Public Sub muodostaSarjaporttiCombo(ByVal sender As ComboBox, ByVal sarjaPortti As String, Optional ByVal iTapa As Integer = 0)
        Dim i As Integer

        ' The autoscan string setting is converted implicitly to Integer. Only "1" turns scanning
        ' on.
        muodostaSarjaporttiTaulukko(LSettings.autoscan, True)

        sender.Items.Clear()

        ' Item i - 1 is "COM" & i, so sarjaPortti "COM4" selects index 3. When nothing matches,
        ' index 0 (COM1) is selected.
        If iTapa = 2 Then
            For i = 1 To 99
                sender.Items.Add("COM" & i)
                If sender.Items(i - 1).ToString = sarjaPortti Then
                    sender.SelectedIndex = i - 1
                End If
            Next
            If sender.SelectedIndex = -1 Then sender.SelectedIndex = 0
        End If

        ' Items are added in serialports order, so an item's index is its index in serialports,
        ' which avaaSarjaportti depends on.
        If iTapa = 0 Or iTapa = 1 Then

            Dim g As Graphics = sender.CreateGraphics()
            For i = 0 To serialports.Count - 1
                Dim s As String
                s = serialports(i).com
                ' Mode 0 appends the friendly name. Mode 1 shows only the COM name.
                If iTapa = 0 Then s &= " " & serialports(i).fName
                Dim OSize As New SizeF()
                ' Drops one character at a time from the end until the measured text fits the
                ' combo's width. For example, a long friendly name is cut until it fits inside the
                ' box.
                Do
                    OSize = g.MeasureString(s, sender.Font)
                    If OSize.Width <= sender.Width Then Exit Do
                    s = Left(s, Len(s) - 1)
                Loop

                sender.Items.Add(s)
                ' Matching is on rekisteri, the bare number, so a saved Port of "4" selects COM4.
                ' When nothing matches, the first port is selected, if any exist.
                If serialports(i).rekisteri = sarjaPortti Then
                    sender.SelectedIndex = i
                End If
            Next
            ' The Graphics object from CreateGraphics is released here once all the text has been
            ' measured.
            g.Dispose()
            If sender.SelectedIndex < 0 And serialports.Count > 0 Then
                sender.SelectedIndex = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Four strings holding a path and a file name for software and for input.
    ''' </summary>
    Public Structure LoToExType
        Dim SoftwarePath As String
        Dim SoftwareFile As String
        Dim InputPath As String
        Dim InputFile As String
    End Structure

    ''' <summary>
    ''' All settings except LastHex are kept as strings, exactly as they are read from and written
    ''' to the registry by LueAsetukset and TallennaAsetukset.
    ''' </summary>
    Public Structure SettingsType
        Dim ReceiveSpeed As String
        Dim LoadingSpeed As String
        Dim Port As String
        Dim LoadMode As String
        Dim ExcelEM As String
        Dim Language As String
        Dim TWCodepage As String
        Dim LastHex As Integer
        Dim LastPath As String
        Dim LastSavePath As String
        Dim Manual As String
        Dim Info As String
        Dim SettingsForm As String
        Dim autoscan As String
        Dim friendlyName As String
        Dim defaultSettings As String
        Dim serviceMode As String
        Dim BT_FriendlyNames As String
        Dim History As String

    End Structure


End Module
