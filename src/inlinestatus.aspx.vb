Imports System.Web
Imports System.Web.UI
Imports Passwordstate

''' <summary>
''' Status page shown to each of the two approvers of one handshake request. The two approvers'
''' pages coordinate only through Application state, which all sessions share. Its keys are the
''' HandshakeRequestID query value followed by a suffix such as "HR_Approver1Online", so requests
''' with different IDs never read each other's flags. Page_Load marks the caller as online, and
''' Timer1_Tick then polls the flags to update the display and carry out the final approve or
''' decline.
''' </summary>
Public Class passwords_handshake_inlinestatus
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock2 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    ''' <summary>
    ''' Drives the polling: each tick posts back and runs Timer1_Tick. It is switched off once the
    ''' request is fully approved or declined, so that page does not repeat the final action.
    ''' </summary>
    Protected WithEvents Timer1 As Global.System.Web.UI.Timer
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents RequestingAccessToLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RequestingAccessTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TitleLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Title As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PasswordListLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PasswordList As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PermissionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Permission As Global.System.Web.UI.WebControls.Label
    Protected WithEvents UserOrSecurityGroupLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents UserOrSecurityGroup As Global.System.Web.UI.WebControls.Label
    Protected WithEvents AccessExpiresAtLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents AccessExpiresAt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Approver1Name As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Approver1Status As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Approver2Name As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Approver2Status As Global.System.Web.UI.WebControls.Label
    Protected WithEvents InstructionsLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    ''' <summary>
    ''' The Hidden_ text boxes hold the raw, unencoded column values of the request row, while the
    ''' visible labels hold HTML-encoded copies. Timer1_Tick passes these raw values to the
    ''' Handshake approve and decline calls.
    ''' </summary>
    Protected WithEvents Hidden_PasswordListID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_PasswordList As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_PasswordID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_Title As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_UserID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_UserName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_SecurityGroupID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_SecurityGroupName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_Permission As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_AccessExpiresAt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_AccessExpiresOnPasswordChange As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_AccessNotes As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_OneTimeAccess As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_MobileAccess As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Hidden_ResetPasswordAccessExpires As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup runs only on the first request. Later updates come from timer postbacks, which
        ' skip this block.
        If Page.IsPostBack = False Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = Environment.NewLine + Common.ReturnCSSStyling()

            ' Filled before the approver logic so the request details and hidden fields are in
            ' place on the first render.
            QueryHandshakeRequest()

            ' Approver names come from Application state, not from the request row. If those
            ' entries are absent, the labels render empty.
            Approver1Name.Text = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Name")
            Approver2Name.Text = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Name")

            ' The stored approver user ID is compared with the request ID followed by the
            ' session's user ID, so the Application entry must hold that joined form. For example,
            ' request "12" and user "7" give "127". Setting the flag here is what lets the other
            ' approver's page show this approver as online on its next tick.
            If Request.QueryString("HandshakeRequestID") & Session("UserID") = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1UserID") Then
                Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Online") = True
            End If

            If Request.QueryString("HandshakeRequestID") & Session("UserID") = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2UserID") Then
                Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Online") = True
            End If

            ' Same status rendering as the first blocks of Timer1_Tick, repeated so the first
            ' render is correct before any tick.
            If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Online") = True Then
                Approver1Status.Text = "Online, pending approval"
                Approver1Status.ForeColor = Drawing.Color.Blue
            Else
                Approver1Status.Text = "Offline, pending session starting"
                Approver1Status.ForeColor = Drawing.Color.Red
            End If

            If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Online") = True Then
                Approver2Status.Text = "Online, pending approval"
                Approver2Status.ForeColor = Drawing.Color.Blue
            Else
                Approver2Status.Text = "Offline, pending session starting"
                Approver2Status.ForeColor = Drawing.Color.Red
            End If

            ' Both online flags must be True before the start button is enabled. The instruction
            ' text tells only approver 1 to start the timer.
            If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Online") = True And Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Online") = True Then
                InstructionsLabel.Text = "Approver 1, please start the Timer"
                InstructionsLabel.ForeColor = Drawing.Color.Blue
                RadAjaxManager1.ResponseScripts.Add("enableStartTimerButton();")
            Else
                InstructionsLabel.Text = "Please wait for both Approvers to be online."
                InstructionsLabel.ForeColor = Drawing.Color.Red
            End If

        End If
    End Sub

    ''' <summary>
    ''' Loads the request row for the query-string ID and fills both the visible labels and the
    ''' hidden fields from it. If more than one row came back, each row would overwrite the previous
    ''' one, so the last row wins.
    ''' </summary>
    Protected Sub QueryHandshakeRequest()
        Dim dt As New DataTable
        Dim permissionText As String = ""
        Dim accessExpiresAtText As String

        Try
            ' Handshake.QueryHandshakeRequest takes an array of IDs, so the single ID is wrapped
            ' in a one-element array.
            Dim HandshakeRequestIDs(0) As String
            HandshakeRequestIDs(0) = Request.QueryString("HandshakeRequestID")

            dt = Handshake.QueryHandshakeRequest(HandshakeRequestIDs)

            For Each dr As DataRow In dt.Rows

                ' An empty PasswordID means the request covers the entire password list, so Title
                ' is shown as "NA".
                If dr("PasswordID").ToString <> "" Then

                    RequestingAccessTo.Text = "Individual Password"
                    Title.Text = HttpUtility.HtmlEncode(dr("Title"))
                    PasswordList.Text = HttpUtility.HtmlEncode(dr("PasswordList"))

                Else

                    RequestingAccessTo.Text = "Entire Password List"
                    Title.Text = "NA"
                    PasswordList.Text = HttpUtility.HtmlEncode(dr("PasswordList"))

                End If

                ' Codes other than V, M or A leave permissionText unchanged: "" for the first row,
                ' or the previous row's text after that.
                Select Case dr("Permission")
                    Case "V"
                        permissionText = "View Access"
                    Case "M"
                        permissionText = "Modify Access"
                    Case "A"
                        permissionText = "List Administrator Access"
                End Select

                Permission.Text = permissionText

                ' A non-empty SecurityGroupID selects the group display. Otherwise the user is
                ' shown as name plus ID, e.g. name "admin" and ID 42 give "admin (42)".
                If dr("SecurityGroupID").ToString <> "" Then
                    UserOrSecurityGroupLabel.Text = "Security Group"
                    UserOrSecurityGroup.Text = HttpUtility.HtmlEncode(dr("SecurityGroupName"))
                Else
                    UserOrSecurityGroupLabel.Text = "User"
                    UserOrSecurityGroup.Text = HttpUtility.HtmlEncode(dr("UserName") & " (" & dr("UserID") & ")")
                End If

                ' Reset for each row so text from an earlier row does not carry over.
                accessExpiresAtText = ""
                ' Four outcomes. A date with the flag set gives "<date> and/or On Next Password
                ' Change."; a date alone gives the date; the flag alone gives "On Next Password
                ' Change."; neither gives "No Expiry Set". The flag column's text is compared
                ' against the Boolean True.
                If dr("AccessExpiresAt").ToString <> "" Then
                    accessExpiresAtText = dr("AccessExpiresAt").ToString
                    If dr("AccessExpiresOnPasswordChange").ToString = True Then
                        accessExpiresAtText &= " and/or On Next Password Change."
                    End If
                Else
                    If dr("AccessExpiresOnPasswordChange").ToString = True Then
                        accessExpiresAtText = "On Next Password Change."
                    Else
                        accessExpiresAtText = "No Expiry Set"
                    End If
                End If
                AccessExpiresAt.Text = accessExpiresAtText

                ' Timer1_Tick re-reads these raw values right after calling this method again. It
                ' passes them unchanged to ApproveHandshakeRequest or DeclineHandshakeRequest.
                Hidden_PasswordListID.Text = dr("PasswordListID").ToString
                Hidden_PasswordList.Text = dr("PasswordList").ToString
                Hidden_PasswordID.Text = dr("PasswordID").ToString
                Hidden_Title.Text = dr("Title").ToString
                Hidden_UserID.Text = dr("UserID").ToString
                Hidden_UserName.Text = dr("UserName").ToString
                Hidden_SecurityGroupID.Text = dr("SecurityGroupID").ToString
                Hidden_SecurityGroupName.Text = dr("SecurityGroupName").ToString
                Hidden_Permission.Text = dr("Permission").ToString
                Hidden_AccessExpiresAt.Text = dr("AccessExpiresAt").ToString
                Hidden_AccessExpiresOnPasswordChange.Text = dr("AccessExpiresOnPasswordChange").ToString
                Hidden_AccessNotes.Text = dr("AccessNotes").ToString
                Hidden_OneTimeAccess.Text = dr("OneTimeAccess").ToString
                Hidden_MobileAccess.Text = dr("MobileAccess").ToString
                Hidden_ResetPasswordAccessExpires.Text = dr("ResetPasswordAccessExpires").ToString

            Next
        Catch ex As Exception
            ' On failure, the message and stack trace go to the session and the debug log. Labels
            ' and hidden fields keep whatever was set before the exception, and the page itself
            ' shows no error.
            HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
            HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
            Common.AddDebugInfoData("General Error", "Error Code = " + ex.Message.ToString() + ", StackTrace = " + ex.StackTrace.ToString(), "Error")
        Finally
            ' dt starts as a new table, so there is an object to dispose even when the query
            ' throws before assigning it.
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each timer postback. Later blocks overwrite the text set by earlier ones, in this
    ''' order: online status and instructions, then countdown state, then each approver's approved
    ''' or declined label, then the final outcome. Reordering the blocks changes which text the user
    ''' finally sees.
    ''' </summary>
    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Online") = True Then
            Approver1Status.Text = "Online, pending approval"
            Approver1Status.ForeColor = Drawing.Color.Blue
        Else
            Approver1Status.Text = "Offline, pending session starting"
            Approver1Status.ForeColor = Drawing.Color.Red
        End If

        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Online") = True Then
            Approver2Status.Text = "Online, pending approval"
            Approver2Status.ForeColor = Drawing.Color.Blue
        Else
            Approver2Status.Text = "Offline, pending session starting"
            Approver2Status.ForeColor = Drawing.Color.Red
        End If

        ' Re-evaluated on every tick, so the start button is re-enabled each time while both
        ' approvers are online and the countdown has not begun.
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Online") = True And Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Online") = True Then
            InstructionsLabel.Text = "Approver 1, please start the Timer"
            InstructionsLabel.ForeColor = Drawing.Color.Blue
            RadAjaxManager1.ResponseScripts.Add("enableStartTimerButton();")
        Else
            InstructionsLabel.Text = "Please wait for both Approvers to be online."
            InstructionsLabel.ForeColor = Drawing.Color.Red
        End If

        ' Once HR_TimerStarted holds the string "True", the instructions switch to the countdown
        ' and the client StartTimer script is requested on every tick.
        If Application(Request.QueryString("HandshakeRequestID") & "HR_TimerStarted") = "True" Then

            InstructionsLabel.Text = "Countdown started... Please approve or decline."
            InstructionsLabel.ForeColor = Drawing.Color.Green
            RadAjaxManager1.ResponseScripts.Add("StartTimer();")

            ' Approve and decline buttons are enabled only for the approver whose session matches
            ' and whose own entry is still "Pending". An approver who has already answered does
            ' not get the buttons back.
            If Request.QueryString("HandshakeRequestID") & Session("UserID") = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1UserID") AndAlso Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Approved") = "Pending" Then
                RadAjaxManager1.ResponseScripts.Add("enableApproveDeclineButtons();")
            End If

            If Request.QueryString("HandshakeRequestID") & Session("UserID") = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2UserID") AndAlso Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Approved") = "Pending" Then
                RadAjaxManager1.ResponseScripts.Add("enableApproveDeclineButtons();")
            End If
        End If

        ' Approval entries are compared as the strings "True", "False" and "Pending". Any answer
        ' replaces the online status written earlier in this tick.
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Approved") = "True" Then
            Approver1Status.Text = "Approved"
            Approver1Status.ForeColor = Drawing.Color.Green
        End If
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Approved") = "False" Then
            Approver1Status.Text = "Declined"
            Approver1Status.ForeColor = Drawing.Color.Red
        End If

        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Approved") = "True" Then
            Approver2Status.Text = "Approved"
            Approver2Status.ForeColor = Drawing.Color.Green
        End If
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Approved") = "False" Then
            Approver2Status.Text = "Declined"
            Approver2Status.ForeColor = Drawing.Color.Red
        End If


        ' Only approver 1's page performs the approval. The request is therefore acted on from one
        ' session, while approver 2's page only shows the result.
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Approved") = "True" And Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Approved") = "True" Then
            InstructionsLabel.Text = "Both Approvers have approved the request."
            InstructionsLabel.ForeColor = Drawing.Color.Green
            Timer1.Enabled = False

            ' The user who stops the Timer, if also the username from Approver1UserID, is the one that forces the password open
            If Request.QueryString("HandshakeRequestID") & Session("UserID") = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1UserID") Then
                ' Reloads the row first so the hidden fields hold fresh raw values before they are
                ' passed on.
                QueryHandshakeRequest()
                Handshake.ApproveHandshakeRequest(Request.QueryString("HandshakeRequestID"), Hidden_PasswordListID.Text, Hidden_PasswordID.Text, Hidden_PasswordList.Text, Hidden_Title.Text, Hidden_UserID.Text, Hidden_UserName.Text, Hidden_SecurityGroupID.Text, Hidden_SecurityGroupName.Text, Hidden_Permission.Text, Hidden_AccessExpiresAt.Text, Hidden_AccessExpiresOnPasswordChange.Text, Hidden_AccessNotes.Text, Hidden_OneTimeAccess.Text, Hidden_MobileAccess.Text, Hidden_ResetPasswordAccessExpires.Text)
            End If

            RadAjaxManager1.ResponseScripts.Add("HandshakeApproved();")
        End If

        ' One decline from either approver is enough. As with approval, only approver 1's page
        ' calls DeclineHandshakeRequest.
        If Application(Request.QueryString("HandshakeRequestID") & "HR_Approver2Approved") = "False" Or Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1Approved") = "False" Then
            InstructionsLabel.Text = "Request has been declined by one Approver."
            InstructionsLabel.ForeColor = Drawing.Color.Red
            Timer1.Enabled = False

            If Request.QueryString("HandshakeRequestID") & Session("UserID") = Application(Request.QueryString("HandshakeRequestID") & "HR_Approver1UserID") Then
                QueryHandshakeRequest()
                Handshake.DeclineHandshakeRequest(Request.QueryString("HandshakeRequestID"), Hidden_PasswordListID.Text, Hidden_PasswordList.Text, Hidden_Title.Text, Hidden_UserID.Text, Hidden_UserName.Text, Hidden_SecurityGroupID.Text, Hidden_SecurityGroupName.Text)
            End If

            ' The decline script is registered through ScriptManager as a startup script, unlike
            ' the approval script, which goes through RadAjaxManager1.ResponseScripts.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", "HandshakeDeclined();", True)
        End If
    End Sub

End Class
