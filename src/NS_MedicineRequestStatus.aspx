<%@ Page AutoEventWireup="false" Inherits="NS_MedicineRequestStatus" %>
<!DOCTYPE html>
<html>
<head>
    <title>Medicine Request Status</title>
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script>
        // The code-behind's scripts call this, some before the form is on the page.
        function ShowError(title, message) {
            $(function () { $('#divError').text(title + ': ' + message).show(); });
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <div id="DivRightCloseButton"><button type="button" onclick="window.close();">Close</button></div>
        <h3>Medicine Request Status</h3>
        <div id="divError" style="display:none;color:red"></div>
        <table>
            <tr>
                <td>Patient ID</td>
                <td><input type="text" id="txtPatientID" runat="server" /></td>
                <td>Patient Name</td>
                <td><input type="text" id="txtPatientName" runat="server" /></td>
            </tr>
            <tr>
                <td>Nursing Station</td>
                <td><input type="text" id="txtNursingStation" runat="server" oninput="$('#hdnNursingStation').val(this.value);" />
                    <input type="hidden" id="hdnNursingStation" runat="server" /></td>
                <td>User</td>
                <td><input type="text" id="txtUser" runat="server" oninput="$('#hdnUser').val(this.value);" />
                    <input type="hidden" id="hdnUser" runat="server" /></td>
            </tr>
            <tr>
                <td>Search By</td>
                <td>
                    <asp:RadioButtonList ID="rdoSearchType" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Selected="True">Billed</asp:ListItem>
                        <asp:ListItem>Requested</asp:ListItem>
                    </asp:RadioButtonList>
                </td>
                <td>Status</td>
                <td>
                    <select id="cmbStatus" runat="server">
                        <option value="1">Pending</option>
                        <option value="2" selected="selected">All</option>
                    </select>
                </td>
            </tr>
            <tr>
                <td>From</td>
                <td><input type="text" id="txtDateFrom" runat="server" placeholder="dd/MM/yyyy" /></td>
                <td>To</td>
                <td><input type="text" id="txtDateTo" runat="server" placeholder="dd/MM/yyyy" /></td>
            </tr>
        </table>
        <button id="btnSearch" runat="server">Search</button>
        <button id="btnClear" runat="server">Clear</button>
        <div id="DivNoData" runat="server" style="display:none"></div>
        <asp:Repeater ID="RptMedDetails" runat="server">
            <HeaderTemplate>
                <table border="1">
                    <tr><th>Request No</th><th>Request Date</th><th>Patient ID</th><th>Patient Name</th><th>Item</th><th>Requested</th>
                        <th>Billed</th><th>Bill No</th><th>Bill Date</th><th>Station</th><th>User</th><th>Status</th></tr>
            </HeaderTemplate>
            <ItemTemplate>
                    <tr class="res"><td><%# Eval("req_no") %></td><td><%# Eval("req_date", "{0:dd/MM/yyyy HH:mm}") %></td>
                        <td><%# Eval("pt_no") %></td><td><%# Eval("pt_name") %></td><td><%# Eval("it_name") %></td>
                        <td><%# Eval("req_qty") %></td><td><%# Eval("bill_qty") %></td><td><%# Eval("bmc_slno") %></td>
                        <td><%# Eval("bill_date", "{0:dd/MM/yyyy HH:mm}") %></td><td><%# Eval("ns_code") %></td>
                        <td><%# Eval("user_code") %></td><td><%# Eval("req_status") %></td></tr>
            </ItemTemplate>
            <FooterTemplate>
                </table>
            </FooterTemplate>
        </asp:Repeater>
    </form>
</body>
</html>
