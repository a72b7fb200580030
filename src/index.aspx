<%@ Page AutoEventWireup="false" Inherits="TRACCS_WebService.index" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>TRACCS Web Service</title>
</head>
<body>
    <form id="form1" runat="server">
        <div><a href="TimeSheet.asmx">TimeSheet.asmx</a></div>
    </form>
</body>
</html>
