#Region "NameSpace"

Option Explicit On
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Builds the page's entity variables as 24 Collections, at indexes 0 to 23. Each one holds a
    ''' value under the key "INNERTEXT" and its variable name under "NAME". Values come from
    ''' Session, from parts 1, 2 and 4 of HdnPageQryStrVal, or from fixed defaults.
    ''' GetEntColFrmStorage calls this only when nothing is stored for the current screen.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim without Preserve throws away any earlier array. The upper bound of 23 gives
            ' exactly one slot for each entry below, so a new entry needs this bound raised.
            ReDim ColnEntVar(23)
            ColnEntVar(0) = New Collection
            ' The two empty arguments leave Before and After unset, so the items keep the order
            ' they were added in. Each Collection uses the same two keys, which never clash within
            ' one Collection.
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT", , )
            ColnEntVar(0).Add("evUsrId", "NAME", , )
            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT", , )
            ColnEntVar(1).Add("evJobRole", "NAME", , )
            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT", , )
            ColnEntVar(2).Add("evLogDt", "NAME", , )
            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT", , )
            ColnEntVar(3).Add("evLogTime", "NAME", , )
            ColnEntVar(4) = New Collection
            ' Parts 1, 2 and 4 of the hidden field are the MID, SCR and ACR values that
            ' FnToolbarActions also puts into its redirect query strings.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT", , )
            ColnEntVar(4).Add("evMnuId", "NAME", , )
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT", , )
            ColnEntVar(5).Add("evScrId", "NAME", , )
            ColnEntVar(6) = New Collection
            ' A fresh set of variables starts with the operation tag "Z", the letter
            ' FnToolbarActions handles as Cancel.
            ColnEntVar(6).Add("Z", "INNERTEXT", , )
            ColnEntVar(6).Add("evOprtnTag", "NAME", , )
            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT", , )
            ColnEntVar(7).Add("evRecStatus", "NAME", , )
            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT", , )
            ColnEntVar(8).Add("evTaskName", "NAME", , )
            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT", , )
            ColnEntVar(9).Add("evBrId", "NAME", , )
            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT", , )
            ColnEntVar(10).Add("evBrName", "NAME", , )
            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT", , )
            ColnEntVar(11).Add("evBusnsDt", "NAME", , )
            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT", , )
            ColnEntVar(12).Add("evBrCyId", "NAME", , )
            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT", , )
            ColnEntVar(13).Add("evBrDefLangId", "NAME", , )
            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT", , )
            ColnEntVar(14).Add("evAccessRights", "NAME", , )
            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT", , )
            ColnEntVar(15).Add("evDateTime", "NAME", , )
            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT", , )
            ColnEntVar(16).Add("evUsrBrwLang", "NAME", , )
            ColnEntVar(17) = New Collection
            ' The session ID is the same for every screen opened in one session, so this value
            ' does not tell two screens apart.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT", , )
            ColnEntVar(17).Add("evGenUniqueID", "NAME", , )
            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT", , )
            ColnEntVar(18).Add("evOMSplValue", "NAME", , )
            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT", , )
            ColnEntVar(19).Add("evOMSessionValue", "NAME", , )
            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT", , )
            ColnEntVar(20).Add("evCmpName", "NAME", , )
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT", , )
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME", , )
            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT", , )
            ColnEntVar(22).Add("evModifiedBy", "NAME", , )
            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT", , )
            ColnEntVar(23).Add("evModifiedDate", "NAME", , )
        Catch
            ' A bare Throw passes the same exception and stack trace on to the caller. Each
            ' handler in this file works the same way, so none of these methods handles an error
            ' itself.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Asks ObjOmMgr for the parent menu of the current menu and sends the browser there through
    ''' the client function FnLinkUp. FnToolbarActions calls it for Cancel on a child page.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim dsUpMenu As DataSet
            ' The first argument joins the screen id, the user id and the current time of day, so
            ' it differs on every call. The menu id, user and job role follow.
            dsUpMenu = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString(), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))
            ' Only the first row of the first table is used. With no table or no rows, no script
            ' is registered and the page stays where it is.
            If dsUpMenu.Tables.Count > 0 AndAlso dsUpMenu.Tables(0).Rows.Count > 0 Then
                With dsUpMenu.Tables(0).Rows(0)
                    Dim strMnuType As String
                    Dim strMnuPath As String
                    Dim strUpScript As String
                    Dim strPagePath As String
                    ' The hidden field briefly holds the target menu as
                    ' MId|ScrId|MenuPath|AccessRights, so positions 1 to 4 below read the target's
                    ' values. For example, "12|S5|P|RW" with link "x.aspx" gives
                    ' "x.aspx?ACR=RW&MID=12&SCR=S5&MPT=P".
                    Dim strOldPageHdnValue As String = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    strPagePath = FnChkDBNull(.Item("link"), "String")
                    strMnuType = FnChkDBNull(.Item("MnuType"), "String")

                    ' Only the type "M" uses the link as it stands. Any other type, including an
                    ' empty one from a null column, gets the query string added.
                    If strMnuType = "M" Then
                        strMnuPath = strPagePath
                    Else
                        strMnuPath = strPagePath + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    ' The page's own value is put back, so later reads of positions 1 to 4 again
                    ' describe the current screen.
                    HdnPageQryStrVal.Value = strOldPageHdnValue
                    strUpScript = "<SCRIPT language='javascript'>FnLinkUp('" + strMnuPath + "')</SCRIPT>"
                    ' RegisterStartupScript ignores a second script registered under the same key
                    ' in one request, so "UpMenu" runs at most once.
                    RegisterStartupScript("UpMenu", strUpScript)
                End With
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Works like ProcBtnUp but fetches the top menu instead. It registers under the separate key
    ''' "CloseMenu", so both scripts can be registered in one request.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim dsUpMenu As DataSet
            dsUpMenu = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString(), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))

            If dsUpMenu.Tables.Count > 0 AndAlso dsUpMenu.Tables(0).Rows.Count > 0 Then
                With dsUpMenu.Tables(0).Rows(0)
                    Dim strMnuType As String
                    Dim strMnuPath As String
                    Dim strUpScript As String
                    Dim strPagePath As String
                    Dim strOldPageHdnValue As String = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = FnChkDBNull(.Item("MId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("ScrId"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("MenuPath"), "String") + "|"
                    HdnPageQryStrVal.Value += FnChkDBNull(.Item("AccessRights"), "String")

                    strPagePath = FnChkDBNull(.Item("link"), "String")
                    strMnuType = FnChkDBNull(.Item("MnuType"), "String")

                    If strMnuType = "M" Then
                        strMnuPath = strPagePath
                    Else
                        strMnuPath = strPagePath + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                    End If
                    HdnPageQryStrVal.Value = strOldPageHdnValue
                    strUpScript = "<SCRIPT language='javascript'>FnLinkUp('" + strMnuPath + "')</SCRIPT>"
                    RegisterStartupScript("CloseMenu", strUpScript)
                End With
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Stores ColnEntVar in Session under the screen id plus "EntColl", for example "S5EntColl".
    ''' Each screen in a session therefore keeps its own set. Both branches end with the value
    ''' stored under that key.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrId + "EntColl") Is Nothing Then
                Session.Add(strScrId + "EntColl", ColnEntVar)
            Else
                Session(strScrId + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reverses AsgnEntColintoStorage, falling back to a fresh set from procInitEntVar. The key
    ''' comes from HdnPageQryStrVal, so that field must hold the current screen before this runs. A
    ''' value of any other type stored under the key makes CType throw.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrId + "EntColl") Is Nothing Then
                ColnEntVar = CType(Session(strScrId + "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves dsFlds per screen, the same way AsgnEntColintoStorage saves the entity variables.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(strScrId + "Dsflds") Is Nothing Then
                Session.Add(strScrId + "Dsflds", dsFlds)
            Else
                Session(strScrId + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Unlike GetEntColFrmStorage, there is no fallback here. When nothing is stored, dsFlds keeps
    ''' whatever it held before, which may be Nothing.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrId + "Dsflds") Is Nothing Then
                dsFlds = CType(Session(strScrId + "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The browser language wins whenever it is not Nothing, even if it is empty. Only a missing
    ''' value falls back to the branch default. StrScrType comes from SCRTYP, which FnToolbarActions
    ''' passes on in every redirect.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = CStr(Session("evUsrBrwLang"))
            Else
                strlang = CStr(Session("evBrDefLangId"))
            End If
            tdBusDt.InnerText = CStr(Session("evBusnsDt"))
            ' CStr on a Date formats it with the current culture, so this display follows the
            ' server's culture settings.
            sbDatePnl.InnerText = CStr(Now.Date)
            FnRecModifyStatus(False)
            StrScrType = Request.QueryString("SCRTYP")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies positions 1 and 2 of the hidden field into their own hidden fields and shows position
    ''' 3 as the menu path. Concatenating with &amp; turns a missing session value into an empty
    ''' string, so a missing bank name with branch "Main" shows "-Main".
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = CStr(Session("evCmpName"))
            tdPrdDesc.InnerText = CStr(Session("evPrdDesc"))
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' A result of "-1" means success. Any other value shows the ToolTxt message and stops before
    ''' anything is reloaded.
    ''' </summary>
    Private Sub ProcDraftAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnSaveValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            ' Each success puts ToolTxt in front with a "#" separator. For example, "abc" and an
            ' existing "xyz" give "abc#xyz", so the field grows with every action, newest first.
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ' Draft, Approval, Reject and Confirm set both flags to True. The three Get actions
            ' set them to False, and Delete and Execute leave them unchanged.
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("F", True)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Follows the Draft pattern but shows no success message. Instead it shows the non-key fields
    ''' with FnShowNonKeyFlds(False, True), enables the buttons and moves focus to txtGetIt.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnGetHistoryValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, True)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same as ProcGetHistoryAction except that it calls FnShowNonKeyFlds(True, True) and does not
    ''' set focus.
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnGetDraftValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Besides the history steps, this also disables the key and sub-key controls, so the record
    ''' that was loaded cannot be rekeyed.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnGetUnauthorised()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, False)
            FnEnableKeyCtls(False)
            FnEnableSubKeyCtls(False)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Draft, Approval, Reject and Confirm all call FnSaveValues. They differ only in the operation
    ''' tag FnToolbarActions sets just before the call and in the message code passed on success,
    ''' which is "AP" here.
    ''' </summary>
    Private Sub ProcApprovalAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnSaveValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("AP", True)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same as ProcApprovalAction, with the message code "R".
    ''' </summary>
    Private Sub ProcRejectAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnSaveValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("R", True)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same as ProcApprovalAction, with the message code "CN".
    ''' </summary>
    Private Sub ProcConfirmAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnSaveValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("CN", True)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' On success this neither reloads from the data set nor changes the toolbar field, unlike the
    ''' save actions. It only sets HdnErrMsgTxt and shows "E".
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnExecuteValues()
            'If it is not "-1" then there is a error in the Transaction
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("E", True)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' On success it reads the report URL from the first row of TBLCONTROLDEF in dsFlds. A Nothing
    ''' dsFlds, a missing table, an empty table or a null URL raises an error here, which is then
    ''' rethrown. No message page is shown, and focus moves to the first control.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnPrintValues()
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            Dim dr As DataRow
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ProcGenerateRpt(CStr(dr.Item("URL")))
            dr = Nothing
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the Draft pattern with the code "D", but leaves the ViewState clear flags unchanged.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Try
            Dim ObjTxnResp As Object
            ObjTxnResp = FnDeleteValues()
            'If it is not "-1" then there is a error in the Transaction
            If ObjTxnResp <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("D", True)
        Catch
            Throw
        End Try

    End Sub
End Class
