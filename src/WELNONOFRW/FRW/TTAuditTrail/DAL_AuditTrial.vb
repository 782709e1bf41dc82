Imports WELNONO.DAL_WELNONO

Namespace Global.WELNONOFRW.FRW.TTAuditTrail

    ''' <summary>Writes the audit trail of what users do on the screens.</summary>
    Public Class DAL_AuditTrial

        ''' <summary>Writes one audit row; StrDate is in Global_asax.DateFormat.</summary>
        Public Sub FnCallFrmUIInsertAudit(ByVal StrUniqueId As String, ByVal StrKind As String, ByVal StrUsrId As String, _
                                          ByVal StrMnuId As String, ByVal StrDate As String, ByVal StrAction As String)
            Dim dtAudit As Date = Date.ParseExact(StrDate, WELNONO.Global_asax.DateFormat, Globalization.CultureInfo.InvariantCulture)
            Call New clsWELNONO().FnExecute(clsWELNONO.FnStmt( _
                "INSERT INTO npa_audit_trail (unique_id, audit_kind, usr_id, mnu_id, audit_dt, action) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", _
                StrUniqueId, StrKind, StrUsrId, StrMnuId, dtAudit, StrAction))
        End Sub

    End Class

End Namespace
