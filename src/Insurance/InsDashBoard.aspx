<%@Page Title="" Language="VB" MasterPageFile="~/Insurance/InsHome.master" AutoEventWireup="false"
    CodeBehind="InsDashBoard.aspx.vb" Inherits="Insurance_InsDashBoard"
    EnableEventValidation="false" %>

<%@ Register Src="~/UIComponents/Alerts.ascx" TagPrefix="Uc1" TagName="Alerts" %>
<%@ Register Src="~/UIComponents/ToolBar.ascx" TagPrefix="Uc1" TagName="ToolBar" %>
<asp:Content runat="server" ID="Content1" ContentPlaceHolderID="Masterhead">

    <script type="text/javascript">
           $(document).ready(function(){        
            $('#txtfrm').val('<%=DateTime.Today.ToString("dd/MM/yyyy") %>');
            $('#txtTDate').val('<%=DateTime.Today.ToString("dd/MM/yyyy") %>');
            $('#<%=txtfrm.ClientID%>').val('<%=DateTime.Today.ToString("dd/MM/yyyy") %>');
            $('#<%=txtto.ClientID%>').val('<%=DateTime.Today.ToString("dd/MM/yyyy") %>');
        });
               function GetData() {
                   try {
                       if ($('#hdnType').val() == "Pending Approval") { var secondarg = "QCApproval.aspx?strtype=" + $('#hdnType').val(); }
                       else { var secondarg = "ClmEstimate.aspx?strtype=" + $('#hdnType').val(); }
                       var arg = "Addnewrequest.aspx?strtype=" + $('#hdnType').val() + "&ClaimNo=" + unescape("<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>");
                       $('#ctl00_DoctorContentPlaceHolder_divmainloading').show();
                       $("#framerequest").show(); $("#framerequest").attr("src", arg);
                       $('#ctl00_DoctorContentPlaceHolder_divmainloading').hide();
                   }
                   catch (e) {
                       ShowError("jsfunction", "GetData", e.description);
                   }
               }
               function PopulateData(data) {
                   $("#ctl00_DoctorContentPlaceHolder_divClinicGrid,#ctl00_DoctorContentPlaceHolder_divCustomer,#ctl00_DoctorContentPlaceHolder_divrejcategory").hide();
                   var Customer = new Array();
                   Customer = data.Customer;
                   var Category = new Array();
                   Category = data.Category;
                   var Codes = new Array();
                   Codes = data.Codes;
                   if ($("#ctl00_DoctorContentPlaceHolder_ddlbasedon").val() == "OP") {
                       $('#ctl00_DoctorContentPlaceHolder_grdClinic,#ctl00_DoctorContentPlaceHolder_grdcustomer,#ctl00_DoctorContentPlaceHolder_grdrejcategory').empty();
                       if (Customer.length > 0) {
                           var cust = "<table class='CommonTable dataTable EnableSelection' style='width:100%;border:none'><thead><tr><th style='width:20px;'>Sl#</th><th>Customer</th><th style='width:25px;'><input id='chkAll' class='chkboxC' type='checkbox'/></th></tr></thead><tbody>";
                           for (var i = 0; i < Customer.length; i++) {
                               cust = cust + "<tr><td>" + Customer[i].SlNo + "</td><td>" + Customer[i].cuc_name + "</td><td style='width:25px;'><input type='checkbox' class='chkbox' />" +
                               "<input type='hidden' id='hdncucode' value='" + Customer[i].cu_code + "'/></td></tr>";
                           }
                           cust = cust + "</tbody></table>";
                           $('#ctl00_DoctorContentPlaceHolder_grdcustomer').append(cust);
                       }
                       if (Codes.length > 0) {
                           var code = "<table class='CommonTable dataTable EnableSelection' style='width:100%;border:none'><thead><tr><th style='width:20px;'>Sl#</th><th>Clinic</th><th style='width:25px;'><input id='chkAllC' class='chkboxCu' type='checkbox'/></th></tr></thead><tbody>";
                           for (var i = 0; i < Codes.length; i++) {
                               code = code + "<tr><td>" + Codes[i].SlNo + "</td><td>" + Codes[i].clinicname + "</td><td style='width:25px;'><input type='checkbox' class='chkboxCu' />" +
                           "<input type='hidden' id='hdnmhcode' value='" + Codes[i].mhcode + "'/></td></tr>";
                           }
                           code = code + "</tbody></table>";
                           $('#ctl00_DoctorContentPlaceHolder_grdClinic').append(code);
                       }
                       $("#ctl00_DoctorContentPlaceHolder_divCustomer,#ctl00_DoctorContentPlaceHolder_divClinicGrid").show();
                   }
                   else {
                       $('#ctl00_DoctorContentPlaceHolder_grdClinic,#ctl00_DoctorContentPlaceHolder_grdcustomer,#ctl00_DoctorContentPlaceHolder_grdrejcategory').empty();
                       if (Category.length > 0) {
                           var cat = "<table class='CommonTable dataTable EnableSelection' style='width:100%;border:none'><thead><tr><th style='width:20px;'>Sl#</th><th>Rejection Category</th><th style='width:25px;'><input id='chkAllRc' class='chkboxRc' type='checkbox'/></th></tr></thead><tbody>";
                           for (var i = 0; i < Category.length; i++) {
                               cat = cat + "<tr><td>" + Category[i].SlNo + "</td><td>" + Category[i].category + "</td><td style='width:25px;'><input type='checkbox' class='chkboxRc' />" +
                               "<input type='hidden' id='hdncategory' value='" + Category[i].category + "'/></td></tr>";
                           }
                           cat = cat + "</tbody></table>";
                           $('#ctl00_DoctorContentPlaceHolder_grdrejcategory').append(cat);
                       }
                       $("#ctl00_DoctorContentPlaceHolder_divrejcategory").show();
                   }
               }
               var MsgButtonId = "<%=MsgButton.ClientID%>";
    </script>

    <script type="text/jscript">
        function OpenImage() {
            $('#DoctorContentPlaceHolder_litimgPopup').show();


        }

        function addItem(product) {
            alert(product.productname);


        }

    </script>


    <style>
        .LGShadow
        {
            background-color: #FFFFFF;
            -moz-border-radius-bottomleft: 16px;
            -moz-border-radius-bottomright: 16px;
            -moz-border-radius-topleft: 16px;
            -moz-border-radius-topright: 16px;
            -moz-box-shadow: 0 0 10px 1px #666666;
            -webkit-border-top-left-radius: 4px;
            -webkit-border-top-right-radius: 4px;
            -o-border-top-left-radius: 4px;
            -o-border-top-right-radius: 4px;
            -ms-border-top-left-radius: 4px;
            -ms-border-top-right-radius: 4px;
            -webkit-box-shadow: 0 0 10px 1px #666666;
            box-shadow: 0 0 10px 1px #666666;
            height: 95%;
            padding-left: 0px;
            padding-top: 0px;
            width: 99%;
        }
        .LGBorder
        {
            border-bottom: #ACD5E4 2px solid;
            border-left: #ACD5E4 2px solid;
            border-right: #ACD5E4 2px solid;
            border-top: #ACD5E4 2px solid;
        }
        .SlectedRowStyle
        {
        }
    </style>
