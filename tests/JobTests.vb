Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports NPOI.HSSF.UserModel
Imports Xunit

Public Class JobTests
    Const RemitDisk As String = "FrmRemitDisk.aspx?aceYear=115&aceNo=1&rmfNo=1"

    Private Shared Function RemitDiskFields(rmfNo As String, remitDate As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"DDLRmfNo", rmfNo}, {"ctl_RemitDate", remitDate}}
    End Function

    ''' <summary>The rows of a downloaded .xls, each cell as text, after checking its file name.</summary>
    Private Shared Function ReadXls(response As Net.Http.HttpResponseMessage, fileName As String) As List(Of String())
        Assert.Equal(fileName, response.Content.Headers.ContentDisposition.FileName)
        Dim sheet = New HSSFWorkbook(response.Content.ReadAsStreamAsync().Result).GetSheetAt(0)
        Dim rows As New List(Of String())
        For r As Integer = sheet.FirstRowNum To sheet.LastRowNum
            If sheet.GetRow(r) IsNot Nothing Then rows.Add(sheet.GetRow(r).Cells.Select(Function(c) c.ToString()).ToArray())
        Next
        Return rows
    End Function

    Private Shared Sub AssertMediaFile(response As Net.Http.HttpResponseMessage)
        Assert.Equal("attachment", response.Content.Headers.ContentDisposition.DispositionType)
        Dim lines As String() = Encoding.Default.GetString(response.Content.ReadAsByteArrayAsync().Result).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(4, lines.Length) ' three payees, each line ending in CRLF
        Dim first As Byte() = Encoding.Default.GetBytes(lines(0))
        Assert.Equal("0040037" & "037001234567  " & "00000012000", Encoding.ASCII.GetString(first, 0, 32))
        Assert.Equal("王小明".PadRight(20 - Encoding.Default.GetByteCount("王小明") + 3) & "      ", Encoding.Default.GetString(first, 32, first.Length - 32))
        Assert.Equal("00000000300", Encoding.ASCII.GetString(Encoding.Default.GetBytes(lines(2)), 21, 11))
    End Sub

    <Fact>
    Public Sub Job1_RemitDiskShowsTodayAndFormats()
        Dim html As String = Browser.SignedIn().GetPage(RemitDisk)
        Assert.Contains(String.Format("value=""{0}/{1:MM}/{1:dd}""", Today.Year - 1911, Today), html)
        Assert.Contains("<option value=""""></option>", html)
        Assert.Contains("<option selected=""selected"" value=""1"">臺灣銀行</option>", html)
    End Sub

    <Fact>
    Public Sub Job2_MediaFileDownloadsAndFlagsPayees()
        AssertMediaFile(Browser.SignedIn().PostBack(RemitDisk, "BtnMediaFile", RemitDiskFields("1", "115/01/02")))
        Dim connStr As String = XDocument.Load("../../../../src/Web.config").Descendants("add").First(Function(e) e.@name = "DBConnStr").@connectionString
        Dim payees As New DataTable
        Call New SqlDataAdapter("SELECT transferFlag, transferDate FROM dbo.actPayee WHERE aceYear = 115 AND aceNo = 1", connStr).Fill(payees)
        Assert.Equal(3, payees.Rows.Count)
        Assert.All(payees.Rows.Cast(Of DataRow), Sub(row) Assert.Equal("1|115/01/02", row(0) & "|" & row(1)))
    End Sub

    <Fact>
    Public Sub Job3_RemitListHoldsTheBatchAndTheUser()
        Dim rows = ReadXls(Browser.SignedIn().PostBack(RemitDisk, "BtnMediaFileList", RemitDiskFields("1", "115/12/16")), "MF700.xls")
        Assert.Equal(4, rows.Count) ' column names and three payees
        Assert.Equal({"臺灣銀行", "2026/12/16", "tester", "1", "王小明", "0040037", "037001234567", "12000"}, rows(1))
    End Sub

    <Fact>
    Public Sub Job4_RemitTotalDownloads()
        Assert.Equal(4, ReadXls(Browser.SignedIn().PostBack(RemitDisk, "BtnMediaTotal", RemitDiskFields("1", "115/12/16")), "MFT700.xls").Count)
    End Sub

    <Fact>
    Public Sub Job5_MediaFileByAddress()
        Dim browser As Browser = Browser.SignedIn()
        AssertMediaFile(browser.Client.GetAsync(RemitDisk & "&autogenfile=1").Result)
        Assert.Null(browser.Client.GetAsync("FrmMediaFile.aspx?aceYear=115&aceNo=1").Result.Content.Headers.ContentDisposition)
    End Sub

    <Fact>
    Public Sub Job6_UploadIsSavedUnderUploadFiles()
        Dim bytes As Byte() = Encoding.Default.GetBytes("0040037037001234567  00000012000" & vbCrLf)
        Dim html As String = Browser.SignedIn().PostBack("FrmMediaFileLoader.aspx?rmfNo=1", "btnUpload", New Dictionary(Of String, String) From {{"DDLRmfNo", "1"}}, "media.txt", bytes).Content.ReadAsStringAsync().Result
        Dim path As String = Text.RegularExpressions.Regex.Match(html, "<span id=""lbFilePath"">([^<]+)</span>").Groups(1).Value
        Assert.Contains("\UploadFiles\", path)
        Assert.Equal(bytes, File.ReadAllBytes(path.Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub Job7_RemitListPageOpens()
        Assert.Contains("<form method=""post"" action=""remitList.aspx""", New Browser().GetPage("remitList.aspx"))
    End Sub

    <Fact>
    Public Sub Job8_DeleteParamDropsTheParameter()
        Assert.Equal("http://h/FrmRemitDisk.aspx?A=A&aceYear=115&aceNo=1", FrmRemitDisk.DeleteParam("http://h/FrmRemitDisk.aspx?aceYear=115&rmfNo=1&aceNo=1", "rmfNo"))
    End Sub
End Class
