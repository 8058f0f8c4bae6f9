<%@ Page AutoEventWireup="false" Inherits="eroare" %>
<html>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label1" runat="server" Text="Eroare" />
        <asp:Label ID="Label3" runat="server" Text="Sesiunea nu exista sau a expirat. Deschideti raportul din nou din aplicatie." />
    </form>
</body>
</html>
