' Stand-in for the maker's ExcelHelper library: writes the table as an .xls workbook with
' NPOI and sends it to the browser.
Imports NPOI.HSSF.UserModel

Namespace ExcelHelper
    Public Class ShowExcelObj
        ''' <summary>
        ''' Writes parTable from row parStartRow and column parStartColumn (0-based), under a row
        ''' of column names when parShowColumnName, freezing the rows above the data when
        ''' parFreezeHeader, and sends it as parFileName: an attachment when parDisposition is
        ''' "1", else inline. The other parameters are not used.
        ''' </summary>
        Public Shared Sub ShowExcel(parTable As DataTable, parFileName As String, parSheetName As String, parShowColumnName As Boolean,
                                    parTitle As String, parFreezeHeader As Boolean, parColumnWidths As Object, parStartRow As Integer,
                                    parStartColumn As Integer, parDisposition As String, parStyle As Object, parFooter As String)
            Dim book As New HSSFWorkbook()
            Dim sheet = book.CreateSheet()
            Dim rowNo As Integer = parStartRow
            If parShowColumnName Then
                Dim header = sheet.CreateRow(rowNo)
                For c As Integer = 0 To parTable.Columns.Count - 1
                    header.CreateCell(parStartColumn + c).SetCellValue(parTable.Columns(c).ColumnName)
                Next
                rowNo += 1
            End If
            If parFreezeHeader Then sheet.CreateFreezePane(0, rowNo)
            For Each dr As DataRow In parTable.Rows
                Dim row = sheet.CreateRow(rowNo)
                For c As Integer = 0 To parTable.Columns.Count - 1
                    Dim cell = row.CreateCell(parStartColumn + c)
                    If IsNumeric(dr(c)) AndAlso Not TypeOf dr(c) Is String Then cell.SetCellValue(CDbl(dr(c))) Else cell.SetCellValue(CStr(dr(c) & ""))
                Next
                rowNo += 1
            Next
            Dim ms As New IO.MemoryStream
            book.Write(ms)
            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.ContentType = "application/vnd.ms-excel"
            response.AddHeader("Content-Disposition", If(parDisposition = "1", "attachment", "inline") & "; filename=" & Uri.EscapeDataString(parFileName))
            response.BinaryWrite(ms.ToArray())
            response.End()
        End Sub
    End Class
End Namespace
