' Dispatches one-letter toolbar actions for the page, records an audit entry for each action, and
' either runs the action on the page or saves its state and redirects to the add page. The mode
' lives in the column value read and written through FnRtnColValue and FnChangeColValues under
' "evOprtnTag". The previous mode is kept in ViewState("PreTBAction"). The mode moved to is kept
' in Session under the screen id plus "CALLED". When the current mode is "V", most actions write
' the new mode, store the entry columns and dataset fields, and redirect to StrAddPageName. From
' any other mode they call the matching Proc routine directly. Both storage calls run again after
' the Select unless the code leaves through Exit Try.
Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page
#Region " Fn: FnToolbarActions "
    ''' <summary>
    ''' Action selects a case: F, V, D, N, M, Z, C, A, R, L, P, H, G, U or E. Any other letter runs
    ''' only the ViewState assignment and the closing storage calls. When blnFrmShowMsg is True, the
    ''' audit insert is skipped but everything else runs the same. Before any case runs,
    ''' ViewState("PreTBAction") takes the last character of the current mode, so print and execute
    ''' can put it back afterwards. The function declares no return type and never assigns a result,
    ''' so callers get Nothing.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ' The Try block lets the cancel case leave early through Exit Try, which skips the closing
        ' storage calls. The Catch only rethrows, so errors still reach the caller with their
        ' stack intact.
        Try
            Dim blnDoNotHitPage As Boolean = (Not (blnFrmShowMsg) And Microsoft.VisualBasic.Right(FnRtnColValue("evOprtnTag"), 1) = Action)
            'ViewState Maintain for GA to deal with Onload Event
            'Set ViewState for PreToolBar Action
            ViewState("PreTBAction") = Microsoft.VisualBasic.Right(FnRtnColValue("evOprtnTag"), 1)

            ' The first four positions of the hidden field give the menu, screen, module category
            ' and ACR values. They become MID, SCR, MPT and ACR in every redirect URL. Position 1
            ' is also read again for each audit insert.
            Dim StrMnuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim StrNavID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim StrModuleCatID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim StrACR As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            'CurrFrmAction not in process
            Select Case Action
                ' Every case below except V and P follows one shape: an optional audit insert,
                ' then a check of whether the current mode is "V".
                Case "F"
                    ' The audit insert passes Session "UNQID", the literal "Screen", Session
                    ' "evUsrId", the menu value, today's date formatted with
                    ' Global_asax.DateFormat, and a label for the action ("Draft" here).
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                    ' The comparison reads the whole mode value, while the ViewState copy above
                    ' keeps only its last character.
                    If FnRtnColValue("evOprtnTag") = "V" Then 'if f then validate check
                        ' The key is the screen value followed by "CALLED". For example, screen
                        ' "20" gives the key "20CALLED" with value "F". Session.Add overwrites any
                        ' earlier value stored under the same key.
                        Session.Add(StrNavID & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action)
                        ' The mode is written and the entry columns and dataset fields are stored
                        ' before the redirect, so the add page can pick them up from storage and
                        ' Session.
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            ' Redirect with False does not end the response, so execution carries
                            ' on past the Select and runs both storage calls a second time. For
                            ' example, screen "20", menu "10", category "30" and ACR "X" give
                            ' StrAddPageName?ACR=X&MID=10&SCR=20&MPT=30&SCRTYP= followed by
                            ' StrScrType, with &CHILD=YES added for child pages.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else 'clear button type postback
                        ' Only the F and C cases pass True as the third argument to
                        ' FnChangeColValues.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If
                ' View never redirects. It always writes "V" as the mode and reopens the main
                ' page, which puts the other cases into their redirect branch on the next action.
                Case "V"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcMainPgOpenAction()
                ' Delete follows the same pattern as draft. Outside view mode it sets the mode and
                ' calls ProcDeleteAction.
                Case "D"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then 'if f then validate check
                        Session.Add(StrNavID & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else 'clear button type postback
                        FnChangeColValues("evOprtnTag", Action)
                        ProcDeleteAction()
                    End If
                ' Add outside view mode sets the mode to "N" and calls ProcAddAction.
                Case "N"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcAddAction()
                    End If
                ' Modify outside view mode sets the mode to "M" and calls ProcEditAction.
                Case "M"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Modify")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcEditAction()
                    End If
                ' Cancel differs from the other cases. Its handling depends on IsChildPage as well
                ' as on whether the current mode is "V".
                Case "Z"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    ' In view mode, the CALLED key, the mode and the storage calls run for both
                    ' child and non-child pages. Only a non-child page redirects.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (Not IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                            ' Exit Try after the redirect skips the closing storage calls, which
                            ' already ran a few lines above.
                            Exit Try
                        End If
                    End If
                    ' A child page always ends here, whether or not it was in view mode. On this
                    ' path the mode is not changed to "Z".
                    If IsChildPage Then
                        ProcBtnUp()
                        ' Session("BtnTriggered") records "BtnUp" after ProcBtnUp has run. Exit
                        ' Try then skips the closing storage calls.
                        Session("BtnTriggered") = "BtnUp"
                        Exit Try
                    Else
                        ' This point is reached only by a non-child page that was not in view
                        ' mode. It sets the mode to "Z" and calls ProcCancelAction.
                        FnChangeColValues("evOprtnTag", Action)
                        ProcCancelAction()
                    End If
                ' Confirm matches draft, including the True third argument in the branch outside
                ' view mode.
                Case "C"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else 'clear button type postback
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If
                ' Approval outside view mode sets the mode to "A" and calls ProcApprovalAction.
                Case "A"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcApprovalAction()
                    End If
                ' Reject outside view mode sets the mode to "R" and calls ProcRejectAction.
                Case "R"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcRejectAction()
                    End If
                ' Clear is audited with the label "Clear" and redirects from view mode like the
                ' others.
                Case "L"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else 'clear button type postback
                        ' Outside view mode, clear leaves the mode unchanged and only calls
                        ' ProcClearAction.
                        ProcClearAction()
                    End If
                ' Print never redirects and never touches the CALLED key.
                Case "P"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    ' The mode is "P" only while ProcPrintAction runs.
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    ' Restoring ViewState("PreTBAction") puts back the last character of the mode
                    ' held before this call. For example, if the mode was "M", it is "P" during
                    ' printing and "M" afterwards.
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                Case "H"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "History")
                    End If
                    ' History outside view mode sets the mode to "H" and calls
                    ' ProcGetHistoryAction.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetHistoryAction()
                    End If
                ' GetDraft outside view mode sets the mode to "G" and calls ProcGetDraftAction.
                Case "G"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetDraftAction()
                    End If
                ' GetUnauthorised outside view mode sets the mode to "U" and calls
                ' ProcGetUnauthorised.
                Case "U"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action)
                        ProcGetUnauthorised()
                    End If
                ' Execute redirects from view mode like the others. Outside view mode it behaves
                ' like print.
                Case "E"
                    If Not (blnFrmShowMsg) Then
                        'Audit Journal Type Event Call
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(DateAndTime.Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(StrNavID & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If (IsChildPage) Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMnuId & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' The mode is set to "E" only for the length of ProcExecuteAction. The
                        ' next line sets it back to the value saved in ViewState before the
                        ' Select.
                        FnChangeColValues("evOprtnTag", Action)
                        ProcExecuteAction()
                        'not page here
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                    End If
            End Select
            'Assign Entry Column and Session
            AsgnEntColintoStorage()
            ' These two calls run after every case that does not leave through Exit Try, including
            ' the redirect branches and unknown action letters. The stored columns and fields
            ' therefore reflect any mode change made above.
            AsgnDsfldsintoSession()
            'Assign Entry Column and Session

        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception unchanged, so the caller
            ' sees the original error and stack.
            Throw

        End Try
    End Function
#End Region
End Class
