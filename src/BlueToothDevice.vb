''' <summary>
''' Holds one device's display name, serial port name and normalized id, printed as "Name [ Port ]
''' DeviceId".
''' </summary>
Public Class BluetoothDevice
    Public Property Name As String
    Public Property Port As String
    Public Property DeviceId As String

    Public Overrides Function ToString() As String
        Return String.Format("{0} [ {1} ] {2}", Name, Port, DeviceId)
    End Function

End Class
