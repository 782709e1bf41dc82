Namespace OM_NPA

    ''' <summary>
    ''' NPA migration requests (branch, from date, to date) on the shared record cycle; Execute
    ''' applies every authorised, not yet applied marking of the branch with NPA date in the range
    ''' to its account.
    ''' </summary>
    Public Class OM_NPAMigration
        Inherits OM_RecordCycle

        Protected Overrides ReadOnly Property RecTable As String = "npa_migration"
        Protected Overrides ReadOnly Property FldTable As String = "TBLCONTROL"
        Protected Overrides ReadOnly Property KeyFields As String() = {"BrID:br_id", "FromDt:from_dt:D", "ToDt:to_dt:D"}
        Protected Overrides ReadOnly Property DataFields As String() = {}

        Protected Overrides Function FnDescribeKeys(ByVal blnRequired As Boolean) As String
            Return FnDescribeBranchAndDates(blnRequired, "FromDt", "ToDt")
        End Function

        Protected Overrides Function FnValidate(ByVal blnAllowOverride As Boolean) As String()
            ' Equal dates are allowed and cover one day, since FnMarkings uses the inclusive
            ' BETWEEN. This check runs only when storing with a C tag, after both dates were
            ' required to parse.
            If CDate(FnDbValue(KeyFields(1))) > CDate(FnDbValue(KeyFields(2))) Then Return FnRefuse("The from date is after the to date")
            Return Nothing
        End Function

        ''' <summary>The branch's authorised markings with NPA date in the range, not yet applied when blnPending.</summary>
        Private Function FnMarkings(ByVal blnPending As Boolean) As DataTable
            ' @p3 switches the pending filter: True keeps only rows whose applied_dt is null,
            ' while False makes NOT @p3 true, so applied and pending markings both come back. Only
            ' authorised rows (rec_status A) are read.
            Return objDAL.FnGetDataTable("SELECT rec_id, br_id, prd_id, acct_id, npa_dt, npa_amount, applied_dt FROM npa_marking " & _
                "WHERE rec_status = 'A' AND br_id = @p0 AND npa_dt BETWEEN @p1 AND @p2 AND (NOT @p3 OR applied_dt IS NULL) " & _
                "ORDER BY prd_id, acct_id", FnDbValue(KeyFields(0)), FnDbValue(KeyFields(1)), FnDbValue(KeyFields(2)), blnPending)
        End Function

        Protected Overrides Function FnExecute() As String()
            Dim objRows As DataTable = FnMarkings(True)
            Dim arrStmts As New List(Of Object())
            For Each objRow As DataRow In objRows.Rows
                ' Each marking adds its two statements, the account update and the applied stamp,
                ' so 3 markings give 6 statements. FnExecute runs them in one transaction,
                ' applying all or none. The stamped applied_dt keeps a second Execute over the
                ' same range from applying them again.
                arrStmts.AddRange(OM_Marking.FnApplyStmts(objRow))
            Next
            ' With no pending markings no transaction is opened, and the reply still reports 0
            ' migrated.
            If arrStmts.Count > 0 Then objDAL.FnExecute(arrStmts.ToArray())
            Return FnReply(True, "PROCESS", objRows.Rows.Count & " NPA markings migrated")
        End Function

        Protected Overrides Function FnPrint() As String()
            Dim objRows As DataTable = FnMarkings(False)
            Dim arrLines As New List(Of String) From {"Authorised NPA markings of branch " & FnFld("BrID") & " from " & FnFld("FromDt") & " to " & FnFld("ToDt")}
            For Each objRow As DataRow In objRows.Rows
                ' Unlike Execute, the listing also includes markings already applied, and marks
                ' each one migrated or pending.
                arrLines.Add(String.Join("|", objRow("prd_id"), objRow("acct_id"), FnFmtDate(objRow("npa_dt")), _
                    FnFmtAmount(objRow("npa_amount")), If(IsDBNull(objRow("applied_dt")), "pending", "migrated")))
            Next
            FnSetFld("URL", FnWriteReport("NPA_Migration_" & FnFld("BrID"), arrLines), "TBLCONTROLDEF")
            Return FnReply(True)
        End Function

    End Class

End Namespace
