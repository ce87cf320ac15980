<%@ Page AutoEventWireup="false" CodeBehind="productsetting.aspx.vb" Inherits="Inventory_ProductSetting" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>ตั้งค่าสินค้า</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2><asp:Label ID="lb1" runat="server" Text="ตั้งค่าสินค้า" /></h2>
        <div id="condition" runat="server">
            <asp:Label ID="lb4" runat="server" Text="กลุ่มสินค้า" />
            <asp:DropDownList ID="ddlProductGroup" runat="server" AutoPostBack="true" />
            <asp:Label ID="lb5" runat="server" Text="หมวดสินค้า" />
            <asp:DropDownList ID="ddlProductDept" runat="server" AutoPostBack="true" />
            <asp:Button ID="btnSaveProduct" runat="server" Text="บันทึก" />
            <asp:Label ID="msgResponse" runat="server" />
        </div>
        <div id="responseText" runat="server"></div>
    </form>
    <script type="text/javascript">
        document.getElementById('chks_11').onclick = function () {
            var boxes = document.getElementsByClassName('chks_12');
            for (var i = 0; i < boxes.length; i++) boxes[i].checked = this.checked;
        };
    </script>
</body>
</html>
