' Runs the page lifecycle and hidden-button postbacks of an add screen. On each request Page_Load
' checks the login session and menu rights. On first load it builds or restores the field dataset
' and entity values, stores the caption XML and schema, and replays any toolbar action handed over
' in session. On postbacks it restores those values from ViewState and session instead. Shared
' state lives in ViewState flags (IsFromPostBack, IsFromEvent, PreTBAction) and in session keys
' prefixed by the screen id, which PreRender clears after the first load so each handover is used
' once. Every handler publishes any exception and redirects to the common error page.
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTAuditTrail
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports OM = WELNONO.OM_NPA
Imports WELNONO.SAM
Imports WELNONO.DAL_WELNONO

Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page

#Region "Page Controls Declaration"

    ''' <summary>
    ''' Caption XML built on first load; postbacks read it back from ViewState("StrXmlCaption")
    ''' rather than rebuilding it.
    ''' </summary>
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Field dataset for the screen; it is reloaded from session on every postback and put back
    ''' into session at the end of Page_Load.
    ''' </summary>
    Dim dsFlds As DataSet
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Holds the user's answer from the message page: "Y", "N" and "1" each take a different branch
    ''' in the handlers below.
    ''' </summary>
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Prefixed on first load with the current toolbar letter and "#", e.g. "A" before "X" gives
    ''' "A#X".
    ''' </summary>
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TTDAsOnDate As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents VTTDAsOnDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label

    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl

