Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace BusinessLayer

    ''' <summary>
    ''' Spreadsheet files: a DataTable written as one sheet (header row of column names; .xlsx
    ''' gives an Excel 2007+ book, any other name an Excel 97-2003 .xls book), and .xls/.xlsx
    ''' books read back into a DataSet.
    ''' </summary>
    Public Class CLS_Excel

        ''' <summary>Writes the table to the file; failures are thrown.</summary>
        Public Shared Sub saveExcelFile(table As DataTable, filePath As String)
            ' The extension test ignores case: "R.XLSX" gives an .xlsx book. ".xls", ".csv" or no
            ' extension all give the binary .xls format.
            Dim book As IWorkbook = If(String.Equals(Path.GetExtension(filePath), ".xlsx", StringComparison.OrdinalIgnoreCase),
                                       CType(New XSSFWorkbook(), IWorkbook), New HSSFWorkbook())
            ' An unnamed table becomes "Hoja1". CreateSafeSheetName replaces characters Excel
            ' forbids in sheet names and shortens long names.
            Dim sheetName = If(String.IsNullOrWhiteSpace(table.TableName), "Hoja1", table.TableName)
            Dim sheet = book.CreateSheet(NPOI.SS.Util.WorkbookUtil.CreateSafeSheetName(sheetName))
            ' One style is shared by every date cell rather than one created per cell.
            Dim dateStyle = book.CreateCellStyle()
            dateStyle.DataFormat = book.CreateDataFormat().GetFormat("yyyy-mm-dd hh:mm:ss")

            ' Row 0 holds the column names, so table row r goes to sheet row r + 1.
            Dim header = sheet.CreateRow(0)
            For c = 0 To table.Columns.Count - 1
                header.CreateCell(c).SetCellValue(table.Columns(c).ColumnName)
            Next
            For r = 0 To table.Rows.Count - 1
                Dim row = sheet.CreateRow(r + 1)
                For c = 0 To table.Columns.Count - 1
                    Dim value = table.Rows(r)(c)
                    ' Null and DBNull create no cell, leaving it blank.
                    If value Is Nothing OrElse IsDBNull(value) Then Continue For
                    Dim cell = row.CreateCell(c)
                    Select Case Type.GetTypeCode(value.GetType())
                        Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                             TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                            ' Every numeric type is stored as Double, so Int64 or Decimal values
                            ' beyond double precision lose digits.
                            cell.SetCellValue(Convert.ToDouble(value))
                        Case TypeCode.Boolean
                            cell.SetCellValue(CBool(value))
                        ' Without the date style a date would display as a plain serial number.
                        Case TypeCode.DateTime
                            cell.SetCellValue(CDate(value))
                            cell.CellStyle = dateStyle
                        Case Else
                            ' Any other type, such as Guid or TimeSpan, is written as its ToString
                            ' text.
                            cell.SetCellValue(value.ToString())
                    End Select
                Next
            Next

            ' GetFullPath resolves a relative path against the current directory, and a missing
            ' folder is created.
            Dim folder = Path.GetDirectoryName(Path.GetFullPath(filePath))
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            ' FileMode.Create overwrites an existing file.
            Using stream As New FileStream(filePath, FileMode.Create, FileAccess.Write)
                book.Write(stream)
            End Using
        End Sub

        ''' <summary>Writes the table to the file: 0 when written, -1 when it failed.</summary>
        Public Shared Function Save2ExcelFile(table As DataTable, filePath As String) As Integer
            ' All exceptions become -1, so the caller gets no detail.
            Try
                saveExcelFile(table, filePath)
                Return 0
            Catch
                Return -1
            End Try
        End Function

        ''' <summary>Same, into folder\fileName (".xls" is added to a name without extension).</summary>
        Public Shared Function Save2ExcelFile(table As DataTable, folder As String, fileName As String) As Integer
            ' "report" becomes "report.xls", which saveExcelFile writes in the binary format.
            If String.IsNullOrEmpty(Path.GetExtension(fileName)) Then fileName &= ".xls"
            Return Save2ExcelFile(table, Path.Combine(folder, fileName))
        End Function

        ''' <summary>Opens the file with the program the system associates with it (xdg-open on Unix).</summary>
        Public Shared Sub OpenExcelFile(filePath As String)
            If Not File.Exists(filePath) Then Throw New FileNotFoundException("No se encontró el archivo.", filePath)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' On Unix the quoted path goes to xdg-open; elsewhere shell execute uses the file
                ' association.
                Process.Start(New ProcessStartInfo("xdg-open", """" & filePath & """") With {.UseShellExecute = False})
            Else
                Process.Start(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
            End If
        End Sub

        ''' <summary>
        ''' Every sheet of the book as a table named after it: the first row gives the column
        ''' names, the following non-empty rows the values as shown in the sheet (text columns).
        ''' </summary>
        Public Shared Function GetExcelDataSet(filePath As String) As DataSet
            Dim result As New DataSet()
            Dim formatter As New DataFormatter()
            ' FileShare.ReadWrite lets the file be read while another program has it open for
            ' writing.
            Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                ' WorkbookFactory chooses .xls or .xlsx from the stream content, not from the
                ' extension.
                Dim book = WorkbookFactory.Create(stream)
                For s = 0 To book.NumberOfSheets - 1
                    Dim sheet = book.GetSheetAt(s)
                    Dim table As New DataTable(sheet.SheetName)
                    ' The first physical row is the header. A sheet with no rows gives an empty
                    ' table with no columns.
                    Dim header = sheet.GetRow(sheet.FirstRowNum)
                    If header Is Nothing Then
                        result.Tables.Add(table)
                        Continue For
                    End If
                    ' LastCellNum is one past the last cell index, or -1 for an empty row. A
                    ' header in A..C gives 3, and an empty header gives 0 columns and so no data
                    ' rows.
                    Dim columnCount As Integer = Math.Max(0, CInt(header.LastCellNum))
                    For c = 0 To columnCount - 1
                        Dim name = formatter.FormatCellValue(header.GetCell(c)).Trim()
                        ' A blank header cell is named by position, e.g. the fourth becomes
                        ' "Column4".
                        If name = String.Empty Then name = "Column" & (c + 1)
                        ' Repeated names get a counter: "Total", "Total" and "Total" become
                        ' "Total", "Total2" and "Total3".
                        Dim unique = name, n = 1
                        While table.Columns.Contains(unique)
                            n += 1
                            unique = name & n
                        End While
                        table.Columns.Add(unique, GetType(String))
                    Next
                    ' Rows never written to the sheet come back as Nothing and are skipped.
                    For r = sheet.FirstRowNum + 1 To sheet.LastRowNum
                        Dim row = sheet.GetRow(r)
                        If row Is Nothing Then Continue For
                        ' Only the header's width is read, so cells to the right of the last
                        ' header cell are ignored.
                        Dim values(columnCount - 1) As Object
                        Dim hasValue = False
                        For c = 0 To columnCount - 1
                            Dim text = formatter.FormatCellValue(row.GetCell(c))
                            If text <> String.Empty Then hasValue = True : values(c) = text Else values(c) = DBNull.Value
                        Next
                        ' A row whose cells all format to empty text is left out.
                        If hasValue Then table.Rows.Add(values)
                    Next
                    result.Tables.Add(table)
                Next
            End Using
            Return result
        End Function

        ''' <summary>Same as GetExcelDataSet.</summary>
        Public Shared Function GetExcelData(filePath As String) As DataSet
            Return GetExcelDataSet(filePath)
        End Function

    End Class

End Namespace
