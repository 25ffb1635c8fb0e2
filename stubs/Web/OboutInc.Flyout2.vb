' OboutInc.Flyout2: a small working replacement of the outside Obout Flyout control. It holds its markup
' children as real child controls and renders them inside a plain <div id="ClientID">, hidden when the
' page loads; client script opens it (style.display = 'block').
Namespace Global.OboutInc.Flyout2

    <ParseChildren(False), PersistChildren(True)>
    Public Class Flyout
        Inherits Control

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<div id=""" & ClientID & """ class=""flyout"" style=""border:1px solid #888;padding:6px;margin:6px 0;display:none"">")
            RenderChildren(writer)
            writer.Write("</div>")
        End Sub
    End Class

End Namespace
