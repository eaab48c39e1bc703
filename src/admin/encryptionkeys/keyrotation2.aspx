<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="keyrotation2.aspx.vb" Inherits="admin_encryptionkeys_keyrotation2" enableSessionState="True" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link rel="shortcut icon" type="image/x-icon" href="~/images/favicon.ico" />
    <link rel="stylesheet" type="text/css" href="~/App_Themes/stylesheet-8000.css" />
    <link rel="stylesheet" type="text/css" href="~/App_Themes/Menu.Metro.css" />
<script type="text/javascript" src="/App_JScript/jquery-1.12.4.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8692.min.js"></script>
    <title>Passwordstate</title>
<asp:Literal ID="litHead" runat="server" />
<style type="text/css">
 .rdContent:hover
    {
        background-color: #f0f8ff;
        cursor: pointer;
    }

    .rdLeft, .rdRight, .rdBottom
    {
        display: none !important;
    }
    .RadDock
    {
        border: 1px solid #b7d2e6;
        border-top: 0px;
    }
    
    .rdTitleBar
    {
         display: block;
         padding-left: 10px; 
    }

    .style3
    {
        width: 111px;
        height: 10px;
    }
    .style4
    {
        width: 420px;
    }
    .style5
    {
        width: 5px;
    }
    .style7
    {
        text-align: left;
        width: 12px;
    }
    .style8
    {
        text-align: left;
        width: 10px;
    }
    .style9
    {
        width: 179px;
        height: 10px;
    }
    .style10
    {
        width: 179px;
        height: 10px;
        font-weight: bold;
    }
    .style12
    {
        text-align: left;
        width: 12px;
        height: 10px;
    }
    .style13
    {
        height: 10px;
    }
    .style14
    {
        width: 179px;
        height: 10px;
    }
    .style15
    {
        width: 100%;
    }
    .style16
    {
        width: 108%;
        vertical-align: top;
    }
    .style17
    {
        width: 355px;
    }

/* Hide the paging controls as we don't want them used */
.RadGrid_Metro .rgPagePrev {
    display: none !important;
}
.RadGrid_Metro .rgPageNext {
    display: none !important;
}
.RadGrid .rgPageLast, .RadGrid .rgPageFirst {
    display: none !important;
}  
.RadGrid .rgArrPart1 {
display: none !important;
}
</style>
     <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
    <script type="text/javascript">

        function StartUpgrade() {
            if (document.getElementById('BeginUpgradeButton').className != 'aspNetDisabled stLink2_Disabled') {
                document.getElementById('BeginUpgradeButton').className = 'aspNetDisabled stLink2_Disabled';
                document.getElementById('BeginUpgradeButton').innerHTML = "Please Wait...";
                document.getElementById('StatusLabel').innerText = 'Status: Please Wait...';
                window.location.href = document.getElementById('BeginUpgradeButton').href;
            }
        }

        function ProcessTable(tableName) {
            document.getElementById('StatusLabel').innerText = 'Status: Please Wait...';
            window.location.href = document.getElementById(tableName).href;
        }

        function FinishProcessing() {
            document.getElementById('BeginUpgradeButton').innerHTML = "Redirecting...";
            document.getElementById('StatusLabel').innerText = 'Status: Redirecting. Please Wait...';
            window.location.href = document.getElementById('FinishButton').href;
        }
    </script>
    </telerik:RadCodeBlock>
