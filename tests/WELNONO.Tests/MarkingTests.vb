''' <summary>NPA Marking (menu M0501): the entry screen and its record cycle, tried as a user would.</summary>
Public Class MarkingTests

    ''' <summary>The keys of an account; accounts 2xxx are of branch B002, the others of B001.</summary>
    Friend Shared Function Keys(ByVal StrAcct As String, Optional ByVal StrPrd As String = "TL") As Dictionary(Of String, String)
        ' The branch follows from the first digit of the account: "2013" gives B002 and "1013"
        ' gives B001; the product defaults to TL, and callers pass CC for accounts of that
        ' product.
        Return NpaBrowser.Changes("TXTBrID", If(StrAcct.StartsWith("2"), "B002", "B001"), "TXTPrdID", StrPrd, "TXTAcctID", StrAcct)
    End Function

    ''' <summary>
    ''' Always posts all four entry fields, so an empty regularise date or remarks is sent as "" and
    ''' replaces whatever the page held.
    ''' </summary>
    Friend Shared Function Entry(ByVal StrNpaDt As String, ByVal StrAmount As String, Optional ByVal StrRegDt As String = "", Optional ByVal StrRemarks As String = "") As Dictionary(Of String, String)
        Return NpaBrowser.Changes("TTDNPADt", StrNpaDt, "TTNNPAAmount", StrAmount, "TTDRegularizeDt", StrRegDt, "MULRemarks", StrRemarks)
    End Function

    ''' <summary>Signs in, opens the screen and runs the action with the keys.</summary>
    Friend Shared Function OnKeys(ByVal StrUsr As String, ByVal StrLetter As String, ByVal StrAcct As String, Optional ByVal StrPrd As String = "TL") As NpaBrowser
        ' Each call signs in with a new browser, so no session state carries over between users or
        ' actions.
        Return NpaBrowser.ActedOn(StrUsr, "M0501", StrLetter, Keys(StrAcct, StrPrd))
    End Function

    ''' <summary>Adds a marking as MAKER1 and has CHECKER1 approve it.</summary>
    Friend Shared Sub AddApproved(ByVal StrAcct As String, ByVal StrNpaDt As String, ByVal StrAmount As String, Optional ByVal StrPrd As String = "TL")
        ' The confirm leaves a pending row and the checker's approval makes it the authorised one
        ' that Modify, View and the migration run look for; the count checks this before the
        ' caller goes on.
        OnKeys("MAKER1", "N", StrAcct, StrPrd).Tool("C", Entry(StrNpaDt, StrAmount))
        OnKeys("CHECKER1", "U", StrAcct, StrPrd).Tool("A")
        Assert.Equal(1L, Marking("'A'", StrAcct))
    End Sub

    ''' <summary>
    ''' StrStatuses is put into the IN list as it stands, so callers pass quoted letters such as
    ''' "'A'" or "'U'", while the account goes in as a value.
    ''' </summary>
    Friend Shared Function Marking(ByVal StrStatuses As String, ByVal StrAcct As String) As Long
        Return DbValue("SELECT COUNT(*) FROM npa_marking WHERE acct_id = @p0 AND rec_status IN (" & StrStatuses & ")", StrAcct)
    End Function

    <Fact>
    Public Sub OpensFromTheMenuWithCaptionsDateAndToolbar()
        ' After opening, the header shows the business date, the hidden tag holds the letters of
        ' the toolbar, and the operating branch of MAKER1 comes as a hidden field.
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0501")
        Assert.Equal("NPA Marking", objBrowser.Text("LTXTPGCaption"))
        Assert.Equal("NPA Date", objBrowser.Text("LTTDNPADt_TEXT"))
        Assert.Equal("15/12/2026", objBrowser.Text("tdBusDt"))
        Assert.Equal("NMCFGUARDHVPELZ", objBrowser.Field("HdnStrTag"))
        Assert.Equal("B001", objBrowser.Field("HDNOprBrID"))
    End Sub

    <Fact>
    Public Sub LeavingTheKeysFillsTheAccountAndAnUnknownAccountIsRefused()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0501")
        ' Leaving the key fields posts through btnHidden; the page fills the branch, product and
        ' account names, the account status and the real and shadow balances.
        objBrowser.Post("btnHidden", Keys("1007"))
        Assert.Equal("Main Branch", objBrowser.Field("DTXTBrID"))
        Assert.Equal("Term Loan", objBrowser.Field("DTXTPrdID"))
        Assert.Equal("Jaya Exports", objBrowser.Field("DTXTAcctID"))
        Assert.Equal("REGULAR", objBrowser.Field("TXTAccStatus"))
        Assert.Equal("75000", objBrowser.Field("TTCRealBal"))
        Assert.Equal("74000", objBrowser.Field("TTCShadowBal"))

        objBrowser.Post("btnHidden", Keys("9999"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>Account 9999 does not exist", objBrowser.Message())
    End Sub

    <Fact>
    Public Sub AddStoresTheMarkingWaitingForApprovalOnce()
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "N", "1003")
        Assert.Equal("", objBrowser.Message())
        objBrowser.Tool("C", Entry("01/11/2026", "20000", "31/12/2026", "overdue"))
        Assert.Contains("<PROCESS><MSGVALUE>Stored, waiting for approval", objBrowser.Message())
        Assert.Equal("Unauthorised", objBrowser.Text("sbRecStatus"))
        ' The row is read from the table to check the maker and that the pending row carries
        ' action N.
        Assert.Equal("MAKER1", CStr(DbValue("SELECT maker_id FROM npa_marking WHERE acct_id = '1003' AND rec_status = 'U' AND rec_action = 'N'")))

        ' A second N on the same keys is refused while the pending row exists.
        Assert.Contains("<VALIDATIONS><MSGVALUE>A record with these keys already exists", OnKeys("MAKER1", "N", "1003").Message())
    End Sub

    <Fact>
    Public Sub ConfirmRulesRefuseOrWarnAndStoreNothing()
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "N", "1009", "CC")
        ' Each case breaks one rule: a missing NPA date, an NPA date one day after the business
        ' date, a regularise date before the NPA date, and a zero amount; each gives a validation
        ' and stores nothing.
        For Each objCase In {Entry("", "1000"), Entry("16/12/2026", "1000"), Entry("01/11/2026", "1000", "31/10/2026"), Entry("01/11/2026", "0")}
            objBrowser.Tool("C", objCase)
            Assert.Contains("<VALIDATIONS>", objBrowser.Message())
        Next
        Assert.Equal(0L, Marking("'U'", "1009"))

        ' This amount is one the page reports as above the real balance, so it asks a yes/no
        ' question rather than refusing; the answer goes through btnHdnErrMsg, N stores nothing
        ' and Y stores the amount as entered.
        objBrowser.Tool("C", Entry("01/11/2026", "26000"))
        Assert.Contains("<BREXCEPTIONS><MSGVALUE>The NPA amount is above the real balance of the account. Do you want to continue?", objBrowser.Message())
        Assert.Contains("'yesno'", objBrowser.Html)
        objBrowser.Post("btnHdnErrMsg", NpaBrowser.Changes("HdnErrMsgvalue", "N"))
        Assert.Equal(0L, Marking("'U'", "1009"))

        objBrowser.Tool("C", Entry("01/11/2026", "26000"))
        objBrowser.Post("btnHdnErrMsg", NpaBrowser.Changes("HdnErrMsgvalue", "Y"))
        Assert.Contains("<PROCESS>", objBrowser.Message())
        Assert.Equal(26000D, CDec(DbValue("SELECT npa_amount FROM npa_marking WHERE acct_id = '1009' AND rec_status = 'U'")))
    End Sub

    <Fact>
    Public Sub ModifyLoadsTheAuthorisedMarkingAndStoresAChange()
        ' Modify needs an authorised record, so one is added and approved first; the change is
        ' stored as a pending row with action M.
        AddApproved("1010", "01/10/2026", "30000", "CC")
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "M", "1010", "CC")
        Assert.Equal("01/10/2026", objBrowser.Field("TTDNPADt"))
        Assert.Equal("30000", objBrowser.Field("TTNNPAAmount"))
        Assert.Equal("Authorised", objBrowser.Text("sbRecStatus"))
        objBrowser.Tool("C", Entry("02/10/2026", "31000"))
        Assert.Contains("<PROCESS>", objBrowser.Message())
        Assert.Equal("M", CStr(DbValue("SELECT rec_action FROM npa_marking WHERE acct_id = '1010' AND rec_status = 'U'")))

        ' No test approves a marking for 1011, so M finds no authorised record and is refused.
        Assert.Contains("<VALIDATIONS><MSGVALUE>No authorised record", OnKeys("MAKER1", "M", "1011").Message())
    End Sub

    <Fact>
    Public Sub DraftIsStoredAndBroughtBackWithRemarksAsTyped()
        ' The remarks hold double quotes, an apostrophe, an ampersand and angle brackets; the
        ' round trip through the draft must give back exactly the same text.
        Const StrRemarks As String = "Said ""it's late"" & <soon> 5 > 3"
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "N", "1011")
        objBrowser.Tool("F", Entry("05/11/2026", "1500", "", StrRemarks))
        Assert.Contains("<PROCESS><MSGVALUE>Draft stored", objBrowser.Message())

        objBrowser = OnKeys("MAKER1", "G", "1011")
        Assert.Equal("05/11/2026", objBrowser.Field("TTDNPADt"))
        Assert.Equal("1500", objBrowser.Field("TTNNPAAmount"))
        Assert.Equal(StrRemarks, objBrowser.Field("MULRemarks"))
        ' Confirming the draft that G loaded makes it a pending record, after which G finds no
        ' draft for these keys.
        objBrowser.Tool("C")
        Assert.Contains("<PROCESS><MSGVALUE>Stored, waiting for approval", objBrowser.Message())
        Assert.Contains("<VALIDATIONS><MSGVALUE>No draft with these keys", OnKeys("MAKER1", "G", "1011").Message())
    End Sub

    <Fact>
    Public Sub DeletePutsTheDeletionUpForApproval()
        AddApproved("1012", "01/09/2026", "10000")
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "M", "1012")
        ' D on an authorised marking stores a pending row with action D, and the page's modified
        ' flag shows Y.
        objBrowser.Tool("D")
        Assert.Contains("<PROCESS><MSGVALUE>Deletion waiting for approval", objBrowser.Message())
        Assert.Equal("Y", objBrowser.Text("sbRecModifiedStatus"))
        Assert.Equal("D", CStr(DbValue("SELECT rec_action FROM npa_marking WHERE acct_id = '1012' AND rec_status = 'U'")))

        objBrowser = OnKeys("MAKER1", "M", "1012")
        ' While the deletion waits, a further change to the same keys is refused.
        objBrowser.Tool("C", Entry("01/09/2026", "11000"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>A change of this record is already waiting for approval", objBrowser.Message())
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFieldsAndCancelReturnsToTheStart()
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "N", "1005")
        ' The values are posted through btnHidden so the page holds them before L; L empties the
        ' entry fields, and Z also clears the keys and their names.
        objBrowser.Post("btnHidden", Entry("01/11/2026", "500"))
        objBrowser.Tool("L")
        Assert.Equal("", objBrowser.Field("TTDNPADt"))
        Assert.Equal("", objBrowser.Field("TTNNPAAmount"))
        objBrowser.Tool("Z")
        Assert.Equal("", objBrowser.Field("TXTAcctID"))
        Assert.Equal("", objBrowser.Field("DTXTAcctID"))
        ' The input tag is found by id in the HTML because Field does not tell whether a field is
        ' disabled; after Z the account must be open for typing.
        Assert.DoesNotContain("disabled", Regex.Match(objBrowser.Html, "<input[^>]*id=""TXTAcctID""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub PrintOpensAReportOfTheMarkingOnScreen()
        Dim objBrowser As NpaBrowser = OnKeys("MAKER1", "N", "1008")
        ' P needs no stored record: the report opened through window.open shows the values just
        ' posted together with the account name.
        objBrowser.Tool("P", Entry("03/11/2026", "4200", "", "see file"))
        Dim StrReport As String = objBrowser.GetText(objBrowser.OpenedUrl())
        Assert.Contains("NPA Date: 03/11/2026", StrReport)
        Assert.Contains("Remarks: see file", StrReport)
        Assert.Contains("Kamal Builders", StrReport)
    End Sub

    <Fact>
    Public Sub GetItOpensTheScreenWithTheRecordInTheMode()
        AddApproved("1006", "01/08/2026", "12000", "CC")
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0505")
        ' The GetIt string is tilde-separated: a leading code, the letter M, then branch, product
        ' and account; the page sends the browser to the entry page with that authorised marking
        ' loaded.
        objBrowser.Post("btnGetIt", NpaBrowser.Changes("txtGetIt", "NPAMRK~M~B001~CC~1006"))
        Assert.Contains("UL_NPA_Marking_Add.aspx", objBrowser.Url)
        Assert.Equal("01/08/2026", objBrowser.Field("TTDNPADt"))
        Assert.Equal("12000", objBrowser.Field("TTNNPAAmount"))
    End Sub

End Class
