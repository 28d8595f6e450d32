<%@ Control Language="C#" AutoEventWireup="false" Inherits="WebFtp.ucTitle" %>
<script type="text/javascript">
    function showWordCount(box, id) { document.getElementById(id).innerHTML = box.value.length; }
</script>
<table>
    <tr><td>中文標題</td><td><asp:TextBox ID="twTitle" runat="server" Columns="60" /> <span id="twmsg"></span></td></tr>
    <tr><td>English title</td><td><asp:TextBox ID="enTitle" runat="server" Columns="60" /> <span id="enmsg"></span></td></tr>
    <tr><td></td><td><asp:Button ID="btnSave" runat="server" Text="儲存" /></td></tr>
</table>
