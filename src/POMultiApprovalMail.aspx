<%@ Page Language="C#" AutoEventWireup="false" Inherits="PharmacyStore_POMultiApprovalMail" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Approved Purchase Order Mail</title>
    <script type="text/javascript">
        // Messages shown in one go stay together (a failure after "Mail has been sent !") until OK.
        function ShowError(kind, message) {
            document.getElementById('divDisplay').innerHTML += '<p><b>' + kind + '</b> ' + message + '</p>';
            document.getElementById('divBackground').style.display = 'block';
        }
    </script>
</head>
<body style="font-family:Arial;font-size:10pt;">
    <div id="divBackground" runat="server" style="display:none;position:fixed;top:0;left:0;width:100%;height:100%;background:rgba(0,0,0,0.3);">
        <div style="margin:100px auto;width:400px;padding:15px;background:#fff;">
            <div id="divDisplay" runat="server"></div>
            <input type="button" value="OK" onclick="document.getElementById('divDisplay').innerHTML='';document.getElementById('divBackground').style.display='none';" />
        </div>
    </div>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <asp:UpdateProgress ID="divLoadMessage" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
            <ProgressTemplate>Please wait...</ProgressTemplate>
        </asp:UpdateProgress>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <h3>Approved Purchase Orders</h3>
                From <input type="text" id="txtFrmDate" runat="server" />
                To <input type="text" id="txtToDate" runat="server" />
                <input type="submit" id="SearchBtn" runat="server" value="Search" />
                <div id="DivGRN" runat="server">
                    <table cellpadding="4">
                        <asp:Repeater ID="rptGRNWiseSearch" runat="server">
                            <HeaderTemplate><tr><th></th><th>Supplier</th><th>PO No</th><th>PO Date</th></tr></HeaderTemplate>
                            <ItemTemplate>
                                <tr>
                                    <td><asp:CheckBox ID="chkAppprove" runat="server" />
                                        <input type="hidden" id="hidSuCode" runat="server" value='<%# Eval("su_code") %>' />
                                        <input type="hidden" id="hidpocslno" runat="server" value='<%# Eval("po_cslno") %>' />
                                        <input type="hidden" id="hidPoNo" runat="server" value='<%# Eval("po_no") %>' />
                                        <input type="hidden" id="hidPodDate" runat="server" value='<%# Eval("po_date") %>' /></td>
                                    <td><%# Eval("suc_name") %></td>
                                    <td><%# Eval("po_no") %></td>
                                    <td><%# Eval("po_date") %></td>
                                </tr>
                            </ItemTemplate>
                        </asp:Repeater>
                    </table>
                </div>
                <input type="submit" id="btnSend" runat="server" value="Send" />
                <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
                <input type="hidden" id="hdnpath" runat="server" />
                <input type="hidden" id="hdnsmenuid" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
