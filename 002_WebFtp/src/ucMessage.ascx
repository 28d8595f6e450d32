<%@ Control Language="C#" AutoEventWireup="false" Inherits="WebFtp.ucMessage" %>
<script type="text/javascript">
    function showWordCount(box, id) { document.getElementById(id).innerHTML = box.value.length; }
</script>
<table>
    <tr><td>中文訊息</td><td><asp:TextBox ID="twMessage" runat="server" TextMode="MultiLine" Rows="6" Columns="60" /> <span id="twmsg"></span></td></tr>
    <tr><td>English message</td><td><asp:TextBox ID="enMessage" runat="server" TextMode="MultiLine" Rows="6" Columns="60" /> <span id="enmsg"></span></td></tr>
    <tr><td></td><td><asp:Button ID="btnSave" runat="server" Text="儲存" /></td></tr>
</table>