</head>
<body class="PageBackground">
<form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" asyncpostbacktimeout="3600" runat="server"></telerik:RadScriptManager>
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" EnableTheming="True" AsyncPostBackTimeout="3600">
        <ajaxSettings>

            <telerik:AjaxSetting AjaxControlID="BeginUpgradeButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="BeginUpgradeButton" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="UpgradeButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table1Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table2Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table3Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table4Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table5Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table6Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table7Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table8Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table9Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table10Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table11Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table12Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table13Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table14Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="Table15Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table16Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table17Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table18Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table19Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table20Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table21Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table22Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table23Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table24Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table25Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table26Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table27Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table28Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

             <telerik:AjaxSetting AjaxControlID="Table29Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table30Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table31Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table32Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table33Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table34Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table35Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table36Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table37Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

              <telerik:AjaxSetting AjaxControlID="Table38Button">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

        </ajaxSettings>
        <ClientEvents />
    </telerik:RadAjaxManager>


      <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">

                    <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-upgrade-16.png" ImageAlign="Baseline" />&nbsp;Encryption Key Rotation</div> 
                    <div class="line" style="width: 280px;"></div>
                    To begin the process of re-encrypting all relevant data, please click on the <strong>'Re-Encrypt Data'</strong> button at the bottom of the page.
                    <br /><br /><br />
                                            
                     <telerik:RadGrid ID="RadGrid1" width="823px"  Skin="Metro" EnableTheming="True" runat="server" AllowPaging="True" pageSize="15"
                         AllowSorting="false" AutoGenerateColumns="False" 
                         EnableLinqExpressions="False" ShowStatusBar="true" 
                         AllowFilteringByColumn="false" allowColumnResize="False" >
                        <MasterTableView ClientDataKeyNames="StatusID" DataKeyNames="StatusID" PagerStyle-Mode="NextPrev">
                            <Columns>
                                <telerik:GridTemplateColumn DataField="TableName" UniqueName="TableName" 
                                    SortExpression="TableName" HeaderText="Table Name" DataType="System.String" AutoPostBackOnFilter="True">
                                <ItemTemplate>
                                    <%# HttpUtility.HtmlEncode(Eval("TableName").ToString) %>
                                </ItemTemplate>
                                <ItemStyle  />
                            </telerik:GridTemplateColumn>
                                <telerik:GridTemplateColumn DataField="RecordCount" UniqueName="RecordCount" 
                                    SortExpression="RecordCount" HeaderText="Record Count" DataType="System.String" AutoPostBackOnFilter="True">
                                <ItemTemplate>
                                    <%# HttpUtility.HtmlEncode(Eval("RecordCount").ToString) %>
                                </ItemTemplate>
                                <ItemStyle  />
                            </telerik:GridTemplateColumn>
                                <telerik:GridTemplateColumn DataField="Status" UniqueName="Status" 
                                    SortExpression="Status" HeaderText="Status" DataType="System.Int16" 
                                    HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" 
                                    HeaderStyle-Width="100px" AllowFiltering="false" Reorderable="false">
                                <ItemTemplate>
                                    <asp:Image ID="StatusImage" runat="server" 
                                        ImageUrl='<%# ReturnStatusImage(Eval("Status")) %>' 
                                        Style="vertical-align: middle;" BorderWidth="0px" />
                            </ItemTemplate>
                                <ItemStyle  />
                            </telerik:GridTemplateColumn>
                            </Columns>
                        </MasterTableView>
                        <GroupingSettings CaseSensitive="false" />
                        <ClientSettings AllowColumnsReorder="true" ReorderColumnsOnClient="false" ColumnsReorderMethod = "Reorder" EnableRowHoverStyle="true">
                            <Selecting AllowRowSelect="false" />
                            <Resizing AllowResizeToFit="True" AllowColumnResize="True" AllowRowResize="False"
                                ResizeGridOnColumnResize="False" ClipCellContentOnResize="False" EnableRealTimeResize="False" />
                        </ClientSettings>
                         <FilterMenu Skin="Metro" EnableTheming="true">
                             <CollapseAnimation Duration="200" Type="OutQuint" />
                         </FilterMenu>
                    </telerik:RadGrid>

                    <table cellpadding="0" cellspacing="0" border="0" style="width: 823px; padding-top: 8px;">
                        <tr>
                            <td>
                                <asp:Label ID="StatusLabel" runat="server" Text="Status:&nbsp;" style="float: left;"></asp:Label>
                            </td>
                            <td align="right">
                                <asp:LinkButton ID="BeginUpgradeButton" runat="server" CssClass="stLink2" OnClientClick="StartUpgrade(); return false;">Re-Encrypt Data</asp:LinkButton>
                            </td>
                        </tr>
                    </table>
                    
                    <br /><br /><br />

                  </div>
            </div>
        </telerik:RadAjaxPanel>
        </div>
    <asp:LinkButton ID="UpgradeButton" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table1Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table2Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table3Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table4Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table5Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table6Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table7Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table8Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table9Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table10Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table11Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table12Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table13Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table14Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table15Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table16Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table17Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table18Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table19Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table20Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table21Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table22Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table23Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table24Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table25Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table26Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table27Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="FinishButton" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table28Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table29Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table30Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table31Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table32Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table33Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table34Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table35Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table36Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table37Button" runat="server" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="Table38Button" runat="server" style="display: none;"></asp:LinkButton>
</form>            
</body>
</html>
