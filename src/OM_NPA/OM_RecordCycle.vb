Imports WELNONO.DAL_WELNONO

Namespace OM_NPA

    ''' <summary>
    ''' The record cycle the entry screens share (maker and checker): each screen names its table,
    ''' the dataset table of its fields, its key fields and its data fields. Rows of the table:
    ''' rec_status A authorised, U waiting for approval (rec_action N, M or D), F draft, H history.
    ''' The screen's tag (evOprtnTag) tells the action: N, M, V, U, G, H fetch; NC, MC store for
    ''' approval; NF, MF store a draft; A approves, R rejects, E executes, P prints; D deletes.
    ''' </summary>
    Public MustInherit Class OM_RecordCycle
        Inherits OM_Base

        ''' <summary>The table holding the records.</summary>
        Protected MustOverride ReadOnly Property RecTable As String
        ''' <summary>The dataset table holding the screen's key and data fields.</summary>
        Protected MustOverride ReadOnly Property FldTable As String
        ''' <summary>Key fields as "Field:column[:D]" (D a date).</summary>
        Protected MustOverride ReadOnly Property KeyFields As String()
        ''' <summary>Data fields as "Field:column[:D|:N]" (D a date, N a number).</summary>
        Protected MustOverride ReadOnly Property DataFields As String()

        ''' <summary>Fills the description fields of the keys entered; the refusal message for an unknown key (or, when blnRequired, a missing one), else Nothing.</summary>
        Protected MustOverride Function FnDescribeKeys(ByVal blnRequired As Boolean) As String
        ''' <summary>The rules checked on C; Nothing when they hold, else the refusal (BREXCEPTIONS for an overridable warning).</summary>
        Protected MustOverride Function FnValidate(ByVal blnAllowOverride As Boolean) As String()
        ''' <summary>Execute (E) and Print (P); the keys are checked and described before they run.</summary>
        Protected MustOverride Function FnExecute() As String()
        Protected MustOverride Function FnPrint() As String()

        Public Function FnInitPage(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            FnSetFld("OprBrID", FnEnt("evBrId"), "TBLCONTROL")
            FnSetFld("BusnsDt", FnEnt("evBusnsDt"), "TBLCONTROL")
            Return FnReply(True)
        End Function

        Public Function FnCallFrmUIEvent(ByVal StrXml As String, ByVal StrCtlName As String, ByVal StrEventName As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            Dim StrErr As String = FnDescribeKeys(False)
            If StrErr IsNot Nothing Then Return FnRefuse(StrErr)
            Return FnReply(True)
        End Function

        Public Function FnFetchFrmDB(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            Dim StrErr As String = FnDescribeKeys(True)
            If StrErr IsNot Nothing Then Return FnRefuse(StrErr)
            Select Case Left(FnEnt("evOprtnTag"), 1)
                Case "N"
                    If FnRecord("A") IsNot Nothing OrElse FnRecord("U") IsNot Nothing Then Return FnRefuse("A record with these keys already exists")
                    FnShowRecord(Nothing)
                    Return FnReply(True)
                Case "M", "V"
                    Return FnFetch(FnRecord("A"), "No authorised record with these keys")
                Case "U"
                    Return FnFetch(FnRecord("U"), "No record with these keys is waiting for approval")
                Case "G"
                    Return FnFetch(FnRecord("F"), "No draft with these keys")
                Case "H"
                    Return FnFetch(FnRecord("H"), "No earlier version of this record")
            End Select
            Return FnRefuse("Unknown action " & FnEnt("evOprtnTag"))
        End Function

        Public Function FnSetToDB(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            Dim StrTag As String = FnEnt("evOprtnTag")
            Dim StrErr As String = FnDescribeKeys(True)
            If StrErr IsNot Nothing Then Return FnRefuse(StrErr)
            Select Case StrTag
                Case "A"
                    Return FnApprove()
                Case "R"
                    Dim objWaiting As DataRow = FnRecord("U")
                    If objWaiting Is Nothing Then Return FnRefuse("No record with these keys is waiting for approval")
                    objDAL.FnExecute(clsWELNONO.FnStmt("DELETE FROM " & RecTable & " WHERE rec_id = @p0", objWaiting("rec_id")))
                    Return FnDone("Rejected", Nothing)
                Case "E"
                    Return FnExecute()
                Case "P"
                    Return FnPrint()
            End Select
            If Right(StrTag, 1) = "F" Then
                FnStore("F", Nothing)
                Return FnDone("Draft stored", "Draft")
            End If
            Dim blnAuthorised As Boolean = FnRecord("A") IsNot Nothing
            If Right(StrTag, 1) <> "C" Then Return FnRefuse("Unknown action " & StrTag)
            If Left(StrTag, 1) = "M" AndAlso Not blnAuthorised Then Return FnRefuse("No authorised record with these keys")
            If Left(StrTag, 1) = "M" AndAlso FnRecord("U") IsNot Nothing Then Return FnRefuse("A change of this record is already waiting for approval")
            If Left(StrTag, 1) <> "M" AndAlso (blnAuthorised OrElse FnRecord("U") IsNot Nothing) Then Return FnRefuse("A record with these keys already exists")
            Dim arrRefusal() As String = FnValidate(blnAllowOverride)
            If arrRefusal IsNot Nothing Then Return arrRefusal
            FnStore("U", If(blnAuthorised, "M", "N"), "F")
            Return FnDone("Stored, waiting for approval", "Unauthorised")
        End Function

        ''' <summary>Puts the deletion of the authorised record up for approval.</summary>
        Public Function FnDeleteFrmDB(ByVal StrXml As String, ByVal blnAllowOverride As Boolean) As String()
            FnLoad(StrXml)
            Dim objRec As DataRow = FnRecord("A")
            If objRec Is Nothing Then Return FnRefuse("No authorised record with these keys")
            If FnRecord("U") IsNot Nothing Then Return FnRefuse("A change of this record is already waiting for approval")
            FnShowRecord(objRec)
            FnStore("U", "D")
            FnSetEnt("evRecModifiedStatus", "Y")
            Return FnDone("Deletion waiting for approval", "Unauthorised")
        End Function

        ''' <summary>Approves the waiting record: the checker must not be its maker; the replaced version becomes history.</summary>
        Private Function FnApprove() As String()
            Dim objWaiting As DataRow = FnRecord("U")
            If objWaiting Is Nothing Then Return FnRefuse("No record with these keys is waiting for approval")
            If CStr(objWaiting("maker_id")) = FnEnt("evUsrId") Then Return FnRefuse("The maker of a record cannot approve it")
            Dim StrKeys As String = FnKeyWhere(1)
            Dim arrStmts As New List(Of Object())
            If CStr(objWaiting("rec_action")) = "D" Then
                arrStmts.Add(FnStmtWithKeys("DELETE FROM " & RecTable & " WHERE rec_status <> @p0 AND " & StrKeys, "F"))
            Else
                arrStmts.Add(FnStmtWithKeys("UPDATE " & RecTable & " SET rec_status = 'H' WHERE rec_status = @p0 AND " & StrKeys, "A"))
                arrStmts.Add(clsWELNONO.FnStmt("UPDATE " & RecTable & " SET rec_status = 'A', checker_id = @p0, checker_dt = now() WHERE rec_id = @p1", _
                                               FnEnt("evUsrId"), objWaiting("rec_id")))
            End If
            objDAL.FnExecute(arrStmts.ToArray())
            Return FnDone("Approved", If(CStr(objWaiting("rec_action")) = "D", "Deleted", "Authorised"))
        End Function

        ''' <summary>The OM class of an entry screen, or Nothing.</summary>
        Public Shared Function FnForScreen(ByVal StrScrId As String) As OM_RecordCycle
            Select Case StrScrId
                Case "UL_NPA_Marking_Add", "UL_NPA_Marking_View"
                    Return New OM_Marking
                Case "UL_NPA_Migration_Add"
                    Return New OM_NPAMigration
                Case "UL_NPAConsolidation_Add"
                    Return New OM_NPAConsolidation
            End Select
            Return Nothing
        End Function

        ''' <summary>The ids of the records waiting for approval with the key values (in the order of KeyFields).</summary>
        Public Function FnWaitingIds(ByVal arrKeys() As String) As String()
            Dim objValues As New List(Of Object) From {"U"}
            For i As Integer = 0 To KeyFields.Length - 1
                Dim dtKey As Date
                Dim StrKey As String = If(i < arrKeys.Length, arrKeys(i), "")
                objValues.Add(If(Split(KeyFields(i), ":").Length > 2 AndAlso FnDate(StrKey, dtKey), CObj(dtKey), StrKey))
            Next
            Return objDAL.FnGetDataTable("SELECT rec_id FROM " & RecTable & " WHERE rec_status = @p0 AND " & FnKeyWhere(1), objValues.ToArray()) _
                .Rows.Cast(Of DataRow)().Select(Function(objRow) CStr(objRow(0))).ToArray()
        End Function

        ''' <summary>Stores the screen's record with the status, maker evUsrId, replacing the record of that status and those of the statuses arrAlsoReplaced.</summary>
        Private Sub FnStore(ByVal StrStatus As String, ByVal StrAction As String, ByVal ParamArray arrAlsoReplaced() As String)
            Dim arrCols As New List(Of String)
            Dim arrValues As New List(Of Object)
            For Each StrSpec As String In KeyFields.Concat(DataFields)
                arrCols.Add(Split(StrSpec, ":")(1))
                arrValues.Add(FnDbValue(StrSpec))
            Next
            arrValues.AddRange({StrStatus, StrAction, FnEnt("evUsrId")})
            arrCols.AddRange({"rec_status", "rec_action", "maker_id"})
            objDAL.FnExecute(FnStmtWithKeys("DELETE FROM " & RecTable & " WHERE rec_status = ANY(@p0) AND " & FnKeyWhere(1), arrAlsoReplaced.Append(StrStatus).ToArray()), _
                clsWELNONO.FnStmt("INSERT INTO " & RecTable & " (" & String.Join(", ", arrCols) & ") VALUES (" & _
                                  String.Join(", ", arrValues.Select(Function(objValue, i) "@p" & i)) & ")", arrValues.ToArray()))
        End Sub

        ''' <summary>The record of the screen's keys with the status (the newest history row for H), or Nothing.</summary>
        Protected Function FnRecord(ByVal StrStatus As String) As DataRow
            Dim objRows As DataTable = objDAL.FnGetDataTable("SELECT * FROM " & RecTable & " WHERE rec_status = @p0 AND " & FnKeyWhere(1) & _
                                                             " ORDER BY rec_id DESC LIMIT 1", FnKeyValues(StrStatus))
            Return If(objRows.Rows.Count = 0, Nothing, objRows.Rows(0))
        End Function

        Private Function FnFetch(ByVal objRec As DataRow, ByVal StrMissing As String) As String()
            If objRec Is Nothing Then Return FnRefuse(StrMissing)
            FnShowRecord(objRec)
            Return FnReply(True)
        End Function

        ''' <summary>Puts a record's data fields and status on the screen (Nothing empties them).</summary>
        Protected Sub FnShowRecord(ByVal objRec As DataRow)
            For Each StrSpec As String In DataFields
                Dim arrSpec() As String = Split(StrSpec, ":")
                Dim objValue As Object = If(objRec Is Nothing, Nothing, objRec(arrSpec(1)))
                If arrSpec.Length > 2 AndAlso arrSpec(2) = "D" Then objValue = FnFmtDate(objValue)
                FnSetFld(arrSpec(0), If(objValue, If(arrSpec.Length > 2 AndAlso arrSpec(2) = "N", CObj(0), "")), FldTable)
            Next
            If objRec Is Nothing Then Exit Sub
            Dim StrStatus As String = CStr(objRec("rec_status"))
            Dim StrWaiting As String = If(StrStatus = "U", objRec("rec_action") & "", If(StrStatus = "A", FnRecordAction("U"), ""))
            FnSetEnt("evRecStatus", FnStatusName(StrStatus))
            FnSetEnt("evRecModifiedStatus", If(StrWaiting = "D", "Y", ""))
            FnSetEnt("evModifiedBy", CStr(objRec("maker_id")))
            FnSetEnt("evModifiedDate", FnFmtTime(objRec("maker_dt")))
        End Sub

        Private Function FnRecordAction(ByVal StrStatus As String) As String
            Dim objRec As DataRow = FnRecord(StrStatus)
            Return If(objRec Is Nothing, "", objRec("rec_action") & "")
        End Function

        Private Shared Function FnStatusName(ByVal StrStatus As String) As String
            Select Case StrStatus
                Case "A" : Return "Authorised"
                Case "U" : Return "Unauthorised"
                Case "F" : Return "Draft"
            End Select
            Return "History"
        End Function

        ''' <summary>Success with a PROCESS message; StrStatus, when given, goes to the status bar with the user and time.</summary>
        Private Function FnDone(ByVal StrText As String, ByVal StrStatus As String) As String()
            If StrStatus IsNot Nothing Then
                FnSetEnt("evRecStatus", StrStatus)
                FnSetEnt("evModifiedBy", FnEnt("evUsrId"))
                FnSetEnt("evModifiedDate", FnFmtTime(Now))
            End If
            Return FnReply(True, "PROCESS", StrText)
        End Function

        ''' <summary>Fills the branch name; the branch and the date fields named must be valid when given or required.</summary>
        Protected Function FnDescribeBranchAndDates(ByVal blnRequired As Boolean, ByVal ParamArray arrDates() As String) As String
            Dim StrErr As String = FnDescribeBranch(FldTable)
            If StrErr IsNot Nothing Then Return StrErr
            If blnRequired AndAlso FnFld("BrID", FldTable) = "" Then Return "Enter the branch"
            Dim dtValue As Date
            For Each StrFld As String In arrDates
                If (blnRequired OrElse FnFld(StrFld, FldTable) <> "") AndAlso Not FnDate(FnFld(StrFld, FldTable), dtValue) Then
                    Return "Enter the dates as " & Global_asax.DateFormat
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Writes a plain report of the record on screen (caption: value for the keys, their descriptions and the data fields).</summary>
        Protected Function FnPrintScreen(ByVal StrName As String) As String()
            Dim objCaptions As New Xml.XmlDocument
            objCaptions.LoadXml(ScrXmlCaption)
            Dim arrLines As New List(Of String)
            For Each StrSpec As String In KeyFields.Concat(DataFields)
                Dim StrFld As String = Split(StrSpec, ":")(0)
                Dim objCaption As Xml.XmlNode = objCaptions.SelectSingleNode("DETAIL/Table[PageCtlName='" & StrFld & "']/PageCtlCaption")
                Dim StrValue As String = FnFld(StrFld, FldTable)
                If dsFlds.Tables(FldTable).Columns.Contains("D" & StrFld) Then StrValue &= " " & FnFld("D" & StrFld, FldTable)
                arrLines.Add(If(objCaption Is Nothing, StrFld, objCaption.InnerText) & ": " & New WELNONOFRW.FRW.TTDeveloper.Encoder().Decode(StrValue))
            Next
            FnSetFld("URL", FnWriteReport(StrName, arrLines), "TBLCONTROLDEF")
            Return FnReply(True)
        End Function

        ''' <summary>"col1 = @pN AND col2 = @pN+1 …" for the key columns, numbering from intFirst.</summary>
        Protected Function FnKeyWhere(ByVal intFirst As Integer) As String
            Return String.Join(" AND ", KeyFields.Select(Function(StrSpec, i) Split(StrSpec, ":")(1) & " = @p" & (intFirst + i)))
        End Function

        ''' <summary>The first value followed by the screen's key values, for a statement built with FnKeyWhere(1).</summary>
        Private Function FnKeyValues(ByVal objFirst As Object) As Object()
            Return {objFirst}.Concat(KeyFields.Select(Function(StrSpec) FnDbValue(StrSpec))).ToArray()
        End Function

        Private Function FnStmtWithKeys(ByVal StrSql As String, ByVal objFirst As Object) As Object()
            Return clsWELNONO.FnStmt(StrSql, FnKeyValues(objFirst))
        End Function

        ''' <summary>The database value of a screen field: a Date for D (Nothing when empty or no date), a Decimal for N.</summary>
        Protected Function FnDbValue(ByVal StrSpec As String) As Object
            Dim arrSpec() As String = Split(StrSpec, ":")
            Dim StrValue As String = FnFld(arrSpec(0), FldTable)
            If arrSpec.Length < 3 Then Return StrValue
            If arrSpec(2) = "N" Then Return If(StrValue = "", 0D, CDec(Val(StrValue)))
            Dim dtValue As Date
            Return If(FnDate(StrValue, dtValue), CObj(dtValue), Nothing)
        End Function

    End Class

End Namespace
