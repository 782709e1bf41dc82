''' <summary>NPA Text File Generation (menu M0505), tried through the site as a user would.</summary>
Public Class TxtFileGenerationTests

    ''' <summary>Executes with the fields given and returns the lines of the file the page opens.</summary>
    Private Shared Function Generate(ByVal objBrowser As NpaBrowser, ByVal StrLetter As String, ByVal objChanges As Dictionary(Of String, String)) As String()
        ' The letter picks the toolbar action, and the changes are the form fields posted with it.
        objBrowser.Tool(StrLetter, objChanges)
        ' Requiring an empty message makes a validation failure fail here, not later as an
        ' unreadable or missing file.
        Assert.Equal("", objBrowser.Message())
        ' Splitting on LF and dropping empty entries keeps a trailing newline from adding an empty
        ' last line.
        Return objBrowser.GetText(objBrowser.OpenedUrl()).Split(ControlChars.Lf, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub SignedInMakerOpensTheScreenFromTheMenu()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        Assert.Contains("NPA Text File", objBrowser.Html)
        ' Counting audit rows before opening the screen makes the later check relative, so rows
        ' already present from earlier runs do not matter.
        Dim lngAudits As Long = DbValue("SELECT COUNT(*) FROM npa_audit_trail WHERE usr_id = 'MAKER1' AND mnu_id = 'M0505' AND action = 'PageLoad'")
        objBrowser.OpenScreen("M0505")
        Assert.Equal("NPA Text File Generation", objBrowser.Text("LTXTPGCaption"))
        Assert.Equal("Branch", objBrowser.Text("LTXTBrID"))
        ' The expected business date, user panel and bank name depend on what the test database
        ' holds.
        Assert.Equal("15/12/2026", objBrowser.Text("tdBusDt"))
        Assert.Equal("MAKER1[NPAOFF]", objBrowser.Text("sbUsrPnl"))
        Assert.Contains("Main Branch", objBrowser.Text("tdBankName"))
        Assert.Equal("LPE", objBrowser.Field("HdnStrTag"))
        ' Opening the screen once must add exactly one PageLoad audit row for this user and menu.
        Assert.Equal(lngAudits + 1, DbValue("SELECT COUNT(*) FROM npa_audit_trail WHERE usr_id = 'MAKER1' AND mnu_id = 'M0505' AND action = 'PageLoad'"))
    End Sub

    <Fact>
    Public Sub NoSessionGoesToSignInAndARoleWithoutTheMenuIsRefused()
        Dim objBrowser As New NpaBrowser
        ' With no session, the page is expected to send the browser up to the sign-in page.
        objBrowser.Open("/UL_NPATxtFileGeneration_Rpt.aspx?ACR=LPE&MID=M0505&SCR=UL_NPATxtFileGeneration_Rpt&MPT=NPA")
        Assert.Equal("/UI_login.aspx", objBrowser.LinkUp())

        Dim objTeller As NpaBrowser = NpaBrowser.SignedIn("TELLER1")
        objTeller.Open("/UL_NPATxtFileGeneration_Rpt.aspx?ACR=LPE&MID=M0505&SCR=UL_NPATxtFileGeneration_Rpt&MPT=NPA")
        ' TELLER1's role lacks this menu, so the page answers with a validation message instead of
        ' the screen.
        Assert.Contains("<VALIDATIONS><MSGVALUE>Your job role has no access to this screen</MSGVALUE>", objTeller.Message())
        ' Answering the message with N sends the browser back to the parent menu M05.
        objTeller.Post("btnHdnErrMsg", NpaBrowser.Changes("HdnErrMsgvalue", "N"))
        Assert.Equal("/UI_login.aspx?MENU=M05", objTeller.LinkUp())
    End Sub

    <Fact>
    Public Sub AFailingActionShowsTheErrorPage()
        Dim objTeller As NpaBrowser = NpaBrowser.SignedIn("TELLER1")
        objTeller.Open("/UL_NPATxtFileGeneration_Rpt.aspx?ACR=LPE&MID=M0505&SCR=UL_NPATxtFileGeneration_Rpt&MPT=NPA")
        ' Even though access was refused, executing still reaches the server and must land on the
        ' error page with a numbered error.
        objTeller.Tool("E")
        Assert.EndsWith("/Includes/TTErrPage.aspx", objTeller.Url)
        Assert.Matches("Error \d+: ", objTeller.Text("lblErrMsg"))
    End Sub

    <Fact>
    Public Sub ExecuteWritesOneLinePerNpaAccountInTheRange()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0505")
        ' Lines hold branch, type, account, name, date and two amounts separated by pipes, and are
        ' compared in exactly the order given.
        Dim arrBranch() As String = Generate(objBrowser, "E", NpaBrowser.Changes("TXTBrID", "B001", "TXTFromDt", "01/01/2025", "TTDToDt", "31/12/2025"))
        Assert.Equal({"B001|CC|1002|Bala Textiles|30/06/2025|80000.00|80000.00", "B001|TL|1001|Asha Traders|31/03/2025|50000.00|120000.00"}, arrBranch)
        Dim StrBranchUrl As String = objBrowser.OpenedUrl()

        ' With the all-branches box on and no branch, the B001 lines are expected first, followed
        ' by the B002 line.
        Dim arrAll() As String = Generate(objBrowser, "E", NpaBrowser.Changes("CHKChkAllBr", "on", "TXTBrID", "", "TXTFromDt", "01/01/2025", "TTDToDt", "31/12/2025"))
        Assert.Equal(arrBranch.Concat({"B002|TL|2001|Gopal Agencies|15/05/2025|90000.00|95000.00"}), arrAll)
        ' Each execution must open a new file rather than reuse the earlier one.
        Assert.NotEqual(StrBranchUrl, objBrowser.OpenedUrl())

        ' Action P must produce the same lines as E for the same fields.
        Assert.Equal(arrAll, Generate(objBrowser, "P", NpaBrowser.Changes("CHKChkAllBr", "on", "TXTBrID", "", "TXTFromDt", "01/01/2025", "TTDToDt", "31/12/2025")))
    End Sub

    <Fact>
    Public Sub BranchLookupAndValidationsGiveMessagesAndNoFile()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0505")
        ' Posting btnHidden with a branch code runs the lookup that fills the branch description.
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B002"))
        Assert.Equal("City Branch", objBrowser.Field("DTXTBrID"))

        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B999"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>Branch B999 does not exist", objBrowser.Message())
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B'&9"))
        ' A quote and an ampersand in the code come back HTML-encoded in the message.
        Assert.Contains("<VALIDATIONS><MSGVALUE>Branch B'&amp;9 does not exist</MSGVALUE>", objBrowser.Message())

        ' The cases are an unknown branch, an empty branch without the all-branches box, a from
        ' date after the to date, and an empty from date.
        For Each objCase In {NpaBrowser.Changes("TXTBrID", "B999", "TXTFromDt", "01/01/2025", "TTDToDt", "31/12/2025"),
                             NpaBrowser.Changes("TXTBrID", "", "TXTFromDt", "01/01/2025", "TTDToDt", "31/12/2025"),
                             NpaBrowser.Changes("TXTBrID", "B001", "TXTFromDt", "01/02/2025", "TTDToDt", "31/01/2025"),
                             NpaBrowser.Changes("TXTBrID", "B001", "TXTFromDt", "", "TTDToDt", "31/01/2025")}
            objBrowser.Tool("E", objCase)
            Assert.Contains("<VALIDATIONS>", objBrowser.Message())
            ' Each rejected case must open no file.
            Assert.Equal("", objBrowser.OpenedUrl())
        Next
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFields()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0505")
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B001", "TXTFromDt", "01/01/2025", "TTDToDt", "31/12/2025", "CHKChkAllBr", "on"))
        objBrowser.Tool("L")
        Assert.Equal("", objBrowser.Field("TXTBrID"))
        Assert.Equal("", objBrowser.Field("DTXTBrID"))
        Assert.Equal("", objBrowser.Field("TXTFromDt"))
        Assert.Equal("", objBrowser.Field("TTDToDt"))
        ' An unchecked box is expected as Nothing, while the text fields are expected as empty
        ' strings.
        Assert.Null(objBrowser.Field("CHKChkAllBr"))
    End Sub

    <Fact>
    Public Sub GetItOpensTheScreenAndParentAndCloseGoUp()
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0505")
        ' The tilde-separated string names the screen, the action and the field values, so
        ' execution runs directly for B002 over 2025.
        objBrowser.Post("btnGetIt", NpaBrowser.Changes("txtGetIt", "npatxt~E~N~B002~01/01/2025~31/12/2025"))
        Assert.Equal({"B002|TL|2001|Gopal Agencies|15/05/2025|90000.00|95000.00"}, objBrowser.GetText(objBrowser.OpenedUrl()).Split(ControlChars.Lf, StringSplitOptions.RemoveEmptyEntries))

        ' An unknown key leaves the browser on this screen and puts focus back on txtGetIt.
        objBrowser.Post("btnGetIt", NpaBrowser.Changes("txtGetIt", "NOSUCH"))
        Assert.Contains("getElementById('txtGetIt').focus()", objBrowser.Html)
        Assert.Contains("UL_NPATxtFileGeneration_Rpt.aspx", objBrowser.Url)

        ' Parent goes up to menu M05, while Close goes to the sign-in page root.
        objBrowser.Post("BtnParent")
        Assert.Equal("/UI_login.aspx?MENU=M05", objBrowser.LinkUp())
        objBrowser.Post("BtnClose")
        Assert.Equal("/UI_login.aspx", objBrowser.LinkUp())
        ' After Close, another screen still performs a branch lookup, so the session is expected
        ' to stay signed in.
        objBrowser.OpenScreen("M0501")
        objBrowser.Post("btnHidden", NpaBrowser.Changes("TXTBrID", "B001"))
        Assert.Equal("Main Branch", objBrowser.Field("DTXTBrID"))
    End Sub

End Class
