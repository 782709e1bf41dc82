Imports WELNONO.DAL_WELNONO

Namespace SAM

    ''' <summary>Tells whether a user's job role may open a menu.</summary>
    Public Class ClsSecurity

        ''' <summary>Element 0 is "-1" when the job role holds the menu; else element 1 is the refusal message.</summary>
        Public Function FuncisMnuValid(ByVal StrUniqueId As String, ByVal StrUsrId As String, ByVal StrMnuId As String, _
                                       ByVal StrDateTime As String, ByVal StrBrId As String, ByVal StrJobRole As String, _
                                       ByVal StrErrMsg As String) As String()
            Dim objCount As Object = New clsWELNONO().FnGetValue( _
                "SELECT COUNT(*) FROM npa_role_menu WHERE job_role = @p0 AND mnu_id = @p1", StrJobRole, StrMnuId)
            If CLng(objCount) > 0 Then Return New String() {"-1", ""}
            Return New String() {"0", OM_NPA.OM_Base.FnMsgXml("VALIDATIONS", "Your job role has no access to this screen")}
        End Function

    End Class

End Namespace
