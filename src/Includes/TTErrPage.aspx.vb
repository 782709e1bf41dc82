''' <summary>The error page every page's catch block sends the browser to; shows Session("TTErrMsg").</summary>
Public Class TTErrPage
    Inherits System.Web.UI.Page

    Protected WithEvents lblErrMsg As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblErrMsg.Text = HttpUtility.HtmlEncode(Session("TTErrMsg") & "")
    End Sub

End Class