#End Region

    Dim ActionTag As String

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Failures during designer initialisation take the same publish-and-redirect path as every
    ''' other handler.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        Catch errobj As Exception

            ExceptionManager.Publish(errobj)
            ' Inside a Catch block the VB runtime fills Err from the caught exception, so its
            ' number and description match errobj.
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            ' Response.Redirect(url) ends the current request by default, so nothing after it in
            ' the page runs.
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim StrVerification As String
            Dim ArrVerification() As String
            Dim StrScriptSessionExpiry As String
            Dim StrScriptNoSession As String
            Dim XmlDet As Xml.XmlDocument

            Dim strPrntAxn As String

            ' The timeout is in minutes, so it is converted to milliseconds, e.g. 20 minutes gives
            ' 20 * 60 * 1000 = 1,200,000. The script is registered before the login check, so it
            ' is emitted even for a lost session.
            StrScriptSessionExpiry = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")"
            StrScriptSessionExpiry += "</script>"
            RegisterStartupScript("SessionExp", StrScriptSessionExpiry)
            'If Page validation fails:
            If Session("evUsrId") = "" Then
                ' A missing user id sends the browser to the login page; the Exit Sub also skips
                ' the storage calls at the end of Page_Load.
                StrScriptNoSession = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScriptNoSession)
                Exit Sub
            End If

            'This is the Initialization Block of the Page.
            'This block will execute only during the first time of the call of the page.
            If Not IsPostBack Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                ' IsChildPage is worked out only on first load, so postbacks must take it from
                ' ViewState.
                IsChildPage = CType(Me.ViewState("IsChildPage"), Boolean)
            End If


            'Checks user privileges to access page
            Session("UNQID") = Session.SessionID
            ' Checks menu rights using the session id, user, first query-string value, current
            ' date and time, branch and job role. Element 0 of the result is "-1" when access is
            ' allowed, and element 1 carries the message text.
            ArrVerification = objSecurity.FuncisMnuValid(CStr(Session("UNQID")), CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date(), Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)
            StrVerification = ArrVerification(0)


            ' On denial the first pass shows the message page and sets IsFromPostBack. The next
            ' load with that flag goes up to the parent instead, and btnHdnErrMsg uses the same
            ' flag.
            If StrVerification <> "-1" Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = ArrVerification(1)
                    FnShowMsgPage("PB", False)
                End If
                Exit Sub
            End If

            'ViewState of evScrType will be passed through Session Variable
            If Session("evScrType") <> Nothing And Not Trim(CType(Session("evScrType"), String)) = "" Then
                ' The screen type is handed over once through session and then blanked, so only
                ' this load sees it; ViewState and HdnScrType keep it for later requests.
                Me.ViewState("ScrType") = Trim(CType(Session("evScrType"), String))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(CType(Me.ViewState("ScrType"), String))
            End If

            'Gets the Entity Colllection values from storage
            GetEntColFrmStorage()

            'Call Business Layer to get the menu
            ProcRefreshSessions()
            'To handle the Onload Initialization
            If Not IsPostBack Then

                If Not IsChildPage Then
                    BtnParent.Visible = False
                End If
                BtnClose.Visible = False
                ' An operation tag starting with "V" is view mode. Fields are then loaded from
                ' session instead of starting a fresh dataset.
                ' The view page hands a toolbar action over as one letter in <screen id>CALLED,
                ' with its entity values and dataset kept under the same screen id.
                Dim strHanded As String = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "CALLED"))
                ' Starts a fresh dataset unless the operation tag begins with "V" or exactly one
                ' letter was handed over. For example, "M" in <screen id>CALLED loads the saved
                ' dataset; a missing key gives CStr(Nothing) = "", length 0, so a fresh one is
                ' built.
                If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" And Len(strHanded) <> 1 Then
                    FnInitDataset()
                    procInitEntVar()
                Else
                    GetDsfldsFrmSession()
                End If

                ProcAsgnEntValues()
                ' The caption XML is loaded into an XmlDocument so values can be written into it,
                ' then passed to objOMan and ViewState for postbacks.
                StrXmlCaption = FnXMLforCaption()
                XmlDet = New Xml.XmlDocument
                XmlDet.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(XmlDet)
                StrXmlCaption = XmlDet.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption

                ' The dataset schema is kept the same way as the caption, so postbacks can hand it
                ' to objOMan without touching dsFlds.
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen", CStr(Session("evUsrId")), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date(), Global_asax.DateFormat), "PageLoad")
                Format(TTDAsOnDate.Text, Global_asax.DateFormat)
                If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    ProcViewPgOpenAction()
                End If
                ' BtnTriggered is set by BtnParent or by btnHdnErrMsg on an earlier request. It is
                ' removed before acting so the action runs only once.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' An empty parent action ends the load here, skipping the remaining setup
                        ' and the storage calls at the end.
                        strPrntAxn = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If strPrntAxn = "" Then
                            Exit Sub
                        End If
                        Call FnChangeColValues("evOprtnTag", strPrntAxn, False)
                        GetEntColFrmStorage()
                        GetDsfldsFrmSession()

                        ' The screen's saved dataset is staged in Session("Dsflds") while the task
                        ' and toolbar action run. It is then read back into dsFlds, the staging
                        ' key is removed, and the fields are filled from it again.
                        Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")

                        Call FnExecuteTask(False)

                        Call FnRetriveFromDs()
                        ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        FnToolbarActions(ToolTxt.Value, True)
                        dsFlds = Session("Dsflds")
                        Session.Remove("Dsflds")
                        Call FnRetriveFromDs()
                    End If
                End If

                ' A single-letter handover is replayed as a toolbar action after the fields are
                ' filled, e.g. "M" runs FnToolbarActions("M", True).
                If Len(strHanded) = 1 Then
                    FnRetriveFromDs()
                    ToolTxt.Value = strHanded
                    FnToolbarActions(strHanded, True)
                End If

                ' Outside view mode a child page gets a fresh dataset plus session values. A
                ' top-level page with no action or "Z" starts in the cancel state.
                If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" Then
                    If IsChildPage Then
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then
                            ProcCancelAction()
                        End If
                    End If

                    'Calling page init functions provided by OM
                    Dim EvArgument As Object
                    EvArgument = FnPageInitFuncs()

                    ' "-1" means the page-init functions returned nothing to show. Any other value
                    ' shows the message page under the first letter of the operation tag and stops
                    ' before storage.
                    If EvArgument <> "-1" Then
                        'To display the messages from the OM Tasks.
                        Me.ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    End If
                    Call FnRetriveFromDs()
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                    ' The OM task group current at first load is remembered as the default.
                    Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                End If

            Else
                ' On postback the caption and schema come from ViewState, and the entity values
                ' and dataset from session.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                'Gets the Entity Collection values from storage
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If

            'Puts the Entity Collection values to storage
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the one-time handover keys after the first load, then runs the pending task and OM
    ''' task group. It always registers fnOnProcessEnd for the client.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim ScriptOnProcessEnd As String
            If Not IsPostBack Then
                If Not (Session(StrScrId & "PrntTlBarAXN") Is Nothing) Then
                    Session.Remove(StrScrId & "PrntTlBarAXN")
                End If

                If Not (Session(StrScrId & "CALLED") Is Nothing) Then
                    Session.Remove(StrScrId & "CALLED")

                End If
            End If
            ' ExecuteTask is skipped when a script under that key is already registered for this
            ' response.
            If IsStartupScriptRegistered("ExecuteTask") = False Then
                Call FnExecuteTask(True)
            End If
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                Call ProcRegStartOMTask(CType(Me.ViewState("OMTaskGroup"), String), False)
            End If

            ScriptOnProcessEnd = "<script language=JavaScript>"
            ScriptOnProcessEnd += "fnOnProcessEnd();"
            ScriptOnProcessEnd += "<" & "/script>"
            RegisterStartupScript("OnProcessEnd", ScriptOnProcessEnd)

        Catch errobj As Exception

            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The client puts the chosen toolbar letter into ToolTxt before posting; it is trimmed before
    ''' dispatch.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            'Get the Toolbar Action
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            Dim EvArgument As Object
            Dim ScriptString As String

            'Rise user event for OM
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' Raises the user event for OM. "-1" means no message, so the fields are refreshed and
            ' any special script is emitted.
            EvArgument = FnUIEventRtnFuncs("btnHidden", "ServerClick")

            If EvArgument <> "-1" Then
                'The messages from the OM Hides are displayed in this block.
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim(), False)

                Call FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If

            'The control comes to this block if there is no exceptions or message from OM.
            Call FnRetriveFromDs()
            FnAssgnSessValFrmOM()

            ' A non-empty evOMSplValue is sent to the client as a startup script under the key
            ' "btnHidden".
            If FnRtnColValue("evOMSplValue") <> "" Then
                ScriptString = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", ScriptString)
            End If

        Catch errobj As Exception

            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' An answer of "1" resets both toolbar values to "Z" and returns to the previous
            ' toolbar state without running the action.
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
                Exit Sub
            End If
            'Get the Toolbar Action
            FnGHUToolBarAction(ToolTxt.Value.Trim, False)
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub



    ''' <summary>
    ''' Moves up first, then sets BtnTriggered, which the next first load of the page acts on.
    ''' </summary>
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    ''' <summary>
    ''' Button click handlers below only delegate and apply the shared error handling.
    ''' </summary>
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try

            Dim blnHasProcessEx As Boolean = False
            Dim StrVal As String = HdnErrMsgvalue.Value
            Dim StrEvents() As String

            ' A "Y" answer to a business-rule exception sets the override flag, restores the
            ' earlier operation tag, reruns the toolbar action and clears the answer.
            If StrVal = "Y" And Me.FnIsMsgTypeExist(Me.ViewState("StrRtnErrMsg"), UCase("BRExceptions")) Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
                Exit Sub
            End If


            ' This is the follow-up to the access-denied message: go up a level, flag the parent
            ' for a child page, and discard this screen's saved entity values and dataset.
            If Me.ViewState("IsFromPostBack") = "True" Then


                'Toolbar action Added on 30-Sep-2006 (To add page to the parent Add Screen)
                ProcBtnUp()
                If IsChildPage Then
                    Session("BtnTriggered") = "BtnUp"
                End If
                Me.ViewState("IsFromPostBack") = "False"

                Dim PageName As String
                PageName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
                Session(PageName & "EntColl") = Nothing
                Session(PageName & "Dsflds") = Nothing
                Exit Sub
            ElseIf Not IsNothing(Me.ViewState("IsFromEvent")) Then
                ' For example "True#btnHidden" splits into two parts, so the flag becomes "True"
                ' and focus goes to btnHidden. More than two parts leave the value unchanged.
                StrEvents = Me.ViewState("IsFromEvent").Split("#")
                Select Case StrEvents.Length
                    Case 0
                        Me.ViewState("IsFromEvent") = "False"
                    Case 1
                        Me.ViewState("IsFromEvent") = StrEvents(0)
                    Case 2
                        Me.ViewState("IsFromEvent") = StrEvents(0)
                        Me.SetFocus(StrEvents(1))
                End Select
            End If


            ' Only a message that did not come from a control event reaches the toolbar restore
            ' path.
            If Me.ViewState("IsFromEvent") <> "True" Then

                ' When a Cancel produced a Process message, "N" cancels fully. Otherwise a screen
                ' with a child page keeps its tag in OprtnTagTemp and returns to modify mode "M".
                If ToolTxt.Value = "C" Then 'If Cancel modifications performed ,wont perform process operation any more.
                    If Me.FnIsMsgTypeExist(Me.ViewState("StrRtnErrMsg"), UCase("Process")) Then
                        If StrVal = "N" Then
                            blnHasProcessEx = True

                        ElseIf blnHasChildPage Then
                            Me.ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                            Me.ViewState("PreTBAction") = "M"
                        End If
                    End If
                End If
                Call FnRetriveFromDs()
                If blnHasProcessEx Then
                    Me.ViewState("PreTBAction") = "Z"
                    ProcCancelAction()
                Else
                    ' On a view screen a pending "V" is turned into "Z" and run, so the screen
                    ' does not return to view mode.
                    If StrScrType = "V" And Me.ViewState("PreTBAction") = "V" Then
                        Me.ViewState("PreTBAction") = "Z"
                        FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                        FnToolbarActions(Me.ViewState("PreTBAction"), True)

                    End If
                End If

                ' The operation tag and toolbar letter are both reset to PreTBAction so the client
                ' and the entity values agree.
                FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                ToolTxt.Value = Me.ViewState("PreTBAction")
                FnRecModifyStatus(True)

                FnChangeToPreTBAction()
            Else
                ' A message raised by a control event only clears the flag; the toolbar state
                ' stays as it is.
                Me.ViewState("IsFromEvent") = "False"

            End If
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Clears every page-level field and shared object at the end of the request.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
            ActionTag = Nothing
            objErr = Nothing
            objTdll = Nothing

            objUIFunctions = Nothing

            StrSeperator = Nothing
            strlang = Nothing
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
        Catch errobj As Exception
            ExceptionManager.Publish(errobj)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, errobj)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

End Class
