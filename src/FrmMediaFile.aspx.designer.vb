Option Strict On
Option Explicit On


Partial Public Class FrmMediaFile

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
