Imports System.Configuration
Imports System.Data.Common
Imports System.Web

Namespace Passwordstate
    Public Class Common

        ''' <summary>
        ''' Without a UserID in the session, the visitor is sent to the logon page with path
        ''' URL-encoded as ReturnUrl. Response.Redirect also ends the response by throwing
        ''' ThreadAbortException, so nothing after this call runs on that request.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal path As String)
            If HttpContext.Current.Session("UserID") Is Nothing Then
                HttpContext.Current.Response.Redirect("~/logon.aspx?ReturnUrl=" & HttpUtility.UrlEncode(path))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Dim styling As String = ConfigurationManager.AppSettings("CSSStyling")
            ' A missing or empty CSSStyling setting yields an empty string, so no style element is
            ' written.
            If String.IsNullOrEmpty(styling) Then
                Return ""
            End If
            Return "<style type=""text/css"">" & styling & "</style>"
        End Function

        Public Shared Sub AddDebugInfoData(ByVal category As String, ByVal details As String, ByVal type As String)
            ExecuteSql("INSERT INTO DebugInfo (DateTime, Category, Details, Type) VALUES (@p0, @p1, @p2, @p3)", Now.ToString("yyyy-MM-dd HH:mm:ss"), category, details, type)
        End Sub

        ' Runs the statements with the values as parameters @p0, @p1, ... in one transaction, and returns the rows they select.
        Friend Shared Function ExecuteSql(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            ' Both the provider and the connection string come from the HandshakeDatabase entry,
            ' so a missing entry leaves settings Nothing and the next line throws.
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("HandshakeDatabase")
            Dim dt As New DataTable
            Using conn As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
                conn.ConnectionString = settings.ConnectionString
                conn.Open()
                Using trans As DbTransaction = conn.BeginTransaction(), cmd As DbCommand = conn.CreateCommand()
                    cmd.Transaction = trans
                    cmd.CommandText = sql
                    For i As Integer = 0 To values.Length - 1
                        Dim param As DbParameter = cmd.CreateParameter()
                        ' Parameter i is named @p plus i to match the placeholders in sql, and a
                        ' Nothing value is sent as DBNull.Value, that is SQL NULL.
                        param.ParameterName = "@p" & i
                        param.Value = If(values(i), DBNull.Value)
                        cmd.Parameters.Add(param)
                    Next
                    Using reader As DbDataReader = cmd.ExecuteReader()
                        dt.Load(reader)
                    End Using
                    ' Commit comes only after the reader is drained. If any statement throws, the
                    ' uncommitted transaction is disposed and all statements of the batch roll
                    ' back.
                    trans.Commit()
                End Using
            End Using
            Return dt
        End Function

    End Class
End Namespace
