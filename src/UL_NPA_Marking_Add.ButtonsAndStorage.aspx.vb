Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.DBNull
Imports System.String
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Xml.Xsl
Imports TTDateWeb
Imports WELNONO.DAL_WELNONO
Imports WELNONO.OM_NPA
Imports WELNONOFRW.FRW.TTAuditTrail
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage

Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

    ''These variables are used for populating dataset and storing control fields and xml for the screen.
    ''This variable will Hold the value of Child Page existance
    ''These variables will hold the open page name 


    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        ' Any exception is published, turned into a message in the current language, stored in
        ' session under "TTErrMsg", and the user is sent to the shared error page. Each server
        ' handler in this class ends the same way.
        Try
            ProcBtnClose()

        Catch objException As Exception
            ExceptionManager.Publish(objException)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch objException As Exception
            ExceptionManager.Publish(objException)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub

    ''' <summary>
    ''' Handles the postback that comes back after a message is shown. HdnErrMsgvalue holds the
    ''' user's answer, and the ViewState flags IsFromPostBack and IsFromEvent choose which of three
    ''' paths runs.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim blnCancel As Boolean
        Dim strActionYN As String
        Dim strScrId As String
        Dim arrEventArguments As String()

        Try

            blnCancel = False
            strActionYN = HdnErrMsgvalue.Value
            ' A "Y" answer to a message that has the BRExceptions type allows the override. The
            ' operation tag is set back to the previous toolbar action, and the same toolbar code
            ' is run again. The answer is cleared before exiting so that a later postback does not
            ' apply the override again.
            If strActionYN = "Y" And FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), UCase("BRExceptions")) Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
                Exit Sub
            End If

            ' On this path the page moves up one menu level. The session copies of the entity
            ' collection and the field dataset, stored under the screen id by
            ' AsgnEntColintoStorage and AsgnDsfldsintoSession, are then dropped so a later open
            ' does not read them.
            If Me.ViewState("IsFromPostBack") = "True" Then
                ProcBtnUp()
                If IsChildPage Then
                    ' A child page also records in session that the up button was used.
                    Session("BtnTriggered") = "BtnUp"
                End If


                Me.ViewState("IsFromPostBack") = "False"
                strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
                Session(strScrId & "EntColl") = Nothing
                Session(strScrId & "Dsflds") = Nothing
                Exit Sub
            Else


                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ' IsFromEvent holds a flag and, optionally, a control id, joined by "#". For
                    ' example, "True#txtGetIt" leaves the flag "True" and registers focus on
                    ' txtGetIt. With more than two parts the value stays whole, so it no longer
                    ' equals "True".
                    arrEventArguments = Me.ViewState("IsFromEvent").Split("#")
                    Select Case arrEventArguments.Length
                        Case 0
                            Me.ViewState("IsFromEvent") = "False"
                        Case 1
                            Me.ViewState("IsFromEvent") = arrEventArguments(0)
                        Case 2
                            Me.ViewState("IsFromEvent") = arrEventArguments(0)
                            SetFocus(arrEventArguments(1))
                        Case Else

                    End Select
                End If

                If Me.ViewState("IsFromEvent") <> "True" Then
                    ' For toolbar code "C" with a Process message, an "N" answer cancels. Any
                    ' other answer on a page with a child page keeps the current operation tag and
                    ' makes "M" the previous action.
                    If ToolTxt.Value = "C" Then
                        If Me.FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), UCase("Process")) Then
                            If strActionYN = "N" Then
                                blnCancel = True
                            Else
                                If blnHasChildPage = True Then
                                    ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                    ViewState("PreTBAction") = "M"
                                End If

                            End If
                        End If
                    End If
                    ' The dataset is reloaded before the cancel or view-mode branch runs, so both
                    ' work on current field values.
                    FnRetriveFromDs()
                    If blnCancel = True Then
                        ViewState("PreTBAction") = "Z"
                        ProcCancelAction()
                    ElseIf StrScrType = "V" And ViewState("PreTBAction") = "V" Then
                        'since Modify status is not made "y" so code include here
                        ViewState("PreTBAction") = "Z"
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                        FnToolbarActions(ViewState("PreTBAction"), True)

                    End If
                    ' The operation tag and the toolbar code both take the previous action. This
                    ' lets FnChangeToPreTBAction rebuild the client toolbar for that state.
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)

                    ToolTxt.Value = ViewState("PreTBAction")
                    FnRecModifyStatus(True)
                    FnChangeToPreTBAction()
                Else
                    ' A postback that came from an event only resets the flag. The toolbar and
                    ' record state are left unchanged.
                    Me.ViewState("IsFromEvent") = "False"

                End If


            End If


        Catch objException As Exception
            ExceptionManager.Publish(objException)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try

            ' Releases the page-level references at the end of the request. Assigning Nothing to a
            ' value-type field gives it its default, so a Boolean becomes False.
            ActionTag = Nothing
            objErr = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            strlang = Nothing
            ''These variables are used for populating dataset and storing control fields and xml for the screen.
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = Nothing
            StrRtnErrMsg = Nothing
            StrXmlCaption = Nothing
            StrDetXmlSchema = Nothing
            dsFlds = Nothing
            objAudTrl = Nothing
            objSecurity = Nothing
            ObjWELNONO = Nothing
            objXmlMsg = Nothing

            ObjOmMgr = Nothing

            ColnEntVar = Nothing
            objOMan = Nothing
            IsChildPage = Nothing
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing


        Catch objException As Exception
            ExceptionManager.Publish(objException)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub procInitEntVar()
        Try

            ' ReDim with 23 gives slots 0 to 23, one for each entity variable. Each slot is a
            ' Collection holding the value under key "INNERTEXT" and the variable name under key
            ' "NAME". FnChangeColValues and FnRtnColValue work on these by name.
            ReDim ColnEntVar(23)


            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")


            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' Menu id, screen id and access rights come from positions 1, 2 and 4 of the "|"
            ' separated hidden query value.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z", the same code the cancel paths in the message
            ' handler set.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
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
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")


            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")


            ColnEntVar(17) = New Collection
            ' The session id serves as the unique id for this user's calls.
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

    Private Sub ProcBtnUp()
        Dim dsMnuDet As DataSet
        Dim strMnuPath As String
        Dim strMnuType As String
        Dim strLink As String
        Dim strScriptBlock As String
        Dim strHidVal As String
        Dim drTemp As DataRow

        Try

            ' Asks for the parent menu of this screen. The first argument joins the screen id, the
            ' user id and the time of day, so it differs on each call.
            dsMnuDet = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            ' Nothing happens unless the first table has at least one row. Only that first row is
            ' used.
            If dsMnuDet.Tables.Count > 0 AndAlso dsMnuDet.Tables(0).Rows.Count > 0 Then
                drTemp = dsMnuDet.Tables(0).Rows(0)
                ' The hidden value is saved and then rebuilt from the row in the same four-part
                ' layout, so FnRetPageHdnVal reads the target menu's fields. For example, MId
                ' "12", ScrId "34", MenuPath "P", AccessRights "RW" give "12|34|P|RW". The saved
                ' value is put back afterwards.
                strHidVal = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = FnChkDBNull(drTemp("MId"), "String") + "|"

                HdnPageQryStrVal.Value += FnChkDBNull(drTemp("ScrId"), "String") + "|"

                HdnPageQryStrVal.Value += FnChkDBNull(drTemp("MenuPath"), "String") + "|"

                HdnPageQryStrVal.Value += FnChkDBNull(drTemp("AccessRights"), "String")

                strLink = FnChkDBNull(drTemp("link"), "String")
                strMnuType = FnChkDBNull(drTemp("MnuType"), "String")

                ' A menu type "M" uses the link as it is. Any other type gets ACR, MID, SCR and
                ' MPT appended from the rebuilt value, for example "?ACR=RW&MID=12&SCR=34&MPT=P".
                If strMnuType = "M" Then
                    strMnuPath = strLink
                Else
                    strMnuPath = strLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & _
                        FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & _
                         FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & _
                         FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

                End If
                ' Restores this page's own hidden value, so later calls still read the current
                ' screen's ids.
                HdnPageQryStrVal.Value = strHidVal
                drTemp = Nothing
                ' The client function FnLinkUp receives the path. The "UpMenu" key means only one
                ' such script is registered in a request.
                strScriptBlock = "<SCRIPT language='javascript'>FnLinkUp('" & strMnuPath & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScriptBlock)


            End If

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcBtnClose()
        Dim dsMnuDet As DataSet
        Dim strMnuPath As String
        Dim strMnuType As String
        Dim strLink As String
        Dim strScriptBlock As String
        Dim strHidVal As String
        Dim drTemp As DataRow

        Try

            ' Works like ProcBtnUp, but asks for the top menu and registers under the key
            ' "CloseMenu". Both keys can therefore coexist in one request.
            dsMnuDet = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If dsMnuDet.Tables.Count > 0 AndAlso dsMnuDet.Tables(0).Rows.Count > 0 Then
                drTemp = dsMnuDet.Tables(0).Rows(0)
                strHidVal = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = FnChkDBNull(drTemp("MId"), "String") + "|"

                HdnPageQryStrVal.Value += FnChkDBNull(drTemp("ScrId"), "String") + "|"

                HdnPageQryStrVal.Value += FnChkDBNull(drTemp("MenuPath"), "String") + "|"

                HdnPageQryStrVal.Value += FnChkDBNull(drTemp("AccessRights"), "String")

                strLink = FnChkDBNull(drTemp("link"), "String")
                strMnuType = FnChkDBNull(drTemp("MnuType"), "String")

                If strMnuType = "M" Then
                    strMnuPath = strLink
                Else
                    strMnuPath = strLink & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & _
                        FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & _
                         FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & _
                         FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

                End If
                HdnPageQryStrVal.Value = strHidVal
                drTemp = Nothing
                strScriptBlock = "<SCRIPT language='javascript'>FnLinkUp('" & strMnuPath & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strScriptBlock)


            End If

        Catch
            Throw
        End Try

    End Sub

    Private Sub AsgnEntColintoStorage()
        Try
            Dim strScrId As String

            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Stores the entity collection under the screen id plus "EntColl". Both branches leave
            ' the current ColnEntVar under that key, so a page opened later for the same screen id
            ' can read it.
            If Session(strScrId & "EntColl") Is Nothing Then
                Session.Add(strScrId & "EntColl", ColnEntVar)
            Else
                Session(strScrId & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetEntColFrmStorage()
        Dim strScrId As String

        Try

            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' If nothing is stored for this screen id, a fresh collection is built. ColnEntVar is
            ' therefore set after this call in both cases.
            If Not Session(strScrId & "EntColl") Is Nothing Then
                ColnEntVar = Session(strScrId & "EntColl")
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strScrId As String

            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' The field dataset is kept under the screen id plus "Dsflds". It is dropped by the
            ' message handler after the up button is used.
            If Session(strScrId & "Dsflds") Is Nothing Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else

                Session(strScrId & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub GetDsfldsFrmSession()
        Dim strScrId As String

        Try
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' If nothing is stored, dsFlds keeps whatever value it already had.
            If Not Session(strScrId & "Dsflds") Is Nothing Then
                dsFlds = Session(strScrId & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcRefreshSessions()
        Try
            ' The user's browser language takes precedence. The branch default language is used
            ' only when no browser language is in session.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If

            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date()
            FnRecModifyStatus(False)
            ' The screen type comes from the SCRTYP query value, which ProcMainPgOpenAction adds
            ' when it opens a page.
            StrScrType = Request.QueryString("SCRTYP")

        Catch
            Throw
        End Try
    End Sub


End Class
