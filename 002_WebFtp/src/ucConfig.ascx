<%@ Control Language="C#" AutoEventWireup="false" Inherits="WebFtp.ucConfig" %>
<table>
    <tr><td>允許任意站台</td><td>
        <asp:RadioButtonList ID="rbAllowAny" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
            <asp:ListItem Value="True">是</asp:ListItem><asp:ListItem Value="False">否</asp:ListItem>
        </asp:RadioButtonList></td></tr>
    <tr><td>顯示來源位址</td><td>
        <asp:DropDownList ID="ddlShowIpAddr" runat="server">
            <asp:ListItem Value="True">是</asp:ListItem><asp:ListItem Value="False">否</asp:ListItem>
        </asp:DropDownList></td></tr>
    <tr><td>預設連接埠</td><td><asp:TextBox ID="txtM_Port" runat="server" /></td></tr>
    <tr><td>被動模式</td><td>
        <asp:DropDownList ID="ddlM_PASV" runat="server">
            <asp:ListItem Value="True">是</asp:ListItem><asp:ListItem Value="False">否</asp:ListItem>
        </asp:DropDownList></td></tr>
    <tr><td>訊息層級</td><td>
        <asp:DropDownList ID="ddlM_MsgLevel" runat="server">
            <asp:ListItem Value="0">NONE</asp:ListItem><asp:ListItem Value="1">MSG</asp:ListItem><asp:ListItem Value="2">TRACE</asp:ListItem>
        </asp:DropDownList></td></tr>
    <tr><td>上傳大小上限 (KB)</td><td><asp:TextBox ID="txtMaxSize" runat="server" /></td></tr>
    <tr><td>可編輯的副檔名</td><td><asp:TextBox ID="txtAllowEdit" runat="server" /></td></tr>
    <tr><td>管理帳號</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
    <tr><td>管理密碼</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
    <tr><td></td><td><asp:Button ID="btnSave" runat="server" Text="儲存" /></td></tr>
</table>
<asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" DataKeyNames="Num">
    <Columns>
        <asp:TemplateField HeaderText="名稱"><ItemTemplate><asp:TextBox ID="txEditSiteName" runat="server" Text='<%# Eval("Sitename") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="位址"><ItemTemplate><asp:TextBox ID="txEditSiteUrl" runat="server" Text='<%# Eval("Siteurl") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="連接埠"><ItemTemplate><asp:TextBox ID="txEditSitePort" runat="server" Text='<%# Eval("Siteport") %>' /></ItemTemplate></asp:TemplateField>
        <asp:CommandField ButtonType="Button" ShowSelectButton="true" SelectText="更新" />
        <asp:CommandField ButtonType="Button" ShowDeleteButton="true" DeleteText="刪除" />
    </Columns>
</asp:GridView>
<table id="AddNewInfo" runat="server"><tr><td>尚未設定任何站台</td></tr></table>
<table>
    <tr><td>名稱</td><td><asp:TextBox ID="txSiteName" runat="server" /></td></tr>
    <tr><td>位址</td><td><asp:TextBox ID="txSiteUrl" runat="server" /></td></tr>
    <tr><td>連接埠</td><td><asp:TextBox ID="txSitePort" runat="server" /></td></tr>
    <tr><td></td><td><asp:Button ID="btnAdd" runat="server" Text="新增" /></td></tr>
</table>
