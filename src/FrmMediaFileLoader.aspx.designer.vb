Option Strict On
Option Explicit On


Partial Public Class FrmMediaFileLoader

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''DDLRmfNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents DDLRmfNo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''FileUpload1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents FileUpload1 As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''btnUpload 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents btnUpload As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lbFilePath 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents lbFilePath As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BtnMediaFile 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents BtnMediaFile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnMediaTotal 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents BtnMediaTotal As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnMediaFileList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改方式: 
    '''將欄位宣告從設計工具檔案移到程式碼後制檔案。
    '''</remarks>
    Protected WithEvents BtnMediaFileList As Global.System.Web.UI.WebControls.Button
End Class
