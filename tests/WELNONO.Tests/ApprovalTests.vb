''' <summary>NPA Marking: the checker's side (get unauthorised, approve, reject, history) and execute.</summary>
Public Class ApprovalTests

    <Fact>
    Public Sub GetUnauthorisedLoadsTheWaitingMarkingWithItsMaker()
        MarkingTests.OnKeys("MAKER1", "N", "2004").Tool("C", MarkingTests.Entry("01/11/2026", "5000"))
        Dim objBrowser As NpaBrowser = MarkingTests.OnKeys("CHECKER1", "U", "2004")
        ' The amount the maker submitted is what the checker's lookup on the same account reads
        ' back, together with the waiting status and the maker's id.
        Assert.Equal("5000", objBrowser.Field("TTNNPAAmount"))
        Assert.Equal("Unauthorised", objBrowser.Text("sbRecStatus"))
        Assert.Equal("MAKER1", objBrowser.Text("sbModifiedBy"))
        ' Only the shape of the modified date is checked (day/month/four-digit year, then hours
        ' and minutes), because its value depends on when the test runs.
        Assert.Matches("^\d\d/\d\d/\d{4} \d\d:\d\d$", objBrowser.Text("sbModifiedDate"))

        ' No entry was submitted for account 2005 in this test, so the checker's lookup yields a
        ' validation message instead of a record.
        Assert.Contains("<VALIDATIONS><MSGVALUE>No record with these keys is waiting", MarkingTests.OnKeys("CHECKER1", "U", "2005").Message())
    End Sub

    <Fact>
    Public Sub TheCheckerApprovesAndTheMakerCannot()
        MarkingTests.OnKeys("MAKER1", "N", "2005").Tool("C", MarkingTests.Entry("02/11/2026", "6000"))
        Dim objMaker As NpaBrowser = MarkingTests.OnKeys("MAKER1", "U", "2005")
        ' The maker tries to approve its own record, and the count of rows with status 'A' for the
        ' account stays zero afterwards.
        objMaker.Tool("A")
        Assert.Contains("<VALIDATIONS><MSGVALUE>The maker of a record cannot approve it", objMaker.Message())
        Assert.Equal(0L, MarkingTests.Marking("'A'", "2005"))

        Dim objChecker As NpaBrowser = MarkingTests.OnKeys("CHECKER1", "U", "2005")
        objChecker.Tool("A")
        Assert.Contains("<PROCESS><MSGVALUE>Approved", objChecker.Message())
        ' The approval writes the checker's id into checker_id on the row that now has status 'A'.
        Assert.Equal("CHECKER1", CStr(DbValue("SELECT checker_id FROM npa_marking WHERE acct_id = '2005' AND rec_status = 'A'")))
        ' After approval, the maker's read returns the submitted amount, so the approved version
        ' is the one served.
        Assert.Equal("6000", MarkingTests.OnKeys("MAKER1", "M", "2005").Field("TTNNPAAmount"))
    End Sub

    <Fact>
    Public Sub RejectDropsTheChangeAndKeepsTheAuthorisedVersion()
        MarkingTests.AddApproved("2006", "03/11/2026", "7000")
        MarkingTests.OnKeys("MAKER1", "M", "2006").Tool("C", MarkingTests.Entry("03/11/2026", "7500"))
        Dim objChecker As NpaBrowser = MarkingTests.OnKeys("CHECKER1", "U", "2006")
        ' The rejection is checked two ways: no row with status 'U' is left, and the amount read
        ' back is still the earlier approved one, not the modified value.
        objChecker.Tool("R")
        Assert.Contains("<PROCESS><MSGVALUE>Rejected", objChecker.Message())
        Assert.Equal(0L, MarkingTests.Marking("'U'", "2006"))
        Assert.Equal("7000", MarkingTests.OnKeys("MAKER1", "M", "2006").Field("TTNNPAAmount"))
    End Sub

    <Fact>
    Public Sub HistoryShowsTheVersionAModificationReplaced()
        MarkingTests.AddApproved("2007", "04/11/2026", "8000")
        ' A record that has never had a modification approved has no earlier version to show.
        Assert.Contains("<VALIDATIONS><MSGVALUE>No earlier version", MarkingTests.OnKeys("MAKER1", "H", "2007").Message())
        MarkingTests.OnKeys("MAKER1", "M", "2007").Tool("C", MarkingTests.Entry("05/11/2026", "8500"))
        MarkingTests.OnKeys("CHECKER1", "U", "2007").Tool("A")

        ' History returns the values the approved modification replaced, while the current read
        ' gives the new amount.
        Dim objBrowser As NpaBrowser = MarkingTests.OnKeys("MAKER1", "H", "2007")
        Assert.Equal("04/11/2026", objBrowser.Field("TTDNPADt"))
        Assert.Equal("8000", objBrowser.Field("TTNNPAAmount"))
        Assert.Equal("8500", MarkingTests.OnKeys("MAKER1", "M", "2007").Field("TTNNPAAmount"))
    End Sub

    <Fact>
    Public Sub ApprovingADeletionRemovesTheMarking()
        MarkingTests.AddApproved("2008", "06/11/2026", "9000")
        ' The deletion stays pending until the checker approves it, after which no row with status
        ' 'A' or 'U' remains.
        MarkingTests.OnKeys("MAKER1", "M", "2008").Tool("D")
        MarkingTests.OnKeys("CHECKER1", "U", "2008").Tool("A")
        Assert.Equal(0L, MarkingTests.Marking("'A', 'U'", "2008"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>No authorised record", MarkingTests.OnKeys("MAKER1", "M", "2008").Message())
    End Sub

    <Fact>
    Public Sub ExecuteAppliesOnlyAnAuthorisedMarkingToItsAccount()
        MarkingTests.OnKeys("MAKER1", "N", "2009").Tool("C", MarkingTests.Entry("07/11/2026", "9500"))
        Dim objBrowser As NpaBrowser = MarkingTests.OnKeys("MAKER1", "U", "2009")
        ' Executing a record that has not been approved is refused and leaves acct_status in
        ' npa_account unchanged.
        objBrowser.Tool("E")
        Assert.Contains("<VALIDATIONS><MSGVALUE>Only an authorised marking can be executed", objBrowser.Message())
        Assert.Equal("REGULAR", CStr(DbValue("SELECT acct_status FROM npa_account WHERE acct_id = '2009'")))

        MarkingTests.OnKeys("CHECKER1", "U", "2009").Tool("A")
        objBrowser = MarkingTests.OnKeys("MAKER1", "M", "2009")
        objBrowser.Tool("E")
        Assert.Contains("<PROCESS><MSGVALUE>Account 2009 is marked NPA", objBrowser.Message())
        Assert.Equal("NPA", CStr(DbValue("SELECT acct_status FROM npa_account WHERE acct_id = '2009'")))
        ' npa_date is formatted with to_char as DD/MM/YYYY so it compares as text with the date
        ' the maker entered.
        Assert.Equal("07/11/2026", CStr(DbValue("SELECT to_char(npa_date, 'DD/MM/YYYY') FROM npa_account WHERE acct_id = '2009'")))
    End Sub

End Class
