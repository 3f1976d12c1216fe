' Stand-in for Microsoft Excel and its interop assembly, which are not on this machine. It holds only
' what the program calls; SaveAs writes the cells that were set to the file as text, one sheet row a
' line, cells separated by tabs.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks()
    End Class

    Public Class Workbooks
        Public Function Add() As Workbook
            Return New Workbook()
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property ActiveSheet As New Worksheet()

        Public Sub SaveAs(fileName As Object, fileFormat As Object)
            Dim cells = ActiveSheet.Cells
            Dim lines As New List(Of String)
            If cells.Values.Count > 0 Then
                For row As Integer = 1 To cells.Values.Keys.Max(Function(k) k.Item1)
                    Dim r As Integer = row
                    Dim columns = cells.Values.Keys.Where(Function(k) k.Item1 = r).Select(Function(k) k.Item2).ToList()
                    Dim texts As New List(Of String)
                    For column As Integer = 1 To If(columns.Count = 0, 0, columns.Max())
                        texts.Add(If(cells(row, column), "").ToString())
                    Next
                    lines.Add(String.Join(vbTab, texts))
                Next
            End If
            IO.File.WriteAllLines(fileName.ToString(), lines)
        End Sub
    End Class

    Public Class Worksheet
        Public Property Name As String
        Public ReadOnly Property Cells As New Range()
    End Class

    Public Class Range
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        Default Public Property Item(row As Object, column As Object) As Object
            Get
                Dim value As Object = Nothing
                Values.TryGetValue(Tuple.Create(CInt(row), CInt(column)), value)
                Return value
            End Get
            Set(value As Object)
                Values(Tuple.Create(CInt(row), CInt(column))) = value
            End Set
        End Property
    End Class
End Namespace
