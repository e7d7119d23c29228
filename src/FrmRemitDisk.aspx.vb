' Shows a form for choosing a media-file format and a remit date for the account entry given by
' the aceYear and aceNo parameters, then either downloads a transfer media file or exports Excel
' lists of remit data. On the first request it fills the date and the format list, and it can
' preselect a format and redirect straight to FrmMediaFile.aspx. The media-file button flags
' payees in a transaction that commits only when the download ends the response. Both Excel
' buttons share GetRemitDataDT, which feeds page, parameter and session values to a database table
' function.
Imports MyCoreTools
Imports MyWebTools
Imports MyDBTools
Imports MySessionTools
Imports BL.Remit.Biz
Imports DB.Remit.DAT
Imports MyExtensionsTools.ExtenDate
Imports MyEnumTools.EnumDate
Imports DB.ActPayee.DAT

Public Class FrmRemitDisk
    Inherits MyBasePage

    Public strFrameSrc As String

#Region "Life Cycle"

    ''' <summary>
    ''' Session is required while the authentication check is off, and no-cache metadata is
    ''' requested for this page.
    ''' </summary>
    Private Sub FrmRemitDisk_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        CheckAuthentication = False
        CheckSession = True
        AddMetaNoCache = True
    End Sub

    Private Sub FrmRemitDisk_InitComplete(sender As Object, e As System.EventArgs) Handles Me.InitComplete
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs only on the first request, so postbacks keep the date and format the user has
        ' changed.
        If Not IsPostBack Then
            ctl_RemitDate.Text = Now.Date.ToMyChineseDate(DateSplitSymbol.current)
            DDLFun.LoadDDLRmfName(DDLRmfNo)
            ' An rmfNo parameter preselects the matching dropdown entry by the index that
            ' FindIndex returns.
            If objParamBox("rmfNo").ToString <> "" Then
                DDLRmfNo.SelectedIndex = DDLTools.FindIndex(DDLRmfNo.Items, objParamBox("rmfNo"))
                '主要是為了匯檔案時用
                If objParamBox("autogenfile").ToString = "1" Then
                    ' Request.Url.Query keeps its leading "?", so FrmMediaFile.aspx gets the same
                    ' rmfNo, aceYear, aceNo and autogenfile values.
                    Response.Redirect("FrmMediaFile.aspx" & Request.Url.Query)
                End If
            End If
        End If
    End Sub

    Private Sub FrmRemitDisk_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
    End Sub

    Private Sub FrmRemitDisk_PreRenderComplete(sender As Object, e As System.EventArgs) Handles Me.PreRenderComplete
    End Sub

