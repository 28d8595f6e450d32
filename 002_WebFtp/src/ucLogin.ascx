<%@ Control Language="C#" AutoEventWireup="false" Inherits="WebFtp.ucLogin" %>
<table class="login">
    <tr><td>帳號</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
    <tr><td>密碼</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
    <tr><td></td><td><asp:Button ID="btnLogin" runat="server" Text="登入" /></td></tr>
</table>
