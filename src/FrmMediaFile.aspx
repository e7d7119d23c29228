<%@ Page AutoEventWireup="false" CodeBehind="FrmMediaFile.aspx.vb" Inherits="UI.Remit.Web.FrmMediaFile" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>媒體檔</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
