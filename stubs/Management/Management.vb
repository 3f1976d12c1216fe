' Stand-in for Windows' WMI (System.Management), which Mono does not implement. It answers queries of
' Win32_PnPEntity with one entity for each serial port this machine has (SerialPort.GetPortNames):
' Name, Caption and Description "<device> (COMn)", n the number the program derives from the device
' name, and ConfigManagerErrorCode 0. A WHERE clause of "prop = value" and "prop LIKE 'pattern'"
' terms joined by AND is applied; properties it does not know are Nothing.
Imports System.IO.Ports
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class EnumerationOptions
        Public Property DirectRead As Boolean
        Public Property ReturnImmediately As Boolean
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As Dictionary(Of String, Object)

        Friend Sub New(properties As Dictionary(Of String, Object))
            Me.properties = properties
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Dim value As Object = Nothing
                properties.TryGetValue(propertyName, value)
                Return value
            End Get
        End Property
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly query As String

        Public Sub New(scope As String, queryString As String)
            query = queryString
        End Sub

        Public Sub New(scope As String, queryString As String, options As EnumerationOptions)
            Me.New(scope, queryString)
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            Dim m = Regex.Match(query, "^\s*SELECT\s+\*\s+FROM\s+(\w+)(?:\s+WHERE\s+(.+))?$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New ManagementException("Invalid query")
            Dim result As New List(Of ManagementObject)
            If Not m.Groups(1).Value.Equals("Win32_PnPEntity", StringComparison.OrdinalIgnoreCase) Then Return result
            For Each device In SerialPort.GetPortNames()
                Dim name = device & " (COM" & New String(device.Substring(3).Where(AddressOf Char.IsDigit).ToArray()) & ")"
                Dim entity As New ManagementObject(New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"Name", name}, {"Caption", name}, {"Description", name}, {"ConfigManagerErrorCode", 0}})
                If Not m.Groups(2).Success OrElse Matches(entity, m.Groups(2).Value) Then result.Add(entity)
            Next
            Return result
        End Function

        Private Shared Function Matches(entity As ManagementObject, where As String) As Boolean
            For Each term In Regex.Split(where, "\s+AND\s+", RegexOptions.IgnoreCase)
                Dim t = Regex.Match(term, "^\s*(\w+)\s*(=|LIKE)\s*'?(.*?)'?\s*$", RegexOptions.IgnoreCase)
                If Not t.Success Then Throw New ManagementException("Invalid query")
                Dim value = entity(t.Groups(1).Value)
                If value Is Nothing Then Return False
                Dim pattern = If(t.Groups(2).Value = "=", Regex.Escape(t.Groups(3).Value),
                                 Regex.Escape(t.Groups(3).Value).Replace("%", ".*").Replace("_", "."))
                If Not Regex.IsMatch(value.ToString(), "^" & pattern & "$", RegexOptions.IgnoreCase) Then Return False
            Next
            Return True
        End Function
    End Class
End Namespace
