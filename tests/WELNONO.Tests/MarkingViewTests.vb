''' <summary>NPA Marking View (menu M0502): a marking shown read-only, its toolbar handing over to the entry page.</summary>
Public Class MarkingViewTests

    ''' <summary>
    ''' Opens the view screen from its own menu and runs V with product CC; the account decides the
    ''' branch, as in MarkingTests.Keys.
    ''' </summary>
    Private Shared Function ViewOf(ByVal StrAcct As String) As NpaBrowser
        Dim objBrowser As NpaBrowser = NpaBrowser.SignedIn("MAKER1")
        objBrowser.OpenScreen("M0502")
        objBrowser.Tool("V", MarkingTests.Keys(StrAcct, "CC"))
        Return objBrowser
    End Function

    ''' <summary>
    ''' Takes the first input or textarea with that id in the last page and looks for a disabled
    ''' attribute; if no such element is found, the empty match gives False.
    ''' </summary>
    Private Shared Function IsDisabled(ByVal objBrowser As NpaBrowser, ByVal StrId As String) As Boolean
        Return Regex.IsMatch(Regex.Match(objBrowser.Html, "<(input|textarea)[^>]*id=""" & StrId & """[^>]*>").Value, "\sdisabled\b")
    End Function

    <Fact>
    Public Sub ViewOnTheEntryPageOpensTheMarkingReadOnly()
        MarkingTests.AddApproved("2010", "01/11/2026", "4000", "CC")
        Dim objBrowser As NpaBrowser = MarkingTests.OnKeys("MAKER1", "V", "2010", "CC")
        Assert.Contains("UL_NPA_Marking_View.aspx", objBrowser.Url)
        Assert.Equal("01/11/2026", objBrowser.Field("TTDNPADt"))
        ' On the view page the amount comes in VLBNPAAmount rather than in the entry field
        ' TTNNPAAmount.
        Assert.Equal("4000", objBrowser.Field("VLBNPAAmount"))
        Assert.True(IsDisabled(objBrowser, "TTDNPADt_TEXT"))
        Assert.True(IsDisabled(objBrowser, "MULRemarks"))
    End Sub

    <Fact>
    Public Sub ViewFromItsOwnMenuShowsTheMarkingOrRefusesUnknownKeys()
        MarkingTests.AddApproved("2011", "02/11/2026", "4100", "CC")
        Dim objBrowser As NpaBrowser = ViewOf("2011")
        Assert.Equal("02/11/2026", objBrowser.Field("TTDNPADt"))
        Assert.Equal("Waman Cycles", objBrowser.Field("DTXTAcctID"))
        Assert.True(IsDisabled(objBrowser, "TTDNPADt_TEXT"))

        Assert.Contains("<VALIDATIONS><MSGVALUE>No authorised record", ViewOf("2012").Message())
        ' A branch id with an apostrophe must get the ordinary not-found message, with the id
        ' shown as typed.
        objBrowser.Tool("V", NpaBrowser.Changes("TXTBrID", "B'1"))
        Assert.Contains("<VALIDATIONS><MSGVALUE>Branch B'1 does not exist", objBrowser.Message())
    End Sub

    <Fact>
    Public Sub ToolbarActionsGoToTheEntryPage()
        MarkingTests.AddApproved("2012", "03/11/2026", "4200", "CC")
        Dim objBrowser As NpaBrowser = ViewOf("2012")
        objBrowser.Tool("M")
        Assert.Contains("UL_NPA_Marking_Add.aspx", objBrowser.Url)
        Assert.Equal(4200D, CDec(objBrowser.Field("TTNNPAAmount")))
        Assert.False(IsDisabled(objBrowser, "TTNNPAAmount"))

        objBrowser = ViewOf("2012")
        objBrowser.Tool("D")
        Assert.Contains("<PROCESS><MSGVALUE>Deletion waiting for approval", objBrowser.Message())
        ' A fresh view is opened for each letter, so every hand-over starts from the view; G, H
        ' and U go through btnGHUHidden instead of the toolbar post, and each letter must land on
        ' the entry page.
        For Each StrLetter As String In {"N", "C", "A", "R", "F", "E", "L", "Z", "G", "H", "U"}
            objBrowser = ViewOf("2012")
            If "GHU".Contains(StrLetter) Then objBrowser.Post("btnGHUHidden", NpaBrowser.Changes("ToolTxt", StrLetter)) Else objBrowser.Tool(StrLetter)
            Assert.Contains("UL_NPA_Marking_Add.aspx", objBrowser.Url)
        Next
        Assert.Contains("<VALIDATIONS><MSGVALUE>No record with these keys is waiting", objBrowser.Message()) ' R dropped the deletion
    End Sub

    <Fact>
    Public Sub PrintOnTheViewPageOpensTheReport()
        MarkingTests.AddApproved("2002", "04/11/2026", "4300", "CC")
        Dim objBrowser As NpaBrowser = ViewOf("2002")
        ' P on the view page opens the same kind of report as the entry page, through window.open.
        objBrowser.Tool("P")
        Dim StrReport As String = objBrowser.GetText(objBrowser.OpenedUrl())
        Assert.Contains("NPA Date: 04/11/2026", StrReport)
        Assert.Contains("Hari Electricals", StrReport)
    End Sub

End Class
