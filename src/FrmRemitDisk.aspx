<%@ Page AutoEventWireup="false" CodeBehind="FrmRemitDisk.aspx.vb" Inherits="UI.Remit.Web.FrmRemitDisk" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>匯款媒體檔</title></head>
<body>
    <form id="form1" runat="server">
        檔案格式：<asp:DropDownList ID="DDLRmfNo" runat="server" />
        匯款日期：<asp:TextBox ID="ctl_RemitDate" runat="server" />
        <asp:Button ID="BtnMediaFile" runat="server" Text="媒體檔" />
        <asp:Button ID="BtnMediaFileList" runat="server" Text="匯款清單" />
        <asp:Button ID="BtnMediaTotal" runat="server" Text="匯款總表" />
    </form>
</body>
</html>
