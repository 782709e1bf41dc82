' Code-behind page events for the NPA marking add screen. Page_Load checks login and menu access
' through the security object, then on a first load builds or reloads the field dataset and entity
' values, caption XML and schema, and replays any toolbar action handed over through session keys.
' Later postbacks restore caption and schema from ViewState and reload storage. PreRender clears
' the one-shot session keys after Page_Load has read them and registers the OM task and
' end-of-process scripts. The hidden-button handlers route client toolbar, custom-event and GHU
' actions into the shared Fn/Proc routines.
#Region "NameSpace"
Imports TTDateWeb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports TTtext
#End Region

Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page


#Region "Page Events"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()
        Catch objException As Exception
            ' Each handler in this page handles errors the same way: publish the exception, keep a
            ' readable message in Session("TTErrMsg") for the error page, then redirect there.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim strPgSessionExpJScript As String
            ' Session.Timeout is in minutes and setTimeout needs milliseconds, so 20 minutes gives
            ' 20 * 60 * 1000 = 1,200,000 ms before FnSessionEnded runs in the browser.
            strPgSessionExpJScript = "<script language=javascript> window.setTimeout('FnSessionEnded()'," + CStr(Session.Timeout * 60 * 1000) + ")</script>"
            RegisterStartupScript("SessionExp", strPgSessionExpJScript)
            ' A missing or empty user id sends the browser to the login page and stops all further
            ' loading, including the storage writes at the end.
            If Session("evUsrId") = "" Then
                Dim strJavaScript As String
                strJavaScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strJavaScript)
                Exit Sub
            End If

            If Not IsPostBack Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                ' On postbacks the child-page flag comes from ViewState, because FnVerifyChildPage
                ' runs only on the first load.
                IsChildPage = CBool(ViewState("IsChildPage"))
            End If
            Session("UNQID") = Session.SessionID
            ' The first query-string value is passed as the menu being checked; the second (used
            ' below) serves as the prefix for this screen's session keys.
            Dim arrIsMnuValid() As String = objSecurity.FuncisMnuValid(Session("UNQID"), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), Session("evBrId"), Session("evJobRole"), StrErrMsg)
            '   If user authorized to access this screen then proceed , else error page will be displayed
            If arrIsMnuValid(0) <> "-1" Then
                ' The first rejected load sets IsFromPostBack and shows the message from
                ' arrIsMnuValid(1); a later rejected load with the flag already set goes to
                ' ProcBtnUp.
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = arrIsMnuValid(1)
                    FnShowMsgPage("PB", False)
                    Exit Sub
                End If
            End If
            ' The screen type is read once from the session and then cleared, so it applies only
            ' to this page; ViewState and HdnScrType keep it for postbacks and client script.
            If (Session("evScrType") <> Nothing And Trim(Session("evScrType")) <> "") Then
                'Setting screen type in a view state from session
                ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(ViewState("ScrType"))
            End If
            GetEntColFrmStorage()
            ProcRefreshSessions()
            If Not IsPostBack Then
                If Not IsChildPage Then
                    BtnParent.Visible = False
                End If
                BtnClose.Visible = False
                ' A tag starting with "V" reuses the dataset held in the session. Any other tag
                ' starts a new dataset and new entity values.
                ' The view page hands a toolbar action over as one letter in <screen id>CALLED,
                ' with its entity values and dataset kept under the same screen id.
                Dim strHanded As String = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "CALLED"))
                If Left(FnRtnColValue("evOprtnTag"), 1) <> "V" And Len(strHanded) <> 1 Then
                    FnInitDataset()
                    procInitEntVar()
                Else
                    GetDsfldsFrmSession()
                End If
                ' The caption XML is filled in through the DOM and written back, then cached in
                ' ViewState together with the dataset schema so postbacks can restore both without
                ' rebuilding them.
                ProcAsgnEntValues()
                StrXmlCaption = FnXMLforCaption()

                Dim xdoc As New System.Xml.XmlDocument()
                xdoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xdoc)
                StrXmlCaption = xdoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema()
                objOMan.ScrXmlSchema = StrDetXmlSchema
                ViewState("StrDetXmlSchema") = StrDetXmlSchema

                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                Format(TTDNPADt.Text, Global_asax.DateFormat)
                Format(TTDRegularizeDt.Text, Global_asax.DateFormat)

                ' This runs only when the operation tag starts with "V", the view case.
                If Not (Left(FnRtnColValue("evOprtnTag"), 1) <> "V") Then
                    ProcViewPgOpenAction()
                End If

                ' BtnTriggered is set by BtnParent_ServerClick (and may hold btnGetIt or BtnUp);
                ' it is removed before acting so the action runs on only one load.
                If Session("BtnTriggered") IsNot Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf (Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp") Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        Dim strTB As String = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN")
                        ' With no saved parent toolbar action the load ends here, skipping the
                        ' storage and session writes at the end of Page_Load.
                        If strTB = "" Then
                            Exit Sub
                        Else
                            FnChangeColValues("evOprtnTag", strTB, False)
                        End If
                        GetEntColFrmStorage()
                        GetDsfldsFrmSession()
                        ' The dataset kept under the screen key is copied into the shared "Dsflds"
                        ' slot for the task and toolbar replay, then read back into dsFlds and
                        ' removed, so whatever the replay leaves there becomes the page's dataset.
                        Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                        FnExecuteTask(False)
                        FnRetriveFromDs()
                        ToolTxt.Value = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN"))
                        FnToolbarActions(ToolTxt.Value, True)
                        dsFlds = CType(Session("Dsflds"), DataSet)
                        Session.Remove("Dsflds")
                        FnRetriveFromDs()
                    End If
                End If

                ' A one-letter handed action is replayed as though the toolbar had been pressed,
                ' after the fields are filled from the dataset.
                If Len(strHanded) = 1 Then
                    FnRetriveFromDs()
                    ToolTxt.Value = strHanded
                    FnToolbarActions(strHanded, True)
                End If

                '   Following block will call all custom functions under Page Init event
                If (Left(FnRtnColValue("evOprtnTag"), 1) <> "V") Then

                    If IsChildPage Then
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        ' On a main page an empty or "Z" toolbar value runs the cancel action
                        ' before the custom init functions.
                        If ToolTxt.Value = "Z" Or (ToolTxt.Value = "") Then
                            ProcCancelAction()
                        End If
                    End If

                    Dim PgInitFlg As Object
                    PgInitFlg = FnPageInitFuncs()
                    ' Any result other than "-1" shows the message page for the current operation
                    ' letter and stops; IsFromPostBack is set as in the access-denied branch.
                    If PgInitFlg <> "-1" Then
                        ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    End If
                    FnRetriveFromDs()
                    ' The current toolbar letter is prepended with "#", so "A" and an existing "X"
                    ' give "A#X".
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                    ViewState("DefaultOMTask") = ViewState("OMTaskGroup")

                End If

            Else
                StrDetXmlSchema = CStr(ViewState("StrDetXmlSchema"))
                StrXmlCaption = CStr(ViewState("StrXmlCaption"))
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Reached by every load that does not exit early: entity columns and the dataset are
            ' saved back so the next request sees this request's changes.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            Dim strKey As String
            strKey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                ' These one-shot handover keys are removed only after Page_Load's first load has
                ' used them, so a later visit to the screen does not replay the same action.
                If (Session(strKey + "PrntTlBarAXN") IsNot Nothing) Then
                    Session.Remove(strKey + "PrntTlBarAXN")
                End If
                If (Session(strKey + "CALLED") IsNot Nothing) Then
                    Session.Remove(strKey + "CALLED")
                End If
            End If
            ' The task is executed here only if nothing earlier in the request registered the
            ' ExecuteTask script, so it does not run twice.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            '       Read ViewState variable and execute OM Function
            If ViewState("OMTaskGroup") <> Nothing Then
                ' An OM task group left in ViewState by the load or a handler is registered to
                ' start on the client.
                ProcRegStartOMTask(CStr(ViewState("OMTaskGroup")), False)
            End If
            Dim strjScript As String
            strjScript = "<script language=JavaScript>"
            ' The pieces join into an ordinary script block; fnOnProcessEnd is registered on every
            ' request that reaches this point.
            strjScript = strjScript & "fnOnProcessEnd();<"
            strjScript = strjScript & "/script>"
            RegisterStartupScript("OnProcessEnd", strjScript)
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

