' OboutInc.EasyMenu_Pro: a small working replacement of the outside Obout EasyMenu controls (EasyMenu,
' MenuItem, MenuSeparator). The menu and its items hold their markup children (links, server anchors) as
' real child controls and render them as a plain horizontal bar.
Namespace Global.OboutInc.EasyMenu_Pro

    <ParseChildren(False), PersistChildren(True)>
    Public Class EasyMenu
        Inherits Control

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<div id=""" & ClientID & """ class=""menu"" style=""padding:4px;background:#eee"">")
            RenderChildren(writer)
            writer.Write("</div>")
        End Sub
    End Class

    <ParseChildren(False), PersistChildren(True)>
    Public Class MenuItem
        Inherits Control

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<span id=""" & ClientID & """ class=""menuitem"">")
            RenderChildren(writer)
            writer.Write("</span>")
        End Sub
    End Class

    Public Class MenuSeparator
        Inherits Control

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<span class=""menuseparator""> | </span>")
        End Sub
    End Class

End Namespace
