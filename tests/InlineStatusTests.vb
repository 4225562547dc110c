Imports System.Text.RegularExpressions
Imports System.Web
Imports Xunit

''' <summary>
''' One PageHost, and so one application domain and one database, serves every test of the class.
''' That is why each test uses its own request id, since rows and application keys would otherwise
''' collide.
''' </summary>
Public Class PageFixture
    Public ReadOnly Property Host As PageHost = PageHost.Create()
End Class

' Each test plays the larger program: a request row, the handshake page's application values (alice is
' approver 1, bob approver 2) and the signed-in user, then requests the page as the web server does.
Public Class InlineStatusTests
    Implements IClassFixture(Of PageFixture)

    Private ReadOnly host As PageHost

    Public Sub New(ByVal fixture As PageFixture)
        host = fixture.Host
    End Sub

    ''' <summary>
    ''' Inserts a request whose id doubles as PasswordListID, named 'List &lt;id&gt;', and appends
    ''' columns and values verbatim, each starting with a comma. Application keys carry the prefix
    ''' &lt;id&gt;HR_, so id 12 with TimerStarted=True sets 12HR_TimerStarted to the string "True".
    ''' Returns the query string for the page.
    ''' </summary>
    Private Function NewRequest(ByVal id As Integer, ByVal permission As String, ByVal columns As String, ByVal values As String, ByVal ParamArray settings() As String) As String
        host.Query("INSERT INTO HandshakeRequests (HandshakeRequestID, PasswordListID, PasswordList, Permission" & columns & ") VALUES (" & id & ", " & id & ", 'List " & id & "', '" & permission & "'" & values & ")")
        host.SetApplication(id & "HR_Approver1Name", "Alice")
        host.SetApplication(id & "HR_Approver2Name", "Bob")
        host.SetApplication(id & "HR_Approver1UserID", id & "alice")
        host.SetApplication(id & "HR_Approver2UserID", id & "bob")
        For Each setting As String In settings
            ' Settings are stored as strings, and any text after a second = is dropped.
            host.SetApplication(id & "HR_" & setting.Split("="c)(0), setting.Split("="c)(1))
        Next
        Return "HandshakeRequestID=" & id
    End Function

    Private Function UserRequest(ByVal id As Integer, ByVal ParamArray settings() As String) As String
        ' Builds a Modify request for user jsmith on a whole list, with no group and no expiry.
        Return NewRequest(id, "M", ", UserID, UserName", ", 'jsmith', 'John Smith'", settings)
    End Function

    Private Function Tick(ByVal query As String, ByVal userId As String, ByVal page As String) As String
        ' Replays the ASP.NET AJAX tick of Timer1: RadScriptManager1 names the panel and trigger
        ' (%7C is |), and the view state and event validation of the earlier page are sent back.
        ' So page must come from a request with the same query and user.
        Return host.Request(query, userId, "RadScriptManager1=MainPanel_Content%7CTimer1&__ASYNCPOST=true&__EVENTTARGET=Timer1&__EVENTARGUMENT=&__VIEWSTATE=" & HttpUtility.UrlEncode(Field(page, "__VIEWSTATE")) & "&__EVENTVALIDATION=" & HttpUtility.UrlEncode(Field(page, "__EVENTVALIDATION")))
    End Function

    Private Shared Function Field(ByVal page As String, ByVal name As String) As String
        ' Reads the value of the hidden input with that id; no match gives "", because Groups(1)
        ' of a failed match is empty.
        Return Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function Label(ByVal page As String, ByVal id As String) As String
        ' Reads the text of the span with that id, in a full page and in an async delta alike; no
        ' match gives "".
        Return Regex.Match(page, "<span id=""" & id & """[^>]*>([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub FirstLoadShowsTheRequestDetails()
        Dim query As String = NewRequest(1, "M", ", PasswordID, Title, UserID, UserName, AccessExpiresAt, AccessExpiresOnPasswordChange", ", 42, 'Bank Portal', 'jsmith', 'John Smith', '2027-01-31 17:00', 1")
        Dim page As String = host.Request(query, "alice")
        ' The style element shows that the copied Web.config sets CSSStyling, since
        ' ReturnCSSStyling writes nothing otherwise.
        Assert.Contains("<style type=""text/css"">", page)
        Assert.Equal("Individual Password", Label(page, "RequestingAccessTo"))
        Assert.Equal("Bank Portal", Label(page, "Title"))
        Assert.Equal("List 1", Label(page, "PasswordList"))
        Assert.Equal("Modify Access", Label(page, "Permission"))
        Assert.Equal("User", Label(page, "UserOrSecurityGroupLabel"))
        Assert.Equal("John Smith (jsmith)", Label(page, "UserOrSecurityGroup"))
        ' A date together with the password-change flag joins both conditions with and/or.
        Assert.Equal("2027-01-31 17:00 and/or On Next Password Change.", Label(page, "AccessExpiresAt"))
        Assert.Equal("Alice", Label(page, "Approver1Name"))
        Assert.Equal("Online, pending approval", Label(page, "Approver1Status"))
        ' Only alice has requested the page, so approver 2 is still offline.
        Assert.Equal("Offline, pending session starting", Label(page, "Approver2Status"))
        Assert.Equal("Please wait for both Approvers to be online.", Label(page, "InstructionsLabel"))
    End Sub

    <Fact>
    Public Sub TickShowsWhatTheApplicationValuesSay()
        Dim query As String = UserRequest(2)
        Dim page As String = host.Request(query, "alice")
        Assert.Contains("['Timer1']", page)
        ' Set to Boolean True here, where NewRequest would store the string "True".
        host.SetApplication("2HR_Approver2Online", True)
        page = Tick(query, "alice", page)
        ' The delta names MainPanel_Content, the id RadAjaxPanel gives its inner UpdatePanel, so
        ' that panel is re-rendered.
        Assert.Contains("|updatePanel|MainPanel_Content|", page)
        Assert.Equal("Online, pending approval", Label(page, "Approver2Status"))
        Assert.Equal("Approver 1, please start the Timer", Label(page, "InstructionsLabel"))
        ' Response scripts reach the delta because RadAjaxManager registers each one as a startup
        ' script during PreRender.
        Assert.Contains("enableStartTimerButton();", page)
    End Sub

    <Fact>
    Public Sub BothApprovedGrantsTheAccessOnApprover1sPage()
        Dim query As String = UserRequest(3)
        Dim page As String = host.Request(query, "alice")
        host.SetApplication("3HR_Approver1Approved", "True")
        host.SetApplication("3HR_Approver2Approved", "True")
        page = Tick(query, "alice", page)
        Assert.Contains("HandshakeApproved();", page)
        Assert.Equal("Both Approvers have approved the request.", Label(page, "InstructionsLabel"))
        ' The empty fields are the PasswordID and SecurityGroupID that NULLIF stored as NULL,
        ' which Query prints as empty text.
        Assert.Equal("3||jsmith||M|False", host.Query("SELECT PasswordListID, PasswordID, UserID, SecurityGroupID, Permission, OneTimeAccess FROM Permissions WHERE PasswordListID = 3"))
        Assert.Equal("0", host.Query("SELECT COUNT(*) FROM HandshakeRequests WHERE HandshakeRequestID = 3"))
        ' The doubled quotes match the quoted list name that RequestDescription writes.
        Assert.Equal("Handshake Request Approved", host.Query("SELECT Activity FROM Auditing WHERE Description LIKE '%''List 3''%John Smith (jsmith)%'"))
    End Sub

    <Fact>
    Public Sub OneDeclinedSettlesTheRequestOnApprover1sPage()
        Dim query As String = UserRequest(4)
        Dim page As String = host.Request(query, "alice")
        host.SetApplication("4HR_Approver1Approved", "Pending")
        ' One False is enough to decline while the other approver is still Pending.
        host.SetApplication("4HR_Approver2Approved", "False")
        page = Tick(query, "alice", page)
        Assert.Contains("HandshakeDeclined();", page)
        Assert.Equal("Declined", Label(page, "Approver2Status"))
        Assert.Equal("0", host.Query("SELECT COUNT(*) FROM HandshakeRequests WHERE HandshakeRequestID = 4"))
        ' No rows give an empty string, because Query then joins nothing.
        Assert.Equal("", host.Query("SELECT * FROM Permissions WHERE PasswordListID = 4"))
        Assert.Equal("Handshake Request Declined", host.Query("SELECT Activity FROM Auditing WHERE Description LIKE '%''List 4''%John Smith (jsmith)%'"))
    End Sub

    <Fact>
    Public Sub VisitorWithoutSessionIsSentToLogOn()
        ' Passing Nothing puts no UserID in the session, so QuerySessionStatus redirects, and the
        ' response carries the logon URL with the page path encoded in lowercase.
        Dim page As String = host.Request(UserRequest(5), Nothing)
        Assert.Contains("/logon.aspx?ReturnUrl=%2fpasswords%2fhandshake%2finlinestatus.aspx", page)
    End Sub

    <Fact>
    Public Sub UnreadableRequestIsRecorded()
        ' A NULL AccessExpiresOnPasswordChange makes the page fail. The test expects an error code
        ' and a stack trace in the session and a matching DebugInfo row.
        Dim query As String = NewRequest(6, "V", ", AccessExpiresOnPasswordChange", ", NULL")
        host.Request(query, "alice")
        Dim errorCode As String = CStr(host.GetSession("ErrorCode"))
        Assert.False(String.IsNullOrEmpty(errorCode))
        Assert.False(String.IsNullOrEmpty(CStr(host.GetSession("stacktrace"))))
        ' Quotes in the error code are doubled so the LIKE literal stays whole, and the row is
        ' found by Details text that begins with that code.
        Assert.Equal("General Error|Error", host.Query("SELECT Category, Type FROM DebugInfo WHERE Details LIKE 'Error Code = " & errorCode.Replace("'", "''") & ", StackTrace = %'"))
    End Sub

    ''' <summary>
    ''' The rows cover a group on a whole list with no expiry, a user with only the password-change
    ''' flag, and a group on one password with only a date. Permission A reads as List Administrator
    ''' Access.
    ''' </summary>
    <Theory>
    <InlineData(7, "A", ", SecurityGroupID, SecurityGroupName", ", 5, 'Admins'", "Entire Password List", "NA", "List Administrator Access", "Security Group", "Admins", "No Expiry Set")>
    <InlineData(8, "V", ", UserID, UserName, AccessExpiresOnPasswordChange", ", 'jsmith', 'John Smith', 1", "Entire Password List", "NA", "View Access", "User", "John Smith (jsmith)", "On Next Password Change.")>
    <InlineData(9, "M", ", PasswordID, Title, SecurityGroupID, SecurityGroupName, AccessExpiresAt", ", 42, 'Router', 5, 'Admins', '2027-02-01'", "Individual Password", "Router", "Modify Access", "Security Group", "Admins", "2027-02-01")>
    Public Sub DetailsFollowTheRequestRow(ByVal id As Integer, ByVal permission As String, ByVal columns As String, ByVal values As String, ByVal requesting As String, ByVal title As String, ByVal permissionText As String, ByVal userOrGroupLabel As String, ByVal userOrGroup As String, ByVal expires As String)
        Dim page As String = host.Request(NewRequest(id, permission, columns, values), "alice")
        Assert.Equal(requesting, Label(page, "RequestingAccessTo"))
        Assert.Equal(title, Label(page, "Title"))
        Assert.Equal(permissionText, Label(page, "Permission"))
        Assert.Equal(userOrGroupLabel, Label(page, "UserOrSecurityGroupLabel"))
        Assert.Equal(userOrGroup, Label(page, "UserOrSecurityGroup"))
        Assert.Equal(expires, Label(page, "AccessExpiresAt"))
    End Sub

    <Fact>
    Public Sub Approver2IsMarkedOnlineOnTheirOwnPage()
        ' bob is approver 2, so requesting the page marks him online while alice stays offline.
        Dim page As String = host.Request(UserRequest(11), "bob")
        Assert.Equal("Online, pending approval", Label(page, "Approver2Status"))
        Assert.Equal("Offline, pending session starting", Label(page, "Approver1Status"))
    End Sub

    <Fact>
    Public Sub StartedTimerEnablesTheButtonsOfThePendingApproverOnly()
        ' Both approvers are online, the timer has started and approver 1 has already approved, so
        ' only approver 2 still has to act.
        Dim query As String = UserRequest(12, "Approver1Online=True", "Approver2Online=True", "TimerStarted=True", "Approver1Approved=True", "Approver2Approved=Pending")
        Dim bobsPage As String = Tick(query, "bob", host.Request(query, "bob"))
        Assert.Equal("Countdown started... Please approve or decline.", Label(bobsPage, "InstructionsLabel"))
        Assert.Equal("Approved", Label(bobsPage, "Approver1Status"))
        Assert.Contains("StartTimer();", bobsPage)
        Assert.Contains("enableApproveDeclineButtons();", bobsPage)
        Dim alicesPage As String = Tick(query, "alice", host.Request(query, "alice"))
        Assert.Contains("StartTimer();", alicesPage)
        ' alice has already approved, so her page starts the countdown but gets no approve or
        ' decline buttons.
        Assert.DoesNotContain("enableApproveDeclineButtons();", alicesPage)
    End Sub

    <Fact>
    Public Sub Approver2sPageNeitherGrantsNorDeclines()
        Dim approved As String = UserRequest(13, "Approver1Approved=True", "Approver2Approved=True")
        Assert.Contains("HandshakeApproved();", Tick(approved, "bob", host.Request(approved, "bob")))
        Dim declined As String = UserRequest(14, "Approver1Approved=False", "Approver2Approved=Pending")
        Assert.Contains("HandshakeDeclined();", Tick(declined, "bob", host.Request(declined, "bob")))
        ' Both requests are still there and no permission exists, so approver 2's page settled
        ' neither request. Query joins the rows with vbLf.
        Assert.Equal("13" & vbLf & "14", host.Query("SELECT HandshakeRequestID FROM HandshakeRequests WHERE HandshakeRequestID IN (13, 14)"))
        Assert.Equal("", host.Query("SELECT * FROM Permissions WHERE PasswordListID IN (13, 14)"))
    End Sub
End Class
