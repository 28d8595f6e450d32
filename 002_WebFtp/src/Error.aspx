<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp._error" %>
<!DOCTYPE html>
<html>
<head><title>Error</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lblError" runat="server" />
    </form>
</body>
</html>
