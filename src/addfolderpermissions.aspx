<%@ Page Title="" Language="VB" AutoEventWireup="false" CodeBehind="addfolderpermissions.aspx.vb" Inherits="passwords_shared_addfolderpermissions" ValidateRequest="false"  EnableViewStateMac="True" ViewStateEncryptionMode="Always"%>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
<link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script src="/App_JScript/jquery-1.9.1.min.js" type="text/javascript"></script>
<style type="text/css">
.loadingImage
{
    float: left;
    padding-top: 5px;
    padding-left: 5px;
}
.style1
    {
        height: 25px;
        width: 25px;
    }
</style>
<title></title>
<asp:Literal runat="server" ID="litHead" />

    <telerik:RadCodeBlock runat="server">
        <img style="display: none" src="<%=Telerik.Web.SkinRegistrar.GetWebResourceUrl(Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %>" alt="" />
    </telerik:RadCodeBlock>

    <telerik:RadCodeBlock ID="RadCodeBlock2" runat="server">
        <script type="text/javascript">
            var listBox1;
            var listBox2;
            var listBox3;
            var listBox4;

            function openPasswordStateDocumentationWindow() {
                window.open('http://www.vendor-docs.example/documentation.aspx');
                return false;
            }

            function openWindowWithPost(url, name, keys, values) {
                var newWindow = window.open(url, name);
                if (!newWindow)
                    return false;

                var html = "";
                html += "<html><head></head><body><form id='formid' method='post' action='" + url + "'>";
                if (keys && values && (keys.length == values.length))
                    for (var i = 0; i < keys.length; i++) {
                        var param = keys[i];
                        var value = values[i];

                        var input = document.createElement("input");
                        if (value === Object(value)) {
                            input.type = 'hidden';
                            input.name = param;
                            input.id = 'id' + values[i];  // adding suffix to give unique id - for client side scripting
                            input.value = value["value"];
                            for (att in value) {
                                input.setAttribute(att, value[att]);
                            }
                        }
                        else {
                            input.type = 'hidden';
                            input.name = param;
                            input.value = value;
                        }
                        document.getElementById("formid").appendChild(input);


                    }
                html += "</form><script type='text/javascript'>document.getElementById(\"formid\").submit()<\/script></body></html>";
                newWindow.document.write(html);
                return newWindow;
            }
            

            function OnClientDropped(sender, eventArgs) {
                
                listBox1 = $find("<%=SearchResultsListBox.ClientID%>");
           listBox2 = $find("<%=ViewPasswordsAccessListBox.ClientID%>");
           listBox3 = $find("<%=ModifyPasswordsAccessListBox.ClientID%>");
           listBox4 = $find("<%=ListAdminAccessListBox.ClientID%>");            
                
            }
           
            
            function showLoadingPanel(ctl) {
                var ajaxManager = $find('<%=RadAjaxManager1.ClientID%>');
                ajaxManager.set_enableAJAX(false);

                var optionPanel = $find('<%=loadingImage1.ClientID%>');
                optionPanel.show(ctl.id);

            }

            //Calls the showLoadingPanel again after the OnClientRequestStart event
            //The cancel property is set to true to intercept the first AJAX request
            function OnRequestStart(sender, args) {
                if (window.showedLoadingPanel == null || window.showedLoadingPanel == false) {
                    args.set_enableAjax(false);
                    window.showedLoadingPanel = true;
                    showLoadingPanel(args.EventTargetElement);
                }
            }
           
            //Executes after the AJAX response is returned from the server
            function OnResponseEnd(sender, args) {
                var ajaxManager = $find('<%=RadAjaxManager1.ClientID%>');
                ajaxManager.set_enableAJAX(true);
                window.showedLoadingPanel = null;
            }

            function viewSecurityGroupMembership() {
                            var listBox = $find('<%=SearchResultsListBox.ClientID%>');
                            var items = listBox.get_items();
                            if (items.get_count() == 0 || listBox.get_selectedItem() == null) {
                                alert('<b>No Security Group has been selected that you wish to view.</b>');
                                return false;
                            }

                            var selectedItem = listBox.get_selectedItem();
                            var returnValue = window.open('/administration/securitygroups/labels/group_membership_popup.aspx?s=' + selectedItem.get_value(), '_blank', 'width=500,height=250,status=0,scrollbars=0,resizable=0');
                            return false;
                        }
                     
            function clientSideValidation() {
                var pageIsValid = Page_ClientValidate();
                
                listBox1 = $find("<%=ViewPasswordsAccessListBox.ClientID%>");
           var listBox1Count = listBox1.get_items().get_count();

           listBox2 = $find("<%=ModifyPasswordsAccessListBox.ClientID%>");
           var listBox2Count = listBox2.get_items().get_count();

           listBox3 = $find("<%=ListAdminAccessListBox.ClientID%>");

                if(pageIsValid)
                {
                return true;
                }
                else
                  return false;
            }
        </script>
</telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
            <AjaxSettings>
                <telerik:AjaxSetting AjaxControlID="GrantViewButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="RevokeViewButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="GrantModifyButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="RevokeModifyButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="GrantListAdminButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="RevokeListAdminButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="SearchButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
            </AjaxSettings>
        </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
    <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-user-accounts-16.png" ImageAlign="Baseline" />&nbsp;&nbsp;Grant New Permissions</div> 
    <div class="line" style="width: 230px;"></div>  



    <table cellpadding="0" cellspacing="0" style="width: 525px; border: 0px;">
        <tr>
        	<td style="width: 100%; vertical-align: top;">
            <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
            To grant additional permissions to the <strong>'<%= HttpUtility.HtmlEncode(Session("PasswordList"))%>'</strong> Folder, search for Users and Security Groups below, and apply permissions as appropriate.<br /><br />
            </telerik:RadCodeBlock>
                </td>
        </tr>
        <tr>
                <td>
            
	        <telerik:RadTabStrip ID="RadTabStrip1" runat="server" Orientation="HorizontalTop" SelectedIndex="0" MultiPageID="RadMultiPage1" Skin="Metro" Width="770px" CausesValidation="False">
				        <Tabs>
					        <telerik:RadTab runat="server" Text="Access Permissions">
					        </telerik:RadTab>
				        </Tabs>
			        </telerik:RadTabStrip>
		    
		    <telerik:RadMultiPage ID="RadMultiPage1" runat="server" SelectedIndex="0" Width="768px" CssClass="multiPage">

            <!-- Start of AccessPermissionsPage -->
		        <telerik:RadPageView ID="AccessPermissionsPage" runat="server">
                    <div style="padding: 25px 20px 10px 20px;">
                    Search for an appropriate user or security group (use * to search for all).
                    <br /><br />
                    <table style="padding-bottom: 10px;">
                    <tr>
                        <td style="width: 75px; vertical-align: top;">Site Location</td>
                        <td style="width: 10px; vertical-align: top;">&nbsp;:&nbsp;</td>
                        <td style="vertical-align: top;">
                            <telerik:RadComboBox ID="Sites" runat="server" Width="420px" MaxHeight="300px" DropDownWidth="420px" NoWrap="True" AutoPostBack="True" CausesValidation="False" Filter="StartsWith" AllowCustomText="False" Skin="Metro" MarkFirstMatch="False">
                            </telerik:RadComboBox>
                        </td>
                    </tr>
                    <tr>
                        <td style="vertical-align: middle;"><asp:Label ID="Label9" runat="server" Text="Search"></asp:Label>&nbsp;</td>
                        <td style="width: 15px; vertical-align: top;">&nbsp;:&nbsp;</td>
                        <td><asp:TextBox ID="SearchTextBox" runat="server" Width="416px" MaxLength="50" Text="*" onkeydown="if (event.keyCode == 13) { document.getElementById('SearchButton').click(); return false; }"></asp:TextBox>&nbsp;<asp:ImageButton ID="SearchButton" runat="server" ImageAlign="AbsMiddle" ImageUrl="/images/search.gif" CausesValidation="False" OnClientClick="showLoadingPanel(this);" /></td>
                    </tr>
                    <tr>
                        <td style="vertical-align: middle;">Search For</td>
                        <td style="width: 15px; vertical-align: top;">&nbsp;:&nbsp;</td>
                        <td>
                            <asp:RadioButtonList ID="SearchForRadioButton" runat="server" RepeatDirection="Horizontal" AutoPostBack="True">
                                <asp:ListItem Selected="True" Value="User">User</asp:ListItem>
                                <asp:ListItem Value="Security Group">Security Group</asp:ListItem>
                            </asp:RadioButtonList>
                        </td>
                    </tr>
                   </table>
    
                    <div class="line" style="padding-bottom: 10px;"></div>  

		            <table cellpadding="0" cellspacing="0" style="position: relative;">
                    <tr><td>
                    <table>
                            <tr>
                                <td style="width: 220px; vertical-align: top;"><b>Search Results</b><asp:Image ID="VertSpacingImage1" runat="server" ImageUrl="~/images/spacer.gif" Width="0px" Height="16px" ImageAlign="TextTop" /><asp:ImageButton ID="ViewDetailsButton" runat="server" ImageUrl="~/images/grey-view-members-16.png" ImageAlign="TextTop" Width="16px" Height="16px" CausesValidation="False" OnClientClick="return viewSecurityGroupMembership();" Enabled="False" style="padding-left: 115px;" AlternateText="Click to view membership of the selected Security Group" />
                                <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" Width="220px" style="padding-top: 3px;"> 
                                     <telerik:RadListBox ID="SearchResultsListBox" runat="server" Height="350px" Width="220px" Skin="Metro" SelectionMode="Multiple" Sort="Ascending"></telerik:RadListBox>   
                                </telerik:RadAjaxPanel> 
                                </td>
                                <td style="vertical-align: top;">
                                <table style="border-width: 0px; vertical-align: top;" border="0px" cellpadding="0px" cellspacing="0px">
                                    <tr>
                                        <td style="height: 18px; width: 20px; vertical-align: top;"></td>
                                        <td></td>
                                        <td style="height: 18px; width: 125px; vertical-align: top;"><b>View Permissions</b></td>
	                                </tr>
	                                <tr>
                                    <td>
                                        <div style="text-align: center;" >
                                            <telerik:RadButton ID="GrantViewButton" runat="server" CausesValidation="False" Height="24px" Width="24px" Skin="Metro" Text="&gt;&gt;" style="margin-bottom: 5px; padding-left: 2px;"></telerik:RadButton><br />
                                            <telerik:RadButton ID="RevokeViewButton" runat="server" CausesValidation="False" Height="24px" Width="24px" Skin="Metro" Text="&lt;&lt;" style="margin-bottom: 5px; padding-left: 2px;"></telerik:RadButton>
                                         </div>
                                    </td>
                                    <td>&nbsp;</td>
                                    <td style="width: 125px; vertical-align: top;">
                                        <telerik:RadAjaxPanel ID="RadAjaxPanel2" runat="server" Width="220px"> 
                                            <telerik:RadListBox ID="ViewPasswordsAccessListBox" runat="server" Height="95px" Width="220px" Skin="Metro" SelectionMode="Multiple" AutoPostBack="True" Sort="Ascending" CausesValidation="False"></telerik:RadListBox>
                                        </telerik:RadAjaxPanel> 
                                    </td>
	                                </tr>
	                                <tr><td>&nbsp;</td><td>&nbsp;</td><td>&nbsp;</td></tr>
	                                <tr>
                                        <td style="height: 15px; width: 20px; vertical-align: top;"></td>
                                        <td></td>
                                        <td style="height: 15px; width: 150px; vertical-align: top;"><b>Modify Permissions</b></td>
	                                </tr>
	                                <tr>
                                    <td class="style1">
                                        <div style="text-align: center;" >
                                            <telerik:RadButton ID="GrantModifyButton" runat="server" CausesValidation="False" Height="24px" Width="24px" Skin="Metro" Text="&gt;&gt;" style="margin-bottom: 5px; padding-left: 2px;"></telerik:RadButton><br />
                                            <telerik:RadButton ID="RevokeModifyButton" runat="server" CausesValidation="False" Height="24px" Width="24px" Skin="Metro" Text="&lt;&lt;" style="margin-bottom: 5px; padding-left: 2px;"></telerik:RadButton>
                                            </div>
                                        </td>
                                    <td>
                                        &nbsp;</td>
                                        <td>
                                        <telerik:RadAjaxPanel ID="RadAjaxPanel3" runat="server" Width="220px"> 
                                            <telerik:RadListBox ID="ModifyPasswordsAccessListBox" runat="server" Height="95px" Width="220px" Skin="Metro" SelectionMode="Multiple" CausesValidation="False"></telerik:RadListBox>
                                        </telerik:RadAjaxPanel> 
                                        </td>
	                                </tr><tr><td>&nbsp;</td><td>&nbsp;</td><td>&nbsp;</td></tr>
	                                    <tr>
                                        <td style="height: 15px; width: 20px; vertical-align: top;"></td>
                                        <td></td>
                                        <td style="height: 15px; width: 225px; vertical-align: top;"><b>Administrator Permissions</b></td>
	                                </tr>
	                                <tr>
                                    <td class="style1">
                                        <div style="text-align: center;" >
                                            <telerik:RadButton ID="GrantListAdminButton" runat="server" CausesValidation="False" Height="24px" Width="24px" Skin="Metro" Text="&gt;&gt;" style="margin-bottom: 5px; padding-left: 2px;"></telerik:RadButton><br />
                                            <telerik:RadButton ID="RevokeListAdminButton" runat="server" CausesValidation="False" Height="24px" Width="24px" Skin="Metro" Text="&lt;&lt;" style="margin-bottom: 5px; padding-left: 2px;"></telerik:RadButton>
                                            </div>
                                        </td>
                                    <td>
                                        &nbsp;</td>
                                        <td>
                                        <telerik:RadAjaxPanel ID="RadAjaxPanel4" runat="server" Width="220px"> 
                                            <telerik:RadListBox ID="ListAdminAccessListBox" runat="server" Height="95px" Width="220px" Skin="Metro" SelectionMode="Multiple" CausesValidation="False"></telerik:RadListBox>
                                        </telerik:RadAjaxPanel> 
                                        </td>
	                                </tr>
                                </table>
                                </td>
                                <td style="width: 10px; vertical-align: top;"></td>
                                <td style="width: 260px; vertical-align: top;">
                                    <b>Reason for Access</b><asp:Image ID="Image5" runat="server" ImageUrl="~/images/spacer.gif" Width="0px" Height="16px" ImageAlign="TextTop" /><br />
                                    <asp:TextBox ID="AccessNotes" runat="server" Width="230px" Height="348px" TextMode="MultiLine" MaxLength="8000" Rows="10" AutoPostBack="True" CausesValidation="False"></asp:TextBox>
                                </td>
                            </tr>
                        </table>
                    </td>
                    </tr>
                   </table>
			        </div>               
		        </telerik:RadPageView>
		    <!-- End of AccessPermissionsPage -->                                    
                            	                           
		    </telerik:RadMultiPage>
            </td>
        </tr>
        <tr><td>
                <table style="width: 773px; margin-top: 8px;">
                   <tr><td><div style="text-align: left"><asp:Label ID="StatusLabel" runat="server" Text="Status: "></asp:Label></div></td>
                   <td>
                   <div style="text-align: right">
                        <div id="NormalProcessing" runat="server">
                            <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" OnClientClick="return clientSideValidation();">Save</asp:LinkButton>
                            <asp:LinkButton ID="CancelButton" runat="server" CssClass="stLink2" CausesValidation="False">Cancel</asp:LinkButton>
                        </div>                        
                   </div>
                   </td>
                   </tr>
                </table>
                </td>
        </tr>
</table>
    
        <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" Width="220px" Height="300px">
                  <asp:Image ID="loadingImage1" runat="server" ImageUrl="~/images/loading.gif" CssClass="loadingImage"/>
        
        </telerik:RadAjaxLoadingPanel>
        <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel2" runat="server" Width="220px" Height="300px">
                  <asp:Image ID="loadingImage2" runat="server" ImageUrl="~/images/loading.gif" CssClass="loadingImage"/>
        
        </telerik:RadAjaxLoadingPanel> 

       </div>
            </div>
      </telerik:RadAjaxPanel>
    </div>
        <asp:ValidationSummary ID="ValidationSummary1" runat="server" ShowMessageBox="True" ShowSummary="False" />
    </form>
</body>
</html>
