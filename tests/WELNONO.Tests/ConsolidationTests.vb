''' <summary>NPA Consolidation (menu M0504): consolidation requests on the record cycle and the consolidation run.</summary>
Public Class ConsolidationTests

    ''' <summary>
    ''' Builds the two key fields of a consolidation request, branch and as-on date, as name-value
    ''' pairs for posting; the date goes in day/month/year form, as the screen shows it.
    ''' </summary>
    Private Shared Function Request(ByVal StrBr As String, ByVal StrAsOn As String) As Dictionary(Of String, String)
        Return NpaBrowser.Changes("TXTBrID", StrBr, "TTDAsOnDate", StrAsOn)
    End Function

    ''' <summary>
    ''' Counts stored requests with the given record status for one as-on date; the column is
    ''' formatted with to_char as DD/MM/YYYY, so StrAsOn only matches when written that way.
    ''' </summary>
    Private Shared Function Requests(ByVal StrStatus As String, ByVal StrAsOn As String) As Long
        Return DbValue("SELECT COUNT(*) FROM npa_consolidation WHERE rec_status = @p0 AND to_char(as_on_dt, 'DD/MM/YYYY') = @p1", StrStatus, StrAsOn)
    End Function

    <Fact>
    Public Sub OpensFromTheMenuAndLooksUpTheBranch()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0504")
        Assert.Equal("NPA Consolidation", objBrowser.Text("LTXTPGCaption"))
        ' Posting through btnHidden, as when the user leaves the branch field, makes the page fill
        ' the branch description; an unknown id comes back as a validation message instead.
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B001"))
        Assert.Equal("Main Branch", objBrowser.Field("DTXTBrID"))
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B404"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>Branch B404 does not exist", objBrowser.Message())
    End Sub

    <Fact>
    Public Sub RequestIsAddedApprovedModifiedViewedAndDeleted()
        Dim objRequest = Request("B002", "31/01/2026")
        ' MAKER1 adds and confirms the request, and the same user is then refused approval, so the
        ' approval that makes the count 1 has to come from CHECKER1.
        NpaBrowser.ActedOn("MAKER1", "M0504", "N", objRequest).Tool("C")
        Dim objMaker As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0504", "U", objRequest)
        objMaker.Tool("A")
        Assert.Contains("<VALIDATIONS><MSGVALUE>The maker of a record cannot approve it", objMaker.Message())
        NpaBrowser.ActedOn("CHECKER1", "M0504", "U", objRequest).Tool("A")
        Assert.Equal(1L, Requests("A", "31/01/2026"))

        ' Once a modification is approved, the H action shows the earlier row with the status
        ' History.
        NpaBrowser.ActedOn("MAKER1", "M0504", "M", objRequest).Tool("C")
        NpaBrowser.ActedOn("CHECKER1", "M0504", "U", objRequest).Tool("A")
        Assert.Equal("History", NpaBrowser.ActedOn("MAKER1", "M0504", "H", objRequest).Text("sbRecStatus"))

        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0504", "V", objRequest)
        Assert.Contains("UL_NPAConsolidation_View.aspx", objBrowser.Url)
        Assert.Equal("31/01/2026", objBrowser.Field("TTDAsOnDate"))
        ' M on the view page hands over to the entry page, which keeps the as-on date and shows
        ' the record as authorised.
        objBrowser.Tool("M")
        Assert.Contains("_Add.aspx", objBrowser.Url)
        Assert.Equal("Authorised", objBrowser.Text("sbRecStatus"))
        Assert.Equal("31/01/2026", objBrowser.Field("TTDAsOnDate"))

        ' A deletion waits for approval like any change; only after CHECKER1 approves it does the
        ' authorised count for the date fall to zero.
        NpaBrowser.ActedOn("MAKER1", "M0504", "M", objRequest).Tool("D")
        NpaBrowser.ActedOn("CHECKER1", "M0504", "U", objRequest).Tool("A")
        Assert.Equal(0L, Requests("A", "31/01/2026"))
    End Sub

    <Fact>
    Public Sub DraftRejectClearCancelAndADateAfterTheBusinessDate()
        Dim objRequest = Request("B002", "28/02/2026")
        ' F stores a draft and G brings it back with its date; confirming with N and then L shows
        ' that clear empties the date on the page after the pending row is stored.
        NpaBrowser.ActedOn("MAKER1", "M0504", "N", objRequest).Tool("F")
        Assert.Equal("28/02/2026", NpaBrowser.ActedOn("MAKER1", "M0504", "G", objRequest).Field("TTDAsOnDate"))
        Dim objMaker As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0504", "N", objRequest)
        objMaker.Tool("C")
        objMaker.Tool("L")
        Assert.Equal("", objMaker.Field("TTDAsOnDate"))
        ' CHECKER1 rejects the pending request with R, which leaves no unauthorised row for the
        ' date.
        NpaBrowser.ActedOn("CHECKER1", "M0504", "U", objRequest).Tool("R")
        Assert.Equal(0L, Requests("U", "28/02/2026"))

        ' This as-on date is one day after the business date that MarkingTests reads from the
        ' header, so confirm is refused and no row is stored; Z then cancels back to an empty
        ' date.
        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0504", "N", Request("B002", "16/12/2026"))
        objBrowser.Tool("C")
        Assert.Contains("<VALIDATIONS><MSGVALUE>The as-on date is after the business date", objBrowser.Message())
        Assert.Equal(0L, Requests("U", "16/12/2026"))
        objBrowser.Tool("Z")
        Assert.Equal("", objBrowser.Field("TTDAsOnDate"))
    End Sub

    <Fact>
    Public Sub ExecuteStoresTheFiguresOfEachBranchAndDate()
        ' E runs at once for the branch and date given, with no approval step; the counts and
        ' amounts asserted come from account data no test here creates, so they rest on the seeded
        ' database.
        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0504", "E", Request("B001", "31/12/2025"))
        Assert.Contains("<PROCESS><MSGVALUE>Branch B001 as on 31/12/2025: 3 NPA accounts, NPA amount 160000.00, real balance 230000.00", objBrowser.Message())
        objBrowser.Tool("E", Request("B001", "31/03/2025"))
        Assert.Contains("Branch B001 as on 31/03/2025: 2 NPA accounts, NPA amount 80000.00, real balance 150000.00", objBrowser.Message())
        objBrowser.Tool("E", Request("B002", "31/12/2025"))
        Assert.Contains("Branch B002 as on 31/12/2025: 1 NPA accounts, NPA amount 90000.00, real balance 95000.00", objBrowser.Message())
        ' Each run's figures are also kept per branch and date; here as_on_dt is compared in ISO
        ' form, since the column is not formatted.
        Assert.Equal(3L, CLng(DbValue("SELECT npa_count FROM npa_consolidation_run WHERE br_id = 'B001' AND as_on_dt = '2025-12-31'")))
    End Sub

    <Fact>
    Public Sub PrintOpensTheStoredConsolidation()
        ' Print is refused until a run of that branch and date has stored its figures; afterwards
        ' P opens them through window.open, read here with GetText.
        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0504", "P", Request("B002", "30/09/2025"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>No consolidation is stored", objBrowser.Message())
        objBrowser.Tool("E", Request("B002", "30/09/2025"))
        objBrowser.Tool("P", Request("B002", "30/09/2025"))
        Assert.StartsWith("Branch B002 as on 30/09/2025: 1 NPA accounts", objBrowser.GetText(objBrowser.OpenedUrl()))
    End Sub

End Class
