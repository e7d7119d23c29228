Option Strict On
Option Explicit On


Partial Public Class FrmRemitDisk

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''DDLRmfNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLRmfNo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_RemitDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_RemitDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TextBox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_BillDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_BillDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnMediaFile 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnMediaFile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnMediaTotal 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnMediaTotal As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnMediaFileList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將實際欄位宣告從設計工具檔案
    '''移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnMediaFileList As Global.System.Web.UI.WebControls.Button
End Class
