<%@ Page Inherits="Example.DefaultPage" %>
<%@ Register TagPrefix="m1" Namespace="WebControlLibrary1" Assembly="WebControlLibrary1" %>
<%@ Register TagPrefix="wc" Namespace="WebCustomControl" Assembly="WebCustomControl" %>
<html>
<body>
<form id="Form1" runat="server">
<m1:DynamicMenuBar id="Menu1" runat="server" FixedBackColor="Yellow" />
<wc:DynamicMenuBar id="Menu2" runat="server" XmlSource="Menu2.xml" Target="_blank" />
<wc:TableView id="Table1" runat="server" />
<wc:WebLoginControl id="Login1" runat="server" />
<asp:Label id="Result" runat="server" />
</form>
</body>
</html>
