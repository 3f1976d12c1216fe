Imports Microsoft.Win32

Public Class BluetoothTests
    <Fact>
    Public Sub PortsOfPairedDevicesFromTheRegistry()
        Dim services = "SYSTEM\CurrentControlSet\services\BTHPORT\Parameters\LocalServices"
        Dim enumKey = "SYSTEM\CurrentControlSet\Enum\BTHENUM\{00001101-0000-1000-8000-00805f9b34fb}_LOCALMFG&0002"
        ' Removes the whole tree left by an earlier run, and False keeps the call from throwing
        ' when it is absent, so each run sees only the keys made here.
        Registry.LocalMachine.DeleteSubKeyTree("SYSTEM\CurrentControlSet", False)
        Using caliper = Registry.LocalMachine.CreateSubKey(services & "\dev1\svc1")
            caliper.SetValue("ServiceName", "BT CALIPER")
            caliper.SetValue("AssocBdAddr", New Byte() {&H66, &H55, &H44, &H33, &H22, &H11}, RegistryValueKind.Binary)
        End Using
        Using headset = Registry.LocalMachine.CreateSubKey(services & "\dev2\svc1")
            headset.SetValue("ServiceName", "Headset")
            headset.SetValue("AssocBdAddr", New Byte() {&H99, &H88, &H77, &H66, &H55, &H44}, RegistryValueKind.Binary)
        End Using
        ' Only this device key has a PortName, so the caliper paired under LocalServices gets
        ' COM7.
        Using port = Registry.LocalMachine.CreateSubKey(enumKey & "\7&1234&0&112233445566_C00000000\Device Parameters")
            port.SetValue("PortName", "COM7")
        End Using
        ' The headset's device key has no Device Parameters, so GetBluetoothDevices lists it with
        ' an empty port and getBluetoothPorts(False) leaves it out.
        Registry.LocalMachine.CreateSubKey(enumKey & "\7&1234&0&445566778899_C00000000").Close()
        ' Paired, but only under the enumeration key, with its own name.
        Using sonar = Registry.LocalMachine.CreateSubKey(enumKey & "\7&1234&0&223344556677_C00000000")
            sonar.SetValue("FriendlyName", "SONAR CALIPER")
            sonar.CreateSubKey("Device Parameters").SetValue("PortName", "COM8")
        End Using
        ' Mono keeps key names in lower case, where Windows lists "Device Parameters" as written: a
        ' folder of that name beside Mono's makes the listing Windows' (the addresses are digits only).
        For Each address In {"112233445566", "223344556677"}
            Dim device = IO.Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), "LocalMachine", enumKey.ToLower().Replace("\", "/"), "7&1234&0&" & address & "_c00000000")
            IO.Directory.CreateDirectory(IO.Path.Combine(device, "Device Parameters"))
        Next

        ' Each port comes back as "name;port", only for devices that have a port; SONAR CALIPER's
        ' name comes from its FriendlyName, since it has no LocalServices entry.
        Assert.Equal({"BT CALIPER;COM7", "SONAR CALIPER;COM8"}, New Bluetooth().getBluetoothPorts(False))
        ' Sorting by name keeps the check independent of the order in which the registry lists its
        ' keys.
        Dim devices = Bluetooth.GetBluetoothDevices().OrderBy(Function(d) d.Name).ToArray()
        ' Each DeviceId is the twelve-digit address in its enumeration key's name, and it equals
        ' the AssocBdAddr bytes read in reverse order.
        Assert.Equal({"BT CALIPER|COM7|112233445566", "Headset||445566778899", "SONAR CALIPER|COM8|223344556677"}, devices.Select(Function(d) d.Name & "|" & d.Port & "|" & d.DeviceId))
    End Sub
End Class
