' Stand-in for the commercial Telerik UI for ASP.NET AJAX library: the page's script manager is
' ASP.NET AJAX's own.
Namespace Telerik.Web.UI
    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class
End Namespace
