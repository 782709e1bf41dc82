' Dispatches a one-letter toolbar action code on the consolidation add page to its matching
' handler, writing a screen audit entry first unless the call came from a message prompt. The
' current operation tag in column evOprtnTag picks the route. When the tag is "V", the requested
' action is written to session under the screen key, entity and dataset state is stored, and the
' browser is redirected to the add page with the same query values. Otherwise the tag is set to
' the action and its handler runs in place. The previous tag's last character is kept in ViewState
' so Print and Execute can put it back after their handlers.
Imports System
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports System.Web


Imports TTDateWeb


Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Action is one of F, V, D, N, M, Z, C, A, R, L, P, H, G, U or E. Any other letter matches no
    ''' case, so only the trailing storage calls run. Passing blnFrmShowMsg as True suppresses every
    ''' audit insert, and it also keeps the repeat-press flag below False.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Dim blnIsActionFrmPreviousTBAction As Boolean = False


            ' Right takes only the last character of the tag. The flag is True only when the same
            ' button is pressed again outside a message prompt; for example, a tag of "M" with
            ' Action "M" sets it.
            If blnFrmShowMsg = False And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then blnIsActionFrmPreviousTBAction = True
            ' Saved before any case changes evOprtnTag. Print and Execute read it back to restore
            ' the tag once their handler has finished; for example, a tag of M becomes P while
            ' printing and then returns to M.
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            ' The hidden field carries the page's query values by position: 1 is MID, 2 is SCR, 3
            ' is MPT and 4 is ACR. They are read once here and reused to rebuild the query string
            ' on every redirect below.
            Dim strMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strSCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim strMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            ' Most cases share one shape: an optional audit, then either a hand-off in view mode
            ' or setting the tag and running the handler. With SCR "S1" and Action "M", the
            ' hand-off writes Session("S1CALLED") = "M" and redirects to StrAddPageName with ACR,
            ' MID, SCR, MPT and SCRTYP in that order. "&CHILD=YES" is appended only on a child
            ' page.
            Select Case Action
                Case "F"
                    If blnFrmShowMsg = False Then
                        ' The audit label names the action. The screen id passed is the same
                        ' position-1 value held in strMID, and the date is today's date without a
                        ' time part, formatted with the application's date format.
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                    ' In view mode no draft handler runs here. The tag, entity columns and dataset
                    ' fields are pushed to storage and session before the redirect is issued, so
                    ' they are in place ahead of the next request.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            ' Redirect with False does not end the response. Control therefore
                            ' leaves the Select, and the trailing storage calls run a second time
                            ' before the page finishes.
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Draft and Confirm are the only cases that pass True as the third
                        ' argument when setting the tag before their handler.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()

                    End If
                    Exit Select

                Case "V"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ' View has no hand-off branch. It sets the tag to V and reopens the main page
                    ' data whatever the current tag is.
                    ProcMainPgOpenAction()
                    Exit Select

                Case "D"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    ' Same hand-off as Draft. Only the letter stored under the screen's CALLED key
                    ' differs, here D.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcDeleteAction()
                    End If
                    Exit Select

                Case "N"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' The tag already reads N when ProcAddAction runs, because it is changed
                        ' first.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcAddAction()
                    End If
                    Exit Select

                Case "M"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If

                    ' An edit requested from view mode is handed off with M stored under the
                    ' CALLED key. Otherwise the tag becomes M before ProcEditAction runs.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcEditAction()
                    End If
                    Exit Select

                Case "Z"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    ' Cancel branches differently from the other cases. On a non-child page in
                    ' view mode it redirects and exits at once, skipping the trailing storage
                    ' calls. On a child page in view mode it stores state without redirecting and
                    ' falls through to the child branch below.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                            Exit Function
                        End If
                    End If
                    ' On a child page Cancel neither calls ProcCancelAction nor changes the tag
                    ' here. It runs ProcBtnUp, records BtnUp in session, and exits before the
                    ' trailing storage calls, whatever the tag was.
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    Else
                        ' Only a non-child page outside view mode reaches this point. The tag
                        ' becomes Z and the cancel handler runs.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcCancelAction()
                    End If

                    Exit Select

                Case "C"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If

                    Else
                        ' Confirm, like Draft, sets the tag with True as the third argument before
                        ' its handler runs.
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If
                    Exit Select

                Case "A"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If

                    Else
                        ' Approval and Reject follow the common shape, differing only in the
                        ' stored letter and the handler they call.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcApprovalAction()
                    End If
                    Exit Select

                Case "R"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcRejectAction()
                    End If
                    Exit Select

                Case "L"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Clear calls its handler without first setting the tag to L, so
                        ' evOprtnTag keeps its earlier value; for example, M stays M while
                        ' ProcClearAction runs.
                        ProcClearAction()
                    End If
                    Exit Select

                Case "P"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If

                    ' Print has no view-mode hand-off. The tag is switched to P only for the
                    ' duration of ProcPrintAction.
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcPrintAction()
                    ' Restores the character saved in ViewState before the Select, so the page
                    ' returns to the mode it was in before printing.
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                    Exit Select

                Case "H"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' History and GetDraft use the common shape with the letters H and G and
                        ' their own handlers.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetHistoryAction()
                    End If
                    Exit Select

                Case "G"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetDraftAction()
                    End If
                    Exit Select
                Case "U"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    ' Unauthorised retrieval uses the common shape with the letter U. Visual Basic
                    ' cases never fall through, so control still leaves the Select after this
                    ' block.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetUnauthorised()
                    End If
                Case "E"

                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If

                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strSCR & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strACR & "&MID=" & strMID & "&SCR=" & strSCR & "&MPT=" & strMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Execute, like Print, restores the saved tag after its handler, but only
                        ' on this in-place branch. In view mode the tag stays E after the
                        ' hand-off.
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcExecuteAction()
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                    End If
                    Exit Select
            End Select
            ' Runs after every path that does not exit early, including the redirect branches and
            ' an unmatched Action. Storage and session then hold the tag and data as the handler
            ' left them.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception unchanged, keeping its
            ' original stack trace for the caller.
            Throw
        End Try
    End Function

End Class
