''' <summary>
''' The title bar user control (~/header.ascx) the Manage pages show at their top as MyHeader.
''' </summary>
Public Class header
    Inherits System.Web.UI.UserControl
End Class
