' Stand-in for the commercial Telerik UI for ASP.NET AJAX library: a div whose parsed children sit in
' an ASP.NET AJAX UpdatePanel, so that asynchronous postbacks re-render them.
Imports System.Web.UI

Namespace Telerik.Web.UI
    Public Class RadAjaxPanel
        Inherits System.Web.UI.WebControls.WebControl

        Private ReadOnly contentPanel As New UpdatePanel()

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            Controls.Add(contentPanel)
        End Sub

        Public Overrides Property ID As String
            Get
                Return MyBase.ID
            End Get
            Set(value As String)
                MyBase.ID = value
                contentPanel.ID = value & "_Content"
            End Set
        End Property

        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            contentPanel.ContentTemplateContainer.Controls.Add(CType(obj, Control))
        End Sub
    End Class
End Namespace
