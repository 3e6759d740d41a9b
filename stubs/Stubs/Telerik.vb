' Stand-in for the Telerik.Web.UI control library, which no registry serves: only the members the
' upgrade page calls. The step buttons post back in full; no AJAX layer is rebuilt here.
Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ' Renders through the render delegate the page sets.
    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadAjaxManager
        Inherits WebControl

        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection()
        Public ReadOnly Property ClientEvents As New AjaxClientEvents()

        ' Shows the text in a browser alert when the page loads; each text once.
        Public Sub Alert(ByVal text As String)
            Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), text, "window.alert(" & HttpUtility.JavaScriptStringEncode(text, True) & ");", True)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class AjaxSettingsCollection
        Inherits List(Of AjaxSetting)
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New AjaxUpdatedControlsCollection()
    End Class

    Public Class AjaxUpdatedControlsCollection
        Inherits List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    Public Class AjaxClientEvents
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Enum TabStripOrientation
        HorizontalTop
    End Enum

    Public Class RadTab
        Inherits Control

        Public Property Text As String
    End Class

    Public Class RadTabCollection
        Inherits List(Of RadTab)
    End Class

    Public Class RadTabStrip
        Inherits Panel

        Public Property Orientation As TabStripOrientation
        Public Property SelectedIndex As Integer
        Public Property MultiPageID As String
        Public Property Skin As String
        Public Property CausesValidation As Boolean
        Public ReadOnly Property Tabs As New RadTabCollection()

        ' Renders its tabs as a list, the selected one marked.
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.Write("<ul class=""rtsUL"">")
            For i As Integer = 0 To Tabs.Count - 1
                writer.Write(If(i = SelectedIndex, "<li class=""rtsLI rtsSelected"">", "<li class=""rtsLI"">"))
                writer.Write(HttpUtility.HtmlEncode(Tabs(i).Text) & "</li>")
            Next
            writer.Write("</ul>")
        End Sub
    End Class

    Public Class RadPageView
        Inherits Panel

        Public Property Selected As Boolean
    End Class

    ' Shows only its selected page view.
    Public Class RadMultiPage
        Inherits Panel

        Public Property SelectedIndex As Integer

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim index As Integer = 0
            For Each child As Control In Controls
                Dim view As RadPageView = TryCast(child, RadPageView)
                If view Is Nothing Then
                    child.RenderControl(writer)
                Else
                    If index = SelectedIndex OrElse view.Selected Then
                        view.RenderControl(writer)
                    End If
                    index += 1
                End If
            Next
        End Sub
    End Class

End Namespace
