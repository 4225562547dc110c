Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.SessionState

' Runs the compiled page in an ASP.NET application domain over a copy of the site (Web.config, bin/,
' a database made from the shipped schema), playing the larger program's part through the session
' and application values.
Public Class PageHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Holds the session of the latest Request so GetSession can read what the page left in it;
    ''' each Request replaces it.
    ''' </summary>
    Private lastSession As HttpSessionState

    ''' <summary>
    ''' Rebuilds site-root from scratch, copies Web.config and the three assemblies into bin, then
    ''' starts an ASP.NET application there. Tests.dll must be in bin because CreateApplicationHost
    ''' loads PageHost itself into the new domain and returns a proxy, so every later call runs
    ''' inside that domain. The schema then runs through that proxy.
    ''' </summary>
    Public Shared Function Create() As PageHost
        Dim build As String = AppDomain.CurrentDomain.BaseDirectory
        Dim root As String = Path.Combine(build, "site-root")
        If Directory.Exists(root) Then
            Directory.Delete(root, True)
        End If
        Directory.CreateDirectory(Path.Combine(root, "bin"))
        Directory.CreateDirectory(Path.Combine(root, "App_Data"))
        File.Copy(Path.Combine(build, "site", "Web.config"), Path.Combine(root, "Web.config"))
        For Each name As String In {"App.dll", "Telerik.Web.UI.dll", "Tests.dll"}
            File.Copy(Path.Combine(build, name), Path.Combine(root, "bin", name))
        Next
        Dim host As PageHost = CType(ApplicationHost.CreateApplicationHost(GetType(PageHost), "/", root), PageHost)
        host.Query(File.ReadAllText(Path.Combine(build, "site", "schema.sql")))
        Return host
    End Function

    ''' <summary>
    ''' Returning Nothing gives an infinite remoting lease, so the proxy the fixture holds does not
    ''' expire between tests.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ' Runs SQL on the site's database and returns the rows it selects, one line each, values joined by "|".
    Public Function Query(ByVal sql As String) As String
        ' This runs in the hosted domain, so it reads the copied Web.config and reaches the same
        ' database as ExecuteSql, without a transaction. NULL values print as empty, as in
        ' 3||jsmith||M|False, and a statement that selects nothing gives "".
        Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("HandshakeDatabase")
        Using conn As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
            conn.ConnectionString = settings.ConnectionString
            conn.Open()
            Using cmd As DbCommand = conn.CreateCommand()
                cmd.CommandText = sql
                Using reader As DbDataReader = cmd.ExecuteReader()
                    Dim rows As New List(Of String)
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        rows.Add(String.Join("|", values))
                    End While
                    Return String.Join(vbLf, rows)
                End Using
            End Using
        End Using
    End Function

    Public Sub SetApplication(ByVal key As String, ByVal value As Object)
        ' A throwaway context is enough, because Application is the state shared by the whole
        ' application, so the page sees the value in later requests.
        Dim context As New HttpContext(New SimpleWorkerRequest("", "", TextWriter.Null))
        context.Application(key) = value
    End Sub

    Public Function GetSession(ByVal key As String) As Object
        Return lastSession(key)
    End Function

    ' Requests the page with a session holding the user id (none when Nothing); a form body makes it an
    ' asynchronous postback, as the browser sends it.
    Public Function Request(ByVal query As String, ByVal userId As String, Optional ByVal form As String = Nothing) As String
        ' Each call gets a fresh session, so only application values and the database carry over
        ' between requests.
        Dim output As New StringWriter()
        Dim context As New HttpContext(New PageRequest(query, form, output))
        SessionStateUtility.AddHttpSessionStateToContext(context, New HttpSessionStateContainer("test", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        lastSession = context.Session
        If userId IsNot Nothing Then
            lastSession("UserID") = userId
        End If
        ' Set because Common reads HttpContext.Current. The page class is called directly, with no
        ' HTTP pipeline around it.
        HttpContext.Current = context
        Try
            Call New ASP.passwords_handshake_inlinestatus_aspx().ProcessRequest(context)
        Catch ex As ThreadAbortException
            ' Response.Redirect ends the page with ThreadAbortException, and resetting the abort
            ' lets the test thread go on and still read the output.
            Thread.ResetAbort()
        End Try
        ' Flush pushes the buffered response through the worker request into output.
        context.Response.Flush()
        HttpContext.Current = Nothing
        Return output.ToString()
    End Function

    Private Class PageRequest
        Inherits SimpleWorkerRequest

        Private ReadOnly body As Byte()

        Public Sub New(ByVal query As String, ByVal form As String, ByVal output As TextWriter)
            MyBase.New("passwords/handshake/inlinestatus.aspx", query, output)
            If form IsNot Nothing Then
                body = Text.Encoding.UTF8.GetBytes(form)
            End If
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            ' A form body turns the request into a POST.
            Return If(body Is Nothing, "GET", "POST")
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            ' The content type and length let ASP.NET read the body as form fields.
            If body IsNot Nothing AndAlso index = HeaderContentType Then
                Return "application/x-www-form-urlencoded"
            End If
            If body IsNot Nothing AndAlso index = HeaderContentLength Then
                Return body.Length.ToString()
            End If
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetUnknownRequestHeaders() As String()()
            ' X-MicrosoftAjax: Delta=true marks an async postback, so ScriptManager answers in the
            ' delta format the tests look for.
            Return If(body Is Nothing, MyBase.GetUnknownRequestHeaders(), {New String() {"X-MicrosoftAjax", "Delta=true"}})
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
    End Class
End Class
