' Stand-in for the commercial Telerik UI for ASP.NET AJAX library: a plain container control.
Namespace Telerik.Web.UI
    Public Class RadCodeBlock
        Inherits System.Web.UI.Control
    End Class
End Namespace