#End Region

    Protected Sub BtnMediaFile_Click(sender As Object, e As System.EventArgs) Handles BtnMediaFile.Click
        Dim tmpConn As SqlClient.SqlConnection = DBSQLTool.NewCn
        Dim tmpTran As SqlClient.SqlTransaction = Nothing
        Try
            tmpConn.Open()
            ' The payee table is read before the transfer flags are updated, so aceTbl holds the
            ' rows as they stood before this click.
            Dim aceTbl As DataTable = actPayeeSqlFun.GetActPayeeDT(objParamBox("aceYear").ToString, objParamBox("aceNo").ToString, , , , tmpConn)
            If DDLRmfNo.SelectedValue <> "" Then
                ' CInt cannot fail on an empty selection here, because the check above excludes
                ' it.
                Dim tmptbl As DataTable = rmtMediaFileFun.GetSelectDT(CInt(DDLRmfNo.SelectedValue), , , , tmpConn)
                ' Payees are flagged "1" with the chosen date before the file is built, in a
                ' transaction that is rolled back if DownloadMediaFile throws.
                tmpTran = tmpConn.BeginTransaction()
                actPayeeFun.UpdateAceTransferData(objParamBox("aceYear").ToString, objParamBox("aceNo").ToString, "1", ObjCtrlTool.GetCtrlVal(Me, "ctl_RemitDate"), tmpConn, tmpTran)
                MediaFileFun.DownloadMediaFile(tmptbl, aceTbl)
            Else
                ' No transaction is opened on this path, so nothing is written.
                WebMsgBox.Show("請選譯檔案格式！")
            End If
        Catch ex As Threading.ThreadAbortException
            ' DownloadMediaFile ends the response once the file is written: the flags stand.
            tmpTran.Commit()
        Catch ex As Exception
            ' tmpTran is still Nothing when the failure comes before BeginTransaction, for example
            ' while opening the connection or reading either table.
            If tmpTran IsNot Nothing Then tmpTran.Rollback()
            WebMsgBox.Show(ex.Message)
        Finally
            ' Runs on every path, including after the commit in the ThreadAbortException handler.
            DBSQLTool.CloseCn(tmpConn)
        End Try
    End Sub

    '免拿掉url空白
    Public Shared Function DeleteParam(ByVal parUrl As String, ByVal parParamName As String) As String
        ' System.Uri throws on a relative URL, so parUrl must be absolute.
        Dim url As New System.Uri(parUrl)
        ' With no query string, the URL is returned unchanged.
        If String.IsNullOrEmpty(url.Query) Then
            Return parUrl
        Else
            Dim queryStrings As System.Collections.Specialized.NameValueCollection = System.Web.HttpUtility.ParseQueryString(url.Query)
            queryStrings.Remove(parParamName)
            If queryStrings.Count > 0 Then
                Dim tmpStr As String = ""
                Dim key As String
                For Each key In queryStrings
                    tmpStr = tmpStr & "&" & String.Format("{0}={1}", key, queryStrings(key))
                Next
                parUrl = parUrl.Substring(0, parUrl.IndexOf("?") + 1) & "A=A" & tmpStr
            Else
                parUrl = parUrl.Substring(0, parUrl.IndexOf("?"))
            End If
            Return parUrl
        End If
    End Function

    Private Function GetRemitDataDT() As DataTable
        ' The query reads one row set from fn_GetRemitListDT, with the account entry, the selected
        ' format, the login user name and the remit date passed as typed parameters.
        Dim strSQL As String = " Select * " & _
                    "From dbo.fn_GetRemitListDT(@parAceYear, @parAceNo, @parRmfNo, @parLoginUserName, @parRemitDate) "
        Dim prmArray As New DBBaseTool.ParameterCollection
        prmArray.Add(DBSQLTool.GetSqlParameter("@parAceYear", objParamBox("aceYear"), SqlDbType.SmallInt))
        prmArray.Add(DBSQLTool.GetSqlParameter("@parAceNo", objParamBox("aceNo"), SqlDbType.Int))
        prmArray.Add(DBSQLTool.GetSqlParameter("@parRmfNo", DDLRmfNo.SelectedValue, SqlDbType.Int))
        prmArray.Add(DBSQLTool.GetSqlParameter("@parLoginUserName", SessionManager.Login_UserName, SqlDbType.NVarChar))
        prmArray.Add(DBSQLTool.GetSqlParameter("@parUserSysNo", SessionManager.Login_UserSysNo, SqlDbType.Int))
        ' The displayed date is converted back with ToMyWesternDate, and an empty result is sent
        ' as SQL null instead of an empty string.
        Dim strRemitDate As String = ctl_RemitDate.Text.ToMyWesternDate()
        If strRemitDate <> "" Then
            prmArray.Add(DBSQLTool.GetSqlParameter("@parRemitDate", strRemitDate, SqlDbType.VarChar))
        Else
            prmArray.Add(DBSQLTool.GetSqlParameter("@parRemitDate", SqlTypes.SqlDateTime.Null, SqlDbType.VarChar))
        End If

        Return DBSQLTool.GetDBTable(strSQL, prmArray)
    End Function

    Protected Sub BtnMediaFileList_Click(sender As Object, e As System.EventArgs) Handles BtnMediaFileList.Click
        Dim tmpTbl As DataTable = GetRemitDataDT()
        ' Both Excel buttons call ShowExcel with the same table and the same arguments, and differ
        ' only in the file name, MF700.xls here and MFT700.xls below.
        Dim excelFileName As String = "MF700.xls"
        ExcelHelper.ShowExcelObj.ShowExcel(tmpTbl, excelFileName, Nothing, True, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing)
    End Sub

    Protected Sub BtnMediaTotal_Click(sender As Object, e As System.EventArgs) Handles BtnMediaTotal.Click
        Dim tmpTbl As DataTable = GetRemitDataDT()
        Dim excelFileName As String = "MFT700.xls"
        ExcelHelper.ShowExcelObj.ShowExcel(tmpTbl, excelFileName, Nothing, True, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing)
    End Sub
End Class
