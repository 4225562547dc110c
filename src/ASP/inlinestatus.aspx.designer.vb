Option Strict On
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
Public Class passwords_handshake_inlinestatus_aspx
    Inherits Global.passwords_handshake_inlinestatus
    Implements System.Web.SessionState.IRequiresSessionState

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/passwords/handshake/inlinestatus.aspx"
        Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Shared Sub AddChild(ByVal parent As Control, ByVal child As Object)
        CType(parent, IParserAccessor).AddParsedSubObject(child)
    End Sub

    Private Function NewLabel(ByVal id As String, ByVal text As String, ByVal style As String) As Label
        Dim lbl As New Label()
        lbl.ApplyStyleSheetSkin(Me)
        lbl.ID = id
        If text IsNot Nothing Then
            lbl.Text = text
        End If
        If style IsNot Nothing Then
            CType(lbl, IAttributeAccessor).SetAttribute("style", style)
        End If
        Return lbl
    End Function

    Private Function NewHiddenTextBox(ByVal id As String) As TextBox
        Dim box As New TextBox()
        box.ApplyStyleSheetSkin(Me)
        box.ID = id
        box.Visible = False
        Return box
    End Function

    Private Function BuildHead1() As HtmlHead
        Dim head As New HtmlHead("head")
        Head1 = head
        head.ID = "Head1"

        Dim link As New HtmlLink()
        link.Href = "~/App_Themes/stylesheet-8000.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        AddChild(head, link)

        AddChild(head, New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8397.min.js""></script>" & vbCrLf & "    "))
        AddChild(head, New HtmlTitle())

        litHead = New Literal()
        litHead.ID = "litHead"
        AddChild(head, litHead)

        RadCodeBlock2 = New RadCodeBlock()
        RadCodeBlock2.ID = "RadCodeBlock2"
        RadCodeBlock2.SetRenderMethodDelegate(AddressOf RenderRadCodeBlock2)
        AddChild(head, RadCodeBlock2)

        Return head
    End Function

    Private Sub RenderRadCodeBlock2(ByVal writer As HtmlTextWriter, ByVal container As Control)
        Dim handshakeRequestId As String = System.Uri.EscapeDataString(If(Request.QueryString("HandshakeRequestID"), String.Empty))
        writer.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "        var rapidTimer;" & vbCrLf & vbCrLf & "        function HandshakeApproved() {" & vbCrLf & "            setTimeout(""window.parent.document.location.href='approved.aspx?handshakerequestid=")
        writer.Write(handshakeRequestId)
        writer.Write("';"", 2000); //We're only passing the HandshakeRequestID value so we can clear the Application variables" & vbCrLf & "        }" & vbCrLf & vbCrLf & "        function HandshakeDeclined() {" & vbCrLf & "            //setTimeout(""window.parent.document.location.href='declined.aspx?handshakerequestid=")
        writer.Write(handshakeRequestId)
        writer.Write("';"", 2000); //We're only passing the HandshakeRequestID value so we can clear the Application variables" & vbCrLf & "            window.parent.document.location.href='declined.aspx?handshakerequestid=")
        writer.Write(handshakeRequestId)
        writer.Write("';" & vbCrLf & "        }" & vbCrLf & "    </script>" & vbCrLf & "    ")
    End Sub

    Private Function BuildTimer1() As System.Web.UI.Timer
        Dim tickTimer As New System.Web.UI.Timer()
        Timer1 = tickTimer
        tickTimer.ID = "Timer1"
        tickTimer.Interval = 1000
        tickTimer.Enabled = True
        AddHandler tickTimer.Tick, AddressOf Timer1_Tick
        Return tickTimer
    End Function

    Private Function BuildRadScriptManager1() As RadScriptManager
        Dim scriptManager As New RadScriptManager()
        RadScriptManager1 = scriptManager
        scriptManager.ID = "RadScriptManager1"
        scriptManager.AsyncPostBackTimeout = 3600
        Return scriptManager
    End Function

    Private Function BuildRadAjaxManager1() As RadAjaxManager
        Dim ajaxManager As New RadAjaxManager()
        RadAjaxManager1 = ajaxManager
        ajaxManager.ApplyStyleSheetSkin(Me)
        ajaxManager.ID = "RadAjaxManager1"
        CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")

        Dim updatedControl As New AjaxUpdatedControl()
        updatedControl.ControlID = "MainPanel"
        Dim setting As New AjaxSetting()
        setting.AjaxControlID = "Timer1"
        setting.UpdatedControls.Add(updatedControl)
        ajaxManager.AjaxSettings.Add(setting)

        Return ajaxManager
    End Function

    Private Function BuildRadCodeBlock1() As RadCodeBlock
        Dim detailsBlock As New RadCodeBlock()
        RadCodeBlock1 = detailsBlock
        detailsBlock.ID = "RadCodeBlock1"

        Dim lineBreak As String = "<br />" & vbCrLf & "                    "

        AddChild(detailsBlock, New LiteralControl(vbCrLf & "                    "))

        RequestingAccessToLabel = NewLabel("RequestingAccessToLabel", "Requsting Access To", "font-weight: bold;")
        AddChild(detailsBlock, RequestingAccessToLabel)
        AddChild(detailsBlock, New LiteralControl(" : "))
        RequestingAccessTo = NewLabel("RequestingAccessTo", Nothing, Nothing)
        AddChild(detailsBlock, RequestingAccessTo)
        AddChild(detailsBlock, New LiteralControl(lineBreak))

        TitleLabel = NewLabel("TitleLabel", "Password", "font-weight: bold;")
        AddChild(detailsBlock, TitleLabel)
        AddChild(detailsBlock, New LiteralControl(" : "))
        Title = NewLabel("Title", Nothing, Nothing)
        AddChild(detailsBlock, Title)
        AddChild(detailsBlock, New LiteralControl(lineBreak))

        PasswordListLabel = NewLabel("PasswordListLabel", "Password List", "font-weight: bold;")
        AddChild(detailsBlock, PasswordListLabel)
        AddChild(detailsBlock, New LiteralControl(" : "))
        PasswordList = NewLabel("PasswordList", Nothing, Nothing)
        AddChild(detailsBlock, PasswordList)
        AddChild(detailsBlock, New LiteralControl(lineBreak))

        PermissionLabel = NewLabel("PermissionLabel", "Permission", "font-weight: bold;")
        AddChild(detailsBlock, PermissionLabel)
        AddChild(detailsBlock, New LiteralControl(" : "))
        Permission = NewLabel("Permission", Nothing, Nothing)
        AddChild(detailsBlock, Permission)
        AddChild(detailsBlock, New LiteralControl(lineBreak))

        UserOrSecurityGroupLabel = NewLabel("UserOrSecurityGroupLabel", "", "font-weight: bold;")
        AddChild(detailsBlock, UserOrSecurityGroupLabel)
        AddChild(detailsBlock, New LiteralControl(" : "))
        UserOrSecurityGroup = NewLabel("UserOrSecurityGroup", Nothing, Nothing)
        AddChild(detailsBlock, UserOrSecurityGroup)
        AddChild(detailsBlock, New LiteralControl(lineBreak))

        AccessExpiresAtLabel = NewLabel("AccessExpiresAtLabel", "Access Expires At", "font-weight: bold;")
        AddChild(detailsBlock, AccessExpiresAtLabel)
        AddChild(detailsBlock, New LiteralControl(" : "))
        AccessExpiresAt = NewLabel("AccessExpiresAt", Nothing, Nothing)
        AddChild(detailsBlock, AccessExpiresAt)
        AddChild(detailsBlock, New LiteralControl(lineBreak))

        Return detailsBlock
    End Function

    Private Function BuildMainPanel() As RadAjaxPanel
        Dim panel As New RadAjaxPanel()
        MainPanel = panel
        panel.ApplyStyleSheetSkin(Me)
        panel.ID = "MainPanel"
        panel.Width = New Unit(100.0R, UnitType.Percentage)
        panel.Height = New Unit(100.0R, UnitType.Percentage)
        panel.CssClass = "mainPanel"

        AddChild(panel, New LiteralControl(vbCrLf & "            <div style=""line-height: 20px;"">" & vbCrLf & "                    " & vbCrLf & "                <fieldset style=""width: 495px; height: 160px;"">" & vbCrLf & "                <legend>Handshake Approval Request Details</legend>" & vbCrLf & "                <div style=""padding: 10px;"">" & vbCrLf & "                    "))
        AddChild(panel, BuildRadCodeBlock1())
        AddChild(panel, New LiteralControl(vbCrLf & "                </div>" & vbCrLf & "                </fieldset>" & vbCrLf & vbCrLf & "                <div style=""height: 20px;""></div>" & vbCrLf & vbCrLf & "                <fieldset style=""width: 495px; height: 100px;"">" & vbCrLf & "                <legend>Approval Status</legend>" & vbCrLf & "                <div style=""padding: 10px; float: left;"">" & vbCrLf & "                    <div style=""float: left;"">"))

        Approver1Name = NewLabel("Approver1Name", "", "float: left; font-weight: bold;")
        AddChild(panel, Approver1Name)
        AddChild(panel, New LiteralControl("&nbsp;:&nbsp;</div>"))
        Approver1Status = NewLabel("Approver1Status", "", "float: left;")
        AddChild(panel, Approver1Status)
        AddChild(panel, New LiteralControl("<br />" & vbCrLf & "                    <div style=""float: left;"">"))

        Approver2Name = NewLabel("Approver2Name", "", "float: left; font-weight: bold;")
        AddChild(panel, Approver2Name)
        AddChild(panel, New LiteralControl("&nbsp;:&nbsp;</div>"))
        Approver2Status = NewLabel("Approver2Status", "", "float: left;")
        AddChild(panel, Approver2Status)
        AddChild(panel, New LiteralControl("<br />" & vbCrLf & "                    <div style=""float: left;""><strong>Instructions</strong>&nbsp;:&nbsp;</div>"))

        InstructionsLabel = NewLabel("InstructionsLabel", "", "float: left;")
        AddChild(panel, InstructionsLabel)
        AddChild(panel, New LiteralControl("<br />" & vbCrLf & "                </div>" & vbCrLf & "                </fieldset>" & vbCrLf & "            </div>" & vbCrLf & "        "))

        Return panel
    End Function

    Private Function BuildForm1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"

        Dim fieldBreak As String = vbCrLf & "        "

        AddChild(form, New LiteralControl(vbCrLf & "    "))
        AddChild(form, BuildTimer1())
        AddChild(form, New LiteralControl(vbCrLf & "    "))
        AddChild(form, BuildRadScriptManager1())
        AddChild(form, New LiteralControl(vbCrLf & "    "))
        AddChild(form, BuildRadAjaxManager1())
        AddChild(form, New LiteralControl(vbCrLf & "        "))
        AddChild(form, BuildMainPanel())
        AddChild(form, New LiteralControl(vbCrLf & "    <!-- Beginning Hidden Fields -->" & vbCrLf & "        "))

        Hidden_PasswordListID = NewHiddenTextBox("Hidden_PasswordListID")
        AddChild(form, Hidden_PasswordListID)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_PasswordList = NewHiddenTextBox("Hidden_PasswordList")
        AddChild(form, Hidden_PasswordList)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_PasswordID = NewHiddenTextBox("Hidden_PasswordID")
        AddChild(form, Hidden_PasswordID)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_Title = NewHiddenTextBox("Hidden_Title")
        AddChild(form, Hidden_Title)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_UserID = NewHiddenTextBox("Hidden_UserID")
        AddChild(form, Hidden_UserID)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_UserName = NewHiddenTextBox("Hidden_UserName")
        AddChild(form, Hidden_UserName)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_SecurityGroupID = NewHiddenTextBox("Hidden_SecurityGroupID")
        AddChild(form, Hidden_SecurityGroupID)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_SecurityGroupName = NewHiddenTextBox("Hidden_SecurityGroupName")
        AddChild(form, Hidden_SecurityGroupName)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_Permission = NewHiddenTextBox("Hidden_Permission")
        AddChild(form, Hidden_Permission)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_AccessExpiresAt = NewHiddenTextBox("Hidden_AccessExpiresAt")
        AddChild(form, Hidden_AccessExpiresAt)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_AccessExpiresOnPasswordChange = NewHiddenTextBox("Hidden_AccessExpiresOnPasswordChange")
        AddChild(form, Hidden_AccessExpiresOnPasswordChange)
        AddChild(form, New LiteralControl("        " & fieldBreak))
        Hidden_AccessNotes = NewHiddenTextBox("Hidden_AccessNotes")
        AddChild(form, Hidden_AccessNotes)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_OneTimeAccess = NewHiddenTextBox("Hidden_OneTimeAccess")
        AddChild(form, Hidden_OneTimeAccess)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_MobileAccess = NewHiddenTextBox("Hidden_MobileAccess")
        AddChild(form, Hidden_MobileAccess)
        AddChild(form, New LiteralControl(fieldBreak))
        Hidden_ResetPasswordAccessExpires = NewHiddenTextBox("Hidden_ResetPasswordAccessExpires")
        AddChild(form, Hidden_ResetPasswordAccessExpires)
        AddChild(form, New LiteralControl(vbCrLf & "    <!-- End Hidden Fields -->" & vbCrLf & "    "))

        Return form
    End Function

    Private Sub BuildControlTree()
        Me.ViewStateEncryptionMode = System.Web.UI.ViewStateEncryptionMode.Always
        InitializeCulture()
        AddChild(Me, New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf))
        AddChild(Me, New LiteralControl(vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        AddChild(Me, BuildHead1())
        AddChild(Me, New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        AddChild(Me, BuildForm1())
        AddChild(Me, New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>"))
    End Sub

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree()
        Request.ValidateInput()
    End Sub

    Public Overrides Function GetTypeHashCode() As Integer
        Return -998487006
    End Function

    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
