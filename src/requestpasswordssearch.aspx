<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="requestpasswordssearch.aspx.vb" Inherits="passwords_shared_requestpasswordssearch" EnableEventValidation="false" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>

<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <title></title>
    <asp:Literal ID="litHead" runat="server"></asp:Literal>
    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
        <script src="/searching/clientside.js" type="text/javascript"></script>
    </telerik:RadCodeBlock>
    <style type="text/css">
        html 
        {
            overflow: auto;  
        }
        .searchButtons
        {
            float:left; 
            width:65px; 
            font-family: Arial; 
            font-size: 13px; 
            background-color: #CCCDB8; 
            margin-top: 5px;
            height: 18px;
            text-align: center;
            border: 1px solid #D6D4D4;
            text-decoration: none;
        }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />

        <telerik:RadAjaxPanel ID="MainPanel" runat="server">

            <div style="margin-top:5px;">
                <asp:Image ID="Image2" runat="server" ImageUrl="~/images/search.png" />
            </div>

            <div style="margin-top:5px;width:1150px;">
                <div style="float:left;width:510px;">
                    <div style="float:left;width: 160px;margin-top: 2px;">
                        <b>Tree Path:</b>
                    </div>
                    <div style="float:left;width: 150px;">
                        <telerik:RadTextBox ID="TreePathSearch" runat="server" Width="140px" />                        
                    </div>    
                    <div style="float:left;width: 120px;">
                        <b>Password List:</b>
                    </div>
                    <div style="float:left;width: 50px;">
                        <telerik:RadTextBox ID="PasswordListSearch" runat="server" Width="135px" />                        
                    </div>                    
                </div>
                <div style="float:left;width:483px;">
                    <div style="float:left;width: 147px;">
                        <b>Title / Username / Description:</b>
                    </div>
                    <div style="float:left;width: 165px;">
                        <telerik:RadTextBox ID="PasswordSearch" runat="server" Width="155px" OnKeyDown="CaptureEnterKey(event)" />                        
                    </div>    
                </div>
                <div style="float:left;width:150px;">    
                
                    <div style="width:61px;float:left;">
                        <asp:LinkButton ID="SearchButton" runat="server" OnClientClick="javascript: ShowSearchLoadingAnimation();" CssClass="searchButtons"><img style="vertical-align: middle;margin-right: 3px;" runat="server" src="~/images/search.png" alt="" />Search</asp:LinkButton>    
                    </div>
                    <div style="width:69px;float:right;">
                        <asp:LinkButton ID="ClearButton" runat="server" OnClientClick="javascript:HideClearButton();return ClearAllTextBoxes('all');" CssClass="searchButtons"><img style="vertical-align: middle;margin-right: 3px;" runat="server" src="~/images/clear.png" alt="" />Clear</asp:LinkButton>
                    </div>        
                    <div style="width:30px;position:relative;left:70px;top:5px;display:none;">
                        <asp:Image ID="SearchLoadingImage" runat="server" ImageUrl="~/images/loading-wait.gif" />
                    </div>    
                </div>        
            </div>
            <div style="clear:both;height:4px;"></div>

            <div style="text-align:left;">
                <telerik:RadGrid ID="RadGrid1" runat="server" CssClass="RadGrid" CellSpacing="0" Skin="Silk" GridLines="None" 
                    AllowFilteringByColumn="True" AllowPaging="True" AllowSorting="True" EnableLinqExpressions="false" AutoGenerateColumns="False">
                    <MasterTableView DataKeyNames="PasswordListID,PasswordID" ClientDataKeyNames="PasswordListID,PasswordID,Title,Description,PasswordList" Width="100%" AllowFilteringByColumn="True">
                        <CommandItemSettings ExportToPdfText="Export to PDF" />
                        <Columns>
                            <telerik:GridTemplateColumn UniqueName="TreePath" HeaderText="Tree Path" DataField="TreePath" SortExpression="TreePath">
                                <ItemTemplate><%# HttpUtility.HtmlEncode(ReturnTreePath(Eval("PasswordList"), Eval("TreePath")))%></ItemTemplate>
                            </telerik:GridTemplateColumn>
                            <telerik:GridBoundColumn UniqueName="Title" DataField="Title" HeaderText="Title" HtmlEncode="true" />
                            <telerik:GridBoundColumn UniqueName="UserName" DataField="UserName" HeaderText="UserName" HtmlEncode="true" />
                            <telerik:GridBoundColumn UniqueName="Description" DataField="Description" HeaderText="Description" HtmlEncode="true" />
                        </Columns>
                    </MasterTableView>
                    <ClientSettings>
                        <Scrolling AllowScroll="True" UseStaticHeaders="True"  />                
                        <ClientEvents OnPopUpShowing="popUpShowing" OnRowContextMenu="OnRowContextMenu" />
                    </ClientSettings>
                </telerik:RadGrid>
                <telerik:RadContextMenu ID="RadMenu1" runat="server" OnItemClick="RadMenu1_ItemClick">
                    <Items>
                        <telerik:RadMenuItem Text="Request Access to Password List" />
                        <telerik:RadMenuItem Text="Request Access to Password Record" />
                    </Items>
                </telerik:RadContextMenu>
            </div>    
            
            <span id="GridActions" runat="server">
                <telerik:RadComboBox ID="GridActionsComboBox" runat="server" SkinID="ddlType3" AutoPostBack="true" Width="230px" style="margin-top:2px;" Skin="Office2010Silver">
                        <Items>
                            <telerik:RadComboBoxItem Text="Grid Layout Actions..." Value="" Enabled="false" />
                            <telerik:RadComboBoxItem Text="Show All Rows" Value="0" />
                            <telerik:RadComboBoxItem Text="Show 15 Rows" Value="15" />
                            <telerik:RadComboBoxItem Text="Show 20 Rows" Value="20" />
                            <telerik:RadComboBoxItem Text="Show 30 Rows" Value="30" />
                            <telerik:RadComboBoxItem Text="Show 50 Rows" Value="50" />
                            <telerik:RadComboBoxItem Text="Show 100 Rows" Value="100" />
                            <telerik:RadComboBoxItem Text="Save Current Grid Layout" Value="Save" />
                        </Items>
                    </telerik:RadComboBox>
            </span>

        </telerik:RadAjaxPanel>
    </form>
</body>
</html>
