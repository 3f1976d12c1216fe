' Flag enums and sequential structures mirroring the native SetupAPI device-installation records
' used to request a device property change such as enable, disable, start or stop. Each Size field
' must hold the marshalled size of its structure before a native call reads it.
Imports System.Runtime.InteropServices

<Flags()>
Friend Enum Scopes As Integer
  [Global] = 1
  ConfigSpecific = 2
  ConfigGeneral = 4
End Enum

<Flags()>
Friend Enum SetupDiGetClassDevsFlags As Integer
  [Default] = 1
  Present = 2
  AllClasses = 4
  Profile = 8
  DeviceInterface = 16
End Enum

Friend Enum DiFunction As Integer
  PropertyChange = &H12
End Enum

Friend Enum StateChangeAction As Integer
  Enable = 1
  Disable = 2
  PropChange = 3
  Start = 4
  [Stop] = 5
End Enum

<StructLayout(LayoutKind.Sequential)>
Friend Structure DeviceInfoData
  Public Size As Integer
  Public ClassGuid As Guid
  Public DevInst As Integer
  Public Reserved As IntPtr
End Structure

''' <summary>
''' Size and DiFunction together take the place of the native class-install header, so their order
''' must stay ahead of the state-change fields.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Friend Structure PropertyChangeParameters
  Public Size As Integer
  Public DiFunction As DiFunction
  Public StateChange As StateChangeAction
  Public Scope As Scopes
  Public HwProfile As Integer
End Structure