</asp:Content>
<asp:Content runat="server" ID="Contnet2" ContentPlaceHolderID="DoctorContentPlaceHolder">

    <script type="text/javascript">
        //dont delete below div,script to this div
    </script>

    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <div id="divDashBoard" runat="server" style="background-position: bottom; width: 103%; padding-left: 5px; margin-top: 0px;">
            </div>
            <div class="dataTables_filter">
            </div>
            <iframe id="DivEclaimUpload" runat="server" clientidmode="Static" style="display: none; margin-top: 2%; width: 80%; height: 80%;"></iframe>
            </div>
            <input type="hidden" id="hidLastCount" value="-1" />
            <input type="hidden" id="hidCurpage" runat="server" />
            <%-- Its style is set on every draw, so it keeps none in view state: Mono's Style.Add skips a value its stale copy of the markup's style already holds. --%>
            <div id="divButtons" runat="server" class="DivButtonClass" style="display: none; border-color: brown;" enableviewstate="false">
                <input type="button" value="Next" id="btnNext" class="NewButton" runat="server" />
                <input type="button" value="Prev" id="btnPrev" class="NewButton" runat="server" />
                <input type="button" id="btnIF" style="display: none" value="IF" runat="server" />
                <input type="button" id="btnload" style="display: none" runat="server" />
                <input type="button" id="btnreload" style="display: none" runat="server" />
            </div>
            <div id="dialog" class="noselect" style="width: 100%; position: absolute; height: 300px; margin-top: 2px; background-color: rgb(255, 255, 255); height: 100%; display: none;">

                <div id="divfilter" runat="server" class="LGShadow LGBorder" style="width: 98%; position: absolute; margin-top: 2px; top: 11px; height: 95%; color: Black; border: none;">
                    
                    <div runat="server" class="LGShadow LGBorder" style="width: 98%; position: absolute; margin-top: 2px; margin-left: 7px; height: 15%; color: Black;vertical-align:central">
                        <table style="margin-top:7px;margin-left:11px;">
                            <tr>
                                <td>Date Rang</td>
                                <td>
                                    <asp:DropDownList runat="server" ID="ddldaterange" ApplyStyleSheetSkin="true" Width="85">
                                        <asp:ListItem Text="Select"></asp:ListItem>
                                        <asp:ListItem Text="Monthly"></asp:ListItem>
                                        <asp:ListItem Text="Quarterly"></asp:ListItem>
                                        <asp:ListItem Text="Yearly"></asp:ListItem>
                                    </asp:DropDownList>
                                    
                                    <input id="hdnrange" runat="server" type="hidden" />
                                </td>
                                <td id="tdmonth" runat="server" style="display: none">
                                    <select id="ddlMonth" runat="server" style="Width:80px;">
                                    </select>
                                    
                                </td>
                                <td id="tdQuarter" runat="server" style="display: none">
                                    <asp:DropDownList runat="server" ID="ddlQuarter" ApplyStyleSheetSkin="true" >
                                        <asp:ListItem Text="1st"></asp:ListItem>
                                        <asp:ListItem Text="2nd"></asp:ListItem>
                                        <asp:ListItem Text="3rd"></asp:ListItem>
                                        <asp:ListItem Text="4th"></asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                                <td style="text-align: right;width:53px">From</td>
                                <td>
                                    <input type="text" id="txtfrm" runat="server" style="width:100px;" class="txtfrm" />
                                </td>
                                <td style="text-align: right;width:35px">To</td>
                                <td>
                                    <input type="text" id="txtto" runat="server"  style="width:100px;" class="txtfrm" />
                                </td>
                                <td style="text-align: right;width:50px">Type</td>
                                <td style="width:70px;">
                                    <asp:DropDownList runat="server" ID="ddlType" ApplyStyleSheetSkin="true">
                                        <asp:ListItem>All</asp:ListItem>
                                        <asp:ListItem>OP</asp:ListItem>
                                        <asp:ListItem>IP</asp:ListItem>
                                    </asp:DropDownList>   
                                </td>
                                <td style="display:none">Based On</td>
                                <td style="display:none">
                                    <asp:DropDownList runat="server" ID="ddlbasedon" ApplyStyleSheetSkin="true">
                                        <asp:ListItem>Bill</asp:ListItem>
                                        <asp:ListItem>Remittance</asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                                <td style="display:normal">Based On</td>
                                <td style="display:normal">
                                    <asp:DropDownList runat="server" ID="ddlbasedonamount" ApplyStyleSheetSkin="true">
                                        <asp:ListItem>Claim Amount</asp:ListItem>
                                        <asp:ListItem>Credit Amount</asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                            </tr>                            
                            <tr style="height: 2px">
                            </tr>
                        </table>
                    </div>
                    <div runat="server" class="LGShadow LGBorder" style="width: 98%; position: absolute; margin-top: 65px; margin-left: 7px; color: Black">
                        <table style="width: 100%;">
                            <tr>
                                <td>
                                    <div id="divClinicGrid" runat="server" style="overflow: auto; margin-top: 5px; margin-left: 1px; width: 100%; height: 170px;">

                                        <asp:GridView runat="server" ID="grdClinic" ApplyStyleSheetSkin="true" Style="border-collapse: inherit; display: block"
                                            AutoGenerateColumns="false" BorderStyle="None" CellPadding="10"
                                            CssClass="CommonTable dataTable EnableSelection" GridLines="None" Width="93%">
                                            <RowStyle CssClass="RowStyle1" Height="30px" />
                                            <AlternatingRowStyle CssClass="AltRowStyle1" Height="30px" />
                                            <HeaderStyle Height="35px" />
                                            <PagerSettings FirstPageText="First" LastPageText="Last" NextPageText="Prev."
                                                PreviousPageText="Last" />
                                            <PagerStyle CssClass="pgr" />
                                            <Columns>
                                                <asp:TemplateField HeaderStyle-Width="4px" ItemStyle-Width="2px" HeaderText="Sl#">
                                                    <ItemTemplate>
                                                        <%# Convert.ToString(Container.DataItemIndex + 1, System.Globalization.CultureInfo.CurrentCulture)%>
                                                    </ItemTemplate>
                                                    <HeaderStyle HorizontalAlign="Left" Width="4px" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2px" />
                                                </asp:TemplateField>
                                                <asp:BoundField Visible="true" DataField="clinicname" HeaderText="Clinic">
                                                </asp:BoundField>
                                                <asp:TemplateField HeaderStyle-Width="2%" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                    <HeaderTemplate>
                                                        <input type="checkbox" id="ChkMarkall" class="chkbox" runat="server" style="margin-left: 1%;" />
                                                    </HeaderTemplate>
                                                    <ItemTemplate>
                                                        <input type="checkbox" id="ChkMark" class="chkboxC" runat="server" style="margin-left: 1%;" />
                                                    </ItemTemplate>
                                                    <HeaderStyle Width="2%" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2%" />
                                                </asp:TemplateField>
                                                <asp:TemplateField HeaderStyle-Width="2%" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                    <HeaderTemplate>
                                                    </HeaderTemplate>
                                                    <ItemTemplate>
                                                        <input type="hidden" id="hdnmhcode" value='<%# Convert.ToString(DataBinder.Eval(Container, "DataItem.mhcode"), System.Globalization.CultureInfo.CurrentCulture)%>'
                                                            runat="server" />
                                                    </ItemTemplate>
                                                    <HeaderStyle Width="2%" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2%" />
                                                </asp:TemplateField>
                                            </Columns>
                                        </asp:GridView>
                                    </div>
                                </td>
                            </tr>
                            <tr>
                                <td>
                                    <div id="divCustomer" runat="server" style="overflow: auto; margin-top: 5px; margin-left: 1px; width: 100%; height: 170px;">

                                        <asp:GridView runat="server" ID="grdcustomer" ApplyStyleSheetSkin="true" Style="border-collapse: inherit; display: block"
                                            AutoGenerateColumns="false" BorderStyle="None" CellPadding="10"
                                            CssClass="CommonTable dataTable EnableSelection" GridLines="None" Width="94%">
                                            <RowStyle CssClass="RowStyle1" Height="30px" />
                                            <AlternatingRowStyle CssClass="AltRowStyle1" Height="30px" />
                                            <HeaderStyle Height="35px" />
                                            <PagerSettings FirstPageText="First" LastPageText="Last" NextPageText="Prev."
                                                PreviousPageText="Last" />
                                            <PagerStyle CssClass="pgr" />
                                            <Columns>
                                                <asp:TemplateField HeaderStyle-Width="4px" ItemStyle-Width="2px" HeaderText="Sl#">
                                                    <ItemTemplate>
                                                        <%# Convert.ToString(Container.DataItemIndex + 1, System.Globalization.CultureInfo.CurrentCulture)%>
                                                    </ItemTemplate>
                                                    <HeaderStyle HorizontalAlign="Left" Width="4px" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2px" />
                                                </asp:TemplateField>
                                                <asp:BoundField Visible="true" DataField="cuc_name" HeaderText="Customer">
                                                </asp:BoundField>
                                                <asp:TemplateField HeaderStyle-Width="2%" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                    <HeaderTemplate>
                                                        <input type="checkbox" id="ChkMarkall" class="chkbox" runat="server" style="margin-left: 1%;" />
                                                    </HeaderTemplate>
                                                    <ItemTemplate>
                                                        <input type="checkbox" id="ChkMark" class="chkboxCu" runat="server" style="margin-left: 1%;" />
                                                    </ItemTemplate>
                                                    <HeaderStyle Width="2%" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2%" />
                                                </asp:TemplateField>
                                                <asp:TemplateField HeaderStyle-Width="2%" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                    <HeaderTemplate>
                                                    </HeaderTemplate>
                                                    <ItemTemplate>
                                                        <input type="hidden" id="hdncucode" value='<%# Convert.ToString(DataBinder.Eval(Container, "DataItem.cu_code"), System.Globalization.CultureInfo.CurrentCulture)%>'
                                                            runat="server" />
                                                    </ItemTemplate>
                                                    <HeaderStyle Width="2%" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2%" />
                                                </asp:TemplateField>
                                            </Columns>
                                        </asp:GridView>

                                    </div>
                                </td>
                            </tr>
                            <tr>
                                <td>
                                    <div id="divrejcategory" runat="server" style="overflow: auto; margin-top: 5px; margin-left: 1px; width: 100%; height: 170px;">

                                        <asp:GridView runat="server" ID="grdrejcategory" ApplyStyleSheetSkin="true" Style="border-collapse: inherit; display: block"
                                            AutoGenerateColumns="false" BorderStyle="None" CellPadding="10"
                                            CssClass="CommonTable dataTable EnableSelection" GridLines="None" Width="87%">
                                            <RowStyle CssClass="RowStyle1" Height="30px" />
                                            <AlternatingRowStyle CssClass="AltRowStyle1" Height="30px" />
                                            <HeaderStyle Height="35px" />
                                            <PagerSettings FirstPageText="First" LastPageText="Last" NextPageText="Prev."
                                                PreviousPageText="Last" />
                                            <PagerStyle CssClass="pgr" />
                                            <Columns>
                                                <asp:TemplateField HeaderStyle-Width="4px" ItemStyle-Width="2px" HeaderText="Sl#">
                                                    <ItemTemplate>
                                                        <%# Convert.ToString(Container.DataItemIndex + 1, System.Globalization.CultureInfo.CurrentCulture)%>
                                                    </ItemTemplate>
                                                    <HeaderStyle HorizontalAlign="Left" Width="4px" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2px" />
                                                </asp:TemplateField>
                                                <asp:BoundField Visible="true" DataField="category" HeaderText="Rejection Category">
                                                </asp:BoundField>
                                                <asp:TemplateField HeaderStyle-Width="2%" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                    <HeaderTemplate>
                                                        <input type="checkbox" id="ChkMarkall" class="chkbox" runat="server" style="margin-left: 1%;" />
                                                    </HeaderTemplate>
                                                    <ItemTemplate>
                                                        <input type="checkbox" id="ChkMark" class="chkboxRc" runat="server" style="margin-left: 1%;" />
                                                    </ItemTemplate>
                                                    <HeaderStyle Width="2%" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2%" />
                                                </asp:TemplateField>
                                                <asp:TemplateField HeaderStyle-Width="2%" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="2%">
                                                    <HeaderTemplate>
                                                    </HeaderTemplate>
                                                    <ItemTemplate>
                                                        <input type="hidden" id="hdncategory" value='<%# Convert.ToString(DataBinder.Eval(Container, "DataItem.category"), System.Globalization.CultureInfo.CurrentCulture)%>'
                                                            runat="server" />
                                                    </ItemTemplate>
                                                    <HeaderStyle Width="2%" />
                                                    <ItemStyle HorizontalAlign="Left" Width="2%" />
                                                </asp:TemplateField>
                                            </Columns>
                                        </asp:GridView>

                                    </div>
                                </td>
                            </tr>
                            <tr>
                                <td>
                                    <input type="button" id="btnIFRejShow" runat="server" value="Search" />
                                </td>
                            </tr>
                        </table>
                    </div>
                    
                </div>

            </div>
        </ContentTemplate>
    </asp:UpdatePanel>
    <div class="Clear">
    </div>
    <div id="divSaveMessage" style="">
        Data Saved.
    </div>
    <div id="divErrorMessage" style="">
    </div>
    <div id="hdnbutton" style="display: none">
        <asp:Button ID="hidden_button" runat="server" Text="" ClientIDMode="Static" />
        <input type="hidden" id="hdn_banner" runat="server" clientidmode="Static" />
        <input type="hidden" id="hdn_value" runat="server" clientidmode="Static" />
        <input type="hidden" id="hdn_url" runat="server" clientidmode="Static" />
        <input type="hidden" id="hdnpath" runat="server" clientidmode="Static" />
        <input type="hidden" id="hdnActionState" runat="server" />
        <input type="hidden" id="hdngroupkey" runat="server" />
        <input type="hidden" id="hdnType" runat="server" />
        <input type="hidden" id="hdnfrm" runat="server" />
        <input type="hidden" id="hdnto" runat="server" />
        <input type="hidden" id="hdndenialcode" runat="server" />
        <input type="hidden" id="hdncustcode" runat="server" />
        <input type="hidden" id="hdnmhcodes" runat="server" />
        <input type="hidden" id="hdnbasedon" runat="server" />
        <input type="hidden" id="hdnmodules" runat="server" />
        <input type="hidden" id="hdnamounttype" runat="server" />
        
        <asp:Button ID="hdnbtnClick" runat="server" Text="Add New Request" class="NewButton"
                    ClientIDMode="Static" OnClientClick="GetData();" />
        <asp:Button ID="btn_addnewrequest" runat="server" Text="Add New Request" class="NewButton"
                                    ClientIDMode="Static" />

        <div id="litData" runat="server" clientidmode="Static">
        </div>
    </div>
    <asp:Button ID='MsgButton' runat="server" 
    Text="" CssClass="NewButton" Style="padding: 5px; height: 37px; width: 100px; top: 0px; left: 0px; display: none" />


    <iframe id="framerequest" width="700" height="500" style="display: none;"></iframe>
</asp:Content>
