''' <summary>
''' The main menu's Log off: ends the session and goes back to the login page.
''' </summary>
Public Class LogOff
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()
        Response.Redirect("Default.aspx")
    End Sub
End Class
