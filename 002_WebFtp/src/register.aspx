<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp.register" %>
<%@ Register TagPrefix="uc" TagName="ucLogin" Src="ucLogin.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>註冊</title>
    <style>
        .register_tab_this, .register_tab_other { padding: 4px 12px; border: 1px solid #999; text-decoration: none; }
        .register_tab_this { font-weight: bold; background: #fff; }
        .register_tab_other { color: #666; background: #ddd; }
        .register_tab_mover { background: #ffc; }
        #LinkButton1.register_tab_this ~ .register_manual, #LinkButton2.register_tab_this ~ .register_fast { display: none; }
        .register div { margin: 8px 0; }
    </style>
    <script>
        function ToUpper(box) { box.value = box.value.toUpperCase(); }
        // Adds the hover class to the tab's own class until the pointer leaves it.
        function changeClass(tab, cls, other) {
            var own = tab.className.replace(' ' + cls, '');
            tab.className = own + ' ' + cls;
            tab.onmouseout = function () { tab.className = own; };
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:MultiView ID="MultiView1" runat="server" ActiveViewIndex="0">
            <asp:View ID="View1" runat="server"><uc:ucLogin ID="UcLogin1" runat="server" /></asp:View>
            <asp:View ID="View2" runat="server">
                <div class="register">
                    <asp:LinkButton ID="LinkButton1" runat="server" CssClass="register_tab_this">快速註冊</asp:LinkButton>
                    <asp:LinkButton ID="LinkButton2" runat="server" CssClass="register_tab_other">手動註冊</asp:LinkButton>
                    <div>序號：<asp:Literal ID="litFreeSn" runat="server" />
                        <asp:TextBox ID="TextBox1" runat="server" MaxLength="5" Columns="5" />
                        <asp:TextBox ID="TextBox2" runat="server" MaxLength="5" Columns="5" />
                        <asp:TextBox ID="TextBox3" runat="server" MaxLength="5" Columns="5" />
                        <asp:TextBox ID="TextBox4" runat="server" MaxLength="5" Columns="5" />
                        <asp:TextBox ID="TextBox5" runat="server" MaxLength="5" Columns="5" />
                    </div>
                    <asp:RadioButtonList ID="rblVersion" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
                        <asp:ListItem Value="WF" Selected="True">企業版</asp:ListItem><asp:ListItem Value="00">個人版（免費）</asp:ListItem>
                    </asp:RadioButtonList>
                    <div class="register_fast"><asp:Button ID="btnFstReg" runat="server" Text="線上註冊" /></div>
                    <div class="register_manual">
                        Hash1：<asp:Literal ID="litHash1" runat="server" /><br />
                        授權碼：<asp:TextBox ID="txtHash2" runat="server" Columns="45" />
                        <asp:Button ID="btnStnReg" runat="server" Text="註冊" />
                    </div>
                    <asp:Literal ID="litLinkToDefault" runat="server" Visible="false" Text='<a href="Default.aspx">註冊完成，前往首頁</a>' />
                    <p><asp:Literal ID="litVerinfo" runat="server" Text="企業版請輸入購買的序號；個人版免費，僅供非商業用途使用。" /></p>
                </div>
                <asp:Literal ID="litMsg" runat="server" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
