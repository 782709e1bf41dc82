Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WELNONOFRW.FRW
Imports System.Array
Imports System.Exception

Partial Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page

    '----------------------------------------------------------------------------------
    'Function 	: FnGHUToolBarAction()
    'Purpose  	: In views , and custom tool bar , user trigger tool bar action
    '----------------------------------------------------------------------------------
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        ' Dispatches on the toolbar letter in ToolTxt, not on the Action argument. The G, H and U
        ' branches all follow the same sequence, and any other letter falls through with no
        ' effect.
        Try
            Dim StrPageID As String
            Dim StrNavID As String
            Dim StrModuleCatID As String
            Dim StrAccRights As String
            ' HdnPageQryStrVal holds menu, screen, path and rights as pipe-separated fields, read
            ' here by 1-based position. For example, "M1|S2|P3|R4" gives StrNavID "S2" and
            ' StrAccRights "R4".
            StrPageID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrNavID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrModuleCatID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrAccRights = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            If ToolTxt.Value.Trim = "G" Then
                ' The audit row is written only when blnFrmShowMsg is False.
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                ' When the entity's operation tag is "V", the action is not run on this page.
                ' Instead, the letter is recorded in session under the screen id plus "CALLED",
                ' the tag is changed, entity and dataset state are stored, and the browser is sent
                ' to StrAddPageName.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrNavID & "CALLED", "G")
                    ' The tag is changed before AsgnEntColintoStorage, so the stored entity
                    ' already carries the new letter.
                    FnChangeColValues("evOprtnTag", "G", False)
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        ' Redirect with False does not end the response, so code after it still
                        ' runs. ACR, MID, SCR and MPT are the same keys FnInitScrSessions reads
                        ' back, and CHILD=YES is added only for child pages.
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccRights & "&MID=" & StrPageID & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccRights & "&MID=" & StrPageID & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    ' Outside view mode the action runs in place. The tag is set first, so
                    ' ProcGetDraftAction runs with the entity already tagged "G", and storage
                    ' happens after it.
                    FnChangeColValues("evOprtnTag", "G", False)
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim = "H" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If
                ' Same sequence as the "G" branch, using "H" as the letter and
                ' ProcGetHistoryAction for the in-place case.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrNavID & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H", False)
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccRights & "&MID=" & StrPageID & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccRights & "&MID=" & StrPageID & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H", False)
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If

            ElseIf ToolTxt.Value.Trim = "U" Then
                If Not blnFrmShowMsg Then
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                ' Same sequence again, using "U" and ProcGetUnauthorised.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrNavID & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U", False)
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()

                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccRights & "&MID=" & StrPageID & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAccRights & "&MID=" & StrPageID & "&SCR=" & StrNavID & "&MPT=" & StrModuleCatID & "&SCRTYP=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "U", False)
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If


            End If
        Catch
            ' Rethrows the exception unchanged; the Try blocks in this class add no handling of
            ' their own.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Handles the Get It box. The typed code is upper-cased and resolved by FnGetItCommon for the
    ''' current screen, user and job role; a Nothing result only puts focus back on the box.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrGetIt As String
            Dim clValues As Collection
            StrGetIt = Request.Form("txtGetIt").ToUpper
            clValues = objUIFunctions.FnGetItCommon(StrGetIt, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(clValues) Then
                SetFocus("txtGetIt")
            Else
                Session.Item("BtnTriggered") = "btnGetIt"
                If clValues.Item("HasValues") = -1 Then
                    ' The hidden field is switched to the target screen's menu, screen, path and
                    ' rights while navigating, then put back at the end. Redirect with False lets
                    ' execution reach that restore.
                    Dim StrHidPgQryStrVal As String
                    StrHidPgQryStrVal = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = clValues.Item("MnuId") + "|"
                    HdnPageQryStrVal.Value += clValues.Item("ScreenId") + "|"
                    HdnPageQryStrVal.Value += clValues.Item("MenuPath") + "|"
                    HdnPageQryStrVal.Value += clValues.Item("AccessRights")

                    ' The target screen's "CALLED" session entry is built as acronym, screen type,
                    ' mode and key fields, in that order, joined by StrSeperator. Any code
                    ' splitting it must use the same order.
                    Session.Item(clValues.Item("ScreenId") & "CALLED") = clValues.Item("ScrAcronym") + StrSeperator
                    Session.Item(clValues.Item("ScreenId") & "CALLED") += clValues.Item("ScrType") + StrSeperator
                    Session.Item(clValues.Item("ScreenId") & "CALLED") += clValues.Item("Mode") + StrSeperator
                    Session.Item(clValues.Item("ScreenId") & "CALLED") += clValues.Item("KeyFields")

                    ' The mode is also stored on its own under the screen id plus "PrntTlBarAXN".
                    Session.Item(clValues.Item("ScreenId") & "PrntTlBarAXN") = clValues.Item("Mode")
                    ' With SplitLength above 1, screen types EV and N (in any case) register
                    ' PageType as a startup script under "OpenNewWindow" instead of redirecting,
                    ' and EV also sets evScrType in session. All other types, and a SplitLength of
                    ' 1 or less, redirect to PageType.
                    If clValues.Item("SplitLength") > 1 Then
                        Select Case UCase(clValues.Item("ScrType"))
                            Case Is = "EV"
                                Session.Item("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", clValues.Item("PageType"))
                            Case Is = "N"
                                RegisterStartupScript("OpenNewWindow", clValues.Item("PageType"))
                            Case Else
                                Response.Redirect(clValues.Item("PageType"), False)
                        End Select
                    Else
                        Response.Redirect(clValues.Item("PageType"), False)
                    End If
                    ' Restores the caller's own menu, screen, path and rights, so later reads of
                    ' this page's fields see the original screen.
                    HdnPageQryStrVal.Value = StrHidPgQryStrVal
                End If
            End If
        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Sets INNERTEXT on every ColnEntVar entry whose NAME equals ItemName, not just the first, and
    ''' changes nothing if none match. A Collection cannot replace an item in place, so the old
    ''' value is removed and the new one is added under the same key, which keeps lookups by
    ''' "INNERTEXT" working.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim i As Integer
            Dim intNumOfEntity As Integer
            Dim objItem As Object
            intNumOfEntity = UBound(ColnEntVar)
            For i = 0 To intNumOfEntity
                If ColnEntVar(i).Item("NAME") = ItemName Then
                    objItem = ColnEntVar(i).Item("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    ' With Append, the new text follows the old; for example, old "G" plus "X"
                    ' gives "GX".
                    If Append Then
                        ColnEntVar(i).Add(objItem + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns INNERTEXT of the first ColnEntVar entry whose NAME matches. It returns "" when
    ''' ColnEntVar is Nothing or no entry matches, so callers comparing the result with "V" treat
    ''' both cases as not in view mode.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim Value As String
        Try
            Dim i As Integer
            Dim intNumOfEntity As Integer
            Value = ""
            If Not IsNothing(ColnEntVar) Then
                intNumOfEntity = UBound(ColnEntVar)
                For i = 0 To intNumOfEntity
                    If ColnEntVar(i).Item("NAME") = ItemName Then
                        Value = ColnEntVar(i).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Parses the message XML and counts direct children of the root ERRMSG element named MsgType,
    ''' returning True for one or more and the Boolean default False otherwise. Callers pass
    ''' upper-cased names such as BREXCEPTIONS, PROCESS and VALIDATIONS, and XML element names are
    ''' case-sensitive.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, _
                                        ByVal MsgType As String) As Boolean

        Try
            Dim IntMsgCount As Integer
            Dim XDoc As System.Xml.XmlDocument
            Dim XNodeMain As System.Xml.XmlNode
            XDoc = New System.Xml.XmlDocument
            XDoc.LoadXml(StrXML) 'Remarks will come from FRW using GetErrorMessagedb function.
            XNodeMain = XDoc.SelectSingleNode("ERRMSG")
            IntMsgCount = XNodeMain.SelectNodes(MsgType).Count
            If IntMsgCount > 0 Then
                Return True
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the text of BTNTYPE, DEFFOCUS and DEFEVENT under ERRMSG/MSGBOXSET into the three
    ''' ByRef arguments. FnShowMsgPage calls it only after checking that MSGBOXSET exists.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, _
                            ByRef StrBtnType As String, _
                              ByRef StrDefFocus As String, _
                               ByRef StrDefEvent As String)
        Try
            Dim XElementMsgBox As System.Xml.XmlElement
            XElementMsgBox = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = XElementMsgBox.Item("BTNTYPE").InnerText
            StrDefFocus = XElementMsgBox.Item("DEFFOCUS").InnerText
            StrDefEvent = XElementMsgBox.Item("DEFEVENT").InnerText
            XElementMsgBox = Nothing

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns StrRtnErrMsg into a client-side message box. Button type, default focus and default
    ''' event come from MSGBOXSET in the XML when present; otherwise they come from defaults chosen
    ''' by the Action code.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)


        Try
            Dim StrScript As String
            Dim StrOnClickEvent As String
            Dim StrDefEvent As String
            Dim strMsgBoxType As String
            Dim StrDefFocus As String
            Dim XDoc As System.Xml.XmlDocument
            Dim XNodeMain As System.Xml.XmlNode
            XDoc = New System.Xml.XmlDocument
            XDoc.LoadXml(StrRtnErrMsg) 'Remarks will come from FRW using GetErrorMessagedb function.
            XNodeMain = XDoc.SelectSingleNode("ERRMSG")
            If XNodeMain.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XDoc, strMsgBoxType, StrDefFocus, StrDefEvent)
            Else
                ' An Action matching no case leaves all three settings unset, and they are passed
                ' on empty.
                Select Case Action
                    ' These actions get a single OK button.
                    Case "F", "V", "D", "N", "M", "R", "H", "G", "U", "PB", "Z", "AP", "P"
                        strMsgBoxType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                    ' For C, A and E, business-rule exceptions turn the box into a yes/no
                    ' question. Resource text P038 is appended to MSGVALUE, focus goes to yes, and
                    ' the default event is no; without such exceptions it is a plain OK box.
                    Case "C", "A", "E"
                        If FnIsMsgTypeExist(StrRtnErrMsg, UCase("BRExceptions")) Then
                            StrRtnErrMsg = (FnSetTagValue(StrRtnErrMsg, "MSGVALUE", objTdll.FNReadResource("P038", strlang, "MSG")))
                            strMsgBoxType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "no"
                        Else
                            strMsgBoxType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"

                        End If
                    ' For CN on a page with a child page, the P039 resource text is also passed to
                    ' FnDispMsg as the click event.
                    Case "CN"
                        If blnHasChildPage Then
                            StrOnClickEvent = objTdll.FNReadResource("P039", strlang, "MSG")
                            strMsgBoxType = "yesno"
                            StrDefFocus = "yes"
                            StrDefEvent = "yes"
                        Else
                            strMsgBoxType = "ok"
                            StrDefFocus = "ok"
                            StrDefEvent = "ok"
                        End If
                End Select
            End If
            ' An E action with an empty MSGVALUE shows no box and reloads through FnRetriveFromDs
            ' instead.
            If Action = "E" And FnGetTagValue(StrRtnErrMsg, "MSGVALUE") = "" Then
                FnRetriveFromDs()
            Else
                ' Every value is JavaScript-string-encoded before it is placed between single
                ' quotes in the FnDispMsg call.
                StrScript = "<SCRIPT language='javascript'>" _
                            & "FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & HttpUtility.JavaScriptStringEncode(strMsgBoxType) & "', 'Alert',true,'" & HttpUtility.JavaScriptStringEncode(StrDefFocus) & "','" & HttpUtility.JavaScriptStringEncode(StrDefEvent) & "','" & HttpUtility.JavaScriptStringEncode(StrOnClickEvent) & "');"
                Dim StrTmpScrType As String
                ' After a toolbar action with a PROCESS message, the script also calls
                ' FnAfterTBaction with the screen type. That type is ViewState("ScrType") when
                ' set, otherwise "Y" with a child page and "N" without, and it is also written to
                ' HdnScrType.
                If AfterTbAction And FnIsMsgTypeExist(StrRtnErrMsg, UCase("Process")) Then
                    If ViewState("ScrType") <> Nothing Then
                        StrTmpScrType = ViewState("ScrType")
                    Else
                        If blnHasChildPage Then
                            StrTmpScrType = "Y"
                        Else
                            StrTmpScrType = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(StrTmpScrType)
                    StrScript += "FnAfterTBaction('" & Trim(StrTmpScrType) & "');"
                ElseIf FnIsMsgTypeExist(StrRtnErrMsg, UCase("Validations")) Then
                    ToolTxt.Value = ViewState("PreTBAction")
                    If ViewState("ScrType") <> Nothing Then
                        StrTmpScrType = ViewState("ScrType")
                    Else
                        If blnHasChildPage Then
                            StrTmpScrType = "Y"
                        Else
                            StrTmpScrType = "N"
                        End If
                    End If
                    HdnScrType.Value = Trim(StrTmpScrType)
                    StrScript += "objTB.Build('" & Trim(StrTmpScrType) & "');" _
                              & "objTB.fnChangeTBBtn('" & Trim(StrTmpScrType) & "');"
                End If
                StrScript += "</SCRIPT>"
                ' The script is registered under the key "ErrorMsg", and the final message,
                ' including any appended P038 text, is kept in ViewState.
                RegisterStartupScript("ErrorMsg", StrScript)
                ViewState("StrRtnErrMsg") = StrRtnErrMsg

            End If

        Catch
            Throw
        End Try
    End Function ' END FnShowMsgPage

    ''' <summary>
    ''' Replaces the content of the first element named TagName with the current MSGVALUE content
    ''' followed by value, then returns the whole document serialized. Its one caller passes
    ''' MSGVALUE, so the effect is appending: "Rule failed." plus " Continue?" becomes "Rule failed.
    ''' Continue?". The value is set as InnerXml, so it is parsed as markup.
    ''' </summary>
    Private Function FnSetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim MasterXMLDoc As System.Xml.XmlDocument
        Dim oXMLElement As System.Xml.XmlElement

        Try
            MasterXMLDoc = New System.Xml.XmlDocument
            MasterXMLDoc.LoadXml(XMLStr)
            oXMLElement = CType(MasterXMLDoc.GetElementsByTagName(TagName).Item(0), System.Xml.XmlElement)
            oXMLElement.InnerXml = FnGetTagValue(XMLStr, "MSGVALUE") + value
            Return MasterXMLDoc.InnerXml
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the inner XML, markup included, of the first element named TagName anywhere in the
    ''' document, or "" when there is none.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String

        Try
            Dim MasterXMLDoc As System.Xml.XmlDocument
            Dim oNodeList As System.Xml.XmlNodeList

            MasterXMLDoc = New System.Xml.XmlDocument
            MasterXMLDoc.LoadXml(Str)
            oNodeList = MasterXMLDoc.GetElementsByTagName(TagName)
            If oNodeList.Count > 0 Then
                Return oNodeList.Item(0).InnerXml
            Else
                Return ""
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the field at a 1-based position in a pipe-separated string, or "" when there are
    ''' fewer fields. For example, "M1|S2" has 2 fields, which is less than 4, so position 4 gives
    ''' "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String

        Try
            Dim StrArr() As String
            StrArr = Split(Value, "|")
            If StrArr.Length >= ForMenuOrScreenOrPathOrRights Then
                Return StrArr(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes the session UNQID, the screen id and the key fields to FnGetUnAuthorizedId on
    ''' objUIFunctions and returns its result unchanged.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrUnqid As String
            StrUnqid = Session("UNQID")
            Return objUIFunctions.FnGetUnAuthorizedId(StrUnqid, ScrId, KeyFields)
        Catch
            Throw

        End Try
    End Function


    '----------------------------------------------------------------------------------
    'Function 	: FnInitScrSessions()
    'Purpose  	: Set all Session Contor from Querystring 
    '----------------------------------------------------------------------------------
    Private Function FnInitScrSessions()

        ' MID, SCR, MPT and ACR are each taken from the query string when present and otherwise
        ' kept from the old hidden value, in that field order. A missing key reads as Nothing,
        ' which VB compares equal to "". For example, old "M1|S2|P3|R4" with only SCR=S9 gives
        ' "M1|S9|P3|R4".
        Try
            Dim StrOldPgQryStrVal As String
            StrOldPgQryStrVal = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") + "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrOldPgQryStrVal, 1) + "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") + "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrOldPgQryStrVal, 2) + "|"
            End If

            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") + "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrOldPgQryStrVal, 3) + "|"
            End If

            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrOldPgQryStrVal, 4)
            End If

            ' HdnStrTag is updated only when the rights field is non-empty; otherwise it keeps its
            ' previous value.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

        Catch
            Throw
        End Try

    End Function

End Class
