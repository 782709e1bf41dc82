Imports WELNONO.DAL_WELNONO

Namespace OM_NPA

    ''' <summary>
    ''' NPA consolidation requests (branch, as-on date) on the shared record cycle; Execute stores
    ''' and shows the count of the branch's NPA accounts with NPA date on or before the date and
    ''' the totals of their NPA amounts and real balances.
    ''' </summary>
    Public Class OM_NPAConsolidation
        Inherits OM_RecordCycle

        Protected Overrides ReadOnly Property RecTable As String = "npa_consolidation"
        Protected Overrides ReadOnly Property FldTable As String = "TBLCONTROL"
        ''' <summary>
        ''' The stored record carries only these two keys because DataFields is empty; FnDbValue
        ''' turns AsOnDate into a Date, or Nothing when it does not parse.
        ''' </summary>
        Protected Overrides ReadOnly Property KeyFields As String() = {"BrID:br_id", "AsOnDate:as_on_dt:D"}
        Protected Overrides ReadOnly Property DataFields As String() = {}

        Protected Overrides Function FnDescribeKeys(ByVal blnRequired As Boolean) As String
            Return FnDescribeBranchAndDates(blnRequired, "AsOnDate")
        End Function

        Protected Overrides Function FnValidate(ByVal blnAllowOverride As Boolean) As String()
            Dim dtBusns As Date
            ' This runs only for the C tags, after FnDescribeKeys(True) has required AsOnDate to
            ' parse, so CDate gets a real date. When evBusnsDt is not a date the comparison is
            ' skipped and the request passes.
            If FnDate(FnEnt("evBusnsDt"), dtBusns) AndAlso CDate(FnDbValue(KeyFields(1))) > dtBusns Then Return FnRefuse("The as-on date is after the business date")
            Return Nothing
        End Function

        Private Function FnFigures(ByVal objRow As DataRow) As String
            Return "Branch " & CStr(objRow("br_id")) & " as on " & FnFmtDate(objRow("as_on_dt")) & ": " & CStr(objRow("npa_count")) & " NPA accounts, NPA amount " & _
                FnFmtAmount(objRow("npa_amount")) & ", real balance " & FnFmtAmount(objRow("real_bal"))
        End Function

        ''' <summary>
        ''' The ON CONFLICT target in FnExecute needs a unique key on branch and date, so this
        ''' returns at most one row.
        ''' </summary>
        Private Function FnStoredRun() As DataTable
            Return objDAL.FnGetDataTable("SELECT * FROM npa_consolidation_run WHERE br_id = @p0 AND as_on_dt = @p1", FnDbValue(KeyFields(0)), FnDbValue(KeyFields(1)))
        End Function

        Protected Overrides Function FnExecute() As String()
            ' An aggregate without GROUP BY yields one row even when no account matches, so a
            ' branch with no NPA accounts stores 0, 0.00 and 0.00. A second run for the same
            ' branch and date overwrites the figures, run_by and run_at. @p0 and @p1 are each used
            ' twice in the statement.
            objDAL.FnExecute(clsWELNONO.FnStmt( _
                "INSERT INTO npa_consolidation_run (br_id, as_on_dt, npa_count, npa_amount, real_bal, run_by) " & _
                "SELECT @p0, @p1, COUNT(*), COALESCE(SUM(npa_amount), 0), COALESCE(SUM(real_bal), 0), @p2 FROM npa_account " & _
                "WHERE br_id = @p0 AND acct_status = 'NPA' AND npa_date <= @p1 " & _
                "ON CONFLICT (br_id, as_on_dt) DO UPDATE SET npa_count = EXCLUDED.npa_count, npa_amount = EXCLUDED.npa_amount, " & _
                "real_bal = EXCLUDED.real_bal, run_by = EXCLUDED.run_by, run_at = now()", _
                FnDbValue(KeyFields(0)), FnDbValue(KeyFields(1)), FnEnt("evUsrId")))
            ' Rows(0) needs no check because the upsert above always inserts or updates this row.
            Return FnReply(True, "PROCESS", FnFigures(FnStoredRun().Rows(0)))
        End Function

        Protected Overrides Function FnPrint() As String()
            Dim objRun As DataTable = FnStoredRun()
            If objRun.Rows.Count = 0 Then Return FnRefuse("No consolidation is stored for this branch and date")
            FnSetFld("URL", FnWriteReport("NPA_Consolidation_" & FnFld("BrID"), {FnFigures(objRun.Rows(0)), _
                "Run by " & CStr(objRun.Rows(0)("run_by")) & " at " & FnFmtTime(objRun.Rows(0)("run_at"))}), "TBLCONTROLDEF")
            Return FnReply(True)
        End Function

    End Class

End Namespace
