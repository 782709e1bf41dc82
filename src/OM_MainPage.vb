Imports WELNONO.DAL_WELNONO

''' <summary>Answers the menu rows around a screen: its parent, the top menu and the children it may open.</summary>
Public Class OM_MainPage

    ''' <summary>The columns every menu answer carries.</summary>
    Friend Const MenuColumns As String = "SELECT m.mnu_id AS ""MId"", COALESCE(m.scr_id, '') AS ""ScrId"", m.menu_path AS ""MenuPath"", " & _
        "COALESCE(m.access_rights, '') AS ""AccessRights"", m.link AS ""link"", m.mnu_type AS ""MnuType"", " & _
        "COALESCE(m.scr_acronym, '') AS ""ScrAcronym"", COALESCE(m.scr_type, '') AS ""ScrType"" FROM npa_menu m "

    ''' <summary>The address that opens a screen row: its link with ACR, MID, SCR and MPT.</summary>
    Friend Shared Function FnScreenLink(ByVal objRow As DataRow) As String
        Return objRow("link") & "?ACR=" & HttpUtility.UrlEncode(objRow("AccessRights")) & "&MID=" & HttpUtility.UrlEncode(objRow("MId")) & _
            "&SCR=" & HttpUtility.UrlEncode(objRow("ScrId")) & "&MPT=" & HttpUtility.UrlEncode(objRow("MenuPath"))
    End Function

    Private Function FnMenuDataSet(ByVal StrWhere As String, ByVal ParamArray Values() As Object) As DataSet
        Dim objDs As New DataSet
        Dim objTable As DataTable = New clsWELNONO().FnGetDataTable(MenuColumns & StrWhere & " ORDER BY m.sort_no, m.mnu_id", Values)
        If objTable.Rows.Count > 0 Then objDs.Tables.Add(objTable)
        Return objDs
    End Function

    ''' <summary>The parent menu of the menu StrMnuId.</summary>
    Public Function FnGetUpMenuDetl(ByVal StrKey As String, ByVal StrMnuId As String, ByVal StrUsrId As String, ByVal StrJobRole As String) As DataSet
        Return FnMenuDataSet("WHERE m.mnu_id = (SELECT parent_id FROM npa_menu WHERE mnu_id = @p0)", StrMnuId)
    End Function

    ''' <summary>The child rows of the menu StrMnuId that the job role may open.</summary>
    Public Function FnGetChildMnuDetl(ByVal StrKey As String, ByVal StrToolTxt As String, ByVal StrUsrId As String, ByVal StrMnuId As String, ByVal StrJobRole As String) As DataSet
        Return FnMenuDataSet("JOIN npa_role_menu r ON r.mnu_id = m.mnu_id AND r.job_role = @p1 WHERE m.parent_id = @p0", StrMnuId, StrJobRole)
    End Function

    ''' <summary>The top menu, the one without a parent.</summary>
    Public Function FnGetTopMenuDetl(ByVal StrKey As String, ByVal StrMnuId As String, ByVal StrUsrId As String, ByVal StrJobRole As String) As DataSet
        Return FnMenuDataSet("WHERE m.parent_id IS NULL")
    End Function

End Class
