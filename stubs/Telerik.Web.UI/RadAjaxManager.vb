' Stand-in for the commercial Telerik UI for ASP.NET AJAX library: registers the controls of its
' settings as asynchronous postback controls with ASP.NET AJAX's ScriptManager, and runs its
' response scripts in the browser after the response.
Imports System.Collections.Generic
Imports System.Web.UI

Namespace Telerik.Web.UI
    Public Class RadAjaxManager
        Inherits Control
        Implements IAttributeAccessor

        Private ReadOnly attributes As New Dictionary(Of String, String)

        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

        Public ReadOnly Property ResponseScripts As New List(Of String)

        Public Function GetAttribute(ByVal key As String) As String Implements IAttributeAccessor.GetAttribute
            Dim value As String = Nothing
            attributes.TryGetValue(key, value)
            Return value
        End Function

        Public Sub SetAttribute(ByVal key As String, ByVal value As String) Implements IAttributeAccessor.SetAttribute
            attributes(key) = value
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' UpdatedControls of each setting is never read here, and only the AjaxControlID is
            ' made an async postback control, unlike Telerik, which re-renders the controls a
            ' setting lists.
            For Each setting As AjaxSetting In AjaxSettings
                ScriptManager.GetCurrent(Page).RegisterAsyncPostBackControl(NamingContainer.FindControl(setting.AjaxControlID))
            Next
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            For i As Integer = 0 To ResponseScripts.Count - 1
                ScriptManager.RegisterStartupScript(Page, Page.GetType(), UniqueID & "_" & i, "<script type=""text/javascript"">" & ResponseScripts(i) & "</script>", False)
            Next
        End Sub
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String

        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class
End Namespace
