' Handles a toolbar action for this page by turning a one-letter code into an audit entry, a
' change of the screen's mode and a call to the matching Proc handler. The current mode is kept in
' the entity column evOprtnTag, read with FnRtnColValue and set with FnChangeColValues. When that
' mode is V, the actions other than V and P (and Z on a child page) do not run here. Instead they
' park the requested letter in session, save the entity columns and dataset fields, and redirect
' to the add page with the screen identifiers rebuilt into the query string. In any other mode the
' handler runs in place and the same state is saved again at the end.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTAuditTrail


Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

#Region "CUSTOMIZED TOOLBAR ACTIONS FUNCTION OF CURRENT SCREEN"
    'This function can be called in old tool bar actions functions, that can be written in Theme Processor, using function like: "FnToolbarActions" by just passing corresponding parameter
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ' Dispatches one toolbar action. Action is matched as a single letter against the cases
        ' below; any other value matches no case and only reaches the saves at the end. When
        ' blnFrmShowMsg is True, each case skips its audit insert but otherwise behaves the same.
        ' Declared without a return type, the function returns Nothing, so callers rely only on
        ' its side effects.
        Try
            Dim blnIsActionFrmPreviousTBAction As Boolean = (Not blnFrmShowMsg) And (Right(FnRtnColValue("evOprtnTag"), 1) = Action)
            ' Keeps the last character of the mode tag as it stood before this action, held in
            ' view state so it survives postbacks. The P case, and the E case outside view mode,
            ' use it to set the mode back once their handler finishes. Example: tag V and Action P
            ' store V here, so after printing the tag returns to V.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            ' The hidden field HdnPageQryStrVal carries the screen identifiers by position: 1 is
            ' the page ID (sent back as MID), 2 the navigation ID (sent as SCR and used in the
            ' session key), 3 the module category ID (MPT) and 4 the ACR value. The redirects
            ' below rebuild the query string from these four values, so the positions must match
            ' whatever fills the field.
            Dim strPageID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strNavID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim strModuleCatID As String
            Dim strACR As String
            strModuleCatID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3) 'Module Cat ID is expected to be 3
            strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) 'ACR value is expected to be 4

            ' Each case follows the same shape: an optional audit entry, then a branch on whether
            ' the screen is currently in view mode. The label passed to the audit call (Draft,
            ' View, Delete and so on) is what the trail records for that letter.
            Select Case Action
                Case "F"
                    If Not blnFrmShowMsg Then
                        ' Writes an audit row from the session ID, the fixed source Screen, the
                        ' session user ID, the page ID, today's date in the application-wide
                        ' DateFormat, and the action label. A missing session entry converts to
                        ' Nothing through CType rather than failing at this point.
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                    ' From view mode the draft does not run here. The letter is parked in session
                    ' under the navigation ID followed by CALLED, the tag is switched to F, and
                    ' the entity columns and dataset fields are saved before redirecting, so the
                    ' request that lands on the add page finds them.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            ' Passing False to Response.Redirect sends the redirect without ending
                            ' the response. Control therefore falls through to the end of the
                            ' Select and the state is saved a second time. Child pages add
                            ' CHILD=YES so that flag carries across the redirect.
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Outside view mode the draft runs on this page. Only this case and
                        ' Confirm pass True as the third argument of FnChangeColValues; every
                        ' other case passes False.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If

                ' View has no view-mode check and never redirects. It always sets the tag to V and
                ' reopens the main page, and setting V is what sends the other cases down their
                ' redirect branch on the next action.
                Case "V"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcMainPgOpenAction()

                ' Delete, Add, Modify, Approval, Reject, History, GetDraft and GetUnauthorised
                ' repeat the draft pattern exactly. They differ only in the audit label, the
                ' parked letter and the handler, and each passes False to FnChangeColValues.
                Case "D"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcDeleteAction()
                    End If

                Case "N"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcAddAction()
                    End If

                Case "M"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcEditAction()
                    End If

                ' Cancel is the only case whose flow depends on IsChildPage both inside and after
                ' the view-mode check.
                Case "Z"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    ' From view mode the letter Z is parked and the state saved as in the other
                    ' cases. Only a non-child page redirects, and it then exits at once, skipping
                    ' the final saves, which have already run just above.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If Not IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                            Exit Function
                        End If
                    End If
                    ' A child page, whether or not it came from view mode, goes back up through
                    ' ProcBtnUp and records BtnUp in session, then exits so the saves at the end
                    ' are skipped. On the view-mode path the tag has already been set to Z;
                    ' otherwise the tag is left unchanged.
                    If IsChildPage Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    Else
                        ' Only a non-child page outside view mode reaches the cancel handler.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcCancelAction()
                    End If

                ' Confirm mirrors the draft case, including the True third argument when it runs
                ' in place.
                Case "C"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If

                Case "A"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcApprovalAction()
                    End If
                Case "R"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcRejectAction()
                    End If
                ' Clear from view mode parks L and redirects like the others. Outside view mode it
                ' calls ProcClearAction without touching the tag, so the screen stays in whatever
                ' mode it was in.
                Case "L"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ProcClearAction()
                    End If
                ' Print runs in any mode and never redirects. The tag is set to P only for the
                ' duration of ProcPrintAction and is then set back.
                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcPrintAction()
                    ' View state holds only the last character read before the switch, so a tag
                    ' longer than one character comes back as that character alone. If
                    ' ProcPrintAction throws, this line is skipped and the tag stays P.
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                Case "H"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetHistoryAction()
                    End If
                Case "G"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetDraftAction()
                    End If
                Case "U"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetUnauthorised()
                    End If
                ' Execute redirects from view mode like the others. Outside view mode it sets back
                ' the prior mode letter after the handler, the same way Print does.
                Case "E"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(CType(Session("UNQID"), String), "Screen", CType(Session("evUsrId"), String), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strNavID & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strPageID & "&SCR=" & strNavID & "&MPT=" & strModuleCatID & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcExecuteAction()
                        ' This is the same single-character restore from view state that Print
                        ' uses, and it is skipped if ProcExecuteAction throws.
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                    End If
            End Select

            ' Every path that does not exit early ends here, saving the entity columns and dataset
            ' fields after the handler or tag change. The redirect branches reach here too,
            ' because their redirects do not end the response.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ' Rethrows the original exception with its stack trace intact. Nothing is logged or
            ' undone here, and the saves above are skipped whenever a handler throws.
            Throw
        End Try
    End Function
#End Region 'CUSTOMIZED TOOLBAR ACTIONS FUNCTION OF CURRENT SCREEN

End Class
