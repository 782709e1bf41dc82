#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.DBNull
Imports WELNONOFRW.FRW.TTErrorHandler

#End Region
Partial Public Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page

#Region "Procedures"

    ''' <summary>
    ''' Runs when the hidden error-message button posts back. It picks one of three paths: repeat
    ''' the last toolbar action with override allowed, finish an Up navigation, or restore the page
    ''' state after a message. The first two paths return early, so only one path runs per click.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick

        Try
            Dim strOPErrMsg As String
            Dim EventArguments As String
            Dim flag As Boolean = False
            Dim ArrEventArguments() As String

            'Check if the user has requested to override the business rule error
            strOPErrMsg = HdnErrMsgvalue.Value
            ' VB's And evaluates both sides, so FnIsMsgTypeExist runs even when the answer is not
            ' "Y". The override path is taken only when the user answered "Y" and the last
            ' returned message contains a BRExceptions entry.
            If strOPErrMsg = "Y" And FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), UCase("BRExceptions")) Then
                blnAllowOverride = True
                ' The send paths pass blnAllowOverride to objOMan, so the repeated toolbar action
                ' goes out with override allowed. Before that, evOprtnTag is set back to the
                ' action stored in PreTBAction.
                FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                ' Clearing the answer means a later click without a new "Y" will not take the
                ' override path again.
                HdnErrMsgvalue.Value = ""
                Exit Sub
            End If

            ' After the Up navigation script is registered, this flag is set back to "False", so
            ' the next click falls through to the other paths.
            If ViewState("IsFromPostBack") = "True" Then

                ProcBtnUp()
                If IsChildPage Then
                    Session("BtnTriggered") = "BtnUp"
                End If
                ViewState("IsFromPostBack") = "False"
                Dim strSession As String
                ' Position 2 of the hidden query value is the screen id, the same prefix the
                ' storage methods use for their session keys.
                strSession = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

                ' Removing both slots makes the next GetEntColFrmStorage call rebuild the defaults
                ' through procInitEntVar. GetDsfldsFrmSession finds nothing and leaves dsFlds as
                ' it is.
                Session.Item(strSession & "EntColl") = Nothing
                Session.Item(strSession & "Dsflds") = Nothing
                Exit Sub
            End If


            If Not IsNothing(ViewState("IsFromEvent")) Then
                ' The stored value may carry a control to focus after "#": "True#TXTBrID" keeps
                ' "True" and focuses TXTBrID. A value with three or more parts matches no case and
                ' stays as stored, so the comparison below does not see it as "True".
                ArrEventArguments = ViewState("IsFromEvent").Split("#")
                Select Case ArrEventArguments.Length
                    Case 0
                        ViewState("IsFromEvent") = "False"
                    Case 1
                        ViewState("IsFromEvent") = ArrEventArguments(0)
                    Case 2
                        ViewState("IsFromEvent") = ArrEventArguments(0)
                        SetFocus(ArrEventArguments(1))
                End Select
            End If

            If ViewState("IsFromEvent") <> "True" Then
                If ToolTxt.Value = "C" Then
                    If (FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), UCase("Process"))) Then

                        ' "N" means the user declined the Process message, so the action is
                        ' cancelled below rather than continued.
                        If strOPErrMsg = "N" Then
                            flag = True
                        ElseIf blnHasChildPage Then

                            ' On a page with child pages, the current operation tag is kept in
                            ' OprtnTagTemp and the action to restore becomes "M".
                            ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                            ViewState("PreTBAction") = "M"

                        End If
                    End If
                End If


                ' FnRetriveFromDs refills the controls from dsFlds, adding a blank row to any
                ' empty table, before the operation tag is restored.
                FnRetriveFromDs()
                If flag = True Then
                    ViewState("PreTBAction") = "Z"
                    ProcCancelAction()
                ElseIf StrScrType = "V" And ViewState("PreTBAction") = "V" Then
                    ViewState("PreTBAction") = "Z"
                    FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                    FnToolbarActions(ViewState("PreTBAction"), True)
                End If

                ' Runs on every restore path, so evOprtnTag and ToolTxt end up matching
                ' PreTBAction whichever branch above changed it.
                FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                ToolTxt.Value = ViewState("PreTBAction")
                'Check for the modified status of the record
                FnRecModifyStatus(True)
                FnChangeToPreTBAction()
            Else
                ' Consumes the event flag, so the next click from the dialog takes the restore
                ' path.
                ViewState("IsFromEvent") = "False"

            End If


        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Inside a Catch, VB fills the Err object from the caught exception, so Err.Number and
            ' Err.Description describe ex here.
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ''' <summary>
    ''' Resets the page's working fields at the end of each request. The two Boolean flags go back
    ''' to False rather than Nothing.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        Try
            objOMan = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            objErr = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = False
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
            blnHasChildPage = False
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, Ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    Private Sub procInitEntVar()
        Try
            ' ReDim gives indexes 0 to 23, so there are 24 entries. Each entry is a Collection
            ' holding the value under key "INNERTEXT" and the variable's name under key "NAME".
            ' Adding the same key twice to one Collection throws.
            ReDim ColnEntVar(23)
            ColnEntVar(0) = New Collection()
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection()
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection()
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection()
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection()
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection()
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")


            ' evOprtnTag starts as "Z", the same tag btnHdnErrMsg_ServerClick restores when an
            ' action is cancelled or reset.
            ColnEntVar(6) = New Collection()
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection()
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection()
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection()
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection()
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection()
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection()
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection()
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection()
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")

            ColnEntVar(15) = New Collection()
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection()
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection()
            ' The ASP.NET session id serves as evGenUniqueID, so it is the same for every request
            ' in one session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection()
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection()
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection()
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")

            ColnEntVar(21) = New Collection()
            ColnEntVar(21).Add("", "INNERTEXT")
            ColnEntVar(21).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(22) = New Collection()
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evModifiedBy", "NAME")

            ColnEntVar(23) = New Collection()
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedDate", "NAME")

        Catch Ex As Exception
            ' Throw without an argument rethrows the original exception with its stack trace and
            ' leaves handling to the calling event handler.
            Throw
        End Try
    End Sub

    Private Sub ProcBtnUp()
        Try
            Dim dsBtnUp As DataSet
            Dim drBtnUp As DataRow
            Dim StrCompletePath As String
            Dim strMnuType As String
            Dim strScript As String
            Dim StrLink As String
            Dim strTemp As String

            ' The first argument joins the screen id, the user id and the current time of day,
            ' e.g. "S1" + "U7" + "10:15:02.1234567". The other arguments are the menu id, the user
            ' id and the job role.
            dsBtnUp = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))


            ' Only the first row of the first table is used. An empty result registers no script,
            ' so the page stays where it is.
            If dsBtnUp.Tables.Count > 0 AndAlso dsBtnUp.Tables(0).Rows.Count > 0 Then

                drBtnUp = dsBtnUp.Tables(0).Rows(0)

                ' The hidden value is replaced for a moment with the target menu's
                ' "MId|ScrId|MenuPath|AccessRights", so FnRetPageHdnVal can read its parts. It is
                ' restored below.
                strTemp = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = FnChkDBNull(drBtnUp.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drBtnUp.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drBtnUp.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drBtnUp.Item("AccessRights"), "String")


                StrLink = FnChkDBNull(drBtnUp.Item("link"), "String")
                strMnuType = FnChkDBNull(drBtnUp.Item("MnuType"), "String")
                If strMnuType = "M" Then
                    StrCompletePath = StrLink
                Else
                    ' Example: a row with MId "12", ScrId "S1", MenuPath "Loans" and AccessRights
                    ' "RW" gives link?ACR=RW&MID=12&SCR=S1&MPT=Loans. A MnuType of "M" uses the
                    ' link alone.
                    StrCompletePath = StrLink + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                ' Restoring keeps the current page's own menu and screen ids, which the session
                ' keys and header labels depend on.
                HdnPageQryStrVal.Value = strTemp

                drBtnUp = Nothing
                ' The path is placed inside a single-quoted JavaScript string for the client
                ' function FnLinkUp. Because of the "UpMenu" key, a second registration in the
                ' same request is ignored.
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" + StrCompletePath + "')</SCRIPT>"
                RegisterStartupScript("UpMenu", strScript)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ProcBtnUp, but the row comes from FnGetTopMenuDetl and the script is
    ''' registered under "CloseMenu", so both scripts can be registered in one request.
    ''' </summary>
    Private Sub ProcBtnClose()
        Try
            Dim dsBtnClose As DataSet
            Dim drBtnClose As DataRow
            Dim StrCompletePath As String
            Dim strMnuType As String
            Dim strScript As String
            Dim StrLink As String
            Dim strTemp As String


            dsBtnClose = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), CStr(Session("evUsrId")), CStr(Session("evJobRole")))

            If dsBtnClose.Tables.Count > 0 AndAlso dsBtnClose.Tables(0).Rows.Count > 0 Then

                drBtnClose = dsBtnClose.Tables(0).Rows(0)

                strTemp = HdnPageQryStrVal.Value

                HdnPageQryStrVal.Value = FnChkDBNull(drBtnClose.Item("MId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drBtnClose.Item("ScrId"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drBtnClose.Item("MenuPath"), "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drBtnClose.Item("AccessRights"), "String")

                StrLink = FnChkDBNull(drBtnClose.Item("link"), "String")
                strMnuType = FnChkDBNull(drBtnClose.Item("MnuType"), "String")
                If strMnuType = "M" Then
                    StrCompletePath = StrLink
                Else
                    StrCompletePath = StrLink + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = strTemp

                drBtnClose = Nothing
                strScript = "<SCRIPT language='javascript'>FnLinkUp('" + StrCompletePath + "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", strScript)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub AsgnEntColintoStorage()
        Try

            Dim strSession As String
            ' The session key is the screen id plus "EntColl", so each screen keeps its own slot.
            ' Two pages with the same screen id in one session share that slot.
            strSession = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session.Item(strSession & "EntColl") Is Nothing Then
                Session.Add(strSession & "EntColl", ColnEntVar)
            Else
                Session.Item(strSession & "EntColl") = ColnEntVar
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub

    Private Sub GetEntColFrmStorage()
        Try
            Dim strSession As String
            strSession = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session.Item(strSession & "EntColl") IsNot Nothing Then
                ' Reads the same key that AsgnEntColintoStorage writes. FnExecuteTask calls that
                ' writer after its tasks run.
                ColnEntVar = Session.Item(strSession & "EntColl")
            Else
                ' Without a stored copy the defaults are rebuilt, so ColnEntVar is set either way.
                procInitEntVar()
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub

    Private Sub AsgnDsfldsintoSession()
        Try

            Dim strSession As String
            strSession = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session.Item(strSession & "Dsflds") Is Nothing Then
                Session.Add(strSession & "Dsflds", dsFlds)
            Else
                Session.Item(strSession & "Dsflds") = dsFlds
            End If
        Catch Ex As Exception
            Throw
        End Try

    End Sub

    Private Sub GetDsfldsFrmSession()
        Try
            Dim strSession As String
            strSession = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session.Item(strSession & "Dsflds") IsNot Nothing Then
                ' Unlike GetEntColFrmStorage, there is no fallback: when the slot is empty, dsFlds
                ' keeps whatever value it already had.
                dsFlds = Session.Item(strSession & "Dsflds")
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcRefreshSessions()
        Try
            ' The user's browser language wins. The branch default is used only when evUsrBrwLang
            ' is missing.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = CType(Session("evUsrBrwLang"), String)
            Else
                strlang = CType(Session("evBrDefLangId"), String)
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date
            FnRecModifyStatus(False)
            ' SCRTYP "V" here is what makes btnHdnErrMsg_ServerClick reset a "V" action to "Z".
            StrScrType = Request.QueryString("SCRTYP")
        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' VB's & treats a missing session value as empty text, so with no evBrName the label
            ' ends in "-".
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")

            tdPrdDesc.InnerText = Session("evPrdDesc")
            ' Shows the user and job role as, e.g., "U7[CLERK]".
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"


        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
End Class
