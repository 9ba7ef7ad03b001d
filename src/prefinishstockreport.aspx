<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_PrefinishStockReport" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>Prefinish Stock Report</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2><asp:Label ID="lblHeader" runat="server" /></h2>
        <table>
            <tr>
                <td><asp:Label ID="lblInventory" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="cboInventory" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator7" runat="server" ControlToValidate="cboInventory" Text="*" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblStartDate" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="cboStartDate_Day" runat="server" />
                    <asp:DropDownList ID="cboStartDate_Month" runat="server" />
                    <asp:DropDownList ID="cboStartDate_Year" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="cboStartDate_Day" InitialValue="0" Text="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="cboStartDate_Month" InitialValue="0" Text="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="cboStartDate_Year" InitialValue="0" Text="*" />
                </td>
                <td><asp:Label ID="lblMaterialGroup" runat="server" /></td>
                <td><asp:DropDownList ID="cboMaterialGroup" runat="server" AutoPostBack="true" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblEndDate" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="cboEndDate_Day" runat="server" />
                    <asp:DropDownList ID="cboEndDate_Month" runat="server" />
                    <asp:DropDownList ID="cboEndDate_Year" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="cboEndDate_Day" InitialValue="0" Text="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator5" runat="server" ControlToValidate="cboEndDate_Month" InitialValue="0" Text="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator6" runat="server" ControlToValidate="cboEndDate_Year" InitialValue="0" Text="*" />
                </td>
                <td><asp:Label ID="lblMaterialDept" runat="server" /></td>
                <td><asp:DropDownList ID="cboMaterialDept" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:CheckBox ID="chkDisplayByDate" runat="server" /></td>
                <td><asp:Label ID="lblMaterialCode" runat="server" /></td>
                <td><asp:TextBox ID="txtMaterialCode" runat="server" /></td>
            </tr>
        </table>
        <div id="xButton" runat="server">
            <button id="btnSearch" runat="server" type="submit"></button>
            <button id="btnExportExcel" runat="server" type="submit"></button>
        </div>
        <div id="responseText" runat="server"></div>
        <asp:Label ID="msgResponse" runat="server" />
    </form>
</body>
</html>
