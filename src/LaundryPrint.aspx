<%@ Page Language="C#" AutoEventWireup="false" Inherits="Laundry_LaundryPrint" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Laundry Print</title>
    <script type="text/javascript">
        function ShowError(title, message) {
            alert(title + ': ' + message);
        }
    </script>
</head>
<body>
    <form id="frmPrintPreview" runat="server">
        <h2><span id="spTitle" runat="server"></span></h2>
        <asp:GridView ID="grdList" runat="server" />
        <div id="PrintAreaDiv" runat="server"></div>
    </form>
</body>
</html>
