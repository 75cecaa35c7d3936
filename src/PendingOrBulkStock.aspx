<%@ Page AutoEventWireup="false" CodeBehind="PendingOrBulkStock.aspx.vb" Inherits="BloodBank_PendingOrBulkStock" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Opening / Bulk Stock</title>
    <script src="/jquery/jquery.min.js"></script>
    <script src="PendingOrBulkStock.js"></script>
    <style>
        body { font-family: sans-serif; font-size: 13px; }
        .disply { display: none; }
        .tab_contents { display: none; }
        .tab_contents_active { display: block; }
        .tabs li { display: inline-block; padding: 4px 12px; border: 1px solid #999; cursor: pointer; }
        .tabs li.active { background: #c33; color: #fff; }
        .Mandatory { border: 1px solid #c33; }
        #divMessage { position: fixed; top: 8px; right: 8px; padding: 8px 16px; border: 1px solid #999; background: #ffe; }
        td, th { padding: 2px 4px; text-align: left; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <div id="divPatientTitle" runat="server"><h3>Opening / Bulk Stock</h3></div>
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <div id="divMessage" class="disply"><b id="msgTitle"></b> <span id="msgText"></span></div>
        <asp:UpdatePanel ID="UPDpanel" runat="server"><ContentTemplate>
            <asp:UpdatePanel ID="UpdPanel2" runat="server"><ContentTemplate>
                <input type="hidden" id="hidHeight" runat="server" />
                <span id="SPANactiveMSG" runat="server"></span>
                <img id="imgPhoto" runat="server" alt="" src="data:," />
            </ContentTemplate></asp:UpdatePanel>
            <ul class="tabs"><li id="LiOne" class="active">Entry</li><li id="LiTwo">Stock list</li></ul>
            <div id="tab_5_contents" class="tab_contents tab_contents_active">
                <div id="PRLeftDiv" runat="server">
                    <table>
                        <tr><td>Category</td><td><asp:DropDownList ID="DRPcategory" runat="server">
                            <asp:ListItem Value="0" Text="-- Select --" />
                            <asp:ListItem Value="O" Text="Opening Stock" />
                            <asp:ListItem Value="B" Text="Bulk Stock" />
                        </asp:DropDownList></td>
                        <td>Entry date</td><td><input type="text" id="txtEntryDate" runat="server" placeholder="dd/MM/yyyy" /></td></tr>
                        <tr><td>Lab technician</td><td><input type="text" id="txtLabTech" runat="server" list="dlLabTech" /><input type="hidden" id="hidLabTech" runat="server" /></td>
                        <td>Supplier</td><td><input type="text" id="txtSupplier" runat="server" list="dlSupplier" /><input type="hidden" id="hidSupplier" runat="server" /></td></tr>
                        <tr><td>Address</td><td><textarea id="txtSupplerAddress" runat="server" rows="2"></textarea></td>
                        <td>Phone</td><td><input type="text" id="txtMobPhone" runat="server" /><input type="hidden" id="hdnMode" runat="server" /></td></tr>
                    </table>
                    <div id="divRepeater" runat="server">
                        <asp:UpdatePanel ID="updPanel1" runat="server"><ContentTemplate>
                            <asp:Repeater ID="rptItemSelection" runat="server">
                                <HeaderTemplate><table><tr><th>#</th><th>Blood group</th><th>Component</th><th>Type</th><th>Bag#</th><th>Segment#</th><th>Lot#</th><th>Volume</th><th>Screened</th><th>Expiry</th><th>Rack</th><th>Remarks</th><th>Bleed date</th><th></th></tr></HeaderTemplate>
                                <ItemTemplate>
                                    <tr class="bagLine">
                                        <td><%# Eval("SLno") %></td><td><%# Eval("BloodGroupName") %></td><td><%# Eval("ComponentName") %></td><td><%# Eval("TypeName") %></td>
                                        <td><%# Eval("BagNo") %></td><td><%# Eval("SegmentNo") %></td><td><%# Eval("LotNo") %></td><td><%# Eval("BloodVolume") %></td>
                                        <td><%# Eval("ScreenStatus") %></td><td><%# Eval("ExpiryDate") %></td><td><%# Eval("RackName") %></td><td><%# Eval("Remarks") %></td><td><%# Eval("BleededDate") %></td>
                                        <td>
                                            <input type="hidden" id="hidSLno" runat="server" value='<%# Eval("SLno") %>' />
                                            <input type="hidden" id="hidBloodGroupCode" runat="server" value='<%# Eval("BloodGroupCode") %>' />
                                            <input type="hidden" id="hidBloodGroupName" runat="server" value='<%# Eval("BloodGroupName") %>' />
                                            <input type="hidden" id="hidComponentCode" runat="server" value='<%# Eval("ComponentCode") %>' />
                                            <input type="hidden" id="hidComponentName" runat="server" value='<%# Eval("ComponentName") %>' />
                                            <input type="hidden" id="hidTypeCode" runat="server" value='<%# Eval("TypeCode") %>' />
                                            <input type="hidden" id="hidTypeName" runat="server" value='<%# Eval("TypeName") %>' />
                                            <input type="hidden" id="hidBagNo" runat="server" value='<%# Eval("BagNo") %>' />
                                            <input type="hidden" id="hidSegmentNo" runat="server" value='<%# Eval("SegmentNo") %>' />
                                            <input type="hidden" id="hidLotNo" runat="server" value='<%# Eval("LotNo") %>' />
                                            <input type="hidden" id="hidBloodVolume" runat="server" value='<%# Eval("BloodVolume") %>' />
                                            <input type="hidden" id="hidScreenStatus" runat="server" value='<%# Eval("ScreenStatus") %>' />
                                            <input type="hidden" id="hidExpiryDate" runat="server" value='<%# Eval("ExpiryDate") %>' />
                                            <input type="hidden" id="hidExpiryPeriodDays" runat="server" value='<%# Eval("ExpiryPeriodDays") %>' />
                                            <input type="hidden" id="hidRackCode" runat="server" value='<%# Eval("RackCode") %>' />
                                            <input type="hidden" id="hidRackName" runat="server" value='<%# Eval("RackName") %>' />
                                            <input type="hidden" id="hidRemarks" runat="server" value='<%# Eval("Remarks") %>' />
                                            <input type="hidden" id="hidBleededDate" runat="server" value='<%# Eval("BleededDate") %>' />
                                            <input type="hidden" id="hidEdit" runat="server" value='<%# Eval("EditMode") %>' />
                                            <input type="hidden" id="hidRemove" runat="server" value='<%# Eval("RemoveMode") %>' />
                                            <input type="hidden" id="hidSaved" runat="server" value='<%# Eval("SaveMode") %>' />
                                            <asp:Button ID="btnEditRow" runat="server" Text="Edit" CommandName="EditRow" CommandArgument='<%# Eval("SLno") %>' />
                                            <asp:Button ID="btnDeleteRow" runat="server" Text="Remove" CommandName="DeleteRow" CommandArgument='<%# Eval("SLno") %>' />
                                        </td>
                                    </tr>
                                </ItemTemplate>
                                <FooterTemplate>
                                    <tr>
                                        <td><input type="hidden" id="hidFootItemSlno" runat="server" /></td>
                                        <td><asp:TextBox ID="txtBloodGroupName" runat="server" list="dlBloodGroup" size="6" /><input type="hidden" id="hidHIDEBloodGroupCode" runat="server" /><input type="hidden" id="hidACTIVEBloodGroupName" runat="server" /></td>
                                        <td><asp:TextBox ID="txtComponentName" runat="server" list="dlComponent" size="8" /><input type="hidden" id="txtComponentNamehideList" runat="server" /><input type="hidden" id="txtComponentNameactiveList" runat="server" /><input type="hidden" id="hidExpiryDayVal" runat="server" /></td>
                                        <td><asp:TextBox ID="txtTypeName" runat="server" list="dlType" size="6" /><input type="hidden" id="txtTypeNamehideList" runat="server" /><input type="hidden" id="txtTypeNameactiveList" runat="server" /></td>
                                        <td><asp:TextBox ID="txtComponentBagNo" runat="server" size="8" /></td>
                                        <td><asp:TextBox ID="txtSegmentNo" runat="server" size="6" /></td>
                                        <td><asp:TextBox ID="txtLotNo" runat="server" size="6" /></td>
                                        <td><asp:TextBox ID="txtComponentBloodVolume" runat="server" size="4" /></td>
                                        <td><asp:CheckBox ID="chkScreenStatus" runat="server" /></td>
                                        <td><input type="text" id="txtComponentExpiryDate" runat="server" placeholder="dd/MM/yyyy" size="9" /></td>
                                        <td><asp:TextBox ID="txtComponentRack" runat="server" list="dlRack" size="6" /><input type="hidden" id="hidComponentRack" runat="server" /></td>
                                        <td><asp:TextBox ID="txtComponentRemarks" runat="server" size="8" /></td>
                                        <td><input type="text" id="txtBleededDate" runat="server" size="18" /></td>
                                        <td><asp:ImageButton ID="imgAdd" runat="server" CommandName="AddRow" AlternateText="Add" /></td>
                                    </tr></table>
                                </FooterTemplate>
                            </asp:Repeater>
                        </ContentTemplate></asp:UpdatePanel>
                    </div>
                </div>
            </div>
            <div id="tab_grid_contents" class="tab_contents">
                <div id="DIV2" class="disply">
                    <asp:Panel ID="PNLinfo" runat="server">
                        Stock ID <input type="text" id="txtStockIDSearch" runat="server" size="5" />
                        Entry date <input type="text" id="txtEntryDateSearch" runat="server" placeholder="dd/MM/yyyy" size="9" />
                        Lab technician <input type="text" id="txtLabTechSearch" runat="server" size="10" />
                        Supplier <input type="text" id="txtSupplierSearch" runat="server" size="10" />
                        <asp:Button ID="btnSearch" runat="server" Text="Search" />
                        <asp:Button ID="btnClose" runat="server" Text="Close" />
                        <input type="hidden" id="TxtInit" runat="server" />
                        <asp:GridView ID="grdSearchDetails" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
                            <Columns>
                                <asp:BoundField DataField="SLNO" HeaderText="SL No" />
                                <asp:BoundField DataField="StockID" HeaderText="Stock ID" />
                                <asp:BoundField DataField="Category" HeaderText="Category" />
                                <asp:BoundField DataField="EntryDate" HeaderText="Entry date" DataFormatString="{0:dd'/'MM'/'yyyy}" />
                                <asp:BoundField DataField="LabTech" HeaderText="Lab technician" />
                                <asp:BoundField DataField="SupplierName" HeaderText="Supplier" />
                                <asp:TemplateField><ItemTemplate>
                                    <asp:Button ID="btnEditItem" runat="server" Text="Open" CommandName="EditItem" CommandArgument='<%# Eval("StockID") %>' />
                                </ItemTemplate></asp:TemplateField>
                            </Columns>
                        </asp:GridView>
                    </asp:Panel>
                </div>
            </div>
            <p>
                <input type="button" id="btnUpdateExpiryDate" runat="server" value="Update expiry date" visible="false" />
                <input type="button" id="btnRegistration" runat="server" value="Save" />
                <input type="button" id="btnViewStock" runat="server" value="View stock" />
                <input type="button" id="btnAddNew" runat="server" value="Add new" visible="false" />
                <input type="button" id="btnRegClear" runat="server" value="Clear" />
                <input type="button" id="btnRegClose" runat="server" value="Close" visible="false" />
                <input type="hidden" id="hidEditval" runat="server" />
                <input type="hidden" id="hidTotalBloodUtrilized" runat="server" />
                <input type="hidden" id="hidbaggentype" runat="server" />
            </p>
        </ContentTemplate></asp:UpdatePanel>
        <input type="button" id="btnCloseImgUpload" runat="server" value="Close" visible="false" />
        <asp:ObjectDataSource ID="odsLabTech" runat="server" TypeName="Cylaza.Mediware.CAS.Core.BloodBankBLL" SelectMethod="GetMasterList"><SelectParameters><asp:Parameter Name="list" DefaultValue="labtech" /></SelectParameters></asp:ObjectDataSource>
        <asp:ObjectDataSource ID="odsSupplier" runat="server" TypeName="Cylaza.Mediware.CAS.Core.BloodBankBLL" SelectMethod="GetMasterList"><SelectParameters><asp:Parameter Name="list" DefaultValue="supplier" /></SelectParameters></asp:ObjectDataSource>
        <asp:ObjectDataSource ID="odsBloodGroup" runat="server" TypeName="Cylaza.Mediware.CAS.Core.BloodBankBLL" SelectMethod="GetMasterList"><SelectParameters><asp:Parameter Name="list" DefaultValue="bloodgroup" /></SelectParameters></asp:ObjectDataSource>
        <asp:ObjectDataSource ID="odsComponent" runat="server" TypeName="Cylaza.Mediware.CAS.Core.BloodBankBLL" SelectMethod="GetMasterList"><SelectParameters><asp:Parameter Name="list" DefaultValue="component" /></SelectParameters></asp:ObjectDataSource>
        <asp:ObjectDataSource ID="odsType" runat="server" TypeName="Cylaza.Mediware.CAS.Core.BloodBankBLL" SelectMethod="GetMasterList"><SelectParameters><asp:Parameter Name="list" DefaultValue="type" /></SelectParameters></asp:ObjectDataSource>
        <asp:ObjectDataSource ID="odsRack" runat="server" TypeName="Cylaza.Mediware.CAS.Core.BloodBankBLL" SelectMethod="GetMasterList"><SelectParameters><asp:Parameter Name="list" DefaultValue="rack" /></SelectParameters></asp:ObjectDataSource>
        <datalist id="dlLabTech"><asp:Repeater runat="server" DataSourceID="odsLabTech"><ItemTemplate><option value='<%# Eval("Name") %>' data-code='<%# Eval("Code") %>'></option></ItemTemplate></asp:Repeater></datalist>
        <datalist id="dlSupplier"><asp:Repeater runat="server" DataSourceID="odsSupplier"><ItemTemplate><option value='<%# Eval("Name") %>' data-code='<%# Eval("Code") %>' data-info1='<%# Eval("Info1") %>' data-info2='<%# Eval("Info2") %>'></option></ItemTemplate></asp:Repeater></datalist>
        <datalist id="dlBloodGroup"><asp:Repeater runat="server" DataSourceID="odsBloodGroup"><ItemTemplate><option value='<%# Eval("Name") %>' data-code='<%# Eval("Code") %>'></option></ItemTemplate></asp:Repeater></datalist>
        <datalist id="dlComponent"><asp:Repeater runat="server" DataSourceID="odsComponent"><ItemTemplate><option value='<%# Eval("Name") %>' data-code='<%# Eval("Code") %>' data-info1='<%# Eval("Info1") %>'></option></ItemTemplate></asp:Repeater></datalist>
        <datalist id="dlType"><asp:Repeater runat="server" DataSourceID="odsType"><ItemTemplate><option value='<%# Eval("Name") %>' data-code='<%# Eval("Code") %>'></option></ItemTemplate></asp:Repeater></datalist>
        <datalist id="dlRack"><asp:Repeater runat="server" DataSourceID="odsRack"><ItemTemplate><option value='<%# Eval("Name") %>' data-code='<%# Eval("Code") %>'></option></ItemTemplate></asp:Repeater></datalist>
    </form>
</body>
</html>
