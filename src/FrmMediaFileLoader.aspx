<%@ Page AutoEventWireup="false" CodeBehind="FrmMediaFileLoader.aspx.vb" Inherits="UI.Remit.Web.FrmMediaFileLoader" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>媒體檔上傳</title></head>
<body>
    <form id="form1" runat="server">
        檔案格式：<asp:DropDownList ID="DDLRmfNo" runat="server" />
        <asp:FileUpload ID="FileUpload1" runat="server" />
        <asp:Button ID="btnUpload" runat="server" Text="上傳" />
        <asp:Label ID="lbFilePath" runat="server" />
    </form>
</body>
</html>
