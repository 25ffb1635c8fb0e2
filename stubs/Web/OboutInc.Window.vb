' OboutInc.Window: a small working replacement of the outside Obout Window and Dialog controls. A Window
' holds its markup children as real child controls and renders them inside a plain <div id="ClientID">
' with an optional title bar; VisibleOnLoad (kept in ViewState) decides whether the div is shown when the
' page loads, Visible (the Control's own) whether it is rendered at all. Client script may show or hide
' the div (style.display).
Namespace Global.OboutInc.Window

    <ParseChildren(False), PersistChildren(True)>
    Public Class Window
        Inherits Control

        Public Property Title() As String
            Get
                Return Convert.ToString(ViewState("Title"))
            End Get
            Set(ByVal value As String)
                ViewState("Title") = value
            End Set
        End Property

        Public Property VisibleOnLoad() As Boolean
            Get
                Return ViewState("VisibleOnLoad") IsNot Nothing AndAlso CBool(ViewState("VisibleOnLoad"))
            End Get
            Set(ByVal value As Boolean)
                ViewState("VisibleOnLoad") = value
            End Set
        End Property

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<div id=""" & ClientID & """ class=""window"" style=""border:1px solid #888;padding:6px;margin:6px 0;display:" & If(VisibleOnLoad, "block", "none") & """>")
            If Title <> "" Then
                writer.Write("<div class=""window-title""><b>" & HttpUtility.HtmlEncode(Title) & "</b> <a href=""#"" onclick=""this.parentNode.parentNode.style.display='none';return false;"">[x]</a></div>")
            End If
            RenderChildren(writer)
            writer.Write("</div>")
        End Sub
    End Class

    Public Class Dialog
        Inherits Window
    End Class

End Namespace
