<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="DressMakingRequestTailor.aspx.vb" Inherits="Laundry_DressMakingRequestTailor" %>

<!DOCTYPE html>
<html>
<head id="head1" runat="server">
    <title>Dress Making Request - Tailor</title>
    <link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
    <link rel="stylesheet" href="/javascript/jquery-datatables/css/jquery.dataTables.min.css" />
    <script src="/javascript/jquery/jquery.min.js"></script>
    <script src="/javascript/jquery-ui/jquery-ui.min.js"></script>
    <script src="/javascript/jquery-datatables/jquery.dataTables.min.js"></script>
    <style>
        body { font: 13px Arial, sans-serif; margin: 8px; }
        table.grid { border-collapse: collapse; width: 100%; }
        table.grid th, table.grid td { border: 1px solid #bbb; padding: 3px 5px; }
        table.grid th { background: #dde6f0; }
        .num { text-align: right; }
        input.add { width: 20px; height: 20px; background: #3a8; border-radius: 3px; vertical-align: middle; }
        #divMessages div { padding: 4px 8px; margin-bottom: 3px; }
        .Warning, .Error { background: #fde2e1; } .Info, .Informtion { background: #e1f5e4; }
        @media print { .noprint { display: none; } }
    </style>
    <script>
        // Shows one message of the response; a new postback clears the earlier ones.
        function ShowError(kind, text) {
            $('<div/>').addClass(kind).text(text).appendTo('#divMessages');
        }
        function forFocusingCursor() { $('#txtDate').focus(); }
        function SetDatatable() { $('#rptList').DataTable({ order: [], pageLength: 25 }); }
        function showCancelBox() {
            var fromMaster = $('#hdnEnableCancelfromMaster').val() != 'N';
            $('#ddlRemarks').toggle(fromMaster);
            $('#txtCancellationRemark').toggle(!fromMaster);
            $('#divCancel').dialog({ modal: true, width: 420, title: 'Cancel Request', appendTo: 'form' });
        }
        // Mono names the footer's controls rptItemSelection_ctlNN_x, where .NET names them
        // rptItemSelection_x, the ids the page's scripts select: give them the .NET ids.
        function setFooterIds() {
            $('tr.entryRow [id^=rptItemSelection_ctl]').attr('id', function (i, id) { return id.replace(/_ctl\d+_/, '_'); });
        }
        // Picking from a lookup fills the fields that the code reads.
        function lookup(input, list, pick) {
            $(input).autocomplete({ minLength: 0, source: 'Lookup.ashx?list=' + list, select: function (e, ui) { pick(ui.item); } });
        }
        function pageLoad() {
            setFooterIds();
            $('#txtDate, #txtDateSearch, #txtEntryDate').datepicker({ dateFormat: 'dd/mm/yy' });
            lookup('#txtTailor', 'tailor', function (t) { $('#txtTailorActiveList').val(t.label); $('#txtTailorHideList').val(t.code); });
            lookup('#txtTailorSearch', 'tailor', function (t) { $('#txtTailorActiveListSearch').val(t.label); $('#txtTailorHideListSearch').val(t.code); });
            lookup('#rptItemSelection_txtITEMS', 'item', function (item) {
                $('#rptItemSelection_txtITEMactiveList').val(item.label);
                $('#rptItemSelection_txtITEMhideList').val(item.code);
                $('#rptItemSelection_txtTailoringRate').val(item.rate);
                $('#rptItemSelection_hidPreparedQty').val(item.reqperitem);
            });
        }
        $(function () {
            var prm = Sys.WebForms.PageRequestManager.getInstance(), updatePanel = prm._updatePanel;
            // After a partial postback the ids are set before the response's scripts run.
            prm._updatePanel = function () { updatePanel.apply(this, arguments); setFooterIds(); };
            prm.add_beginRequest(function () { $('#divMessages').empty(); });
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManger1" runat="server" />
        <asp:UpdateProgress ID="UpdateProgess1" runat="server">
            <ProgressTemplate>Please wait...</ProgressTemplate>
        </asp:UpdateProgress>
        <h3>Dress Making Request - Tailor</h3>
        <div id="divMessages"></div>
        <asp:UpdatePanel ID="updPanel1" runat="server">
            <ContentTemplate>
                <div id="DivLeftSelection" runat="server">
                    <table>
                        <tr id="DataEntryRow_1" runat="server">
                            <td id="tdDoc" runat="server">Doc#<br /><input type="text" id="txtDocNo" runat="server" readonly="readonly" size="8" /></td>
                            <td>Reference Date<br /><input type="text" id="txtDate" runat="server" size="10" placeholder="dd/MM/yyyy" /></td>
                            <td>Tailor<br /><input type="text" id="txtTailor" runat="server" size="30" />
                                <input type="hidden" id="txtTailorActiveList" runat="server" />
                                <input type="hidden" id="txtTailorHideList" runat="server" /></td>
                            <td>Remarks<br /><textarea id="txtRemarks" runat="server" rows="2" cols="40"></textarea></td>
                        </tr>
                    </table>
                </div>
                <div id="SearchROW" runat="server" visible="false">
                    Doc# <input type="text" id="txtDocNoSearch" runat="server" size="6" />
                    Reference Date <input type="text" id="txtDateSearch" runat="server" size="10" />
                    Entry Date <input type="text" id="txtEntryDate" runat="server" size="10" />
                    Tailor <input type="text" id="txtTailorSearch" runat="server" size="24" />
                    <input type="hidden" id="txtTailorActiveListSearch" runat="server" />
                    <input type="hidden" id="txtTailorHideListSearch" runat="server" />
                    <asp:Button ID="btnSearch" runat="server" Text="Search" />
                    <asp:Button ID="btnClose" runat="server" Text="Close Search" />
                    <input type="hidden" id="TxtInit" runat="server" />
                    <div id="divRpt" runat="server" visible="false">
                        <asp:Repeater ID="rptList" runat="server">
                            <HeaderTemplate>
                                <table id="rptList" class="grid">
                                    <thead><tr><th>Doc#</th><th>Reference Date</th><th>Entry Date</th><th>Tailor</th><th>Item</th><th>Required Qty</th><th>Rate</th></tr></thead>
                                    <tbody>
                            </HeaderTemplate>
                            <ItemTemplate>
                                <tr>
                                    <td><asp:LinkButton ID="lnkDocNo" runat="server" CommandName="DocNo" CommandArgument='<%# Eval("DocNo") %>' Text='<%# Eval("DocNo") %>' /></td>
                                    <td><%# Eval("RefDate", "{0:dd/MM/yyyy}") %></td>
                                    <td><%# Eval("EntryDate", "{0:dd/MM/yyyy}") %></td>
                                    <td><%# Eval("TailorName") %></td>
                                    <td><%# Eval("ItemName") %></td>
                                    <td class="num"><%# Eval("RequiredQty") %></td>
                                    <td class="num"><asp:Label ID="Rate" runat="server" Text='<%# Eval("Rate") %>' /></td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate></tbody></table></FooterTemplate>
                        </asp:Repeater>
                    </div>
                </div>
                <input type="hidden" id="hidDocNo" runat="server" />
                <input type="hidden" id="hdnMode" runat="server" />
                <div id="divRepeater" runat="server">
                    <asp:Repeater ID="rptItemSelection" runat="server">
                        <HeaderTemplate>
                            <table id="rptItemSelection" class="grid">
                                <tr><th>SL#</th><th>Item</th><th>Required Qty</th><th>Tailoring Rate</th><th>Raw Material Qty</th><th class="noprint"></th></tr>
                        </HeaderTemplate>
                        <ItemTemplate>
                            <tr>
                                <td><%# Eval("SLno") %>
                                    <input type="hidden" id="hidSLno" runat="server" value='<%# Eval("SLno") %>' />
                                    <input type="hidden" id="hidItemCode" runat="server" value='<%# Eval("ItemCode") %>' />
                                    <input type="hidden" id="hidItemName" runat="server" value='<%# Eval("ItemName") %>' />
                                    <input type="hidden" id="hidRequiredQty" runat="server" value='<%# Eval("RequiredQty") %>' />
                                    <input type="hidden" id="hidTailoringRate" runat="server" value='<%# Eval("TailoringRate") %>' />
                                    <input type="hidden" id="hidRowMaterialQty" runat="server" value='<%# Eval("RowMaterialQty") %>' />
                                    <input type="hidden" id="hidPreparedQty" runat="server" value='<%# Eval("PrepQuantity") %>' /></td>
                                <td><%# Eval("ItemName") %></td>
                                <td class="num"><%# Eval("RequiredQty") %></td>
                                <td class="num"><asp:Label ID="TailoringRate" runat="server" Text='<%# Eval("TailoringRate") %>' /></td>
                                <td class="num"><%# Eval("RowMaterialQty") %></td>
                                <td class="noprint">
                                    <asp:LinkButton ID="lnkEdit" runat="server" CommandName="EditRow" CommandArgument='<%# Eval("SLno") %>' Text="Edit" />
                                    <asp:LinkButton ID="lnkDelete" runat="server" CommandName="DeleteRow" CommandArgument='<%# Eval("SLno") %>' Text="Delete" /></td>
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                            <tr class="noprint entryRow">
                                <td><input type="hidden" id="hidFootItemSlno" runat="server" />
                                    <input type="hidden" id="hidPreparedQty" runat="server" /></td>
                                <td><asp:TextBox ID="txtITEMS" runat="server" Columns="30" />
                                    <input type="hidden" id="txtITEMhideList" runat="server" />
                                    <input type="hidden" id="txtITEMactiveList" runat="server" /></td>
                                <td><asp:TextBox ID="txtRequiredQTY" runat="server" Columns="8" /></td>
                                <td><asp:TextBox ID="txtTailoringRate" runat="server" Columns="8" disabled="disabled" /></td>
                                <td><asp:TextBox ID="txtRowMaterialQty" runat="server" Columns="8" /></td>
                                <td><asp:ImageButton ID="imgAdd" runat="server" CssClass="add" ImageUrl="~/images/blank.gif" AlternateText="Add" ToolTip="Add" CommandName="AddRow" />
                                    <asp:LinkButton ID="lnkClear" runat="server" CommandName="clearBaseRow" Text="Clear" /></td>
                            </tr>
                            </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </div>
                <div id="divFooterTools" runat="server" class="noprint">
                    <asp:Button ID="cmdSave" runat="server" Text="Save" />
                    <input type="button" id="cmdCancel" runat="server" value="Cancel" visible="false" onclick="showCancelBox();" />
                    <input type="button" id="btnPrint" runat="server" value="Print" visible="false" onclick="window.print();" />
                    <asp:Button ID="cmdSearch" runat="server" Text="Search" />
                    <asp:Button ID="cmdClose" runat="server" Text="Close" />
                    <asp:Button ID="BTNforClear" runat="server" Text="NotDone" ToolTip="Clear all items" />
                    <asp:Label ID="LBLmsg" runat="server" />
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
        <div id="divCancel" style="display: none">
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <ContentTemplate>
                    <input type="hidden" id="hdnEnableCancelfromMaster" runat="server" />
                    <input type="hidden" id="hdnCancelationReason" runat="server" />
                    Reason<br />
                    <asp:DropDownList ID="ddlRemarks" runat="server" />
                    <textarea id="txtCancellationRemark" runat="server" rows="3" cols="40"></textarea><br />
                    <asp:Button ID="CancelConfirm" runat="server" Text="Confirm Cancel" />
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>
    </form>
</body>
</html>
