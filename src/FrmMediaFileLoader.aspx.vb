Option Strict Off
Option Explicit On

Imports MyWebTools.DDLTools
Imports System.IO.Path
Imports BL.Remit.Biz.DDLFun
Imports System.Data
Imports System.Data.SqlClient
Imports DB.Remit.DAT
Imports System.IO.File
Imports System.IO
Imports MyCoreTools.MySessionTools

Partial Public Class FrmMediaFileLoader
    Inherits MyCoreTools.MyBasePage

    ''' <summary>
    ''' These base page settings are made at Init so they are in place before Page_Load runs.
    ''' </summary>
    Private Sub FrmMediaFileLoader_Init(sender As Object, e As EventArgs) Handles Me.Init
        CheckAuthentication = False
        CheckSession = True
        AddMetaNoCache = True
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsPostBack Then
            ' The dropdown is filled only on the first request; on postbacks ASP.NET view state
            ' keeps its items and selection.
            LoadDDLRmfName(DDLRmfNo)
            If objParamBox.Item("rmfNo").ToString() <> "" Then
                DDLRmfNo.SelectedIndex = FindIndex(DDLRmfNo.Items, objParamBox.Item("rmfNo"), False)
            End If
        End If

    End Sub

    Protected Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Dim strPath As String = MyWebTools.ConfigTool.GetAppSettingVal("DefUploadFolder") & ""
        Dim strContentType As String
        Dim strName, strfilename As String
        Dim strExtension As String
        Dim strFileNameAndExt As String
        Dim strFilePath As String
        Dim strMsg As String
        Dim itemArray As String()
        Dim _fileSize As Double

        ' With no DefUploadFolder setting, files go to an UploadFiles folder beside this page;
        ' otherwise the setting is mapped as a virtual path, and the folder is created if it does
        ' not exist.
        If strPath = "" Then
            strPath = Server.MapPath(".") & "\UploadFiles\"
        Else
            strPath = Server.MapPath(strPath)
        End If
        If Not Directory.Exists(strPath) Then
            Directory.CreateDirectory(strPath)
        End If

        strfilename = FileUpload1.PostedFile.FileName
        strContentType = FileUpload1.PostedFile.ContentType
        ' The size is kept in KB to two decimals, for example 1536 bytes gives 1.5.
        _fileSize = Math.Round(FileUpload1.PostedFile.ContentLength / 1024, 2)

        ' Some browsers send the full client path, so only the text after the last backslash is
        ' used; "C:\data\pay.txt" gives strFileNameAndExt "pay.txt", strFilePath "C:\data\",
        ' strExtension "txt" and strName "pay." with the dot kept.
        itemArray = strfilename.Split("\")
        strFileNameAndExt = itemArray(UBound(itemArray))
        strFilePath = Left(strfilename, Len(strfilename) - Len(strFileNameAndExt))
        strExtension = strFileNameAndExt.Split(".")(UBound(strFileNameAndExt.Split(".")))
        strName = Left(strFileNameAndExt, Len(strFileNameAndExt) - Len(strExtension))
        ' An empty string equals Nothing in VB string comparison, so posting with no file chosen
        ' gives an empty strName and shows this message.
        If strName = Nothing Then
            strMsg = "您尚未指定上傳檔案。"
            MyWebTools.WebMsgBox.Show(strMsg)
        Else
            Dim strSave As String
            ' The stored name is a timestamp plus a new GUID and has no extension, so uploads
            ' within the same second do not overwrite each other.
            strSave = Format(Now, "yyyyMMdd-HHmmss") & "-" & Guid.NewGuid.ToString()
            FileUpload1.PostedFile.SaveAs(strPath & strSave)
            ' The label keeps the full saved path, and the reader below opens the file from it.
            lbFilePath.Text = strPath & strSave
            strFileNameAndExt = lbFilePath.Text.Split("\")(UBound(lbFilePath.Text.Split("\")))
            strFilePath = Left(lbFilePath.Text, Len(lbFilePath.Text) - Len(strFileNameAndExt))


            Dim dtRmt As DataTable
            ' CInt throws if the dropdown has no numeric selected value.
            dtRmt = rmtMediaFileFun.GetSelectDT(CInt(DDLRmfNo.SelectedValue), , , , Nothing, Nothing)
            ' Encoding.Default reads the file with the server's ANSI code page rather than UTF-8.
            Dim sr As StreamReader = New StreamReader(lbFilePath.Text, System.Text.Encoding.Default)

            Dim dt As DataTable = CreateDT(dtRmt)

            While Not sr.EndOfStream
                sr.ReadLine()
            End While
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty table with one column per layout row, ordered by the StartPostition column.
    ''' A repeated rmdFieldName gets the first free numeric suffix, so Name, Amt, Name, Name gives
    ''' Name, Amt, Name1, Name2. Counting up to the row count is always enough, because there can be
    ''' at most Count - 1 repeats. Because the sort is set on parDT's DefaultView, the caller's
    ''' table keeps that sort afterwards.
    ''' </summary>
    Private Function CreateDT(ByRef parDT As DataTable) As DataTable
        parDT.DefaultView.Sort = "StartPostition"
        Dim dtNew As New DataTable()
        For Each rowView As DataRowView In parDT.DefaultView

            If Not dtNew.Columns.Contains(rowView("rmdFieldName")) Then
                dtNew.Columns.Add(rowView("rmdFieldName"))
            Else
                For i As Integer = 1 To parDT.Rows.Count
                    If Not dtNew.Columns.Contains(rowView("rmdFieldName") & i) Then
                        dtNew.Columns.Add(rowView("rmdFieldName") & i)
                        Exit For
                    End If
                Next
            End If
        Next
        Return dtNew

    End Function


    Private Sub SaveStringInDataTable(ByVal parStrVal As String, ByRef parDataRow As DataRow, ByRef parDTSetting As DataTable)
        ' Like CreateDT, this sets the sort on the DefaultView of the table passed in, so the
        ' caller's table keeps that order.
        parDTSetting.DefaultView.Sort = "StartPostition"
        For Each rowView As DataRowView In parDTSetting.DefaultView

        Next
    End Sub



End Class
