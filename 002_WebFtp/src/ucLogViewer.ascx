<%@ Control Language="C#" AutoEventWireup="false" Inherits="WebFtp.ucLogViewer" %>
<%@ Register TagPrefix="wf" Namespace="WebFtp" Assembly="WebFtp" %>
<script type="text/javascript">
    function changevalue(key, value) { document.getElementById(key).value = value; document.forms[0].submit(); }
</script>
<input type="hidden" id="SiteUrl" name="SiteUrl" />
<input type="hidden" id="username" name="username" />
<input type="hidden" id="IpAddress" name="IpAddress" />
<input type="hidden" id="CreateDate" name="CreateDate" />
<table>
    <tr><td>Log 檔</td><td><wf:LogDbDropdownlist ID="LogDbDropdownlist1" runat="server" AutoPostBack="true" EnableViewState="false" /></td></tr>
    <tr><td>檔案大小</td><td><asp:Literal ID="litSize" runat="server" /></td></tr>
    <tr><td></td><td><asp:Literal ID="litLogRange" runat="server" /> <asp:Literal ID="litRowCount" runat="server" /></td></tr>
    <tr><td>每頁筆數</td><td>
        <asp:DropDownList ID="ddlPageSize" runat="server" AutoPostBack="true">
            <asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem>
        </asp:DropDownList></td></tr>
</table>
<asp:Literal ID="NoDataMsg" runat="server" />
<wf:MyGridView ID="MyGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" ShowFooter="true">
    <Columns>
        <asp:BoundField DataField="Num" HeaderText="Num" />
        <asp:TemplateField HeaderText="日期"><ItemTemplate><asp:Literal runat="server" Mode="Encode" Text='<%# Eval("CreateTime") %>' /></ItemTemplate><FooterTemplate><asp:DropDownList ID="ddlCreateDate" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="站台"><ItemTemplate><asp:Literal runat="server" Mode="Encode" Text='<%# Eval("SiteUrl") %>' /></ItemTemplate><FooterTemplate><asp:DropDownList ID="ddlSiteUrl" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="帳號"><ItemTemplate><asp:Literal runat="server" Mode="Encode" Text='<%# Eval("username") %>' /></ItemTemplate><FooterTemplate><asp:DropDownList ID="ddlusername" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="來源"><ItemTemplate><asp:Literal runat="server" Mode="Encode" Text='<%# Eval("IpAddress") %>' /></ItemTemplate><FooterTemplate><asp:DropDownList ID="ddlIpAddress" runat="server" /></FooterTemplate></asp:TemplateField>
    </Columns>
</wf:MyGridView>
<script type="text/javascript">
    // The footer drop-downs show the filter in force: it goes back into the hidden fields for the next post.
    for (var s = document.getElementsByTagName("select"), i = 0; i < s.length; i++) {
        var m = /changevalue\('(\w+)'/.exec(s[i].getAttribute("onchange")); if (m) document.getElementById(m[1]).value = s[i].value;
    }
</script>
<asp:Button ID="btnExport" runat="server" Text="匯出" />
<asp:Button ID="btnCompact" runat="server" Text="壓縮" />
<asp:Button ID="btnSaveDB" runat="server" Text="封存" />
