<%@ Page AutoEventWireup="false" CodeBehind="remitList.aspx.vb" Inherits="UI.Remit.Web.FrmRemitList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>匯款清單</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
