<%@ Page Language="C#" Inherits="SydaRaWebExample.AdminPage" EnableSessionState="ReadOnly" %>
<html>
<body>
<form runat="server">
<asp:TextBox id="TxtName" runat="server" />
<asp:Button id="BtnGo" runat="server" Text="Go" />
<asp:DropDownList id="DrpSize" runat="server">
  <asp:ListItem Value="1">Small</asp:ListItem>
  <asp:ListItem Value="2">Medium</asp:ListItem>
</asp:DropDownList>
<pre><asp:Literal id="LitContent" runat="server" /></pre>
</form>
</body>
</html>
