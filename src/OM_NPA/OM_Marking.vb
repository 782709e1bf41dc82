Imports WELNONO.DAL_WELNONO

Namespace OM_NPA

    ''' <summary>
    ''' NPA marking of a loan account (branch, product, account): NPA date, regularize date, NPA
    ''' amount and remarks, on the shared record cycle; Execute applies the authorised marking to
    ''' the account.
    ''' </summary>
    Public Class OM_Marking
        Inherits OM_RecordCycle

        Protected Overrides ReadOnly Property RecTable As String = "npa_marking"
        Protected Overrides ReadOnly Property FldTable As String = "NPA_tAcctDetl"
        Protected Overrides ReadOnly Property KeyFields As String() = {"BrID:br_id", "PrdID:prd_id", "AcctID:acct_id"}
        Protected Overrides ReadOnly Property DataFields As String() = {"NPADt:npa_dt:D", "RegularizeDt:regularize_dt:D", "NPAAmount:npa_amount:N", "Remarks:remarks"}

        ''' <summary>Fills the branch, product and account names, the account status and its balances.</summary>
        Protected Overrides Function FnDescribeKeys(ByVal blnRequired As Boolean) As String
            Dim StrBrId As String = FnFld("BrID", FldTable)
            Dim StrPrdId As String = FnFld("PrdID", FldTable)
            Dim StrAcctId As String = FnFld("AcctID", FldTable)
            For Each StrFld As String In {"DPrdID", "DAcctID"}
                FnSetFld(StrFld, "", FldTable)
            Next
            FnSetFld("AccStatus", "", "LON_tInstEnt")
            FnSetFld("RealBal", 0, "TBLCONTROL")
            FnSetFld("ShadowBal", 0, "TBLCONTROL")
            Dim StrErr As String = FnDescribeBranch(FldTable)
            If StrErr IsNot Nothing Then Return StrErr
            If StrPrdId <> "" Then
                FnSetFld("DPrdID", objDAL.FnGetValue("SELECT prd_desc FROM npa_product WHERE prd_id = @p0", StrPrdId), FldTable)
                If FnFld("DPrdID", FldTable) = "" Then Return "Product " & StrPrdId & " does not exist"
            End If
            If StrBrId <> "" AndAlso StrPrdId <> "" AndAlso StrAcctId <> "" Then
                Dim objAcct As DataTable = objDAL.FnGetDataTable("SELECT acct_name, acct_status, real_bal, shadow_bal FROM npa_account " & _
                    "WHERE br_id = @p0 AND prd_id = @p1 AND acct_id = @p2", StrBrId, StrPrdId, StrAcctId)
                If objAcct.Rows.Count = 0 Then Return "Account " & StrAcctId & " does not exist in branch " & StrBrId & " and product " & StrPrdId
                FnSetFld("DAcctID", objAcct.Rows(0)("acct_name"), FldTable)
                FnSetFld("AccStatus", objAcct.Rows(0)("acct_status"), "LON_tInstEnt")
                FnSetFld("RealBal", objAcct.Rows(0)("real_bal"), "TBLCONTROL")
                FnSetFld("ShadowBal", objAcct.Rows(0)("shadow_bal"), "TBLCONTROL")
            ElseIf blnRequired Then
                Return "Enter the branch, product and account"
            End If
            Return Nothing
        End Function

        ''' <summary>NPA date required and not after the business date; regularize date not before it; amount above zero; above the real balance only on override.</summary>
        Protected Overrides Function FnValidate(ByVal blnAllowOverride As Boolean) As String()
            Dim dtNpa, dtBusns, dtRegularize As Date
            If Not FnDate(FnFld("NPADt", FldTable), dtNpa) Then Return FnRefuse("Enter the NPA date as " & Global_asax.DateFormat)
            If FnDate(FnEnt("evBusnsDt"), dtBusns) AndAlso dtNpa > dtBusns Then Return FnRefuse("The NPA date is after the business date")
            If FnFld("RegularizeDt", FldTable) <> "" Then
                If Not FnDate(FnFld("RegularizeDt", FldTable), dtRegularize) Then Return FnRefuse("Enter the regularize date as " & Global_asax.DateFormat)
                If dtRegularize < dtNpa Then Return FnRefuse("The regularize date is before the NPA date")
            End If
            Dim decAmount As Decimal = FnDbValue("NPAAmount:npa_amount:N")
            If decAmount <= 0 Then Return FnRefuse("The NPA amount must be above zero")
            If Not blnAllowOverride AndAlso decAmount > CDec(FnFld("RealBal", "TBLCONTROL")) Then
                Return FnReply(False, "BREXCEPTIONS", "The NPA amount is above the real balance of the account.")
            End If
            Return Nothing
        End Function

        ''' <summary>Applies the authorised marking to its account: status NPA with the marking's date and amount.</summary>
        Protected Overrides Function FnExecute() As String()
            Dim objRec As DataRow = FnRecord("A")
            If objRec Is Nothing Then Return FnRefuse("Only an authorised marking can be executed")
            objDAL.FnExecute(FnApplyStmts(objRec))
            Return FnReply(True, "PROCESS", "Account " & CStr(objRec("acct_id")) & " is marked NPA")
        End Function

        ''' <summary>The statements that apply an authorised marking row to its account (status NPA with the marking's date and amount) and mark it applied.</summary>
        Friend Shared Function FnApplyStmts(ByVal objRec As DataRow) As Object()()
            Return { _
                clsWELNONO.FnStmt("UPDATE npa_account SET acct_status = 'NPA', npa_date = @p0, npa_amount = @p1 WHERE br_id = @p2 AND prd_id = @p3 AND acct_id = @p4", _
                                  objRec("npa_dt"), objRec("npa_amount"), objRec("br_id"), objRec("prd_id"), objRec("acct_id")), _
                clsWELNONO.FnStmt("UPDATE npa_marking SET applied_dt = now() WHERE rec_id = @p0", objRec("rec_id"))}
        End Function

        Protected Overrides Function FnPrint() As String()
            Return FnPrintScreen("NPA_Marking_" & FnFld("BrID", FldTable) & "_" & FnFld("PrdID", FldTable) & "_" & FnFld("AcctID", FldTable))
        End Function

    End Class

End Namespace
