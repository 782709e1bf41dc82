Imports System.Xml
Imports System.Web.UI.Control
Imports System.Web.UI.Page
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports WELNONO.UL_NPAConsolidation_Add

Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Language passed to FNReadResource when FnShowMsgPage reads the P038 and P039 message texts.
    ''' </summary>
    Dim strlang As String
    ''' <summary>
    ''' Reply message XML filled by FuncGetXMLString in the save and fetch methods. FnShowMsgPage
    ''' parses it with ERRMSG as the root element, may append text to its MSGVALUE, and then keeps
    ''' the result in ViewState.
    ''' </summary>
    Dim StrRtnErrMsg As String
    ''' <summary>
    ''' Each element is a Collection holding a "NAME" item and an "INNERTEXT" item.
    ''' FnChangeColValues and FnRtnColValue look entries up by NAME. The fetch and save methods send
    ''' this array in their XML request.
    ''' </summary>
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' A value of "V" makes FnRetSessionVar force the view action. It is also passed on as SCRTYP
    ''' when FnGHUToolBarAction redirects.
    ''' </summary>
    Dim StrScrType As String
    ''' <summary>
    ''' Set by FnVerifyChildPage from the CHILD query value. It decides whether the redirects in
    ''' FnGHUToolBarAction add CHILD=YES, so the next page instance keeps the flag.
    ''' </summary>
    Dim IsChildPage As Boolean

    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton

    ''' <summary>
    ''' Holds four parts separated by "|": menu ID, screen ID, menu path and access rights, in the
    ''' order FnGetIt and FnInitScrSessions build them. FnRetPageHdnVal reads them by 1-based
    ''' position.
    ''' </summary>
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText

    ''' <summary>
    ''' Current toolbar action letter. FnGHUToolBarAction branches on its trimmed value, and
    ''' FnShowMsgPage resets it after a validation message.
    ''' </summary>
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Handles the draft ("G"), history ("H") and unauthorised ("U") actions, with the branch
    ''' chosen from ToolTxt. In view mode (evOprtnTag "V") it records the letter under
    ''' "&lt;screen&gt;CALLED", stores the state and redirects to StrAddPageName. In any other mode
    ''' it sets the tag and runs the matching procedure on this page.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)

        Try
            ' Positions 1 to 4 are the menu ID, screen ID, menu path and access rights. All four
            ' are URL-encoded into the redirect query string.
            Dim StrMid As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim StrScr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim StrMPT As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim StrACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            If ToolTxt.Value.Trim() = "G" Then
                ' No audit entry is written when blnFrmShowMsg is True.
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    ' Session.Add overwrites an existing entry with the same key. A "CALLED" value
                    ' left by FnGetIt is therefore replaced by the single letter.
                    Session.Add(StrScr & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G")
                    ' Both store calls run after the tag change and before Response.Redirect, so
                    ' what they store carries the new tag.
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage = True Then
                        ' Passing False to Redirect does not end the response at this point, so
                        ' the rest of the request still runs after the redirect is set.
                        Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMid) & "&SCR=" & HttpUtility.UrlEncode(StrScr) + "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) + "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMid) & "&SCR=" & HttpUtility.UrlEncode(StrScr) + "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
                    End If
                Else

                    ' The fetch methods send ColnEntVar in their request, so the tag is changed
                    ' before the draft procedure runs.
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim() = "H" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If
                ' Same view-mode test as the draft branch. Here the session entry and the tag
                ' become "H".
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrScr & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMid) & "&SCR=" & HttpUtility.UrlEncode(StrScr) + "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) + "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMid) & "&SCR=" & HttpUtility.UrlEncode(StrScr) + "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()

                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim() = "U" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                ' Same view-mode test as the draft branch. Here the session entry and the tag
                ' become "U".
                If FnRtnColValue("evOprtnTag") = "V" Then

                    Session.Add(StrScr & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMid) & "&SCR=" & HttpUtility.UrlEncode(StrScr) + "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) + "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMid) & "&SCR=" & HttpUtility.UrlEncode(StrScr) + "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
                    End If

                Else
                    FnChangeColValues("evOprtnTag", "U")
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the screen typed into txtGetIt and opens it. The lookup uses this page's screen ID
    ''' and the session user and job role.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim ReturnValues As Collection
            ' The value is read straight from the posted form and upper-cased, so "abc" is looked
            ' up as "ABC".
            Dim strInput As String = Request.Form("txtGetIt").ToUpper()
            ReturnValues = objUIFunctions.FnGetItCommon(strInput, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(ReturnValues) Then
                ' A lookup that returns Nothing only moves focus back to the input box.
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt"
            If ReturnValues.Item("HasValues") = -1 Then
                Dim StrPrvPageQryStrVal As String
                StrPrvPageQryStrVal = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = ReturnValues.Item("MnuId") + "|"
                HdnPageQryStrVal.Value += ReturnValues.Item("ScreenId") + "|"
                HdnPageQryStrVal.Value += ReturnValues.Item("MenuPath") + "|"
                HdnPageQryStrVal.Value += ReturnValues.Item("AccessRights")
                ' The CALLED value is ScrAcronym, ScrType, Mode and KeyFields joined by
                ' StrSeperator. ProcRetKeyFldValFrmSes later reads position 2 (Mode) as the
                ' toolbar action. If KeyFields is "K1<sep>K2", it reads K1 as the branch ID and K2
                ' as the as-on date.
                Session.Item(ReturnValues.Item("ScreenId") & "CALLED") = ReturnValues.Item("ScrAcronym") + StrSeperator
                'New Access Right Change
                Session.Item(ReturnValues.Item("ScreenId") & "CALLED") += ReturnValues.Item("ScrType") + StrSeperator
                Session.Item(ReturnValues.Item("ScreenId") & "CALLED") += ReturnValues.Item("Mode") + StrSeperator
                Session.Item(ReturnValues.Item("ScreenId") & "CALLED") += ReturnValues.Item("KeyFields")
                ' FnGetItAction acts only when both this entry and the CALLED entry exist.
                Session.Item(ReturnValues.Item("ScreenId") & "PrntTlBarAXN") = ReturnValues.Item("Mode")
                ' With SplitLength above 1, types "EV" and "N" register PageType as a startup
                ' script that opens a window, and any other type redirects to PageType. Type "EV"
                ' also sets Session("evScrType").
                If ReturnValues.Item("SplitLength") > 1 Then
                    Select Case UCase(ReturnValues.Item("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", ReturnValues.Item("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", ReturnValues.Item("PageType"))
                        Case Else
                            Response.Redirect(ReturnValues.Item("PageType"), False)
                    End Select
                Else
                    Response.Redirect(ReturnValues.Item("PageType"), False)
                End If
                ' Without a redirect the page still renders, so the hidden field must again name
                ' this screen.
                HdnPageQryStrVal.Value = StrPrvPageQryStrVal
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' A Collection item cannot be replaced in place, so INNERTEXT is removed and added again under
    ''' the same key. Every entry with a matching NAME is updated. With Append, "A" plus "B" gives
    ''' "AB". A name that matches nothing changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim intI As Integer
            Dim intJ As Integer
            Dim PrvInnerText As Object

            ' UBound needs ColnEntVar to be filled. Unlike FnRtnColValue, there is no Nothing
            ' check here.
            intI = UBound(ColnEntVar)

            For intJ = 0 To intI
                If ColnEntVar(intJ).Item("NAME") = ItemName Then
                    PrvInnerText = ColnEntVar(intJ).Item("INNERTEXT")
                    ColnEntVar(intJ).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(intJ).Add(PrvInnerText + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(intJ).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next


        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the first matching INNERTEXT. It returns "" when ColnEntVar is Nothing or no NAME
    ''' matches.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim intI As Integer
            Dim intJ As Integer
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                intI = UBound(ColnEntVar)
                For intJ = 0 To intI
                    If ColnEntVar(intJ).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(intJ).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Counts the elements named MsgType directly under the ERRMSG root. XPath names are
    ''' case-sensitive, so callers pass upper-case names such as "BREXCEPTIONS". The result stays
    ''' False when there are none.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim Index_length As Integer
            Dim XDoc As XmlDocument = New XmlDocument()
            Dim BaseNodeColn As XmlNode

            XDoc.LoadXml(StrXML)
            BaseNodeColn = XDoc.SelectSingleNode("ERRMSG")
            Index_length = BaseNodeColn.SelectNodes(MsgType).Count

            If Index_length > 0 Then
                FnIsMsgTypeExist = True
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the ByRef arguments. The
    ''' only caller checks first that MSGBOXSET exists.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, _
                        ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim Subdoc As XmlElement = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = Subdoc("BTNTYPE").InnerText
            StrDefFocus = Subdoc("DEFFOCUS").InnerText
            StrDefEvent = Subdoc("DEFEVENT").InnerText
            Subdoc = Nothing
        Catch
            Throw
        End Try
    End Function
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim ErrXDoc As XmlDocument
        Dim BaseNodeColn As XmlNode
        Dim MsgStr As String
        Dim DefFocus As String
        Dim DefEvent As String
        Dim BtnType As String
        Dim ChildMsg As String
        Dim ScrType As String
        Try
            ErrXDoc = New XmlDocument()
            ErrXDoc.LoadXml(StrRtnErrMsg)
            BaseNodeColn = ErrXDoc.SelectSingleNode("ERRMSG")
            ' Settings sent in the reply take precedence. Only without them is the button layout
            ' chosen from Action.
            If BaseNodeColn.SelectNodes("MSGBOXSET").Count > 0 Then

                FnMsgBoxSettings(ErrXDoc, BtnType, DefFocus, DefEvent)
            Else
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"
                        BtnType = "ok"
                        DefFocus = "ok"
                        DefEvent = "ok"
                    Case "C", "A", "E"
                        ' For "C", "A" and "E", a business-rule exception adds the P038 text to
                        ' MSGVALUE and turns the box into a yes/no question with focus on "yes".
                        If FnIsMsgTypeExist(StrRtnErrMsg, UCase("BRExceptions")) Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG"))
                            BtnType = "yesno"
                            DefFocus = "yes"
                            DefEvent = "no"
                        Else
                            BtnType = "ok"
                            DefFocus = "ok"
                            DefEvent = "ok"
                        End If
                    Case "CN"
                        ' "CN" asks yes/no only when a child page exists, and passes the P039 text
                        ' as the child message.
                        If blnHasChildPage = True Then
                            ChildMsg = objTdll.FNReadResource("P039", strlang, "MSG")
                            BtnType = "yesno"
                            DefFocus = "yes"
                            DefEvent = "yes"
                        Else
                            BtnType = "ok"
                            DefFocus = "ok"
                            DefEvent = "ok"
                        End If
                End Select
            End If

            ' An edit action with an empty MSGVALUE shows no message. The values are reloaded
            ' through FnRetriveFromDs instead, and no script is registered and ViewState is not
            ' updated.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
                Exit Function
            End If
            MsgStr = "<SCRIPT language='javascript'>FnDispMsg('" + System.Web.HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) + "','','','" + _
                        System.Web.HttpUtility.JavaScriptStringEncode(BtnType) + "', 'Alert',true,'" + System.Web.HttpUtility.JavaScriptStringEncode(DefFocus) + "','" + System.Web.HttpUtility.JavaScriptStringEncode(DefEvent) + "','" + System.Web.HttpUtility.JavaScriptStringEncode(ChildMsg) + "');"
            ' A "Process" message after a toolbar action adds a call to FnAfterTBaction. Because
            ' this is an ElseIf, the "Validations" branch runs only when this one does not.
            ' ScrType comes from ViewState, or else is "Y" or "N" by blnHasChildPage.
            If AfterTbAction = True And FnIsMsgTypeExist(StrRtnErrMsg, UCase("Process")) Then
                If (ViewState("ScrType") <> Nothing) Then
                    ScrType = ViewState("ScrType")
                Else
                    If blnHasChildPage = True Then
                        ScrType = "Y"
                    Else
                        ScrType = "N"
                    End If
                End If
                HdnScrType.Value = Trim(ScrType)
                MsgStr = MsgStr + "FnAfterTBaction('" + Trim(ScrType) + "');"
            ElseIf FnIsMsgTypeExist(StrRtnErrMsg, UCase("Validations")) Then
                ' After a validation message ToolTxt returns to the action before the toolbar
                ' press, and the toolbar is rebuilt for ScrType.
                ToolTxt.Value = ViewState("PreTBAction")
                If (ViewState("ScrType") <> Nothing) Then
                    ScrType = ViewState("ScrType")
                Else
                    If blnHasChildPage = True Then
                        ScrType = "Y"
                    Else
                        ScrType = "N"
                    End If
                End If
                HdnScrType.Value = Trim(ScrType)
                MsgStr = MsgStr + "objTB.Build('" + Trim(ScrType) + "');objTB.fnChangeTBBtn('" + Trim(ScrType) + "');"
            End If
            MsgStr = MsgStr + "</SCRIPT>"
            ' Only the first script registered under the key "ErrorMsg" in a request is kept.
            RegisterStartupScript("ErrorMsg", MsgStr)
            ViewState("StrRtnErrMsg") = StrRtnErrMsg
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Writes the current MSGVALUE content followed by value into the first element named TagName,
    ''' and returns the whole document. The current content is read from MSGVALUE whatever TagName
    ''' is. Because the text is set through InnerXml, it is parsed as markup.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDoc As XmlDocument
        Dim xmlRetNode As XmlElement
        Dim CurrentInner As String
        Try
            xmlDoc = New XmlDocument()
            xmlDoc.LoadXml(XMLStr)
            xmlRetNode = xmlDoc.GetElementsByTagName(TagName).Item(0)
            CurrentInner = FnGetTagValue(XMLStr, "MSGVALUE")
            xmlRetNode.InnerXml = CurrentInner + value
            FnSetTagValue = xmlDoc.InnerXml
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' GetElementsByTagName searches the whole document. The result is the inner XML of the first
    ''' match, or "" when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xmlDoc As XmlDocument
        Dim NodeLst As XmlNodeList
        Try

            xmlDoc = New XmlDocument()

            xmlDoc.LoadXml(Str)
            NodeLst = xmlDoc.GetElementsByTagName(TagName)
            If NodeLst.Count > 0 Then
                FnGetTagValue = NodeLst.Item(0).InnerXml
            Else
                FnGetTagValue = ""
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Position is 1-based. "M|S|P|R" with position 2 gives "S". A position beyond the last part,
    ''' such as 5, gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String

        Try
            Dim ValArr() As String
            ValArr = Split(Value, "|")
            If ValArr.Length >= ForMenuOrScreenOrPathOrRights Then
                FnRetPageHdnVal = ValArr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                FnRetPageHdnVal = ""
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim UnqId As String

            UnqId = Session("UNQID")

            ' The unique ID is taken from Session("UNQID") and passed on with the screen ID and
            ' key fields.
            Return objUIFunctions.FnGetUnAuthorizedId(UnqId, ScrId, KeyFields)
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the four-part page value. Each part comes from the query string when it is
    ''' non-empty, and otherwise from the previous hidden value. For example, a prior "M1|S1|P1|R1"
    ''' with only MID=M2 in the query gives "M2|S1|P1|R1". A missing key compares equal to "" and so
    ''' also falls back.
    ''' </summary>
    Private Function FnInitScrSessions()

        Try
            Dim PrvPageQryStrVal As String = HdnPageQryStrVal.Value

            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(PrvPageQryStrVal, 1) + "|"
            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(PrvPageQryStrVal, 2) + "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(PrvPageQryStrVal, 3) + "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value + FnRetPageHdnVal(PrvPageQryStrVal, 4)
            End If
            ' HdnStrTag changes only when the rights part is non-empty. Otherwise it keeps its
            ' earlier value.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

        Catch
            Throw
        End Try

    End Function

End Class
