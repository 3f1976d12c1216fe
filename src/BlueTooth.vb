' Builds a list of Bluetooth devices and their serial port names by reading the local machine
' registry without write access. GetBluetoothDevices creates a fresh instance and fills its
' id-keyed dictionary in a fixed order. First it reads the LocalServices tree, taking names from
' ServiceName and ids from AssocBdAddr. Then it reads the BTHENUM tree, taking names from
' FriendlyName. Finally it walks BTHENUM again to attach a PortName to devices already known.
' DeviceNames turns that result into "Name;Port" strings, and console diagnostics appear only
' while the shared VerboseMode flag is on.
Imports System.Diagnostics
Imports System.Environment
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.Win32


Public Class Bluetooth

    ''' <summary>
    ''' Ids parsed from BTHENUM subkey names that equal this constant are skipped by SetDevicePorts
    ''' before any lookup.
    ''' </summary>
    Private Const NullDeviceId As String = "000000000000"
    Private Const BluetoothRegKey As String = "SYSTEM\CurrentControlSet\Enum\BTHENUM"
    Private Const BluetoothRegKey7 As String = "SYSTEM\CurrentControlSet\services\BTHPORT\Parameters\LocalServices"
    ''' <summary>
    ''' Keyed by the normalized device id, so the two name passes and the port pass all meet on the
    ''' same entry for one device.
    ''' </summary>
    Private ReadOnly _devices As Dictionary(Of String, BluetoothDevice)
    ''' <summary>
    ''' Shared by every caller of showMS, so timings from different places measure the interval
    ''' since whichever call came last.
    ''' </summary>
    Public Shared stopWatch As New Stopwatch()

    Public Sub New()
        _devices = New Dictionary(Of String, BluetoothDevice)
    End Sub

    Public ReadOnly Property Devices As BluetoothDevice()
        Get
            ' Builds a new array on each read, so callers get a snapshot that later dictionary
            ' changes do not affect.
            Return _devices.Values.ToArray()
        End Get
    End Property

    Public Shared Property VerboseMode As Boolean
    Private Shared Sub Verbose(message As String, ParamArray args As Object())
        ' Formatting happens only inside this check, so a bad format string or argument count only
        ' throws while verbose output is on.
        If VerboseMode Then
            Console.WriteLine("{0}", String.Format(message, args))
        End If
    End Sub

    Public Shared ReadOnly Property DeviceNames As List(Of String)
        Get
            Dim a As New List(Of String)
            Dim devices As BluetoothDevice() = Bluetooth.GetBluetoothDevices()
            For Each d As BluetoothDevice In devices
                ' Devices that got a name but no port are left out, so the list holds only entries
                ' usable as "Name;Port".
                If Not String.IsNullOrEmpty(d.Port) Then
                    a.Add(String.Format("{0};{1}", d.Name, d.Port))
                End If
            Next
            Return a
        End Get

    End Property

    Public Shared Function GetBluetoothDevices() As BluetoothDevice()
        Dim b As New Bluetooth()
        ' Names must be gathered before ports, because SetDevicePorts only fills entries that
        ' already exist in the dictionary.
        b.GetDeviceNames()
        b.SetDevicePorts()
        Return b.Devices
    End Function

    Private Sub GetDeviceNamesForWindows7()
        Using servicesKey = Registry.LocalMachine.OpenSubKey(BluetoothRegKey7, False)
            If servicesKey Is Nothing Then
                Verbose("GetDeviceNamesForWindows7: missing HKLM {0}", BluetoothRegKey7)
                Return
            End If

            For Each dev In servicesKey.GetSubKeyNames()
                Using devKey = OpenSubKey(servicesKey, dev)
                    If devKey Is Nothing Then
                        Continue For
                    End If
                    For Each svc In devKey.GetSubKeyNames()
                        Using svcKey = OpenSubKey(devKey, svc)
                            If svcKey Is Nothing Then
                                Continue For
                            End If

                            Dim friendly = GetValue(svcKey, "ServiceName")
                            ' AssocBdAddr is usually binary, which GetValue turns into hyphenated
                            ' hex; GetDeviceToken then reverses it into the same 12-character form
                            ' that the BTHENUM subkey names carry.
                            Dim id = GetDeviceToken(GetValue(svcKey, "AssocBdAddr"))
                            If String.IsNullOrEmpty(id) Then
                                Verbose("GetDeviceNamesForWindows7: Missing required deviceId")
                                Continue For
                            End If

                            Dim deviceInfo As BluetoothDevice = Nothing
                            ' The first entry seen for an id wins; later services for the same id
                            ' with another name are only logged, not applied.
                            If Not _devices.TryGetValue(id, deviceInfo) Then
                                deviceInfo = New BluetoothDevice() With {
                                    .Name = friendly,
                                    .DeviceId = id
                                }
                                Verbose("GetDeviceNamesForWindows7: Add {0}", deviceInfo)
                                _devices.Add(id, deviceInfo)
                            Else
                                If deviceInfo.Name <> friendly OrElse deviceInfo.DeviceId <> id Then
                                    Verbose("DeviceId maps to different FriendlyName/Id.  Old: {0} {1} - New: {2} {3}", deviceInfo.DeviceId, deviceInfo.Name, id, friendly)
                                End If
                            End If
                        End Using
                    Next
                End Using
            Next
        End Using
    End Sub

    Private Sub GetDeviceNames()
        GetDeviceNamesForWindows7()
        ' Order matters: the BTHENUM pass keeps any name already set, so LocalServices names take
        ' precedence over FriendlyName values.
        GetDeviceNamesForWindows8()
    End Sub

    Private Sub GetDeviceNamesForWindows8()
        Using btKey = Registry.LocalMachine.OpenSubKey(BluetoothRegKey, False)
            If btKey Is Nothing Then
                Verbose("GetDeviceNamesForWindows8: missing HKLM {0}", BluetoothRegKey)
                Return
            End If

            For Each guid In btKey.GetSubKeyNames()
                Using guidKey = OpenSubKey(btKey, guid)
                    If guidKey Is Nothing Then
                        Continue For
                    End If

                    For Each device In guidKey.GetSubKeyNames()
                        Using deviceKey = OpenSubKey(guidKey, device)
                            If deviceKey Is Nothing Then
                                Continue For
                            End If

                            Dim deviceInfo As BluetoothDevice = Nothing
                            ' Device subkeys whose names yield no id are skipped entirely, even if
                            ' they carry a FriendlyName.
                            Dim id = GetBluetoothDeviceId(device)
                            If String.IsNullOrEmpty(id) Then
                                Continue For
                            End If
                            ' The subkey name itself serves as the fallback when FriendlyName is
                            ' absent, so a new entry never starts with a missing name.
                            Dim friendly = GetValue(deviceKey, "FriendlyName", device)

                            If Not _devices.TryGetValue(id, deviceInfo) Then
                                deviceInfo = New BluetoothDevice()
                                _devices.Add(id, deviceInfo)
                            End If

                            If String.IsNullOrEmpty(deviceInfo.Name) Then
                                deviceInfo.Name = friendly
                            End If

                            ' Overwriting DeviceId is harmless here because the dictionary key and
                            ' this value both come from the same parsed id.
                            deviceInfo.DeviceId = id
                            Verbose("GetDevicenamesForWindows8: Add {0}", deviceInfo)
                        End Using
                    Next
                End Using
            Next
        End Using
    End Sub

    Private Sub SetDevicePorts()
        Using btKey = Registry.LocalMachine.OpenSubKey(BluetoothRegKey, False)
            If btKey Is Nothing Then
                Verbose("SetDevicePorts: missing HKLM {0}", BluetoothRegKey)
                Return
            End If
            For Each guid In btKey.GetSubKeyNames()
                Using guidKey = OpenSubKey(btKey, guid)
                    If guidKey Is Nothing Then
                        Continue For
                    End If

                    For Each device In guidKey.GetSubKeyNames()
                        Using deviceKey = OpenSubKey(guidKey, device)
                            If deviceKey Is Nothing Then
                                Continue For
                            End If

                            Dim deviceInfo As BluetoothDevice = Nothing
                            ' Ports are matched with GetDeviceId, not GetBluetoothDeviceId, so
                            ' only subkey names of the "...&ID_..." form can receive a port.
                            Dim id = GetDeviceId(device)
                            If id = NullDeviceId Then
                                Continue For
                            End If

                            If String.IsNullOrEmpty(id) Then
                                Verbose("SetDevicePorts:Missing DeviceId for {0}\{1}", guid, device)
                                Continue For
                            End If

                            If Not _devices.TryGetValue(id, deviceInfo) Then
                                Verbose("SetDevicePorts: Missing DeviceInfo for device: {0} {1}\{2}", id, guid, device)
                                Continue For
                            End If

                            ' Once a port is set it is kept, so the first matching BTHENUM entry
                            ' in enumeration order decides the port.
                            If Not String.IsNullOrEmpty(deviceInfo.Port) Then
                                Continue For
                            End If

                            If Not deviceKey.GetSubKeyNames().Contains("Device Parameters") Then
                                Verbose("SetDevicePorts:Missing Device Parameters for {0}\{1}", guid, device)
                                Continue For
                            End If

                            Dim name = GetPortName(deviceKey)
                            If String.IsNullOrEmpty(name) Then
                                Verbose("SetDevicePorts: Missing PortName for {0}", device)
                                Continue For
                            End If
                            deviceInfo.Port = name
                        End Using
                    Next
                End Using
            Next
        End Using
    End Sub

    'currently not used, but left for reference
    Public Shared Function GetDeviceGuid(value As String) As String
        ' Returns the text before the first "}" only when that prefix is exactly 39 characters;
        ' any other shape, or a "}" at position zero or missing, gives vbNullString.
        Verbose("GetDeviceGuid: {0}", value)
        Dim index = value.IndexOf("}")
        If index > 0 Then
            Dim guid = value.Substring(0, index)
            If guid.Length = 39 Then
                Verbose("GetDeviceGuid: returns {0}", guid)
                Return guid
            End If
        End If
        Return vbNullString
    End Function

    Private Shared Function GetDeviceId(value As String) As String
        ' Example: "ABC&DEF&001122334455_C00000000" splits into "ABC&DEF&001122334455" and
        ' "C00000000"; the last "&" part of the first piece, "001122334455", is returned. A name
        ' without "_" returns an empty string.
        Dim parts = value.Split(New String() {"_"c}, StringSplitOptions.None)
        If parts.Length <= 1 Then
            Verbose("GetDeviceName: name parse error on {0}", value)
            Return ""
        End If

        Dim comPart = parts(0).Split(New String() {"&"c}, StringSplitOptions.None)
        If comPart.Length = 0 Then
            Verbose("GetDeviceName: name parse error on {0}", value)
            Return ""
        End If

        Dim id = comPart(comPart.Length - 1)
        Verbose("GetDeviceName: returns {0}", id)
        Return id
    End Function

    Private Shared Function GetBluetoothDeviceId(value As String) As String
        ' The check is case-insensitive; names without the marker fall back to the "&"/"_" parsing
        ' of GetDeviceId.
        If -1 = value.ToLower().IndexOf("bluetoothdevice_") Then
            Return GetDeviceId(value)
        End If

        Dim parts = value.Split(New String() {"_"c}, StringSplitOptions.None)
        If parts.Length <= 1 Then
            Verbose("GetBluetoothDeviceId: name parse error on {0}", value)
            Return ""
        End If

        ' Takes the text between the first and second underscores: "BluetoothDevice_001122334455"
        ' gives "001122334455". A name with nothing after the underscore returns an empty string.
        Dim id = parts(1)
        If String.IsNullOrEmpty(id) Then
            Verbose("GetBluetoothDeviceId: parse error on {0}", value)
            Return ""
        End If

        Verbose("GetBluetoothDeviceId: returns {0}", id)
        Return id
    End Function

    Private Shared Function GetPortName(key As RegistryKey) As String
        Using paramsKey = OpenSubKey(key, "Device Parameters")
            If paramsKey Is Nothing OrElse Not paramsKey.GetValueNames().Contains("PortName") Then
                Return Nothing
            End If

            ' DirectCast throws InvalidCastException if PortName holds a non-string value, and
            ' that error propagates out of the whole scan.
            Dim name = DirectCast(paramsKey.GetValue("PortName"), String)
            Verbose("GetPortName: {0}", name)
            Return name
        End Using
    End Function

    Public Shared Function GetDeviceToken(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        End If

        ' Example: "aa-bb-cc-dd-ee-ff" becomes "FFEEDDCCBBAA". Only the first six parts are used,
        ' and fewer than six gives Nothing.
        Dim octets As String() = value.ToUpper().Split("-"c)
        If octets.Length < 6 Then
            Return Nothing
        End If

        Dim key = String.Join("", octets.Take(6).Reverse())
        Verbose("GetDeviceToken: {0}", key)
        Return key
    End Function

    Private Shared Function GetValue(key As RegistryKey, name As String, Optional defaultValue As String = Nothing) As String
        ' A missing value returns the caller's default; a string is returned as is; a byte array
        ' is returned as hyphenated hex; any other type, such as a DWORD, returns Nothing.
        If Not key.GetValueNames().Contains(name) Then
            Verbose("Missing Value: {0}", name)
            Return defaultValue
        End If
        Dim value = key.GetValue(name)
        Dim s = TryCast(value, String)
        If s IsNot Nothing Then
            Verbose("GetValue: {0} {1}", name, s)
            Return s
        End If
        Dim bytes = TryCast(value, Byte())
        If bytes Is Nothing Then
            Return Nothing
        End If

        ' Bytes {1,2,3,4,5,6} become "01-02-03-04-05-06", which is the shape GetDeviceToken
        ' expects.
        s = BitConverter.ToString(bytes)
        Verbose("GetValue: {0} {1}", name, s)
        Return s
    End Function

    Private Shared Function OpenSubKey(key As RegistryKey, name As String) As RegistryKey
        ' A Nothing parent yields Nothing, so callers can test one result instead of guarding each
        ' level.
        If key Is Nothing Then
            Return Nothing
        End If
        ' The shortened path is used only in log output; the subkey itself is opened relative to
        ' key, read-only.
        Dim parentPath = key.Name.Replace("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\", "")
        Verbose("OpenSubKey: {0}\{1}", parentPath, name)
        Dim [sub] = key.OpenSubKey(name, False)
        If [sub] Is Nothing Then
            Verbose("OpenSubKey: {0}\{1}", parentPath, name)
        End If
        Return [sub]
    End Function

    Public Shared Sub showMS(ByVal k As String)
        stopWatch.Stop()
        ' The second figure is milliseconds times one million, which is the same interval
        ' expressed in nanoseconds.
        Console.WriteLine("(" + k + ") {0} ms {1} ns", stopWatch.Elapsed.TotalMilliseconds, stopWatch.Elapsed.TotalMilliseconds * 1000 * 1000)
        stopWatch.Restart()
    End Sub

    Public Function getBluetoothPorts(ByVal verbose As Boolean) As List(Of String)
        ' This sets the shared flag, so the chosen verbosity also applies to every later call on
        ' any instance.
        Bluetooth.VerboseMode = verbose
        Return Bluetooth.DeviceNames
    End Function
End Class
