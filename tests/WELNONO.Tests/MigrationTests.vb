''' <summary>NPA Migration (menu M0503): migration requests on the record cycle and the migration run.</summary>
Public Class MigrationTests

    ''' <summary>
    ''' Builds the three fields of a migration request: branch, from date and to date, in
    ''' day/month/year form.
    ''' </summary>
    Private Shared Function Request(ByVal StrBr As String, ByVal StrFrom As String, ByVal StrTo As String) As Dictionary(Of String, String)
        Return NpaBrowser.Changes("TXTBrID", StrBr, "TTDFromDt", StrFrom, "TTDToDt", StrTo)
    End Function

    ''' <summary>
    ''' Counts requests by status and from date; from_dt is formatted as DD/MM/YYYY, so StrFrom must
    ''' be written that way to match.
    ''' </summary>
    Private Shared Function Requests(ByVal StrStatus As String, ByVal StrFrom As String) As Long
        Return DbValue("SELECT COUNT(*) FROM npa_migration WHERE rec_status = @p0 AND to_char(from_dt, 'DD/MM/YYYY') = @p1", StrStatus, StrFrom)
    End Function

    <Fact>
    Public Sub OpensFromTheMenuAndLooksUpTheBranch()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0503")
        Assert.Equal("NPA Migration", objBrowser.Text("LTXTPGCaption"))
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B002"))
        Assert.Equal("City Branch", objBrowser.Field("DTXTBrID"))
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B404"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>Branch B404 does not exist", objBrowser.Message())
        ' An ampersand in the branch id comes back as &amp; inside the message, because the
        ' message carries markup and is not plain text.
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B&4"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>Branch B&amp;4 does not exist", objBrowser.Message())
    End Sub

    <Fact>
    Public Sub RequestIsAddedApprovedModifiedAndDeleted()
        Dim objRequest = Request("B001", "01/02/2026", "28/02/2026")
        ' The count right after confirm shows the request waiting with status U before anyone
        ' approves it.
        NpaBrowser.ActedOn("MAKER1", "M0503", "N", objRequest).Tool("C")
        Assert.Equal(1L, Requests("U", "01/02/2026"))
        Dim objMaker As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0503", "U", objRequest)
        objMaker.Tool("A")
        Assert.Contains("<VALIDATIONS><MSGVALUE>The maker of a record cannot approve it", objMaker.Message())
        NpaBrowser.ActedOn("CHECKER1", "M0503", "U", objRequest).Tool("A")
        Assert.Equal(1L, Requests("A", "01/02/2026"))

        ' Modify loads the authorised request; confirming it unchanged and having it approved
        ' still moves the old row to history.
        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0503", "M", objRequest)
        Assert.Equal("Authorised", objBrowser.Text("sbRecStatus"))
        objBrowser.Tool("C")
        NpaBrowser.ActedOn("CHECKER1", "M0503", "U", objRequest).Tool("A")
        Assert.Equal("History", NpaBrowser.ActedOn("MAKER1", "M0503", "H", objRequest).Text("sbRecStatus"))

        ' V opens the view page, and M from there hands over to the entry page with the from date
        ' kept and the record shown as authorised.
        objBrowser = NpaBrowser.ActedOn("MAKER1", "M0503", "V", objRequest)
        Assert.Contains("UL_NPA_Migration_View.aspx", objBrowser.Url)
        Assert.Equal("01/02/2026", objBrowser.Field("TTDFromDt"))
        objBrowser.Tool("M")
        Assert.Contains("_Add.aspx", objBrowser.Url)
        Assert.Equal("Authorised", objBrowser.Text("sbRecStatus"))
        Assert.Equal("01/02/2026", objBrowser.Field("TTDFromDt"))

        ' The approved deletion leaves no authorised request for the from date.
        NpaBrowser.ActedOn("MAKER1", "M0503", "M", objRequest).Tool("D")
        NpaBrowser.ActedOn("CHECKER1", "M0503", "U", objRequest).Tool("A")
        Assert.Equal(0L, Requests("A", "01/02/2026"))
    End Sub

    <Fact>
    Public Sub DraftRejectClearCancelAndDatesOutOfOrder()
        Dim objRequest = Request("B001", "01/03/2026", "31/03/2026")
        NpaBrowser.ActedOn("MAKER1", "M0503", "N", objRequest).Tool("F")
        Assert.Equal("31/03/2026", NpaBrowser.ActedOn("MAKER1", "M0503", "G", objRequest).Field("TTDToDt"))
        Dim objMaker As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0503", "N", objRequest)
        objMaker.Tool("C")
        objMaker.Tool("L")
        Assert.Equal("", objMaker.Field("TTDFromDt"))
        NpaBrowser.ActedOn("CHECKER1", "M0503", "U", objRequest).Tool("R")
        Assert.Equal(0L, Requests("U", "01/03/2026"))

        ' Here the from date is one day after the to date, so confirm is refused and nothing is
        ' stored; Z then clears the dates and the record status.
        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0503", "N", Request("B001", "01/05/2026", "30/04/2026"))
        objBrowser.Tool("C")
        Assert.Contains("<VALIDATIONS><MSGVALUE>The from date is after the to date", objBrowser.Message())
        Assert.Equal(0L, Requests("U", "01/05/2026"))
        objBrowser.Tool("Z")
        Assert.Equal("", objBrowser.Field("TTDFromDt"))
        Assert.Equal("", objBrowser.Text("sbRecStatus"))
    End Sub

    <Fact>
    Public Sub ExecuteMigratesTheBranchMarkingsInTheRangeOnce()
        ' Of three approved markings, 2013 and 2014 are in B002 and 1013 in B001; the run covers
        ' B002 in June only, so 2013 alone is migrated and its account status becomes NPA.
        MarkingTests.AddApproved("2013", "10/06/2026", "3000")
        MarkingTests.AddApproved("2014", "20/07/2026", "3100")
        MarkingTests.AddApproved("1013", "15/06/2026", "3200")
        Dim objBrowser As NpaBrowser = NpaBrowser.ActedOn("MAKER1", "M0503", "E", Request("B002", "01/06/2026", "30/06/2026"))
        Assert.Contains("<PROCESS><MSGVALUE>1 NPA markings migrated", objBrowser.Message())
        Assert.Equal("NPA", CStr(DbValue("SELECT acct_status FROM npa_account WHERE acct_id = '2013'")))
        Assert.Equal("REGULAR", CStr(DbValue("SELECT acct_status FROM npa_account WHERE acct_id = '2014'")))
        Assert.Equal("REGULAR", CStr(DbValue("SELECT acct_status FROM npa_account WHERE acct_id = '1013'")))

        ' A second run over the same range migrates none, so a marking is migrated once.
        objBrowser.Tool("E", Request("B002", "01/06/2026", "30/06/2026"))
        Assert.Contains("<PROCESS><MSGVALUE>0 NPA markings migrated", objBrowser.Message())

        ' Print over a range ending a month later lists the branch's markings as
        ' product|account|NPA date|amount with two decimals|state; 2014 falls in this range but
        ' not the run's, so it shows pending, and 1013 of the other branch is left out.
        objBrowser.Tool("P", Request("B002", "01/06/2026", "30/07/2026"))
        Dim StrReport As String = objBrowser.GetText(objBrowser.OpenedUrl())
        Assert.Contains("TL|2013|10/06/2026|3000.00|migrated", StrReport)
        Assert.Contains("TL|2014|20/07/2026|3100.00|pending", StrReport)
        Assert.DoesNotContain("1013", StrReport)
    End Sub

End Class
