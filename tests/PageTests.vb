Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text
Imports NPOI.HSSF.UserModel
Imports Xunit

''' <summary>
''' The tests drive the running site through Browser and expect batch year 115, number 1, to hold
''' three payees, and format 1 to be named 臺灣銀行.
''' </summary>
Public Class PageTests
    Const RemitDisk As String = "FrmRemitDisk.aspx?aceYear=115&aceNo=1&rmfNo=1"

    Private Shared Function PostRemitDisk(button As String, rmfNo As String, remitDate As String) As HttpResponseMessage
        ' Posts the format and the date under the field names DDLRmfNo and ctl_RemitDate; each
        ' call signs in afresh.
        Return Browser.SignedIn().PostBack(RemitDisk, button, New Dictionary(Of String, String) From {{"DDLRmfNo", rmfNo}, {"ctl_RemitDate", remitDate}})
    End Function

    ''' <summary>The rows of a downloaded .xls, each cell as text, after checking its file name.</summary>
    Private Shared Function ReadXls(response As HttpResponseMessage, fileName As String) As List(Of String())
        Assert.Equal(fileName, response.Content.Headers.ContentDisposition.FileName)
        Dim sheet = New HSSFWorkbook(response.Content.ReadAsStreamAsync().Result).GetSheetAt(0)
        Return Enumerable.Range(sheet.FirstRowNum, sheet.LastRowNum - sheet.FirstRowNum + 1).Select(Function(r) sheet.GetRow(r).Cells.Select(Function(c) c.ToString()).ToArray()).ToList()
    End Function

    Private Shared Sub AssertMediaFile(response As HttpResponseMessage)
        Assert.Equal("attachment", response.Content.Headers.ContentDisposition.DispositionType)
        Dim lines As String() = Encoding.Default.GetString(response.Content.ReadAsByteArrayAsync().Result).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(4, lines.Length) ' three payees, each line ending in CRLF
        ' The name is space-filled to 20 bytes and six more spaces follow it; where each of the
        ' three characters takes two bytes, that makes 20 spaces.
        Assert.Equal("0040037037001234567  00000012000王小明" & Space(20 - Encoding.Default.GetByteCount("王小明") + 6), lines(0))
        ' The third payee's line starts with its 7-character bank code, its 14-character account
        ' and its amount of 300 zero-filled to 11 digits.
        Assert.StartsWith("700001000012345678901" & "00000000300", lines(2))
    End Sub

    <Fact>
    Public Sub RemitDiskShowsTodayAndFormats()
        Dim html As String = Browser.SignedIn().GetPage(RemitDisk)
        ' The date box should hold today in the ROC calendar, which is the year minus 1911: 2026
        ' gives 115.
        Assert.Contains(String.Format("value=""{0}/{1:MM}/{1:dd}""", Today.Year - 1911, Today), html)
        ' Format 1 is preselected from rmfNo=1 in the address, right after the empty item.
        Assert.Contains("<option value=""""></option>" & vbLf & vbTab & "<option selected=""selected"" value=""1"">臺灣銀行</option>", html.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub MediaFileDownloadsAndFlagsPayees()
        ' The connection string is read from the site's Web.config, by a path relative to the
        ' test's output folder.
        Dim connStr As String = XDocument.Load("../../../../src/Web.config").Descendants("add").First(Function(e) e.@name = "DBConnStr").@connectionString
        ' Format 9 gets no detail rows; Fill runs the INSERT as its select command and fills
        ' nothing.
        Call New SqlDataAdapter("INSERT INTO dbo.rmtMediaFile VALUES (9, 'no fields')", connStr).Fill(New DataTable)
        AssertMediaFile(PostRemitDisk("BtnMediaFile", "1", "115/01/02"))
        ' A format with no fields fails after the payees are flagged: their flags are taken back.
        Assert.Contains("alert(", PostRemitDisk("BtnMediaFile", "9", "115/03/04").Content.ReadAsStringAsync().Result)
        Dim payees As New DataTable
        Call New SqlDataAdapter("SELECT transferFlag, transferDate FROM dbo.actPayee WHERE aceYear = 115 AND aceNo = 1", connStr).Fill(payees)
        ' All three payees keep the flag and date of the first, successful post, not 115/03/04.
        Assert.Equal({"1|115/01/02", "1|115/01/02", "1|115/01/02"}, payees.Rows.Cast(Of DataRow).Select(Function(row) row(0) & "|" & row(1)))
    End Sub

    <Fact>
    Public Sub RemitListHoldsTheBatchAndTheUser()
        Dim rows = ReadXls(PostRemitDisk("BtnMediaFileList", "1", "115/12/16"), "MF700.xls")
        Assert.Equal(4, rows.Count) ' the column names and three payees
        ' Row 1 is the first payee: the Western form of 115/12/16 and the signed-in user come
        ' before the payee's own columns.
        Assert.Equal({"臺灣銀行", "2026/12/16", "tester", "1", "王小明", "0040037", "037001234567", "12000"}, rows(1))
    End Sub

    <Fact>
    Public Sub RemitTotalDownloads()
        Assert.Equal(4, ReadXls(PostRemitDisk("BtnMediaTotal", "1", "115/12/16"), "MFT700.xls").Count)
    End Sub

    <Fact>
    Public Sub MediaFileByAddress()
        Dim browser As Browser = Browser.SignedIn()
        ' With autogenfile=1, a plain GET downloads the media file without a post-back.
        AssertMediaFile(browser.Client.GetAsync(RemitDisk & "&autogenfile=1").Result)
        ' Without rmfNo, no file is sent.
        Assert.Null(browser.Client.GetAsync("FrmMediaFile.aspx?aceYear=115&aceNo=1").Result.Content.Headers.ContentDisposition)
        ' A browser that never signed in is sent to the sign-in address.
        Assert.Equal("/SignIn.axd", New Browser().Client.GetAsync("FrmMediaFile.aspx?rmfNo=1&aceYear=115&aceNo=1").Result.RequestMessage.RequestUri.AbsolutePath)
    End Sub

    Private Shared Function Upload(fileName As String, bytes As Byte()) As String
        Return Browser.SignedIn().PostBack("FrmMediaFileLoader.aspx?rmfNo=1", "btnUpload", New Dictionary(Of String, String), fileName, bytes).Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub UploadIsSavedUnderUploadFiles()
        Dim bytes As Byte() = Encoding.Default.GetBytes("0040037037001234567" & vbCrLf)
        Dim path As String = Text.RegularExpressions.Regex.Match(Upload("media.txt", bytes), "<span id=""lbFilePath"">([^<]+)</span>").Groups(1).Value
        Assert.Contains("\UploadFiles\", path)
        ' The saved file must hold exactly the uploaded bytes; backslashes become slashes so that
        ' the server's path opens here.
        Assert.Equal(bytes, IO.File.ReadAllBytes(path.Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub RemitListPageOpens()
        ' A browser that never signed in still gets the list page.
        Assert.Contains("<form method=""post"" action=""remitList.aspx""", New Browser().GetPage("remitList.aspx"))
    End Sub

    <Fact>
    Public Sub DeleteParamDropsTheParameter()
        ' Dropping rmfNo should leave the other parameters after an added A=A; when rmfNo is the
        ' only parameter, the whole query goes.
        Assert.Equal("http://h/FrmRemitDisk.aspx?A=A&aceYear=115&aceNo=1", FrmRemitDisk.DeleteParam("http://h/FrmRemitDisk.aspx?aceYear=115&rmfNo=1&aceNo=1", "rmfNo"))
        Assert.Equal("http://h/FrmRemitDisk.aspx", FrmRemitDisk.DeleteParam("http://h/FrmRemitDisk.aspx?rmfNo=1", "rmfNo"))
    End Sub

    ' The error paths and rules that the pages rest on.

    <Fact>
    Public Sub MediaFileWithoutFormatAlerts()
        Assert.Contains("alert(""請選譯檔案格式！"");", PostRemitDisk("BtnMediaFile", "", "115/12/16").Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub UploadWithoutFileAlerts()
        ' An empty file name with no bytes counts as no file chosen.
        Dim html As String = Upload("", {})
        Assert.Contains("alert(""您尚未指定上傳檔案。"");", html)
        Assert.Contains("<span id=""lbFilePath""></span>", html)
    End Sub

    <Fact>
    Public Sub UserNotSignedInIsSentToSignIn()
        Dim uri As Uri = New Browser().Client.GetAsync(RemitDisk).Result.RequestMessage.RequestUri
        Assert.Equal("/SignIn.axd", uri.AbsolutePath)
        ' ReturnUrl carries the original path and query so that sign-in can return there.
        Assert.Equal("/" & RemitDisk, System.Web.HttpUtility.ParseQueryString(uri.Query)("ReturnUrl"))
    End Sub

    <Fact>
    Public Sub RemitListWithEmptyDateSendsNull()
        Dim rows = ReadXls(PostRemitDisk("BtnMediaFileList", "1", ""), "MF700.xls")
        ' With an empty date, the date column should come back empty while the other columns are
        ' still filled.
        Assert.Equal({"臺灣銀行", "", "tester"}, rows(1).Take(3))
    End Sub
End Class
