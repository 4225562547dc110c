Namespace Passwordstate
    Public Class Handshake

        Public Shared Function QueryHandshakeRequest(ByVal HandshakeRequestIDs() As String) As DataTable
            Dim names(HandshakeRequestIDs.Length - 1) As String
            For i As Integer = 0 To HandshakeRequestIDs.Length - 1
                names(i) = "@p" & i
            Next
            Return Common.ExecuteSql("SELECT * FROM HandshakeRequests WHERE HandshakeRequestID IN (" & String.Join(", ", names) & ")", HandshakeRequestIDs)
        End Function

        Public Shared Sub ApproveHandshakeRequest(ByVal HandshakeRequestID As String, ByVal PasswordListID As String, ByVal PasswordID As String, ByVal PasswordList As String, ByVal Title As String, ByVal UserID As String, ByVal UserName As String, ByVal SecurityGroupID As String, ByVal SecurityGroupName As String, ByVal Permission As String, ByVal AccessExpiresAt As String, ByVal AccessExpiresOnPasswordChange As String, ByVal AccessNotes As String, ByVal OneTimeAccess As String, ByVal MobileAccess As String, ByVal ResetPasswordAccessExpires As String)
            ' One batch in one transaction writes the permission row, removes the request and adds
            ' the audit entry together or not at all. Values map by position: @p0 is the request
            ' id, @p1 the list id, @p3 the user and @p4 the group. NULLIF turns empty strings into
            ' NULL, so a request for a whole list stores no PasswordID. CBool runs before the
            ' call, so flag text that is neither True/False nor a number throws and nothing is
            ' written.
            Common.ExecuteSql("INSERT INTO Permissions (PasswordListID, PasswordID, UserID, SecurityGroupID, Permission, AccessExpiresAt, AccessExpiresOnPasswordChange, AccessNotes, OneTimeAccess, MobileAccess, ResetPasswordAccessExpires) " &
                              "VALUES (@p1, NULLIF(@p2, ''), NULLIF(@p3, ''), NULLIF(@p4, ''), @p5, NULLIF(@p6, ''), @p7, @p8, @p9, @p10, @p11); " &
                              "DELETE FROM HandshakeRequests WHERE HandshakeRequestID = @p0; " &
                              "INSERT INTO Auditing (DateTime, Activity, Description) VALUES (@p12, 'Handshake Request Approved', @p13)",
                              HandshakeRequestID, PasswordListID, PasswordID, UserID, SecurityGroupID, Permission, AccessExpiresAt,
                              CBool(AccessExpiresOnPasswordChange), AccessNotes, CBool(OneTimeAccess), CBool(MobileAccess), CBool(ResetPasswordAccessExpires),
                              Now.ToString("yyyy-MM-dd HH:mm:ss"), "Access '" & Permission & "' granted to " & RequestDescription(PasswordList, Title, UserID, UserName, SecurityGroupID, SecurityGroupName) & ".")
        End Sub

        Public Shared Sub DeclineHandshakeRequest(ByVal HandshakeRequestID As String, ByVal PasswordListID As String, ByVal PasswordList As String, ByVal Title As String, ByVal UserID As String, ByVal UserName As String, ByVal SecurityGroupID As String, ByVal SecurityGroupName As String)
            ' Unlike approval, only the request row is removed and the decline audited, and no
            ' Permissions row is written.
            Common.ExecuteSql("DELETE FROM HandshakeRequests WHERE HandshakeRequestID = @p0; " &
                              "INSERT INTO Auditing (DateTime, Activity, Description) VALUES (@p1, 'Handshake Request Declined', @p2)",
                              HandshakeRequestID, Now.ToString("yyyy-MM-dd HH:mm:ss"), "Access declined to " & RequestDescription(PasswordList, Title, UserID, UserName, SecurityGroupID, SecurityGroupName) & ".")
        End Sub

        ''' <summary>
        ''' VB compares Nothing as equal to "", so a missing Title or SecurityGroupID counts as
        ''' empty. A non-empty SecurityGroupID picks the group over the user. For example, Title
        ''' 'Router', list 'List 9' and group 'Admins' give: the Password 'Router' of the Password
        ''' List 'List 9' for the Security Group 'Admins'.
        ''' </summary>
        Private Shared Function RequestDescription(ByVal PasswordList As String, ByVal Title As String, ByVal UserID As String, ByVal UserName As String, ByVal SecurityGroupID As String, ByVal SecurityGroupName As String) As String
            Dim target As String = "the Password List '" & PasswordList & "'"
            If Title <> "" Then
                target = "the Password '" & Title & "' of " & target
            End If
            If SecurityGroupID <> "" Then
                Return target & " for the Security Group '" & SecurityGroupName & "'"
            End If
            Return target & " for the User '" & UserName & " (" & UserID & ")'"
        End Function

    End Class
End Namespace
