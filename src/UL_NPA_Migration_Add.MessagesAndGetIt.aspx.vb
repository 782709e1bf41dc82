Imports System.Xml
Imports Microsoft.VisualBasic
Imports System
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTAuditTrail
Imports System.Web.HttpServerUtility

Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page

    Private strlang As String
    Private StrRtnErrMsg As String
    ''' <summary>
    ''' Array of Collections, each holding a "NAME" key and an "INNERTEXT" key; FnChangeColValues
    ''' and FnRtnColValue scan it linearly by NAME, and evOprtnTag is one of the names read and
    ''' written through it.
    ''' </summary>
    Private ColnEntVar() As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Sent as the SCRTYP query value when FnGHUToolBarAction redirects.
    ''' </summary>
    Private StrScrType As String
    ''' <summary>
    ''' When True, the redirects in FnGHUToolBarAction add CHILD=YES to the query string.
    ''' </summary>
    Private IsChildPage As Boolean

    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Pipe-delimited "menu id|screen id|menu path|access rights", built by FnInitScrSessions and
    ''' read by position through FnRetPageHdnVal (1 to 4).
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' Holds the current toolbar action code that FnGHUToolBarAction branches on; FnShowMsgPage
    ''' resets it to the ViewState "PreTBAction" value when a Validations message comes back.
    ''' </summary>
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' The branch is chosen by the trimmed ToolTxt value, and only G, H and U do anything. For
    ''' each, an audit row is written unless blnFrmShowMsg is True. If evOprtnTag is currently "V",
    ''' the code is stored in the session, the tag is changed, state is saved and the page redirects
    ''' to StrAddPageName. Otherwise the tag is changed, the matching Proc routine runs on this
    ''' page, and state is saved afterwards.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' Positions missing from the hidden field come back as "", so a short value gives
            ' empty query parameters rather than an error.
            Dim PId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim ScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim MenuPath As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim AccessRights As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            Select Case ToolTxt.Value.Trim
                Case "G"
                    If blnFrmShowMsg = False Then
                        ' The date is formatted with Global_asax.DateFormat; the fourth argument
                        ' repeats the menu id already held in PId.
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' The key is the screen id plus "CALLED", the same key shape FnGetIt uses
                        ' for its separator-joined string, so whichever runs last decides what the
                        ' key holds.
                        Session.Add(ScrId & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", "G")
                        ' These two calls come after FnChangeColValues, so they see evOprtnTag
                        ' already set to "G".
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            ' Redirect with False does not end the response, so the rest of this
                            ' method still runs. Each value is URL-encoded; for "M1|S2|a/b|RW" the
                            ' query carries MID=M1, SCR=S2, MPT=a%2fb and ACR=RW.
                            Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(AccessRights) & "&MID=" & HttpUtility.UrlEncode(PId) & "&SCR=" & HttpUtility.UrlEncode(ScrId) & "&MPT=" & HttpUtility.UrlEncode(MenuPath) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(AccessRights) & "&MID=" & HttpUtility.UrlEncode(PId) & "&SCR=" & HttpUtility.UrlEncode(ScrId) & "&MPT=" & HttpUtility.UrlEncode(MenuPath) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
                        End If
                    Else
                        ' The tag is set before ProcGetDraftAction so that routine runs with
                        ' evOprtnTag equal to "G".
                        FnChangeColValues("evOprtnTag", "G")
                        ProcGetDraftAction()
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                    End If
                Case "H"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    ' Same flow as the G branch, with "H" and ProcGetHistoryAction.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(ScrId & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", "H")
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(AccessRights) & "&MID=" & HttpUtility.UrlEncode(PId) & "&SCR=" & HttpUtility.UrlEncode(ScrId) & "&MPT=" & HttpUtility.UrlEncode(MenuPath) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(AccessRights) & "&MID=" & HttpUtility.UrlEncode(PId) & "&SCR=" & HttpUtility.UrlEncode(ScrId) & "&MPT=" & HttpUtility.UrlEncode(MenuPath) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", "H")
                        ProcGetHistoryAction()
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                    End If
                Case "U"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    ' Same flow again, with "U" and ProcGetUnauthorised.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(ScrId & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", "U")
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage Then
                            Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(AccessRights) & "&MID=" & HttpUtility.UrlEncode(PId) & "&SCR=" & HttpUtility.UrlEncode(ScrId) & "&MPT=" & HttpUtility.UrlEncode(MenuPath) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) & "&CHILD=" & "YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(AccessRights) & "&MID=" & HttpUtility.UrlEncode(PId) & "&SCR=" & HttpUtility.UrlEncode(ScrId) & "&MPT=" & HttpUtility.UrlEncode(MenuPath) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", "U")
                        ProcGetUnauthorised()
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                    End If

            End Select

        Catch
            ' A bare Throw rethrows with the original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uppercases the posted txtGetIt text and asks objUIFunctions.FnGetItCommon to resolve it for
    ''' the current screen, user and job role. A Nothing result sends focus back to the text box;
    ''' otherwise the returned Collection drives navigation to the target screen.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrTxtGetit As String
            StrTxtGetit = Request.Form("txtGetIt").ToUpper

            Dim CurrColV As Collection
            CurrColV = objUIFunctions.FnGetItCommon(StrTxtGetit, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            If IsNothing(CurrColV) Then
                SetFocus("txtGetIt")
            Else
                Session("BtnTriggered") = "btnGetIt"

                ' Navigation happens only when HasValues equals -1; any other value leaves the
                ' page as it is, apart from the BtnTriggered flag already set.
                If CurrColV("HasValues") = -1 Then
                    Dim HdnPrvPgQryStrVal As String
                    ' The current value is saved here and restored after navigation. Both
                    ' redirects pass False and execution continues, so this page keeps its own
                    ' menu, screen, path and rights.
                    HdnPrvPgQryStrVal = HdnPageQryStrVal.Value
                    ' The hidden field is rebuilt with the target screen's four values, in the
                    ' same order FnRetPageHdnVal reads.
                    HdnPageQryStrVal.Value = CurrColV("MnuId") + "|"
                    HdnPageQryStrVal.Value += CurrColV("ScreenId") + "|"
                    HdnPageQryStrVal.Value += CurrColV("MenuPath") + "|"
                    HdnPageQryStrVal.Value += CurrColV("AccessRights")

                    ' Builds acronym, type, mode and key fields joined by StrSeperator, for
                    ' example "ABC" + sep + "EV" + sep + "M" + sep + "K1", under the target screen
                    ' id plus "CALLED".
                    Session.Item(CurrColV("ScreenId") & "CALLED") = CurrColV("ScrAcronym") + StrSeperator
                    Session.Item(CurrColV("ScreenId") & "CALLED") += CurrColV("ScrType") + StrSeperator
                    Session.Item(CurrColV("ScreenId") & "CALLED") += CurrColV("Mode") + StrSeperator
                    Session.Item(CurrColV("ScreenId") & "CALLED") += CurrColV("KeyFields")


                    Session.Item(CurrColV("ScreenId") & "PrntTlBarAXN") = CurrColV("Mode")

                    ' When SplitLength exceeds 1, screen types EV and N register PageType as a
                    ' startup script named OpenNewWindow, and EV also sets evScrType in the
                    ' session. Any other type, or a SplitLength of 1 or less, uses PageType as a
                    ' redirect URL.
                    If CurrColV("SplitLength") > 1 Then
                        If UCase(CurrColV("ScrType")) = "EV" Then
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", CurrColV("PageType"))
                        ElseIf UCase(CurrColV("ScrType")) = "N" Then
                            RegisterStartupScript("OpenNewWindow", CurrColV("PageType"))
                        Else
                            Response.Redirect(CurrColV("PageType"), False)
                        End If
                    Else
                        Response.Redirect(CurrColV("PageType"), False)
                    End If

                    HdnPageQryStrVal.Value = HdnPrvPgQryStrVal

                End If
            End If

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Every entry whose NAME matches is updated, not only the first, so duplicate names all
    ''' change. A Collection item cannot be replaced in place, so INNERTEXT is removed and added
    ''' again under the same key. ColnEntVar must be assigned, since UBound on Nothing raises an
    ''' error.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intCount As Integer
            Dim OldValue As Object

            For intCount = 0 To UBound(ColnEntVar)
                If ColnEntVar(intCount).Item("NAME") = ItemName Then

                    OldValue = ColnEntVar(intCount).Item("INNERTEXT")
                    ColnEntVar(intCount).Remove("INNERTEXT")

                    If Append = True Then
                        ' With Append, the new text goes after the old, so "AB" with "C" becomes
                        ' "ABC".
                        ColnEntVar(intCount).Add(OldValue + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intCount).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches. The result is "" when no entry
    ''' matches or ColnEntVar is Nothing, so a caller cannot tell an empty value from a missing
    ''' name.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            FnRtnColValue = ""
            Dim intcount As Integer

            If Not IsNothing(ColnEntVar) Then
                For intcount = 0 To UBound(ColnEntVar)
                    If ColnEntVar(intcount).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(intcount).Item("INNERTEXT")
                        Exit Function
                    End If
                Next
            End If

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Counts direct children of the ERRMSG root that are named MsgType; callers pass uppercased
    ''' names, so element names must be uppercase to match. The result stays False when there are
    ''' none. A document whose root is not ERRMSG makes objRootNode Nothing and raises an error.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim objXDoc As XmlDocument
            Dim objRootNode As XmlNode
            Dim intNoOfChild As Integer
            objXDoc = New XmlDocument
            objXDoc.LoadXml(StrXML)
            objRootNode = objXDoc.SelectSingleNode("ERRMSG")
            intNoOfChild = objRootNode.SelectNodes(MsgType).Count
            If intNoOfChild > 0 Then
                FnIsMsgTypeExist = True
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fills the three ByRef outputs from the BTNTYPE, DEFFOCUS and DEFEVENT children of
    ''' ERRMSG/MSGBOXSET; if any child is missing, reading InnerText raises an error.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim MsgBoxSetNode As XmlElement
            MsgBoxSetNode = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = MsgBoxSetNode.Item("BTNTYPE").InnerText
            StrDefFocus = MsgBoxSetNode.Item("DEFFOCUS").InnerText
            StrDefEvent = MsgBoxSetNode.Item("DEFEVENT").InnerText
            MsgBoxSetNode = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Picks the message-box buttons: a MSGBOXSET in StrRtnErrMsg wins, otherwise the Action code
    ''' decides. It then either reloads data through FnRetriveFromDs, for an "E" action with an
    ''' empty MSGVALUE, or registers a script that shows the message and may rebuild the toolbar.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim StrScript As String
            Dim StrMsgBoxCaption As String
            Dim XDoc As XmlDocument
            Dim FirstMsg As XmlNode
            Dim StrBtnType As String
            Dim StrDefEvent As String
            Dim StrDefFocus As String
            Dim ScrType As String

            XDoc = New XmlDocument
            XDoc.LoadXml(StrRtnErrMsg)
            FirstMsg = XDoc.SelectSingleNode("ERRMSG")
            If FirstMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                    Case "C", "A", "E"
                        ' For C, A and E, BREXCEPTIONS entries turn the box into a yes/no
                        ' question. Resource text P038 is appended to MSGVALUE, focus starts on
                        ' yes, and the default event is no.
                        If FnIsMsgTypeExist(StrRtnErrMsg, UCase("BRExceptions")) Then

                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG"))
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "no"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If
                    Case "CN"

                        ' Only CN sets a caption, and only when blnHasChildPage is True; in every
                        ' other case StrMsgBoxCaption stays Nothing.
                        If blnHasChildPage = True Then
                            StrMsgBoxCaption = objTdll.FNReadResource("P039", strlang, "MSG")
                            StrBtnType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "yes"
                        Else
                            StrBtnType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If
                End Select
            End If

            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
            Else
                ' Every argument goes through JavaScriptStringEncode, which returns "" for
                ' Nothing, so quotes in the XML cannot end the single-quoted literals. Unset
                ' button strings reach FnDispMsg as empty strings.
                StrScript = "<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & HttpUtility.JavaScriptStringEncode(StrBtnType) & "', 'Alert',true,'" & HttpUtility.JavaScriptStringEncode(StrDefFocus) & "','" & HttpUtility.JavaScriptStringEncode(StrDefEvent) & "','" & HttpUtility.JavaScriptStringEncode(StrMsgBoxCaption) & "');"
                ' Process messages after a toolbar action take precedence; Validations is checked
                ' only when that test fails.
                If AfterTbAction = True And FnIsMsgTypeExist(StrRtnErrMsg, UCase("Process")) Then
                    ' The screen type comes from ViewState when present, otherwise "Y" with a
                    ' child page and "N" without.
                    If Me.ViewState.Item("ScrType") <> Nothing Then
                        ScrType = Me.ViewState.Item("ScrType")
                    Else
                        If blnHasChildPage = True Then
                            ScrType = "Y"
                        Else
                            ScrType = "N"
                        End If
                    End If

                    HdnScrType.Value = Trim(ScrType)
                    StrScript = StrScript + "FnAfterTBaction('" & Trim(ScrType) & "');"

                ElseIf FnIsMsgTypeExist(StrRtnErrMsg, UCase("Validations")) Then
                    ' The toolbar action goes back to the one saved before the failed action, and
                    ' the toolbar is rebuilt for the screen type.
                    ToolTxt.Value = Me.ViewState.Item("PreTBAction")
                    If Me.ViewState.Item("ScrType") <> Nothing Then
                        ScrType = Me.ViewState.Item("ScrType")
                    Else
                        If blnHasChildPage = True Then
                            ScrType = "Y"
                        Else
                            ScrType = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(ScrType)
                    StrScript = StrScript + "objTB.Build('" & Trim(ScrType) & "');objTB.fnChangeTBBtn('" & Trim(ScrType) & "');"
                End If
                StrScript = StrScript + "</SCRIPT>"
                RegisterStartupScript("ErrorMsg", StrScript)
                ' Kept in ViewState so the message is available on the next postback.
                Me.ViewState.Item("StrRtnErrMsg") = StrRtnErrMsg
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the first element named TagName with the current MSGVALUE content followed by
    ''' value, then returns the whole document's XML. Callers pass MSGVALUE, so the effect is an
    ''' append: "Rule failed. " plus "Continue?" gives "Rule failed. Continue?". The text is set
    ''' through InnerXml, so value must be well-formed markup, and a missing tag raises an error.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Try
            Dim XmlDoc As XmlDocument
            XmlDoc = New XmlDocument()
            XmlDoc.LoadXml(XMLStr)
            Dim TagNameElm As XmlElement = CType(XmlDoc.GetElementsByTagName(TagName).Item(0), XmlElement)
            TagNameElm.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            FnSetTagValue = XmlDoc.InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' GetElementsByTagName searches the whole document, so the first matching element at any depth
    ''' is used. Its InnerXml is returned, markup included, or "" when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Try
            Dim xmlDoc As XmlDocument
            Dim nodelist As XmlNodeList
            xmlDoc = New XmlDocument()
            xmlDoc.LoadXml(Str)
            nodelist = xmlDoc.GetElementsByTagName(TagName)
            If nodelist.Count > 0 Then
                FnGetTagValue = nodelist.Item(0).InnerXml
            Else
                FnGetTagValue = ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Position is 1-based: for "M1|S2|P|RW", 2 gives "S2" and 5 gives "" because only four parts
    ''' exist. A position of 0 or less passes the length check but indexes below zero and raises an
    ''' error.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrTmpArr() As String
            StrTmpArr = Split(Value, "|")
            If StrTmpArr.Length >= ForMenuOrScreenOrPathOrRights Then
                Return StrTmpArr(ForMenuOrScreenOrPathOrRights - 1)
            Else : Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes the session's UNQID along with the screen id and key fields to objUIFunctions and
    ''' returns its result unchanged.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim UnqId As String
            UnqId = Session("UNQID")
            Return objUIFunctions.FnGetUnAuthorizedId(UnqId, ScrId, KeyFields)
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the hidden field from the MID, SCR, MPT and ACR query values, taking each missing
    ''' one from the same position of the previous value. For example, "M1|S2|P|RW" with only SCR=S9
    ''' becomes "M1|S9|P|RW".
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            ' Captured before the field is overwritten, because every fallback below reads from
            ' the old value.
            Dim PrevPgVal As String = HdnPageQryStrVal.Value
            ' A missing query key yields Nothing, which VB's <> treats as equal to "", so it falls
            ' back too.
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else : HdnPageQryStrVal.Value = FnRetPageHdnVal(PrevPgVal, 1) + "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") + "|"
            Else : HdnPageQryStrVal.Value += FnRetPageHdnVal(PrevPgVal, 2) + "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") + "|"
            Else : HdnPageQryStrVal.Value += FnRetPageHdnVal(PrevPgVal, 3) + "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else : HdnPageQryStrVal.Value += FnRetPageHdnVal(PrevPgVal, 4)
            End If
            ' HdnStrTag is updated only when rights are present, so an empty position 4 leaves its
            ' earlier value in place.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
        Catch
            Throw
        End Try
    End Function


End Class
