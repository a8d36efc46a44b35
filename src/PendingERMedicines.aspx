<%@ Page Inherits="CareDesk_PendingERMedicines" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>Pending ER medicines</title>
    <link rel="stylesheet" href="lib/jquery-datetimepicker/build/jquery.datetimepicker.min.css" />
    <script src="lib/jquery/dist/jquery.min.js"></script>
    <script src="lib/jquery-datetimepicker/build/jquery.datetimepicker.full.min.js"></script>
    <script>
        function ShowError(title, message) { $('#divMessage').css('color', 'red').text(title + ': ' + message); }
        function ShowSuccess() { return $('#divMessage').css('color', 'green').text('Saved successfully.'); }
        function SetTimePicker() { $('input[name$=txtGivenTime]').datetimepicker({ format: 'd/m/Y h:i A' }); }
        $(SetTimePicker);
    </script>
</head>
<body>
    <form id="ERGivenMedication" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <input type="hidden" id="hidOpnKey" runat="server" />
        <input type="hidden" id="hdnMode" runat="server" />
        <div id="divMessage"></div>
        <asp:UpdatePanel ID="updPanel1" runat="server">
            <ContentTemplate>
                <h3>Pending ER medicines</h3>
                <table>
                    <tr><th>Medicine</th><th>Given</th><th>Given time</th></tr>
                    <asp:Repeater ID="rptItemSelection" runat="server">
                        <ItemTemplate>
                            <tr>
                                <td><%# Eval("Medicine") %>
                                    <input type="hidden" id="hidItemSlno" runat="server" value='<%# Eval("SlNo") %>' />
                                    <input type="hidden" id="hidGivenBY" runat="server" value='<%# Eval("GivenBY") %>' />
                                    <input type="hidden" id="hidGivenTime" runat="server" value='<%# Eval("GivenTime") %>' />
                                    <input type="hidden" id="hidChecked" runat="server" value='<%# Eval("CheckedBy") %>' /></td>
                                <td><input type="checkbox" id="chkchecked" runat="server" /></td>
                                <td><input type="text" id="txtGivenTime" runat="server" autocomplete="off" /></td>
                            </tr>
                        </ItemTemplate>
                    </asp:Repeater>
                </table>
                <input type="hidden" id="hidPending" runat="server" />
                <input type="hidden" id="hidSave" runat="server" />
                <h3>Given ER medicines</h3>
                <table>
                    <tr><th>Medicine</th><th>Given time</th><th>Given by</th></tr>
                    <asp:Repeater ID="rptGivenERMedicine" runat="server">
                        <ItemTemplate>
                            <tr>
                                <td><%# Eval("Medicine") %></td>
                                <td><%# Eval("GivenTime") %></td>
                                <td><asp:Label ID="lblGivenBy" runat="server" />
                                    <input type="hidden" id="hidGivenBY" runat="server" value='<%# Eval("GivenBY") %>' />
                                    <input type="hidden" id="hidChecked" runat="server" value='<%# Eval("CheckedBy") %>' /></td>
                            </tr>
                        </ItemTemplate>
                    </asp:Repeater>
                </table>
                <asp:Button ID="btSave" runat="server" Text="Save" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
