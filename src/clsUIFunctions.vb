Imports WELNONO.DAL_WELNONO

''' <summary>Helpers the pages share: the GetIt box and its delimiter.</summary>
Public Class clsUIFunctions

    ''' <summary>The character that splits the parts of a typed code.</summary>
    Public Function FnGetDelimiter(ByVal StrFor As String) As String
        Select Case StrFor
            Case "GetIt"
                Return "~"
        End Select
        Return "|"
    End Function

    ''' <summary>
    ''' Turns a typed code (screen acronym, then optionally the mode and the key values, split by the
    ''' GetIt delimiter) into the screen to open; Nothing when no screen of the job role has that acronym.
    ''' </summary>
    Public Function FnGetItCommon(ByVal StrText As String, ByVal StrScrId As String, ByVal StrUsrId As String, ByVal StrJobRole As String) As Collection
        Dim StrSep As String = FnGetDelimiter("GetIt")
        Dim arrParts() As String = Split(StrText, StrSep)
        Dim objTable As DataTable = New clsWELNONO().FnGetDataTable(OM_MainPage.MenuColumns & _
            "JOIN npa_role_menu r ON r.mnu_id = m.mnu_id AND r.job_role = @p1 WHERE UPPER(m.scr_acronym) = @p0", _
            arrParts(0).Trim.ToUpper, StrJobRole)
        If objTable.Rows.Count = 0 Then Return Nothing
        Dim objRow As DataRow = objTable.Rows(0)
        Dim objCom As New Collection
        objCom.Add(-1, "HasValues")
        For Each StrCol As String In New String() {"MnuId", "ScreenId", "MenuPath", "AccessRights", "ScrAcronym", "ScrType"}
            objCom.Add(CStr(objRow(If(StrCol = "MnuId", "MId", If(StrCol = "ScreenId", "ScrId", StrCol)))), StrCol)
        Next
        objCom.Add(If(arrParts.Length > 1, arrParts(1).Trim, ""), "Mode")
        objCom.Add(If(arrParts.Length > 2, String.Join(StrSep, arrParts, 2, arrParts.Length - 2), ""), "KeyFields")
        objCom.Add(arrParts.Length, "SplitLength")
        objCom.Add(OM_MainPage.FnScreenLink(objRow), "PageType")
        Return objCom
    End Function

    ''' <summary>The ids of the screen's records waiting for approval with the key values (split by the GetIt delimiter).</summary>
    Public Function FnGetUnAuthorizedId(ByVal StrUniqueId As String, ByVal StrScrId As String, ByVal StrKeyFields As String) As String()
        Dim objOM As OM_NPA.OM_RecordCycle = OM_NPA.OM_RecordCycle.FnForScreen(StrScrId)
        If objOM Is Nothing Then Return New String() {}
        Return objOM.FnWaitingIds(Split(StrKeyFields, FnGetDelimiter("GetIt")))
    End Function

End Class
