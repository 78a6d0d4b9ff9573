<%@ Page Language="C#" AutoEventWireup="false" Inherits="_Login" %>
<%-- Sign-in stand-in: the organisation's own sign-in is not part of this client. --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Вход</title>
</head>
<body>
<form id="form1" runat="server">
    Пользователь: <asp:TextBox ID="UserName" runat="server" />
    <asp:Button ID="Button1" runat="server" Text="Войти" />
    <p><asp:Label ID="Message" runat="server" /></p>
</form>
</body>
</html>
