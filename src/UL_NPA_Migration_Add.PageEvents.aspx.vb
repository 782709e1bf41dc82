' Runs the page lifecycle and the server-side click handlers of a web form, passing the work to
' toolbar, task and storage routines of the partial class. Page_Load first checks the login and
' then a menu security check. On the first request it builds the entity collection and dataset,
' either fresh or from session, and stores the caption XML and dataset schema in ViewState and on
' objOMan; it then replays any action handed over through session keys. Postbacks restore the
' caption and schema from ViewState instead. State moves between requests through Session keys
' prefixed with the screen id (FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)), ViewState flags such
' as IsFromPostBack, PreTBAction and IsFromEvent, and the ToolTxt field. Every handler publishes
' any exception, stores a message in Session("TTErrMsg") and redirects to the shared error page.
Imports System.Xml
Imports WELNONOFRW.FRW
Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            ' Err.Number and Err.Description are filled from the exception caught here, so the
            ' stored message describes this failure.
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            ' Response.Redirect ends the current response, so no later code of this request runs
            ' after an error.
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub
    ''
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim StrSessionTimeout As String
            'to register the client scripts to check for session timeout
            StrSessionTimeout = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", StrSessionTimeout)

            Dim IsMnuValid() As String
            Dim StrScript As String
            Dim objxmlDoc As XmlDocument
            Dim StrOMTaskName As String
            Dim RetVal As Object


            ' A missing user id also compares equal to "" here, so an unauthenticated request only
            ' sends the browser to the login page. Exit Sub skips the security check and the
            ' storage write at the end.
            If Session("evUsrId") = "" Then
                StrScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScript)
                Exit Sub
            End If

            ' Page fields are reset on every request (see Page_Unload), so postbacks recover
            ' IsChildPage from ViewState instead of verifying the page again.
            If IsPostBack = False Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                IsChildPage = CBool(ViewState("IsChildPage"))
            End If

            'Get a unique ID for the Screeen Session
            Session("UNQID") = Session.SessionID

            'Security check
            IsMnuValid = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            ' Only "-1" in the first element lets the page proceed. On the first denial
            ' IsFromPostBack becomes "True" and the message in the second element is shown; a
            ' later postback that is still denied goes up through ProcBtnUp instead.
            If IsMnuValid(0) <> "-1" Then
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If
                ViewState("IsFromPostBack") = "True"
                StrRtnErrMsg = IsMnuValid(1)
                FnShowMsgPage("PB", False)
                Exit Sub
            Else
                ' The screen type handed over in session is copied to ViewState and the hidden
                ' field, then blanked, so it is used by one page open only.
                If Session("evScrType") <> Nothing And Trim(CStr(Session("evScrType"))) <> "" Then
                    ViewState("ScrType") = Trim(CStr(Session("evScrType")))
                    Session("evScrType") = ""
                    HdnScrType.Value = Trim(CStr(ViewState("ScrType")))
                End If

                ' The entity collection has to be loaded before evOprtnTag is read through
                ' FnRtnColValue further down.
                GetEntColFrmStorage()
                'Get the entity collection from the session and 
                'place it in the screen storage

                ProcRefreshSessions()
                ' generate pagecaption, xml schema 
                If Not IsPostBack Then
                    If IsChildPage = False Then
                        BtnParent.Visible = False
                    End If
                    BtnClose.Visible = False
                    ' Operation tags starting with "V" load the stored fields from session. Any
                    ' other tag starts from a fresh dataset and fresh entity variables.
                    ' The view page hands a toolbar action over as one letter in <screen id>CALLED,
                    ' with its entity values and dataset kept under the same screen id.
                    Dim strHanded As String = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "CALLED"))
                    ' A fresh dataset is built only when the operation tag does not start with "V"
                    ' and no one-letter action was handed over. For example, tag "A" with CALLED
                    ' holding "M" loads the stored dataset instead; a missing CALLED key gives
                    ' length 0.
                    If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" And Len(strHanded) <> 1 Then
                        FnInitDataset()
                        procInitEntVar()
                    Else

                        GetDsfldsFrmSession()
                    End If
                    ProcAsgnEntValues()
                    StrXmlCaption = FnXMLforCaption()

                    ' The caption XML is parsed so ProcAsgnValToCaptn can fill in values, then
                    ' written back through InnerXml; malformed XML throws and ends in the error
                    ' redirect.
                    objxmlDoc = New XmlDocument
                    objxmlDoc.LoadXml(StrXmlCaption)
                    ProcAsgnValToCaptn(objxmlDoc)
                    StrXmlCaption = objxmlDoc.InnerXml

                    objOMan.ScrXmlCaption = StrXmlCaption
                    ' Postbacks skip this branch, so the caption and schema are kept in ViewState
                    ' and restored from there in the Else branch.
                    ViewState("StrXmlCaption") = StrXmlCaption

                    StrDetXmlSchema = dsFlds.GetXmlSchema()

                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    ViewState("StrDetXmlSchema") = StrDetXmlSchema

                    ' Writes one audit entry per first load of the screen, recording the user,
                    ' menu value, date and "PageLoad".
                    objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                    Format(TTDFromDt.Text, Global_asax.DateFormat)
                    Format(TTDToDt.Text, Global_asax.DateFormat)


                    If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                        ProcViewPgOpenAction()
                    End If


                    ' BtnTriggered is set by BtnParent and by the error-message handler on a child
                    ' page. The key is removed before it is acted on, so the return is replayed on
                    ' one load only.
                    If Not Session("BtnTriggered") Is Nothing Then
                        If Session("BtnTriggered") = "btnGetIt" Then
                            Session.Remove("BtnTriggered")
                            FnGetItAction()
                        ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                            Session.Remove("BtnTriggered")
                            Session.Remove("PrntIDs")
                            ' The stored parent toolbar action becomes the operation tag. When
                            ' none is stored, the rest of Page_Load is skipped, including writing
                            ' the storage back.
                            StrOMTaskName = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                            If StrOMTaskName = "" Then Exit Sub
                            FnChangeColValues("evOprtnTag", StrOMTaskName, False)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' The screen's dataset is parked in Session("Dsflds") while the task
                            ' and toolbar action run, then put back into dsFlds and removed, so
                            ' the view shows the stored data.
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            FnExecuteTask(False)
                            FnRetriveFromDs()
                            ToolTxt.Value = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If


                    ' A one-letter action handed over by the view page is replayed as if its
                    ' toolbar button had been pressed, with the second argument True as in the
                    ' other replays.
                    If Len(strHanded) = 1 Then
                        FnRetriveFromDs()
                        ToolTxt.Value = strHanded
                        FnToolbarActions(strHanded, True)
                    End If

                    ' For non-view operations, child pages show BtnParent and start from a fresh
                    ' dataset. Top-level pages show BtnClose and cancel when the tool value is "Z"
                    ' or empty.
                    If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
                        If IsChildPage Then
                            BtnParent.Visible = True
                            FnInitDataset()
                            FnRetSessionVar()
                        Else
                            BtnClose.Visible = True
                            If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then ProcCancelAction()
                        End If
                        'Check the page security for execution

                        RetVal = FnPageInitFuncs()
                        'Check for the return value if -1 as success
                        If RetVal <> "-1" Then
                            ' This uses the same flag as a security denial, so acknowledging the
                            ' message later goes up through btnHdnErrMsg.
                            ViewState("IsFromPostBack") = "True"
                            FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                            Exit Sub
                        Else
                            FnRetriveFromDs()
                            ' Prepends the current action with a "#" separator; for example, "A"
                            ' with an existing "X" gives "A#X".
                            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

                            ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                        End If
                    End If
                Else
                    ' The Else branch is the postback path, which only restores what the first
                    ' load saved.
                    StrDetXmlSchema = CStr(ViewState("StrDetXmlSchema"))
                    StrXmlCaption = CStr(ViewState("StrXmlCaption"))

                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema

                    GetEntColFrmStorage()
                    GetDsfldsFrmSession()
                End If
                ' Runs at the end of both branches so the next request can read the current entity
                ' collection and dataset; every Exit Sub above skips it.
                AsgnEntColintoStorage()


                AsgnDsfldsintoSession()

            End If
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#Region "Page Prerender Event."
    ''
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim StrScript As String
            Dim StrScrId As String
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            'If this is the very first glance of the page then this is
            'not a child it is parent, so the variables inly at signout
            'are destroyed immediately
            If IsPostBack = False Then
                ' On the first render, the handed-over keys have already been used by Page_Load.
                ' Removing them stops a later fresh open from replaying them.
                If Not Session(StrScrId & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(StrScrId & "PrntTlBarAXN")
                End If
                If Not Session(StrScrId & "CALLED") Is Nothing Then
                    Session.Remove(StrScrId & "CALLED")
                End If
            End If
            ' The task runs here only if no "ExecuteTask" startup script was registered earlier in
            ' this request, so it does not run twice.
            If IsStartupScriptRegistered("ExecuteTask") = False Then
                FnExecuteTask(True)
            End If

            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(CStr(ViewState("OMTaskGroup")), False)
            End If

            StrScript = "<script language=JavaScript>"
            StrScript = StrScript + "fnOnProcessEnd();<"
            StrScript = StrScript + "/script>"

            ' fnOnProcessEnd is registered on every render, after all other startup scripts of
            ' this handler.
            RegisterStartupScript("OnProcessEnd", StrScript)
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

#Region " Button ToolbarHidden Clicked "

    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick

        Try
            ' ToolTxt holds the toolbar action; it is trimmed and passed with False, unlike the
            ' True used by the replays in Page_Load.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#End Region

#Region " Button Push Hidden Clicked "

    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try

            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim RetVal As Object
            ' The following function performes all prerequisits required by
            'the push button functionality
            RetVal = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' Any result other than "-1" is a failure. "True#btnHidden" lets btnHdnErrMsg later
            ' split out the flag and the control to focus.
            If RetVal <> "-1" Then
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            'call to executetask required if there is some function associated
            'with the push button event
            FnAssgnSessValFrmOM()

            ' A non-empty evOMSplValue is registered as a startup script exactly as stored.
            If FnRtnColValue("evOMSplValue") <> "" Then
                Dim StrScript As String
                StrScript = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", StrScript)
            End If
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#End Region

#Region " GoingHomeUp Button  "

    Private Sub btnGHUHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' The value "1" resets both the current and the previous toolbar action to "Z" before
            ' reverting; any other value runs the going-home-up action.
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
            End If
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub


#Region "parent Up Button "
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try

            ' The flag set after ProcBtnUp is read by Page_Load at the next first request, which
            ' replays the stored parent action.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"

        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


#End Region

#Region "Button GetIt Clicked"

    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#End Region

#Region "Error Message Action"
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim ProcessAfterError As Boolean
            Dim strScrId As String
            Dim ErrorAction As String
            ProcessAfterError = False
            ErrorAction = HdnErrMsgvalue.Value
            ' Answering "Y" to a BRExceptions message allows an override: the operation tag goes
            ' back to PreTBAction and the toolbar action runs again. Clearing the field stops a
            ' later click from counting as another override.
            If ErrorAction = "Y" And FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), UCase("BRExceptions")) Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
                Exit Sub
            ElseIf ViewState("IsFromPostBack") = "True" Then
                ProcBtnUp()
                If IsChildPage Then
                    Session("BtnTriggered") = "BtnUp"
                End If
                ViewState("IsFromPostBack") = "False"
                strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
                Session(strScrId & "EntColl") = Nothing
                Session(strScrId & "Dsflds") = Nothing
                Exit Sub
            ElseIf Not IsNothing(ViewState("IsFromEvent")) Then
                Dim StrEvents() As String
                ' For example, "True#btnHidden" splits into two parts, leaving "True" and setting
                ' focus on btnHidden; a value without "#" stays as it is.
                StrEvents = (ViewState("IsFromEvent")).Split("#")
                Select Case StrEvents.Length
                    Case 0
                        ViewState("IsFromEvent") = "False"
                    Case 1
                        ViewState("IsFromEvent") = StrEvents(0)
                    Case 2
                        ViewState("IsFromEvent") = StrEvents(0)
                        SetFocus(StrEvents(1))
                    Case Else
                End Select
            End If
            ' "True" marks a message raised by a button event, which only resets the flag. Any
            ' other value restores the previous toolbar action.
            If ViewState("IsFromEvent") <> "True" Then


                ' For "C" with a Process message, answering "N" cancels. Any other answer on a
                ' page with children switches the previous action to "M" and remembers the current
                ' tag.
                If ToolTxt.Value = "C" Then
                    If FnIsMsgTypeExist(ViewState("StrRtnErrMsg"), UCase("Process")) Then
                        If ErrorAction = "N" Then
                            ProcessAfterError = True
                        Else
                            If blnHasChildPage Then
                                ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                ViewState("PreTBAction") = "M"
                            End If
                        End If
                    End If
                End If
                FnRetriveFromDs()
                If ProcessAfterError Then
                    ViewState("PreTBAction") = "Z"
                    ProcCancelAction()
                ElseIf StrScrType = "V" And (ViewState("PreTBAction") = "V") Then
                    ViewState("PreTBAction") = "Z"
                    FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                    FnToolbarActions(CStr(ViewState("PreTBAction")), True)
                End If


                ' Whatever path ran above, the operation tag and ToolTxt end up equal to
                ' PreTBAction before the screen switches back to it.
                FnChangeColValues("evOprtnTag", CStr(ViewState("PreTBAction")), False)
                ToolTxt.Value = CStr(ViewState("PreTBAction"))
                FnRecModifyStatus(True)
                FnChangeToPreTBAction()

            Else
                ViewState("IsFromEvent") = "False"
            End If
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#End Region

#Region "Unload "

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            ' Only page-level fields are cleared here; Session and ViewState contents are left as
            ' they are.
            ActionTag = Nothing
            objErr = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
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
            objOMan = Nothing
            IsChildPage = Nothing
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch exp As Exception
            TTErrorHandler.ExceptionManager.Publish(exp)

            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, _
                                        Err.Description, strlang, exp)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub
#End Region

End Class
