''' <summary>
''' Guards a page built from a menu of items and separators, a label and a popup window: on every
''' load, postbacks included, it sends the browser to the site's default page when the session holds
''' no "LoginUser" value. The controls are declared WithEvents so handlers can attach to them with
''' Handles clauses.
''' </summary>
Public Class Main
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These protected fields are bound at runtime to the markup controls whose IDs match their
    ''' names.
    ''' </summary>
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents mainMenuSeparator1 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem4 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents mainMenuSeparator2 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem5 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents mainMenuSeparator3 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem8 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator5 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem1 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator11 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem2 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator6 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem9 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator12 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem3 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator1 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents MenuItem6 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator2 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents LogOff1 As OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents MenuSeparator3 As OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents EasymenuMain As OboutInc.EasyMenu_Pro.EasyMenu
    Protected WithEvents lblSession As System.Web.UI.WebControls.Label
    Protected WithEvents mySessionTimeOutWindow As OboutInc.Window.Window
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing value covers both a visitor who never logged in and a session whose data was
        ' lost, for example after it expired.
        If Session("LoginUser") Is Nothing Then
            ' The one-argument Redirect ends the response, so no page output follows for such a
            ' request.
            Response.Redirect("~/Default.aspx")
        End If

    End Sub

    Public Sub EnableDisableMenuItem()

    End Sub
End Class
