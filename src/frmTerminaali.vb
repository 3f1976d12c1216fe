' Shows captured text in the Text1 box and lets the user save it as a text file, export it to an
' Excel workbook, print it, clear it or toggle it between read-only and editable. Both save
' buttons go through SaveAs, which asks for a file name and stores the chosen folder in LSettings
' for the next dialog. Printing copies the text into stringToPrint, and the PrintPage handler then
' uses it up one page at a time. The Excel export splits each line into cells on the separator set
' in LSettings.ExcelEM.
Imports Microsoft.Office.Interop
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Text

Public Class frmTerminaali
    ''' <summary>
    ''' Counts the pages of the current print job. cmdPrint_Click resets it to zero and
    ''' document_PrintPage adds one per page.
    ''' </summary>
    Private pageNum As Integer
    Private WithEvents docToPrint As New Printing.PrintDocument
    ''' <summary>
    ''' Holds the text still waiting to be printed. Each PrintPage call cuts off what it drew, so
    ''' the handler stops once this is empty.
    ''' </summary>
    Private stringToPrint As String

    ''' <summary>
    ''' Loads the window title and button captions from resource strings, so the shown language
    ''' follows the resources.
    ''' </summary>
    Private Sub SetHeaders()
        Me.Text = LoadResString(500)
        cmdSave.Text = LoadResString(501)
        cmdSaveExcel.Text = LoadResString(502)
        cmdPrint.Text = LoadResString(503)
        cmdClear.Text = LoadResString(504)
        cmdModify.Text = LoadResString(505)
        cmdExit.Text = LoadResString(506)
    End Sub

    Private Sub frmTerminaali_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Text1.Width = Me.Width - 40
        Text1.Height = Me.Height - 125
    End Sub

    ''' <summary>
    ''' Sizes Text1 again here so it fits the form as first displayed, then sets the captions once
    ''' the form is visible.
    ''' </summary>
    Private Sub frmTerminaali_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Text1.Width = Me.Width - 40
        Text1.Height = Me.Height - 125
        SetHeaders()
    End Sub

    ''' <summary>
    ''' Returns the chosen path, or "" when the user cancels or an error occurs, and callers test
    ''' for "". iTapa 0 sets a text filter and 1 an Excel filter; any other value leaves the
    ''' dialog's filter unset.
    ''' </summary>
    Private Function SaveAs(ByVal iTapa As Integer) As String
        Dim SaveFileDLG As New SaveFileDialog
        Dim strHomeDir As String = ""

        SaveAs = ""
        On Error GoTo ErrHandler

        ' Starts in the last folder used, or in the application's startup folder when that folder
        ' no longer exists.
        strHomeDir = LSettings.LastSavePath
        If System.IO.Directory.Exists(strHomeDir) = False Then
            strHomeDir = Application.StartupPath
        End If
        SaveFileDLG.InitialDirectory = strHomeDir
        SaveFileDLG.FileName = ""

        If iTapa = 0 Then
            SaveFileDLG.Filter = "*.txt|*.txt|*.*|*.*"
        End If
        If iTapa = 1 Then
            SaveFileDLG.Filter = "*.xls*|*.xls*|*.*|*.*"
        End If

        If SaveFileDLG.ShowDialog() = DialogResult.OK Then
            SaveAs = SaveFileDLG.FileName

            ' Stores only the folder of the chosen file and saves the settings right away, so the
            ' next dialog opens there.
            LSettings.LastSavePath = IO.Path.GetDirectoryName(SaveFileDLG.FileName)
            TallennaAsetukset(LSettings, 512)
        End If

        Exit Function
ErrHandler:
        UIErrorBox(LoadResString(508), Err, Nothing) 'Tallennus epäonnistui!
        SaveAs = ""

    End Function

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim strFileName As String = ""

        strFileName = SaveAs(0)

        If strFileName <> "" Then
            ' Writes with the shared gEncoding and False for append, so an existing file is
            ' replaced.
            My.Computer.FileSystem.WriteAllText(strFileName, Text1.Text, False, gEncoding)
        End If
    End Sub

    Private Sub cmdSaveExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveExcel.Click
        Dim strFileName As String = ""

        strFileName = SaveAs(1)

        ' Excel is checked only after a file name has been chosen. If Excel is not registered, the
        ' user sees a message and nothing is written.
        If strFileName <> "" AndAlso checkExcel() = True Then
            Excel_Tiedosto(strFileName)
        End If
    End Sub

    Private Sub document_PrintPage(ByVal sender As System.Object, ByVal e As PrintPageEventArgs) Handles docToPrint.PrintPage
        ' The same font and GenericTypographic format are used to measure and to draw. This keeps
        ' charactersOnPage matching what was actually drawn, so no text is lost or repeated
        ' between pages.
        Dim charactersOnPage As Integer = 0
        Dim linesPerPage As Integer = 0
        Dim iPrintFont As New Font("Courier New", 9)

        pageNum += 1

        ' Sets the value of charactersOnPage to the number of characters 
        ' of stringToPrint that will fit within the bounds of the page.
        e.Graphics.MeasureString(stringToPrint, iPrintFont, e.MarginBounds.Size, StringFormat.GenericTypographic, charactersOnPage, linesPerPage)

        ' Draws the string within the bounds of the page
        e.Graphics.DrawString(stringToPrint, iPrintFont, Brushes.Black, New Rectangle(e.MarginBounds.Location, e.MarginBounds.Size), StringFormat.GenericTypographic)

        ' Remove the portion of the string that has been printed.
        stringToPrint = stringToPrint.Substring(charactersOnPage)

        ' Check to see if more pages are to be printed.
        e.HasMorePages = (stringToPrint.Length > 0)
        iPrintFont.Dispose()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        ' Copies the text because the print handler removes printed parts from its copy. An empty
        ' box still gives one page, since HasMorePages turns False after the first call.
        stringToPrint = Text1.Text
        pageNum = 0
        PrintDialog1.Document = docToPrint
        If PrintDialog1.ShowDialog = DialogResult.OK Then
            docToPrint.Print()
        End If
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Text1.Text = ""
    End Sub

    Private Sub cmdModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModify.Click
        ' Each click flips the box between read-only and editable.
        Text1.ReadOnly = Not Text1.ReadOnly
    End Sub


    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Replaces each byte found in the first table with the byte at the same position in the
    ''' second, then decodes with the system default code page. The caller's array is changed in
    ''' place, because arrays are reference types even when passed ByVal.
    ''' </summary>
    Public Function ConvertBytesToString(ByVal bytes As Byte()) As String
        Dim skandit() As Byte = {&H8E, &H99, &H8F, &H84, &H94, &H86}
        Dim skandit2() As Byte = {&HC4, &HD6, &HC5, &HE4, &HF6, &HE5}

        For i As Integer = 0 To bytes.Count - 1
            For iMerkki As Integer = 0 To skandit.Count - 1
                If bytes(i) = skandit(iMerkki) Then
                    bytes(i) = skandit2(iMerkki)
                End If
            Next
        Next

        Return System.Text.Encoding.Default.GetString(bytes)
    End Function

    ''' <summary>
    ''' Only looks for the registered Excel.Application ProgID without starting Excel. It shows an
    ''' error message and returns False when the ProgID is not found.
    ''' </summary>
    Public Function checkExcel() As Boolean

        Dim xlApp As Type = Type.GetTypeFromProgID("Excel.Application")
        If xlApp Is Nothing Then
            MsgBox("Excel not found!", MsgBoxStyle.Critical)
            checkExcel = False
        Else
            checkExcel = True
        End If
    End Function

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand)> _
    Public Shared Sub Excel_Tiedosto(ByVal s As String)
        Dim app As Excel.Application = Nothing
        Dim wbs As Excel.Workbooks = Nothing
        Dim wb As Excel.Workbook = Nothing
        Dim ws As Excel.Worksheet = Nothing
        Dim rng As Excel.Range = Nothing
        Dim rng2 As Excel.Range = Nothing
        Dim out As Excel.Range = Nothing

        Dim chEM As Char
        ' "SPC" and "TAB" name the space and tab separators. Any other setting is converted by
        ' CType to its first character.
        If LSettings.ExcelEM = "SPC" Then
            chEM = " "
        ElseIf LSettings.ExcelEM = "TAB" Then
            chEM = vbTab
        Else
            chEM = CType(LSettings.ExcelEM, Char)
        End If

        Try
            ' Make a new Excel Application.
            app = New Microsoft.Office.Interop.Excel.Application()
            ' Make Excel visible if it should remain after we are done.
            app.Visible = False
            Console.WriteLine("Excel.Application is started")
            ' Get the Workbooks collection.
            wbs = app.Workbooks
            ' Add a workbook.
            wb = wbs.Add()
            Console.WriteLine("A new workbook is created")
            ' Get the first worksheet. (Sheets and Worksheets
            ' are 1-based.)
            ws = wb.ActiveSheet
            ' Change the name of the first worksheet.
            ws.Name = "Report"
            Console.WriteLine("The active worksheet is renamed as Report")
            Console.WriteLine("Filling data into the worksheet ...")
            ' Fill some data into the worksheet.
            rng = ws.Cells
            Dim teksti As String
            ' As a shared method, this reads Text1 of the default form instance. The added vbCr
            ' gives the last line a terminator for InStr. Trim removes only spaces, so that vbCr
            ' stays.
            teksti = My.Forms.frmTerminaali.Text1.Text & vbCr
            Dim riviNro As Integer = 1
            teksti = Trim(teksti)
            Dim sarakeNro As Integer

            While Len(teksti) > 0
                Dim loppu As Integer
                Dim sarake As String
                Dim riveja As Integer
                Dim sarakkeita As Integer
                Dim CRAddLen As Integer

                ' In space mode, runs of spaces count as one separator. For "A  B", Split gives
                ' {"A","","B"}; the empty piece is skipped, so A goes to column 1 and B to column
                ' 2.
                If chEM = " " Then
                    CRAddLen = 0
                    loppu = InStr(teksti, vbCr)
                    ' If a vbLf appears anywhere in the remaining text, one extra character after
                    ' each vbCr is skipped, treating every line ending as vbCr vbLf.
                    If InStr(teksti, vbLf) > 0 Then
                        CRAddLen = 1
                    End If
                    sarake = Mid(teksti, 1, loppu - 1)

                    teksti = Mid(teksti, loppu + 1 + CRAddLen)

                    sarakeNro = 1
                    Dim arSarakkeet() As String = sarake.Split(chEM)
                    Dim i As Integer
                    For i = 0 To arSarakkeet.Length - 1
                        ' A line that yields a single piece still takes a cell, even when empty,
                        ' so blank lines keep their row.
                        If arSarakkeet.Length = 1 Or arSarakkeet(i) <> "" Then
                            ' Pieces with "-----" or "==" are not written, but the column still
                            ' moves on, so the columns after them stay aligned.
                            If arSarakkeet(i).Contains("-----") = False AndAlso _
                               arSarakkeet(i).Contains("==") = False Then
                                rng(riviNro, sarakeNro) = arSarakkeet(i)

                            End If
                            sarakeNro = sarakeNro + 1

                        End If
                    Next
                    riviNro = riviNro + 1

                Else

                    CRAddLen = 0
                    loppu = InStr(teksti, vbCr)
                    If InStr(teksti, vbLf) > 0 Then
                        CRAddLen = 1
                    End If
                    ' The separator is added so every field, the last one included, ends with one.
                    ' For "a;b" this gives "a;b;", which counts 2 separators and so 2 fields,
                    ' placed in columns 1 and 2.
                    sarake = Mid(teksti, 1, loppu - 1) & chEM

                    ' An empty line becomes just the separator. It is skipped without moving to
                    ' the next row, so blank lines leave no gaps in the sheet.
                    If sarake <> chEM Then
                        riveja = 0

                        For i As Integer = 1 To Len(sarake)
                            If (Mid(sarake, i, 1) = chEM) Then
                                riveja = riveja + 1
                            End If
                        Next

                        sarakeNro = 1
                        For i As Integer = 1 To riveja
                            ' Finds the end of the current field. Empty fields between two
                            ' separators are written as empty cells and still take a column.
                            sarakkeita = InStr(sarake, chEM)
                            If Not (Mid(sarake, 1, sarakkeita - 1).Contains("-----")) AndAlso _
                               Not (Mid(sarake, 1, sarakkeita - 1).Contains("==")) Then
                                rng(riviNro, sarakeNro) = Mid(sarake, 1, sarakkeita - 1)
                            End If
                            ' Writes every field to the console, including those left out of the
                            ' sheet.
                            Console.WriteLine(Mid(sarake, 1, sarakkeita - 1))
                            sarake = Mid(sarake, sarakkeita + 1)
                            sarakeNro = sarakeNro + 1
                        Next

                        riviNro = riviNro + 1
                        teksti = Mid(teksti, loppu + 1 + CRAddLen)
                    Else
                        teksti = Mid(teksti, loppu + 1 + CRAddLen)
                    End If

                End If

            End While

            Console.WriteLine("Save and close the workbook")
            ' Save the workbook in XLSX format
            wb.SaveAs(s, Excel.XlFileFormat.xlOpenXMLWorkbook)

            ' Makes Excel visible after saving, so the user can see the finished workbook. The COM
            ' references are then released in the Finally block.
            app.Visible = True
            Console.WriteLine("Quit the Excel application")
        Catch ex As Exception
            Console.WriteLine("Excel throws the error: {0}", ex.Message)
            ' Any failure while filling or saving the sheet is reported to the user as a failed
            ' save instead of being thrown further.
            UIErrorBox(LoadResString(508),, ex) 'Tallennus epäonnistui!
        Finally
            ' Explicitly release the references of COM objectes
            ' by using the FinalReleaseComObject method.
            If Not out Is Nothing Then
                Marshal.FinalReleaseComObject(out)
                out = Nothing
            End If
            If Not rng2 Is Nothing Then
                Marshal.FinalReleaseComObject(rng2)
                rng2 = Nothing
            End If
            If Not rng Is Nothing Then
                Marshal.FinalReleaseComObject(rng)
                rng = Nothing
            End If
            If Not ws Is Nothing Then
                Marshal.FinalReleaseComObject(ws)
                ws = Nothing
            End If
            If Not wb Is Nothing Then
                Marshal.FinalReleaseComObject(wb)
                wb = Nothing
            End If
            If Not wbs Is Nothing Then
                Marshal.FinalReleaseComObject(wbs)
                wbs = Nothing
            End If
            If Not app Is Nothing Then
                Marshal.FinalReleaseComObject(app)
                app = Nothing
            End If
            If Not wb Is Nothing Then
                Marshal.FinalReleaseComObject(wb)
                wb = Nothing
            End If
        End Try
    End Sub

End Class