#Region "Button Events"


    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The client puts the chosen toolbar letter in ToolTxt before posting; False is passed
            ' here, while the replays in Page_Load pass True.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHidden_ServerClick(sender As Object, e As EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim strRtn As Object
            ' A result other than "-1" records the event in ViewState as "True#btnHidden", shows
            ' the message page for the current toolbar letter and fetches the OM task group
            ' instead of continuing.
            strRtn = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If strRtn <> "-1" Then
                ViewState("IsFromEvent") = "True#" & "btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
                Exit Sub
            End If
            FnRetriveFromDs()
            FnAssgnSessValFrmOM()
            ' A non-empty evOMSplValue is registered unchanged as a startup script, so it must
            ' already be complete script markup.
            If Not (FnRtnColValue("evOMSplValue") = "") Then
                Dim strjScript As String
                strjScript = FnRtnColValue("evOMSplValue")
                RegisterStartupScript("btnHidden", strjScript)
            End If
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    Private Sub btnGHUHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' When the client flags an error, both toolbar fields are reset to "Z" and the
            ' previous toolbar action is restored instead of running the GHU action.
            If (HdnErrMsgvalue.Value = "1") Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
            End If
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            ' The flag is read on the next first load, which then replays the parent's saved
            ' toolbar action for this screen.
            Session("BtnTriggered") = "BtnParent"
        Catch objException As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(objException)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strLang, objException)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region

End Class
