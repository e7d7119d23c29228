Imports Xunit

Public Class RuleTests
    <Fact>
    Public Sub MediaFileWithoutFormatAlerts()
        Dim fields As New Dictionary(Of String, String) From {{"DDLRmfNo", ""}, {"ctl_RemitDate", "115/12/16"}}
        Dim html As String = Browser.SignedIn().PostBack("FrmRemitDisk.aspx?aceYear=115&aceNo=1", "BtnMediaFile", fields).Content.ReadAsStringAsync().Result
        Assert.Contains("alert(""請選譯檔案格式！"");", html)
    End Sub

    <Fact>
    Public Sub UploadWithoutFileAlerts()
        Dim html As String = Browser.SignedIn().PostBack("FrmMediaFileLoader.aspx?rmfNo=1", "btnUpload", New Dictionary(Of String, String) From {{"DDLRmfNo", "1"}}, "", {}).Content.ReadAsStringAsync().Result
        Assert.Contains("alert(""您尚未指定上傳檔案。"");", html)
        Assert.Contains("<span id=""lbFilePath""></span>", html)
    End Sub

    <Fact>
    Public Sub UserNotSignedInIsSentToSignIn()
        Dim response = New Browser().Client.GetAsync("FrmRemitDisk.aspx?aceYear=115&aceNo=1").Result
        Assert.Equal("/SignIn.axd", response.RequestMessage.RequestUri.AbsolutePath)
        Assert.Equal("/FrmRemitDisk.aspx?aceYear=115&aceNo=1", System.Web.HttpUtility.ParseQueryString(response.RequestMessage.RequestUri.Query)("ReturnUrl"))
    End Sub

    <Fact>
    Public Sub RemitListWithEmptyDateSendsNull()
        Dim fields As New Dictionary(Of String, String) From {{"DDLRmfNo", "1"}, {"ctl_RemitDate", ""}}
        Dim response = Browser.SignedIn().PostBack("FrmRemitDisk.aspx?aceYear=115&aceNo=1", "BtnMediaFileList", fields)
        Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(response.Content.ReadAsStreamAsync().Result).GetSheetAt(0)
        Assert.Equal(3, sheet.LastRowNum - 1) ' three payees below the column names
        Assert.Equal(NPOI.SS.UserModel.CellType.String, sheet.GetRow(2).GetCell(1).CellType)
        Assert.Equal("", sheet.GetRow(2).GetCell(1).StringCellValue)
    End Sub
End Class
