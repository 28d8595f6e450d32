<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp.listview" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>FTP Portal</title></head>
<body>
    <form id="form1" runat="server">
        <asp:GridView ID="gvFiles" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:BoundField DataField="icon" HtmlEncode="false" />
                <asp:BoundField DataField="name" />
                <asp:BoundField DataField="size" />
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
