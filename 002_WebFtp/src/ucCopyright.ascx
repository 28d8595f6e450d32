<%@ Control Language="C#" AutoEventWireup="false" Inherits="WebFtp.ucCopyright" %>
<div class="copyright">
    <asp:Literal ID="msg" runat="server" />
</div>
