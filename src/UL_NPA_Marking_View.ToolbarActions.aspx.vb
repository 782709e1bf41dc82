' Handles the page's toolbar buttons, each identified by a one-letter action code, and decides
' whether the action runs on this page or is handed to the entry page. Each call first notes the
' current operation tag in ViewState and reads four values from the hidden query-string field.
' Unless the call comes from a message path, it then writes an audit row naming the action. While
' the tag is "V", most actions store the requested code in Session under the screen code plus
' "CALLED", save page state and redirect to StrAddPageName. Otherwise the matching Proc handler
' runs in place. Most paths end by saving entity columns and dataset fields again, so the tag
' change survives the round trip.
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System
Imports System.Web.UI
Imports WELNONOFRW.FRW
Imports System.Web


Partial Public Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Takes a one-letter Action from the toolbar. When blnFrmShowMsg is True, the audit insert in
    ''' every case is skipped, but the rest of the case still runs. No value is ever assigned to the
    ''' function result, so callers get nothing useful back from it. An Action matching no case
    ''' skips the Select and only re-saves state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try

            Dim StrMID As String
            Dim StrACR As String
            Dim StrScr As String
            Dim StrMPT As String



            If (Not (blnFrmShowMsg) And (Right(FnRtnColValue("evOprtnTag"), 1) = Action)) Then
            End If
            ' Saves the last character of the current operation tag before any case overwrites it.
            ' Print ("P") and the in-place Execute ("E") path use it to put the tag back
            ' afterwards. For example, with the tag at "V", pressing Print sets the tag to "P"
            ' while ProcPrintAction runs, then restores "V".
            Me.ViewState.Add("PreTBAction", Right(FnRtnColValue("evOprtnTag"), 1))
            ' Positions 1 to 4 of the hidden field hold MID, SCR, MPT and ACR, in that order. The
            ' redirect URLs list them in a different order: ACR, MID, SCR, MPT. Position 1 is also
            ' read again directly for each audit call.
            StrMID = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1)
            StrScr = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2)
            StrMPT = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 3)
            StrACR = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 4)

            ' Every case except V and P follows the same shape. It writes an audit row, then
            ' checks whether the tag is "V". If so, it stores the action code in Session, sets the
            ' tag, saves state and redirects. If not, it sets the tag and calls the action's own
            ' Proc handler.
            Select Case Action
                Case "F"
                    If (blnFrmShowMsg = False) Then
                        ' The audit row carries the session's unique id and user id, the MID
                        ' value, today's date formatted with Global_asax.DateFormat, and a label
                        ' naming the action ("Draft" here).
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                    ' In view mode the action is not carried out here. The Session key, for
                    ' example SCR value "X" giving "XCALLED" = "F", tells the target page which
                    ' toolbar action started the redirect.
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action, False)
                        ' State must be saved before redirecting, so that the target page can read
                        ' the new tag and the dataset fields from storage and Session.
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        ' Child pages add CHILD=YES to the query string. Apart from that, both
                        ' redirect URLs are built the same way, from the four hidden-field values
                        ' plus StrScrType.
                        If IsChildPage Then
                            ' Passing False means the response is not ended. Execution goes on
                            ' past End Select and runs the two storage calls at the bottom a
                            ' second time before the redirect takes effect.
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        ' Draft and Confirm pass True as the third argument of FnChangeColValues.
                        ' Every other case passes False.
                        FnChangeColValues("evOprtnTag", Action, True)
                        Call ProcDraftAction()
                    End If
                Case "V"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                    ' View has no redirect branch. It always sets the tag to "V" and reopens the
                    ' main page through ProcMainPgOpenAction, whatever the current tag is.
                    FnChangeColValues("evOprtnTag", Action, False)
                    Call ProcMainPgOpenAction()
                Case "D"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    ' Delete, Add, Modify, Approval, Reject, History, GetDraft, GetUnauthorised
                    ' and Execute repeat the Draft pattern. They differ only in the audit label,
                    ' the Session code and the Proc handler called in place.
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcDeleteAction()
                    End If
                Case "N"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcAddAction()
                    End If
                Case "M"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcEditAction()
                    End If
                ' Cancel is handled differently from the other cases. It redirects from view mode
                ' only on non-child pages, and it has exits that skip the storage calls at the end
                ' of the function.
                Case "Z"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        ' On a non-child page in view mode, Cancel redirects and leaves at once.
                        ' Unlike the other redirect paths, the final AsgnEntColintoStorage and
                        ' AsgnDsfldsintoSession calls are therefore not repeated.
                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                            Exit Function
                        End If

                    End If
                    ' A child page always takes this branch, whatever the tag. If the tag was "V",
                    ' the tag has already been set to "Z" and state saved above, but no redirect
                    ' happens. ProcBtnUp runs and Session "BtnTriggered" is set to "BtnUp", and
                    ' the early exit again skips the final saves.
                    If IsChildPage = True Then
                        ProcBtnUp()
                        Session.Add("BtnTriggered", "BtnUp")
                        Exit Function
                    Else
                        ' A non-child page reaches here only when the tag was not "V". The tag
                        ' becomes "Z" before ProcCancelAction runs.
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcCancelAction()
                    End If
                Case "C"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()

                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else

                        ' Like Draft, Confirm passes True when setting the tag for the in-place
                        ' path.
                        FnChangeColValues("evOprtnTag", Action, True)
                        Call ProcConfirmAction()
                    End If
                Case "A"

                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else

                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcApprovalAction()
                    End If
                Case "R"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcRejectAction()
                    End If
                ' Clear follows the shared pattern in view mode. On its in-place path, though, it
                ' calls ProcClearAction without setting the tag first, so the tag keeps whatever
                ' value it had before the button was pressed.
                Case "L"


                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else

                        Call ProcClearAction()
                    End If
                ' Print never redirects, even in view mode. The tag holds "P" only while
                ' ProcPrintAction runs and is then set back from ViewState "PreTBAction".
                Case "P"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    Call ProcPrintAction()
                    ' Restores only the single character saved above, so a tag longer than one
                    ' character comes back as just its last letter.
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                Case "H"

                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcGetHistoryAction()
                    End If
                Case "G"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcGetDraftAction()
                    End If
                Case "U"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcGetUnauthorised()
                    End If
                ' Execute resembles Print on its in-place path. The tag holds "E" only for the
                ' duration of ProcExecuteAction and is then restored from ViewState. In view mode,
                ' however, it redirects like the other actions and the tag stays "E".
                Case "E"
                    If (blnFrmShowMsg = False) Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    If (FnRtnColValue("evOprtnTag") = "V") Then
                        Session.Add(StrScr & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call AsgnEntColintoStorage()
                        Call AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        Call ProcExecuteAction()
                        FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                    End If
            End Select
            ' These calls run on every path that does not exit early. This includes the redirect
            ' branches, which already made the same two calls, so the stored tag and fields
            ' reflect whatever the selected case changed.
            Call AsgnEntColintoStorage()
            Call AsgnDsfldsintoSession()
        Catch
            ' The Try block adds no handling. The bare Throw rethrows the original exception with
            ' its stack trace intact, so failures from the audit call, the handlers or the
            ' redirect reach the caller unchanged.
            Throw
        End Try

    End Function
End Class
