<%@ Page Language="VB" AutoEventWireup="false" CodeFile="inlinestatus.aspx.vb" Inherits="passwords_handshake_inlinestatus" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link type="text/css" rel="stylesheet" href="~/App_Themes/stylesheet-8000.css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8397.min.js"></script>
    <title></title>    
    <asp:literal ID="litHead" runat="server"></asp:literal>
    <telerik:radcodeblock ID="RadCodeBlock2" runat="server">
    <script type="text/javascript">
        var rapidTimer;

        function HandshakeApproved() {
            setTimeout("window.parent.document.location.href='approved.aspx?handshakerequestid=<%=System.Uri.EscapeDataString(If(Request.QueryString("HandshakeRequestID"), String.Empty)) %>';", 2000); //We're only passing the HandshakeRequestID value so we can clear the Application variables
        }

        function HandshakeDeclined() {
            //setTimeout("window.parent.document.location.href='declined.aspx?handshakerequestid=<%=System.Uri.EscapeDataString(If(Request.QueryString("HandshakeRequestID"), String.Empty)) %>';", 2000); //We're only passing the HandshakeRequestID value so we can clear the Application variables
            window.parent.document.location.href='declined.aspx?handshakerequestid=<%=System.Uri.EscapeDataString(If(Request.QueryString("HandshakeRequestID"), String.Empty)) %>';
        }
    </script>
    </telerik:radcodeblock>
</head>
<body>
    <form id="form1" runat="server">
    <asp:Timer ID="Timer1" Interval="1000" runat="Server" OnTick="Timer1_Tick" Enabled="true"></asp:Timer>
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
    <telerik:radajaxmanager id="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="Timer1">
                <UpdatedControls>
                <telerik:AjaxUpdatedControl ControlID="MainPanel" />
                </UpdatedControls>
            </telerik:AjaxSetting>                
        </AjaxSettings>
    </telerik:radajaxmanager>
        <telerik:radajaxpanel id="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
            <div style="line-height: 20px;">
                    
                <fieldset style="width: 495px; height: 160px;">
                <legend>Handshake Approval Request Details</legend>
                <div style="padding: 10px;">
                    <telerik:radcodeblock id="RadCodeBlock1" runat="server">
                    <asp:Label runat="server" id="RequestingAccessToLabel" Text="Requsting Access To" style="font-weight: bold;"></asp:Label> : <asp:Label runat="server" id="RequestingAccessTo"></asp:Label><br />
                    <asp:Label runat="server" id="TitleLabel" Text="Password" style="font-weight: bold;"></asp:Label> : <asp:Label runat="server" id="Title"></asp:Label><br />
                    <asp:Label runat="server" id="PasswordListLabel" Text="Password List" style="font-weight: bold;"></asp:Label> : <asp:Label runat="server" id="PasswordList"></asp:Label><br />
                    <asp:Label runat="server" id="PermissionLabel" Text="Permission" style="font-weight: bold;"></asp:Label> : <asp:Label runat="server" id="Permission"></asp:Label><br />
                    <asp:Label runat="server" id="UserOrSecurityGroupLabel" Text="" style="font-weight: bold;"></asp:Label> : <asp:Label runat="server" id="UserOrSecurityGroup"></asp:Label><br />
                    <asp:Label runat="server" id="AccessExpiresAtLabel" Text="Access Expires At" style="font-weight: bold;"></asp:Label> : <asp:Label runat="server" id="AccessExpiresAt"></asp:Label><br />
                    </telerik:radcodeblock>
                </div>
                </fieldset>

                <div style="height: 20px;"></div>

                <fieldset style="width: 495px; height: 100px;">
                <legend>Approval Status</legend>
                <div style="padding: 10px; float: left;">
                    <div style="float: left;"><asp:Label runat="server" id="Approver1Name" Text="" style="float: left; font-weight: bold;"></asp:Label>&nbsp;:&nbsp;</div><asp:Label runat="server" id="Approver1Status" style="float: left;" Text=""></asp:Label><br />
                    <div style="float: left;"><asp:Label runat="server" id="Approver2Name" Text="" style="float: left; font-weight: bold;"></asp:Label>&nbsp;:&nbsp;</div><asp:Label runat="server" id="Approver2Status" style="float: left;" Text=""></asp:Label><br />
                    <div style="float: left;"><strong>Instructions</strong>&nbsp;:&nbsp;</div><asp:Label runat="server" id="InstructionsLabel" style="float: left;" Text=""></asp:Label><br />
                </div>
                </fieldset>
            </div>
        </telerik:radajaxpanel>
    <!-- Beginning Hidden Fields -->
        <asp:TextBox ID="Hidden_PasswordListID" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_PasswordList" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_PasswordID" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_Title" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_UserID" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_UserName" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_SecurityGroupID" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_SecurityGroupName" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_Permission" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_AccessExpiresAt" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_AccessExpiresOnPasswordChange" runat="server" visible="false"></asp:TextBox>        
        <asp:TextBox ID="Hidden_AccessNotes" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_OneTimeAccess" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_MobileAccess" runat="server" visible="false"></asp:TextBox>
        <asp:TextBox ID="Hidden_ResetPasswordAccessExpires" runat="server" visible="false"></asp:TextBox>
    <!-- End Hidden Fields -->
    </form>
</body>
</html>
