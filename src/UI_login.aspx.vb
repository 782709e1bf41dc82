Imports System.Globalization
Imports System.Web.UI.WebControls
Imports WELNONO.DAL_WELNONO

''' <summary>
''' Stand-in for the bank's sign-in (not the real one): a seeded user id fills the ev… session
''' values the pages read, then the page lists the screens the user's job role may open, each
''' linked with MID, SCR, MPT and ACR. MENU=&lt;menu id&gt; lists only that menu; logout=1 signs out.
''' </summary>
Public Class UI_login
    Inherits System.Web.UI.Page

    Protected WithEvents pnlLogin As Panel
    Protected WithEvents txtUsrId As TextBox
    Protected WithEvents btnLogin As Button
    Protected WithEvents lblMsg As Label
    Protected WithEvents litMenu As Literal

    Private ObjWELNONO As New clsWELNONO

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Request.QueryString("logout") = "1" Then Session.Clear()
        pnlLogin.Visible = Session("evUsrId") = ""
        If Session("evUsrId") <> "" Then ProcShowMenu()
    End Sub

    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        Dim objUsers As DataTable = ObjWELNONO.FnGetDataTable( _
            "SELECT u.usr_id, u.job_role, b.br_id, b.br_name, b.br_cy_id, b.br_lang_id, b.busns_dt, s.cmp_name, s.bnk_name " & _
            "FROM npa_user u JOIN npa_branch b ON b.br_id = u.br_id CROSS JOIN npa_system s WHERE u.usr_id = @p0", _
            txtUsrId.Text.Trim.ToUpper)
        If objUsers.Rows.Count = 0 Then
            lblMsg.Text = "Unknown user id"
            Exit Sub
        End If
        Dim objUsr As DataRow = objUsers.Rows(0)
        Session("evUsrId") = objUsr("usr_id")
        Session("evJobRole") = objUsr("job_role")
        Session("evBrId") = objUsr("br_id")
        Session("evBrName") = objUsr("br_name")
        Session("evBrCyId") = objUsr("br_cy_id")
        Session("evBrDefLangId") = objUsr("br_lang_id")
        Session("evUsrBrwLang") = objUsr("br_lang_id")
        Session("evBusnsDt") = CDate(objUsr("busns_dt")).ToString(Global_asax.DateFormat, CultureInfo.InvariantCulture)
        Session("evCmpName") = objUsr("cmp_name")
        Session("evBnkName") = objUsr("bnk_name")
        Session("evLogDt") = Now.ToString(Global_asax.DateFormat, CultureInfo.InvariantCulture)
        Session("evLogTime") = Now.ToString("HH:mm:ss")
        Session("evDateTime") = Session("evLogDt") & "  " & Session("evLogTime")
        Response.Redirect("/UI_login.aspx", False)
    End Sub

    ''' <summary>Lists the screens of the user's job role, or only those of the menu MENU.</summary>
    Private Sub ProcShowMenu()
        Session.Remove("BtnTriggered") ' the menu is the page Parent, Close and Up go to: it takes their flag
        Dim StrMenu As String = Request.QueryString("MENU") & ""
        Dim objMenus As DataTable = ObjWELNONO.FnGetDataTable(OM_MainPage.MenuColumns & _
            "JOIN npa_role_menu r ON r.mnu_id = m.mnu_id AND r.job_role = @p0 " & _
            "WHERE m.mnu_type = 'S' AND (@p1 = '' OR m.parent_id = @p1) ORDER BY m.sort_no", _
            CStr(Session("evJobRole")), StrMenu)
        Dim objHtml As New Text.StringBuilder
        objHtml.Append("<p>" & HttpUtility.HtmlEncode(Session("evUsrId") & " [" & Session("evJobRole") & "] " & Session("evBrName") & ", business date " & Session("evBusnsDt")) & _
                       " <a href=""/UI_login.aspx?logout=1"">Sign out</a></p><ul id=""menu"">")
        For Each objRow As DataRow In objMenus.Rows
            objHtml.Append("<li><a href=""" & HttpUtility.HtmlAttributeEncode(OM_MainPage.FnScreenLink(objRow)) & """>" & HttpUtility.HtmlEncode(objRow("MenuPath")) & "</a></li>")
        Next
        If objMenus.Rows.Count = 0 Then objHtml.Append("<li>No screens</li>")
        litMenu.Text = objHtml.Append("</ul>").ToString()
    End Sub

End Class
