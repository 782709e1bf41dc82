Imports System.Xml
Imports WELNONOFRW
Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
#End Region

#Region " Get It "
    ''' <summary>
    ''' Runs the Get Draft ("G"), History ("H") or Get Unauthorised ("U") toolbar action named by
    ''' ToolTxt; any other ToolTxt value does nothing. The four values read below are the
    ''' pipe-separated fields of HdnPageQryStrVal: menu id, screen id, menu path and access rights.
    ''' When blnFrmShowMsg is True, the audit row is not written, so replaying an action after a
    ''' message does not audit it twice.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            Dim StrMid As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1)
            Dim StrScr As String = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2)
            Dim StrMPT As String
            StrMPT = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 3)
            Dim StrACR As String
            StrACR = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 4)

            ' Each of the three branches has the same shape and differs only in the letter, the
            ' audit text and the Proc routine it calls.
            If Me.ToolTxt.Value.Trim = "G" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If

                ' When the operation tag is "V", the action is not run here. The letter is stored
                ' under <screen id>CALLED, the entity values and dataset are saved, and the
                ' browser is sent back to the add page. Page_Load then finds a one-letter CALLED
                ' value and runs the toolbar action itself.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    ' Session.Add replaces any earlier value under the same key. Page_PreRender
                    ' removes this key after the first load, so a refresh does not repeat the
                    ' action.
                    Session.Add(StrScr & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage = True Then
                        ' The second argument of False lets the rest of the request keep running
                        ' instead of ending it at once. Child pages add CHILD=YES so the reloaded
                        ' page knows it is a child.
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMid & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMid & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    ' Without the "V" tag, the tag is changed first so the Proc routine runs in
                    ' the new mode. The results are then written back to storage.
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf Me.ToolTxt.Value.Trim = "H" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If

                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrScr & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMid & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMid & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf Me.ToolTxt.Value.Trim = "U" Then
                If blnFrmShowMsg = False Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If

                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrScr & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage = True Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMid & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrACR & "&MID=" & StrMid & "&SCR=" & StrScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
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
    ''' Handles the Get It box. The typed value is upper-cased and resolved to a target screen by
    ''' objUIFunctions. A Nothing result means no usable screen, so focus goes back to the box and
    ''' nothing else happens.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrGetVal As String = Request.Form("txtGetIt").ToUpper
            Dim ColGetQryStr As Collection
            ColGetQryStr = objUIFunctions.FnGetItCommon(StrGetVal, FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(ColGetQryStr) = True Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            ' Page_Load on the target page reads this trigger once, removes it, and runs its Get
            ' It action.
            Session("BtnTriggered") = "btnGetIt"
            ' A HasValues of -1 marks a found screen. HdnPageQryStrVal is switched to the target's
            ' four fields only while the session keys are built, and is put back afterwards.
            If ColGetQryStr("HasValues") = -1 Then
                Dim StrHdnVal As String = Me.HdnPageQryStrVal.Value
                Me.HdnPageQryStrVal.Value = ColGetQryStr("MnuId") + "|"
                Me.HdnPageQryStrVal.Value += ColGetQryStr("ScreenId") + "|"
                Me.HdnPageQryStrVal.Value += ColGetQryStr("MenuPath") + "|"
                Me.HdnPageQryStrVal.Value += ColGetQryStr("AccessRights")
                ' The CALLED entry joins acronym, screen type, mode and key fields with
                ' StrSeperator. It is stored under the target screen's id, so the target page
                ' picks it up, not this one.
                Session.Item(ColGetQryStr("ScreenId") & "CALLED") = ColGetQryStr("ScrAcronym") + StrSeperator
                Session.Item(ColGetQryStr("ScreenId") & "CALLED") += ColGetQryStr("ScrType") + StrSeperator
                Session.Item(ColGetQryStr("ScreenId") & "CALLED") += ColGetQryStr("Mode") + StrSeperator
                Session.Item(ColGetQryStr("ScreenId") & "CALLED") += ColGetQryStr("KeyFields")
                ' The mode is also stored alone as the parent toolbar action.
                Session.Item(ColGetQryStr("ScreenId") & "PrntTlBarAXN") = ColGetQryStr("Mode")
                ' When SplitLength is more than 1, the screen type decides between registering the
                ' PageType value as a startup script (types "EV" and "N") and a plain redirect.
                ' Only "EV" also passes its type through evScrType, which Page_Load moves into
                ' ViewState once.
                If ColGetQryStr("SplitLength") > 1 Then
                    Select Case UCase(ColGetQryStr("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            Me.RegisterStartupScript("OpenNewWindow", ColGetQryStr("PageType"))
                        Case "N"
                            Me.RegisterStartupScript("OpenNewWindow", ColGetQryStr("PageType"))
                        Case Else
                            Response.Redirect(ColGetQryStr("PageType"), False)
                    End Select

                Else
                    Response.Redirect(ColGetQryStr("PageType"), False)
                End If
                ' Because the redirects pass False, this restore still runs on every path.
                Me.HdnPageQryStrVal.Value = StrHdnVal
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Messages "
    ''' <summary>
    ''' ColnEntVar is an array of Collections, each with a "NAME" and an "INNERTEXT" entry. A
    ''' Collection item cannot be overwritten, so INNERTEXT is removed and added again under the
    ''' same key. Every entry whose NAME matches is updated, not just the first. With Append the new
    ''' text goes after the old one, so "G" with "1" becomes "G1".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim TmpVar As Object
            Dim Cntr As Integer
            For Cntr = 0 To UBound(ColnEntVar)
                If ColnEntVar(Cntr).Item("NAME") = ItemName Then
                    TmpVar = ColnEntVar(Cntr).Item("INNERTEXT")
                    ColnEntVar(Cntr).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(Cntr).Add(TmpVar + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(Cntr).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches. It returns "" when ColnEntVar
    ''' is Nothing or no entry matches, so callers can compare against "" without a null check.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim Cntr As Integer
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For Cntr = 0 To UBound(ColnEntVar)
                    If ColnEntVar(Cntr).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(Cntr).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the message XML and counts direct children of the root ERRMSG element with the given
    ''' name. It returns True when there is at least one, and False otherwise through the function's
    ''' default value. Callers pass upper-case names such as "PROCESS". XML without an ERRMSG root
    ''' throws, and the exception is passed on.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim XDoc As New Xml.XmlDocument
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(StrXML)
            Dim XNdeErrMsg As Xml.XmlNode = XDoc.SelectSingleNode("ERRMSG")
            Dim IntMsgCount As Integer = XNdeErrMsg.SelectNodes(MsgType).Count
            If IntMsgCount > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills the three ByRef arguments from the BTNTYPE, DEFFOCUS and DEFEVENT children of
    ''' ERRMSG/MSGBOXSET. FnShowMsgPage calls it only after checking that MSGBOXSET exists.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim XnodeMsgBox As XmlElement
            XnodeMsgBox = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XnodeMsgBox.Item("BTNTYPE").InnerText
            StrDefFocus = XnodeMsgBox.Item("DEFFOCUS").InnerText
            StrDefEvent = XnodeMsgBox.Item("DEFEVENT").InnerText
            XnodeMsgBox = Nothing
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the XML held in StrRtnErrMsg into a client-side message box. Buttons come from
    ''' MSGBOXSET when the XML carries it. Otherwise they follow the toolbar action. An action not
    ''' listed leaves the button values empty.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim DefFocusBtn As String
            Dim BtnType, DefEvent, StrOnClickEvent As String
            Dim XDoc As New Xml.XmlDocument
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(StrRtnErrMsg)
            Dim XNdeErrMsg As Xml.XmlNode = XDoc.SelectSingleNode("ERRMSG")
            If XNdeErrMsg.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, BtnType, DefFocusBtn, DefEvent)
            Else
                Select Case Action
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"
                        BtnType = "ok"
                        DefFocusBtn = "ok"
                        DefEvent = "ok"
                    ' For create, amend and edit, a BREXCEPTIONS node appends the P038 resource
                    ' text to MSGVALUE and asks yes/no. Its default event is "no".
                    Case "C", "A", "E"
                        If FnIsMsgTypeExist(StrRtnErrMsg, UCase("BRExceptions")) Then
                            StrRtnErrMsg = FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG"))
                            BtnType = "yesno"
                            DefFocusBtn = "yes"
                            DefEvent = "no"
                        Else
                            BtnType = "ok"
                            DefFocusBtn = "ok"
                            DefEvent = "ok"
                        End If
                    ' "CN" asks yes/no only when the page has a child page. The P039 resource text
                    ' is passed as the click event.
                    Case "CN"
                        If blnHasChildPage Then
                            StrOnClickEvent = objTdll.FNReadResource("P039", strlang, "MSG")
                            BtnType = "yesno"
                            DefFocusBtn = "yes"
                            DefEvent = "yes"
                        Else
                            BtnType = "ok"
                            DefFocusBtn = "ok"
                            DefEvent = "ok"
                        End If


                End Select
            End If
            ' An edit action with an empty MSGVALUE shows no message and only refills the controls
            ' from the dataset.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
            Else
                ' Message, button type, focus and default event are escaped with
                ' JavaScriptStringEncode before they are placed inside the quoted script
                ' arguments.
                Dim StrScript As String = _
                        "<SCRIPT language='javascript'>FnDispMsg('" & System.Web.HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & _
                        System.Web.HttpUtility.JavaScriptStringEncode(BtnType) & "', 'Alert',true,'" & _
                        System.Web.HttpUtility.JavaScriptStringEncode(DefFocusBtn) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(DefEvent) & "','" & _
                        StrOnClickEvent & "');"
                Dim ScrType As String

                ' And is not short-circuiting, so the XML is parsed for PROCESS even when
                ' AfterTbAction is False. The screen type comes from ViewState first. Otherwise it
                ' is "Y" for a page with a child and "N" otherwise.
                If AfterTbAction And FnIsMsgTypeExist(StrRtnErrMsg, UCase("Process")) Then
                    If Not ViewState("ScrType") = Nothing Then
                        ScrType = ViewState("ScrType")
                    ElseIf blnHasChildPage Then
                        ScrType = "Y"
                    Else
                        ScrType = "N"
                    End If
                    HdnScrType.Value = Trim(ScrType)
                    StrScript &= "FnAfterTBaction('" & Trim(ScrType) & "');"
                ElseIf FnIsMsgTypeExist(StrRtnErrMsg, UCase("Validations")) Then
                    ToolTxt.Value = ViewState("PreTBAction")
                    If Not ViewState("ScrType") = Nothing Then
                        ScrType = ViewState("ScrType")
                    ElseIf blnHasChildPage Then
                        ScrType = "Y"
                    Else
                        ScrType = "N"
                    End If
                    HdnScrType.Value = Trim(ScrType)
                    StrScript &= "objTB.Build('" & Trim(ScrType) & "');objTB.fnChangeTBBtn('" & Trim(ScrType) & "');"
                End If

                StrScript &= "</SCRIPT>"
                Me.RegisterStartupScript("ErrorMsg", StrScript)
                ' The message is kept in ViewState so it is still there on the next postback.
                Me.ViewState.Item("StrRtnErrMsg") = StrRtnErrMsg
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sets the content of the first element named TagName, found at any depth, to the current
    ''' MSGVALUE content followed by value. For example, "Error" plus " Retry?" gives "Error
    ''' Retry?". The result is assigned as InnerXml, so markup inside value is parsed. The whole
    ''' document is returned as a string.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, _
                                        ByVal TagName As String, _
                                        ByVal value As String) As String
        Try
            Dim XDoc As New XmlDocument()
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(XMLStr)
            Dim XnodeMsg As XmlElement
            XnodeMsg = XDoc.GetElementsByTagName(TagName).Item(0)
            XnodeMsg.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") & value
            Return (XDoc.InnerXml)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the inner XML of the first element with this name at any depth, or "" when there is
    ''' none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, _
                                      ByVal TagName As String) As String
        Try
            Dim XDoc As New XmlDocument()
            XDoc.XmlResolver = Nothing
            XDoc.LoadXml(Str)
            Dim XMNode As XmlNodeList = XDoc.GetElementsByTagName(TagName)
            If XMNode.Count > 0 Then
                Return (XMNode(0).InnerXml)
            Else
                Return ("")
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the field at a 1-based position in a pipe-separated string, or "" when the string
    ''' has fewer fields. For example, "M1|S2|P|R" with 2 gives "S2", and with 5 gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim arrpath() As String
            arrpath = Split(Value, "|")
            If arrpath.Length >= ForMenuOrScreenOrPathOrRights Then
                Return (arrpath(ForMenuOrScreenOrPathOrRights - 1))
            Else
                Return ("")
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the unauthorised record id for the screen and key fields, scoped to the unique id
    ''' held in the session.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim UnqId As String = Session("UNQID")
            Return objUIFunctions.FnGetUnAuthorizedId(UnqId, ScrId, KeyFields)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region " User Rights Marking Changes "
    ''' <summary>
    ''' Rebuilds HdnPageQryStrVal as menu id|screen id|menu path|access rights. Each field comes
    ''' from the query string when it is present, and from the previous hidden value otherwise. The
    ''' old value is copied first because the field is overwritten piece by piece below.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            Dim SessStrHdnVal As String = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(SessStrHdnVal, 1) & "|"
            End If
            'If QuerySTring is blank means its a case of New Tab or New Browser Window
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(SessStrHdnVal, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(SessStrHdnVal, 3) & "|"
            End If
            'If Access Rights is blank means its a case of New Tab Or New Browser Window
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(SessStrHdnVal, 4)
            End If
            ' The access rights are copied to HdnStrTag only when they are not empty, so an
            ' earlier tag is kept otherwise.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
