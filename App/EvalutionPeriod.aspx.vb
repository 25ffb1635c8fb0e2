''' <summary>
''' Shows the days left of the evaluation period (Default.aspx sends them as ?Diff=N) and links on to
''' Main.aspx.
''' </summary>
Public Class EvalutionPeriod
    Inherits System.Web.UI.Page

    Protected WithEvents lbl_Days As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Days As Integer
        Integer.TryParse(Request.QueryString("Diff"), Days)
        lbl_Days.Text = Days.ToString()
    End Sub
End Class
