Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports BL.Remit.Biz.MediaFileFun
Imports DB.ActPayee.DAT.actPayeeSqlFun

Partial Public Class FrmMediaFile
    Inherits MyCoreTools.MyBasePage

    ''' <summary>
    ''' Filled from the query string on every request, since page fields are not kept between
    ''' requests.
    ''' </summary>
    Dim intDefRmfNo As Integer
    Dim intAceYear As Integer
    Dim intAceNo As Integer

    Private Sub FrmMediaFile_Init(sender As Object, e As EventArgs) Handles Me.Init
        CheckSession = True
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dt As DataTable

        ' A missing parameter gives Nothing, which & "" turns into an empty string, and Val of
        ' that is 0; Val keeps only the leading number, so "12abc" gives 12.
        intDefRmfNo = Val(Request("rmfNo") & "")
        intAceYear = Val(Request("aceYear") & "")
        intAceNo = Val(Request("aceNo") & "")

        ' Only a positive rmfNo starts a download; aceYear and aceNo are passed on even when they
        ' came back as 0.
        If intDefRmfNo > 0 Then
            dt = GetActPayeeDT(intAceYear, intAceNo)
            DownloadMediaFile(intDefRmfNo, dt)
        End If


    End Sub


End Class
