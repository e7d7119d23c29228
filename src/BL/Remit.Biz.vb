Imports System.IO
Imports System.Text
Imports MyDBTools
Imports DB.Remit.DAT

Namespace Global.BL.Remit.Biz

    ''' <summary>
    ''' Visits the format's fields in start order and writes each one at its own offset in the line.
    ''' </summary>
    Public Class DDLFun
        ''' <summary>Fills the list with the media file formats (text rmfName, value rmfNo) after an empty item.</summary>
        Public Shared Sub LoadDDLRmfName(ByVal parDDL As DropDownList)
            parDDL.Items.Clear()
            parDDL.Items.Add(New ListItem("", ""))
            For Each row As DataRow In DBSQLTool.GetDBTable("SELECT rmfNo, rmfName FROM dbo.rmtMediaFile ORDER BY rmfNo", Nothing).Rows
                parDDL.Items.Add(New ListItem(row("rmfName"), row("rmfNo")))
            Next
        End Sub
    End Class

    Public Class MediaFileFun
        Public Shared Sub DownloadMediaFile(ByVal parRmfNo As Integer, ByVal parPayeeDT As DataTable)
            DownloadMediaFile(rmtMediaFileFun.GetSelectDT(parRmfNo), parPayeeDT)
        End Sub

        ''' <summary>
        ''' Sends one fixed-width line per payee: each field of the format at its StartPostition
        ''' (1-based), its value from the payee column named by rmdFieldName, cut to rmdLength bytes of
        ''' Encoding.Default; numbers right-aligned and zero-filled, text left-aligned and space-filled.
        ''' </summary>
        Public Shared Sub DownloadMediaFile(ByVal parFormatDT As DataTable, ByVal parPayeeDT As DataTable)
            Dim enc As Encoding = Encoding.Default
            Dim ms As New MemoryStream
            parFormatDT.DefaultView.Sort = "StartPostition"
            For Each payee As DataRow In parPayeeDT.Rows
                Dim line As New MemoryStream
                For Each field As DataRowView In parFormatDT.DefaultView
                    Dim strName As String = field("rmdFieldName")
                    Dim intLength As Integer = field("rmdLength")
                    ' StartPostition counts from 1, so a start of 1 is stream offset 0.
                    Dim intStart As Integer = field("StartPostition") - 1
                    Dim strValue As String = ""
                    Dim isNumber As Boolean = False
                    ' A format field with no matching payee column keeps an empty text value, so
                    ' it comes out as intLength spaces.
                    If parPayeeDT.Columns.Contains(strName) Then
                        ' Appending "" turns a DBNull cell into an empty string, which a numeric
                        ' field then fills entirely with zeros.
                        strValue = payee(strName) & ""
                        Dim code As TypeCode = Type.GetTypeCode(parPayeeDT.Columns(strName).DataType)
                        ' The range covers the integer types plus Single, Double and Decimal;
                        ' Boolean, Char, DateTime and String columns are padded as text.
                        isNumber = code >= TypeCode.SByte AndAlso code <= TypeCode.Decimal
                    End If
                    ' Characters are dropped from the right until the bytes fit, so 12345 in a
                    ' 3-byte field becomes 123; a multi-byte character goes whole, which can leave
                    ' a spare byte for the fill to take.
                    Do While enc.GetByteCount(strValue) > intLength
                        strValue = strValue.Remove(strValue.Length - 1)
                    Loop
                    ' The fill is the byte length left after the value: 12000 in an 11-byte
                    ' numeric field gets six zeros, giving 00000012000.
                    Dim strFill As New String(If(isNumber, "0"c, " "c), intLength - enc.GetByteCount(strValue))
                    Dim bytes As Byte() = enc.GetBytes(If(isNumber, strFill & strValue, strValue & strFill))
                    Do While line.Length < intStart
                        line.WriteByte(32)
                    Loop
                    ' Writing at the offset, rather than appending, lets a field that overlaps an
                    ' earlier one overwrite its bytes.
                    line.Position = intStart
                    line.Write(bytes, 0, bytes.Length)
                Next
                line.WriteTo(ms)
                ' Every line, the last one included, ends in CR LF.
                ms.Write({13, 10}, 0, 2)
            Next
            Dim response As HttpResponse = HttpContext.Current.Response
            response.Clear()
            response.ContentType = "application/octet-stream"
            ' The file name comes from the first format row, so a format table with no rows throws
            ' here, after all the payees are processed.
            response.AddHeader("Content-Disposition", "attachment; filename=" & Uri.EscapeDataString(parFormatDT.Rows(0)("rmfName")) & ".txt")
            response.BinaryWrite(ms.ToArray())
            response.End()
        End Sub
    End Class

End Namespace
