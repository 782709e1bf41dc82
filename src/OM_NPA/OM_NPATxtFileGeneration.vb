Imports System.Globalization

Namespace OM_NPA

    ''' <summary>
    ''' NPA text file generation: writes one line per NPA account of a branch (or of all branches
    ''' when ChkAllBr is Y) whose NPA date lies between FromDt and ToDt.
    ''' </summary>
    Public Class OM_NPATxtFileGeneration
        Inherits OM_Base

        ''' <summary>
        ''' This screen stores no record, unlike the record-cycle screens; only the operating branch
        ''' from evBrId is put on the screen.
        ''' </summary>
        Public Function FnInitPage(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            FnSetFld("OprBrID", FnEnt("evBrId"))
            Return FnReply(True)
        End Function

        ''' <summary>Leaving the branch field fills the branch name.</summary>
        Public Function FnCallFrmUIEvent(ByVal StrXml As String, ByVal StrCtlName As String, ByVal StrEventName As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            ' Every control event, whatever StrCtlName and StrEventName say, describes the branch
            ' again; an empty BrID just clears its name without a refusal.
            Dim StrErr As String = FnDescribeBranch("TBLCONTROL")
            If StrErr IsNot Nothing Then Return FnRefuse(StrErr)
            Return FnReply(True)
        End Function

        ''' <summary>Execute (E) and Print (P) both write the text file and return its address in TBLCONTROLDEF.URL.</summary>
        Public Function FnSetToDB(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            ' evOprtnTag is not read, so every action reaches the same checks and the same file.
            ' ChkAllBr must be exactly Y after trimming.
            Dim blnAllBr As Boolean = FnFld("ChkAllBr") = "Y"
            Dim StrBrId As String = FnFld("BrID")
            Dim dtFrom, dtTo As Date
            If Not blnAllBr Then
                If StrBrId = "" Then Return FnRefuse("Enter the branch or check all branches")
                ' The branch is checked only when all branches are not chosen. With ChkAllBr Y,
                ' any BrID entered is also ignored by the query, because @p2 is True.
                If FnBranchName(StrBrId) Is Nothing Then Return FnRefuse("Branch " & StrBrId & " does not exist")
            End If
            If Not FnDate(FnFld("FromDt"), dtFrom) Then Return FnRefuse("Enter the from date as " & Global_asax.DateFormat)
            If Not FnDate(FnFld("ToDt"), dtTo) Then Return FnRefuse("Enter the to date as " & Global_asax.DateFormat)
            ' Equal dates pass and select one day, as BETWEEN in the query is inclusive.
            If dtFrom > dtTo Then Return FnRefuse("The from date is after the to date")

            Dim objRows As DataTable = objDAL.FnGetDataTable( _
                "SELECT br_id, prd_id, acct_id, acct_name, npa_date, npa_amount, real_bal FROM npa_account " & _
                "WHERE acct_status = 'NPA' AND npa_date BETWEEN @p0 AND @p1 AND (@p2 OR br_id = @p3) " & _
                "ORDER BY br_id, prd_id, acct_id", dtFrom, dtTo, blnAllBr, StrBrId)
            Dim arrLines As New List(Of String)
            For Each objRow As DataRow In objRows.Rows
                ' Each line has seven pipe-separated fields. Dates come out as dd/MM/yyyy and
                ' amounts with two decimals; for example, an npa_amount of 1500 becomes 1500.00.
                arrLines.Add(String.Join("|", objRow("br_id"), objRow("prd_id"), objRow("acct_id"), objRow("acct_name"), _
                    FnFmtDate(objRow("npa_date")), FnFmtAmount(objRow("npa_amount")), _
                    FnFmtAmount(objRow("real_bal"))))
            Next
            FnSetFld("URL", FnWriteReport("NPA_" & If(blnAllBr, "ALL", StrBrId) & "_" & dtFrom.ToString("yyyyMMdd") & "_" & dtTo.ToString("yyyyMMdd"), arrLines), "TBLCONTROLDEF")
            ' A range with no NPA accounts still writes an empty file and reports 0 accounts.
            Return FnReply(True, "PROCESS", "NPA text file written with " & arrLines.Count & " accounts")
        End Function

    End Class

End Namespace
