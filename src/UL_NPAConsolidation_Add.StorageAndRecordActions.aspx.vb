Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Net.Mail
Imports System
Imports System.Data.SqlClient
Imports System.Math


Imports System.Web.HttpServerUtility
Imports Microsoft.VisualBasic

Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page

#Region "Declarations"

#End Region

#Region "Procedure"

    ''' <summary>
    ''' Builds the entity collection array that AsgnEntColintoStorage saves per screen and
    ''' GetEntColFrmStorage falls back to when nothing is saved. Each slot holds one Collection with
    ''' two keyed items: the value under "INNERTEXT" and the entity name under "NAME". Values come
    ''' from session entries, segments of the hidden page value, the session id, or start empty.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ' ReDim with an upper bound of 23 gives 24 slots, 0 to 23, and each one is filled
            ' below. A new entity needs both a higher bound here and its own slot.
            ReDim ColnEntVar(23)
            ColnEntVar(0) = New Collection
            ' Collection.Add takes the item first and the key second, so the session value is
            ' stored under the key "INNERTEXT". Adding the same key twice to one collection would
            ' throw.
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT") 'Nt applicable for Userlending
            ColnEntVar(0).Add("evUsrId", "NAME")
            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT") 'Nt applicable for Userlending
            ColnEntVar(1).Add("evJobRole", "NAME")
            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")
            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT") 'Nt applicable for Userlending
            ColnEntVar(3).Add("evLogTime", "NAME")
            ColnEntVar(4) = New Collection
            ' The menu id and screen id are read from segments 1 and 2 of the hidden value, the
            ' same segments ProcAsgnEntValues copies into HdnMenuID and HdnScreenID.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ColnEntVar(6) = New Collection
            ' evOprtnTag starts as the literal "Z". evRecStatus and evTaskName below start empty,
            ' as do the OM and modification entries at slots 18, 19, 21, 22 and 23.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")
            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT") 'Nt applicable for Userlending
            ColnEntVar(7).Add("evRecStatus", "NAME")
            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT") 'Nt applicable for Userlending
            ColnEntVar(8).Add("evTaskName", "NAME")
            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")
            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT") 'Nt applicable for Userlending
            ColnEntVar(10).Add("evBrName", "NAME")
            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")
            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")
            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")
            ColnEntVar(14) = New Collection
            ' The access rights come from segment 4, the same segment the menu handlers pass on as
            ' ACR.
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")
            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The ASP.NET session id is used as evGenUniqueID, so the value stays the same for
            ' every request in one browser session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")

            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add("", "INNERTEXT")
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Works out the link for the menu one level up and sends the browser there through the client
    ''' function FnLinkUp. HdnPageQryStrVal is replaced for a moment with the returned row's values,
    ''' so that FnRetPageHdnVal can build the query string from them, and is then restored.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim DsUpMenuDtl As DataSet
        Dim StrMnuLnk, LnkFrOMMenu, StrJsLnk As String
        Dim StrMnuTyp As String
        Dim HdnPrvPgQryStrVal As String
        Dim Row As DataRow
        Try
            ' The first argument joins the screen id, the user id and the current time of day into
            ' one string. The next two arguments are the menu id and the user id.
            DsUpMenuDtl = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            ' With no table or an empty first table, no script is registered and the page stays
            ' where it is.
            If DsUpMenuDtl.Tables.Count > 0 AndAlso DsUpMenuDtl.Tables(0).Rows.Count > 0 Then
                Row = DsUpMenuDtl.Tables(0).Rows(0)
                HdnPrvPgQryStrVal = HdnPageQryStrVal.Value
                ' The four row fields are joined with "|" in segment order. For example, MId "10",
                ' ScrId "20", MenuPath "A>B" and AccessRights "RW" give "10|20|A>B|RW".
                ' FnRetPageHdnVal(…, 4) then yields "RW".
                HdnPageQryStrVal.Value = FnChkDBNull(Row.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(Row.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(Row.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(Row.Item("AccessRights"), "String")
                StrMnuLnk = FnChkDBNull(Row.Item("link"), "String")
                StrMnuTyp = FnChkDBNull(Row.Item("MnuType"), "String")
                ' A menu type of "M" uses the link as it stands. Any other type gets ACR, MID, SCR
                ' and MPT appended from the temporary segments.
                If StrMnuTyp = "M" Then
                    LnkFrOMMenu = StrMnuLnk
                Else
                    LnkFrOMMenu = StrMnuLnk & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                ' Restoring the saved value means the rest of this request, and the next postback,
                ' still see this screen's own menu and screen ids.
                HdnPageQryStrVal.Value = HdnPrvPgQryStrVal
                Row = Nothing
                ' The link is placed inside a single-quoted JavaScript string without any change.
                StrJsLnk = "<SCRIPT language='javascript'>FnLinkUp('" & LnkFrOMMenu & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrJsLnk)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as ProcBtnUp but uses the top-menu details and the script key
    ''' "CloseMenu". Because the keys differ, both scripts can be registered in one response.
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim DsTopMenuDtl As DataSet
        Dim StrMnuLnk, LnkFrOMMenu, StrJsLnk As String
        Dim StrMnuTyp As String
        Dim HdnPrvPgQryStrVal As String
        Dim Row As DataRow
        Try
            DsTopMenuDtl = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If DsTopMenuDtl.Tables.Count > 0 AndAlso DsTopMenuDtl.Tables(0).Rows.Count > 0 Then
                Row = DsTopMenuDtl.Tables(0).Rows(0)
                HdnPrvPgQryStrVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(Row.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(Row.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(Row.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(Row.Item("AccessRights"), "String")
                StrMnuLnk = FnChkDBNull(Row.Item("link"), "String")
                StrMnuTyp = FnChkDBNull(Row.Item("MnuType"), "String")
                If StrMnuTyp = "M" Then
                    LnkFrOMMenu = StrMnuLnk
                Else
                    LnkFrOMMenu = StrMnuLnk & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = HdnPrvPgQryStrVal
                Row = Nothing
                StrJsLnk = "<SCRIPT language='javascript'>FnLinkUp('" & LnkFrOMMenu & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrJsLnk)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves ColnEntVar in session under the screen id plus "EntColl", which keeps the entries of
    ''' different screens apart. Both branches leave the same value under that key.
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Dim prStrScrId As String
        Try
            prStrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(prStrScrId + "EntColl") Is Nothing Then
                Session.Add(prStrScrId + "EntColl", ColnEntVar)
            Else
                Session(prStrScrId + "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the entity array saved for this screen, or rebuilds it with procInitEntVar when none
    ''' is saved. CType throws if the session entry holds anything other than a Collection array.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Dim prStrScrId As String
        Try
            prStrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not (Session(prStrScrId + "EntColl") Is Nothing) Then
                ColnEntVar = CType(Session(prStrScrId + "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Keeps dsFlds in session under the screen id plus "Dsflds", so that ProcMainPgOpenAction can
    ''' pass the field dataset on before it redirects.
    ''' </summary>
    Private Sub AsgnDsfldsintoSession() 'Nt applicable for Userlending
        Dim prStrScrId As String
        Try
            prStrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(prStrScrId + "Dsflds") Is Nothing Then
                Session.Add(prStrScrId + "Dsflds", dsFlds)
            Else
                Session(prStrScrId + "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When no dataset is saved for this screen, dsFlds keeps its current value. Unlike
    ''' GetEntColFrmStorage, nothing is rebuilt here.
    ''' </summary>
    Private Sub GetDsfldsFrmSession() 'Nt applicable for Userlending
        Dim prStrScrId As String
        Try
            prStrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not (Session(prStrScrId + "Dsflds") Is Nothing) Then
                dsFlds = CType(Session(prStrScrId + "Dsflds"), DataSet)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reloads per-request values from session and the query string. strlang is the language that
    ''' ProcAsgnValToCaptn later passes to FNReadResource for captions.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            '---- Following Line to refresh the Language Content Variable if the Language is switchedin Homer.aspx page
            If Not (IsNothing(Session("evUsrBrwLang"))) Then
                ' The browser language wins when it is in session. Otherwise the branch default
                ' language is used.
                strlang = CType(Session("evUsrBrwLang"), String)
            Else
                strlang = CType(Session("evBrDefLangId"), String)
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            ' sbDatePnl shows the server's current date, while tdBusDt shows the session business
            ' date, so the two can differ.
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
            ' SCRTYP is the value ProcMainPgOpenAction adds to its redirect. When it is missing,
            ' StrScrType is Nothing.
            StrScrType = Request.QueryString.Item("SCRTYP")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the page header. The menu id, screen id and menu path come from hidden value segments
    ''' 1 to 3, and the bank, company, product and user text come from session.
    ''' </summary>
    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves as a draft. A result other than "-1" shows the message for the current toolbar value
    ''' and stops. On success, both clear flags become True, so the next ProcClearAction empties key
    ''' and non-key fields, and message "F" is shown.
    ''' </summary>
    Private Sub ProcDraftAction()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnSaveValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ' HdnErrMsgTxt is set to "-1" before every success message call in these handlers.
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("F", True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the history values and keeps both key and non-key values for the next clear. The
    ''' non-key fields get the same FnShowNonKeyFlds(False, True) call that ProcCancelAction makes.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnGetHistoryValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, True)
            FnEnableBtnCtls(True)
            ' SetFocus only takes effect if no earlier script has already registered the "focus"
            ' key in this response.
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads a draft much like ProcEditAction does, with the non-key fields shown and the buttons
    ''' enabled. It has no HDNDisableAll check, so the inputs are not locked here.
    ''' </summary>
    Private Sub ProcGetDraftAction() 'Nt applicable for Userlending
        Dim ReturnVal As Object
        Try
            ReturnVal = FnGetDraftValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads an unauthorised record with the key and sub-key controls disabled while the buttons
    ''' stay enabled. This way the record can be acted on but its key cannot be changed.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnGetUnauthorised()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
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
    ''' Approval, ProcRejectAction and ProcConfirmAction follow the same save path as
    ''' ProcDraftAction. They differ only in the message code: "AP", "R" or "CN".
    ''' </summary>
    Private Sub ProcApprovalAction()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnSaveValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("AP", True)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRejectAction()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnSaveValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("R", True)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcConfirmAction()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnSaveValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("CN", True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' On success, nothing is reloaded from the dataset, the toolbar history is not updated and the
    ''' clear flags are not touched. They keep whatever an earlier action set.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Dim ReturnVal As Object
        Try
            ReturnVal = FnExecuteValues()
            If ReturnVal <> "-1" Then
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
    ''' After FnPrintValues succeeds, the report URL is read from row 0 of TBLCONTROLDEF and opened
    ''' by ProcGenerateRpt. If the table has no rows, an exception is thrown and rethrown.
    ''' </summary>
    Private Sub ProcPrintAction() 'Nt applicable for Userlending
        Dim ReturnVal As Object
        Dim Row As DataRow
        Try
            ReturnVal = FnPrintValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            Row = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ProcGenerateRpt(Row.Item("URL"))
            Row = Nothing
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the fields and records the toolbar value, but leaves both clear flags as they were
    ''' before showing message "D".
    ''' </summary>
    Private Sub ProcDeleteAction() 'Nt applicable for Userlending
        Dim ReturnVal As Object
        Try
            ReturnVal = FnDeleteValues()
            If ReturnVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("D", True)
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
