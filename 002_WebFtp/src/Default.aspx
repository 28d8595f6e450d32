<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp._Default" %>
<%@ Register TagPrefix="uc" TagName="ucCopyright" Src="ucCopyright.ascx" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>FTP Portal</title></head>
<body>
    <form id="Login" runat="server">
        <div>
            <asp:ImageButton ID="btnTraditionalChinese" runat="server" ImageUrl="images/lang_ch_a.gif" AlternateText="中文" />
            <asp:ImageButton ID="btnEnglish" runat="server" ImageUrl="images/lang_en_a.gif" AlternateText="English" />
        </div>
        <h1><asp:Label ID="MyTitle" runat="server" /></h1>
        <p><asp:Label ID="Message" runat="server" /></p>
        <dl>
            <dt><asp:Literal ID="Literal1" runat="server" /></dt>
            <dd>
                <asp:DropDownList ID="ddlServer" runat="server" />
                <asp:TextBox ID="txtServer" runat="server" />
                <asp:CheckBox ID="cbPASV" runat="server" Text="PASV" />
            </dd>
            <dt>User</dt>
            <dd>
                <asp:TextBox ID="txtUser" runat="server" />
                <input type="checkbox" id="cbAnonymous" runat="server" /><label for="cbAnonymous">Anonymous</label>
            </dd>
            <dt>Password</dt>
            <dd><asp:TextBox ID="txtPass" runat="server" TextMode="Password" /></dd>
            <dt></dt>
            <dd>
                <asp:CheckBox ID="chkCookie" runat="server" />
                <asp:Button ID="cmdLogin" runat="server" />
            </dd>
            <asp:Literal ID="IpInfo" runat="server" />
        </dl>
        <uc:ucCopyright ID="UcCopyright1" runat="server" />
    </form>
</body>
</html>
