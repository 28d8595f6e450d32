<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp.Admin" %>
<%@ Register TagPrefix="uc" TagName="ucLogin" Src="ucLogin.ascx" %>
<%@ Register TagPrefix="uc" TagName="ucConfig" Src="ucConfig.ascx" %>
<%@ Register TagPrefix="uc" TagName="ucTitle" Src="ucTitle.ascx" %>
<%@ Register TagPrefix="uc" TagName="ucMessage" Src="ucMessage.ascx" %>
<%@ Register TagPrefix="uc" TagName="ucLogViewer" Src="ucLogViewer.ascx" %>
<%@ Register TagPrefix="uc" TagName="ucCopyright" Src="ucCopyright.ascx" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>管理</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Panel ID="Panel1" runat="server">
            <asp:LinkButton ID="btn01" runat="server" CommandArgument="1">系統設定</asp:LinkButton> |
            <asp:LinkButton ID="btn02" runat="server" CommandArgument="2">標題</asp:LinkButton> |
            <asp:LinkButton ID="btn03" runat="server" CommandArgument="3">訊息</asp:LinkButton> |
            <asp:LinkButton ID="btn04" runat="server" CommandArgument="4">登入紀錄</asp:LinkButton> |
            <asp:HyperLink ID="lnkHome" runat="server" NavigateUrl="Default.aspx">首頁</asp:HyperLink>
        </asp:Panel>
        <asp:MultiView ID="MultiView1" runat="server" ActiveViewIndex="0">
            <asp:View ID="View1" runat="server"><uc:ucLogin ID="UcLogin1" runat="server" /></asp:View>
            <asp:View ID="View2" runat="server"><uc:ucConfig ID="UcConfig1" runat="server" /></asp:View>
            <asp:View ID="View3" runat="server"><uc:ucTitle ID="UcTitle1" runat="server" /></asp:View>
            <asp:View ID="View4" runat="server"><uc:ucMessage ID="UcMessage1" runat="server" /></asp:View>
            <asp:View ID="View5" runat="server"><uc:ucLogViewer ID="UcLogViewer1" runat="server" /></asp:View>
        </asp:MultiView>
        <uc:ucCopyright ID="UcCopyright1" runat="server" />
    </form>
</body>
</html>
