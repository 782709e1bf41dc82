Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Web.UI.Page
Imports System.Web.Security
Imports System.Xml
Imports System.Xml.XPath
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.OM_NPA
Imports TTDateWeb.TTControl.TTDateWeb


Partial Class UL_NPATxtFileGeneration_Rpt
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Business-layer object for this screen. FnSetToDB, FnCallFrmUIEvent and FnInitPage send it
    ''' the XML built from ColnEntVar and dsFlds. Page_Load sets its caption XML and dataset schema
    ''' on every request before any of those calls.
    ''' </summary>
    Private objOMan As New OM_NPATxtFileGeneration
    Private objTdll As New TTDeveloper.StrManip
    Private objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Delimiter used by FnGetIt to join the parts of the "CALLED" session string and by
    ''' ProcRetKeyFldValFrmSes to split them again, so both sides use the same separator.
    ''' </summary>
    Private StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Private objErr As New ErrorHandler
    Private strlang As String 'Language Code for Error Messages
    Private dsXML As New DataSet
    ''' <summary>
    ''' The same string goes to the menu-validity check in Page_Load and into every request XML
    ''' built by FuncSetXMLString.
    ''' </summary>
    Private StrErrMsg As String = "<ERRMSG></ERRMSG>" 'Init to "NOVALIDATE" to skip validation in Client, "" to follow client validations
    ''' <summary>
    ''' Set True only when the user answers "Y" in btnHdnErrMsg_ServerClick. It is passed to every
    ''' business call made later in that request. A new page instance starts each request with False
    ''' again.
    ''' </summary>
    Private blnAllowOverride As Boolean = False
    ''' <summary>
    ''' Message XML with an ERRMSG root that FnShowMsgPage parses. It comes from the menu check
    ''' result in Page_Load, or is handed to FuncGetXMLString together with each business reply.
    ''' </summary>
    Private StrRtnErrMsg As String
    Private StrReportId As String
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Every handler in this page uses the same error path: publish the exception, store a
    ''' language-specific message in Session("TTErrMsg") and redirect to the shared error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        Try
            InitializeComponent()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#Region " Variables Declaration "
    ''' <summary>
    ''' Built once on the first load, then carried in ViewState so postbacks can restore it onto
    ''' objOMan without rebuilding or rereading resources.
    ''' </summary>
    Private StrXmlCaption As String 'MenuCaption XML with Values
    ''' <summary>
    ''' XML schema of dsFlds, captured right after FnInitDataset. It is handed to FuncGetXMLString
    ''' so each business reply can be read back into the same three tables.
    ''' </summary>
    Private StrDetXmlSchema As String 'Schema for DetailXML Generation
    ''' <summary>
    ''' Holds the tables TBLCONTROL, TBLCONTROLDEF and TBLOMTASK, each normally with a single row.
    ''' Between requests it lives in session under the screen id plus "Dsflds".
    ''' </summary>
    Private dsFlds As DataSet
    Private objAudTrl As New TTAuditTrail.DAL_AuditTrial
    Private objSecurity As New SAM.ClsSecurity
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objXmlMsg As New TTXMLMessage.clsXMLMessage
    Private ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Array of Collections, one per environment variable. Each collection is keyed "NAME" and
    ''' "INNERTEXT". The whole array travels with every business call and is kept in session under
    ''' the screen id plus "EntColl".
    ''' </summary>
    Private ColnEntVar() As Collection
    Private blnHasChildPage As Boolean = False
    Private StrOpenPageName As String = "UL_NPATxtFileGeneration_View.aspx"
    Private StrAddPageName As String = "UL_NPATxtFileGeneration_Add.aspx"

#End Region

    ''' <summary>
    ''' Steps run in a fixed order. The login check comes first, then screen identity, then the menu
    ''' permission check. After that the env collection and dataset are restored or built, the
    ''' caption XML and the first business call run on first load, and finally state is written back
    ''' to session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strScrpt As String
        Dim strArrVals() As String
        Dim StrScpt As String

        Try
            ' Session.Timeout is in minutes, so it is converted to milliseconds for setTimeout.
            ' For example, a 20-minute timeout gives 20 * 60 * 1000 = 1200000.
            strScrpt = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", strScrpt)

            ' With no user id in session, only the login redirect script is registered and nothing
            ' else in Page_Load runs.
            If Session("evUsrId") = "" Then
                StrScpt = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", StrScpt)
                Exit Sub
            Else
                ' HdnPageQryStrVal is built from the query string only on the first request.
                ' Postbacks reuse the hidden field, which keeps menu id, screen id, path and
                ' rights across round-trips.
                If Not IsPostBack Then
                    FnInitScrSessions()
                End If
                Session("UNQID") = Session.SessionID
                ' Element 0 of the result is "-1" when the menu may be used. Any other value is
                ' treated as a refusal whose message XML is in element 1.
                strArrVals = objSecurity.FuncisMnuValid(Session("UNQID"), _
                                Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), _
                                        Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), _
                                            Session("evBrId"), Session("evJobRole"), StrErrMsg)
                ' On the first refusal the message is shown and IsFromPostBack is set. When the
                ' page comes back with that flag set, ProcBtnUp navigates to the parent menu
                ' instead.
                If strArrVals(0) <> "-1" Then
                    If ViewState("IsFromPostBack") = "True" Then
                        ProcBtnUp()
                    Else
                        ViewState("IsFromPostBack") = "True"
                        StrRtnErrMsg = strArrVals(1)
                        FnShowMsgPage("PB")
                    End If
                    Exit Sub
                End If

                ' evScrType is a one-shot hand-off. It is copied into ViewState and the hidden
                ' field, then cleared in session so it does not leak into the next screen opened.
                If (Session("evScrType") <> Nothing And Not Trim(CStr(Session("evScrType"))) = "") Then
                    ViewState("ScrType") = Trim(CStr(Session("evScrType")))
                    Session("evScrType") = ""
                    HdnScrType.Value = Trim(CStr(ViewState("ScrType")))
                End If

                ' ColnEntVar must exist before ProcRefreshSessions and everything that follows.
                ' This restores the per-screen copy or builds a fresh one.
                GetEntColFrmStorage()
                ProcRefreshSessions()

                ' First-load sequence. The dataset and env collection come first, because the
                ' caption, schema and FnPageInitFuncs steps all read them.
                If Not IsPostBack Then
                    FnInitDataset()
                    procInitEntVar()
                    ProcAsgnEntValues()
                    StrXmlCaption = FnXMLforCaption()
                    Dim objXd As New XmlDocument
                    objXd.LoadXml(StrXmlCaption)
                    ' Uses strlang, so ProcRefreshSessions must already have run above.
                    ProcAsgnValToCaptn(objXd)
                    StrXmlCaption = objXd.InnerXml
                    objOMan.ScrXmlCaption = StrXmlCaption
                    ViewState("StrXmlCaption") = StrXmlCaption
                    ' The schema is taken from the freshly built, still empty dataset, so it
                    ' describes exactly the three tables that FnInitDataset creates.
                    StrDetXmlSchema = dsFlds.GetXmlSchema()
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    ViewState("StrDetXmlSchema") = StrDetXmlSchema

                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                    Dim strPassedDate As String = Format(TTDToDt.Text, Global_asax.DateFormat)

                    ' BtnTriggered is a session marker left by FnGetIt or BtnParent on the
                    ' previous page. It is handled once and then removed so a later load does not
                    ' repeat it.
                    If Session("BtnTriggered") Is Nothing = False Then
                        If Session("BtnTriggered") = "btnGetIt" Then
                            Session.Remove("BtnTriggered")
                            FnGetItAction()
                        ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                            Session.Remove("BtnTriggered")
                            Session.Remove("PrntIDs")
                            Dim StrTag As String
                            StrTag = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN"))
                            ' When no saved action exists, Exit Sub leaves Page_Load early. That
                            ' skips FnPageInitFuncs and the session write-back at the end.
                            If StrTag = "" Then Exit Sub

                            FnChangeColValues("evOprtnTag", StrTag)
                            GetEntColFrmStorage()
                            GetDsfldsFrmSession()
                            ' The screen's stored dataset is parked under the generic "Dsflds"
                            ' key. After the toolbar action, dsFlds is pointed back at that parked
                            ' object and the key is removed.
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "Dsflds")
                            FnExecuteTask()
                            FnRetriveFromDs()

                            ToolTxt.Value = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN"))
                            FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                    Dim ret As Object
                    ' Initial business call. "-1" means success. Otherwise the message is shown
                    ' using the first letter of evOprtnTag; on a fresh screen that is "Z", which
                    ' FnShowMsgPage treats with ok buttons.
                    ret = FnPageInitFuncs()
                    If ret <> "-1" Then
                        ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1))
                        Exit Sub
                    Else
                        FnRetriveFromDs()
                        ' Prefixes the current toolbar letter and a "#" onto the value the reply
                        ' left in the hidden field. For example, "E" with an empty field gives
                        ' "E#".
                        HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                        ViewState("DefaultOMTask") = ViewState("OMTaskGroup")
                        FnFocusToFirstCtl()
                    End If
                Else
                    ' On postback, caption and schema come back from ViewState, and the collection
                    ' and dataset come from session, before any event handler runs.
                    StrDetXmlSchema = CStr(ViewState("StrDetXmlSchema"))
                    StrXmlCaption = CStr(ViewState("StrXmlCaption"))
                    objOMan.ScrXmlCaption = StrXmlCaption
                    objOMan.ScrXmlSchema = StrDetXmlSchema
                    GetEntColFrmStorage()
                    GetDsfldsFrmSession()
                End If
                ' Writes back whatever the load changed so the next request, or a handler later in
                ' this one, starts from the current state.
                AsgnEntColintoStorage()
                AsgnDsfldsintoSession()
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the event handlers. It clears the one-shot per-screen keys on first load, then
    ''' registers the task script, the OM task script and a closing fnOnProcessEnd call.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim StrScript As String
            Dim StrScreenId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Not IsPostBack) Then
                ' PrntTlBarAXN and CALLED were consumed during Page_Load of this first request, so
                ' they are dropped here to stop them reapplying later.
                If (Not Session(StrScreenId & "PrntTlBarAXN") Is Nothing) Then
                    Session.Remove(StrScreenId & "PrntTlBarAXN")
                End If
                If (Not Session(StrScreenId & "CALLED") Is Nothing) Then
                    Session.Remove(StrScreenId & "CALLED")
                End If
            End If
            ' If no handler already registered "ExecuteTask", the tasks from the current
            ' evTaskName are registered under the "DefaultExecuteTask" key instead.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                FnExecuteTask(True)
            End If
            ' The OM task group saved in ViewState is re-registered on every render, so control
            ' states survive postbacks that did not recompute them.
            If ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(CStr(ViewState("OMTaskGroup")))
            End If
            StrScript = "<script language=JavaScript>"
            StrScript = StrScript & "fnOnProcessEnd();<"
            StrScript = StrScript & "/script>"
            RegisterStartupScript("OnProcessEnd", StrScript)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' The client puts the toolbar letter (for example "E", "P" or "L") into ToolTxt and clicks
    ''' this hidden button to run it.
    ''' </summary>
    Private Sub btnToolHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            FnToolbarActions(ToolTxt.Value.Trim)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Sends a control event to the business layer. On failure it shows the message and applies any
    ''' OM task instructions. On success it refreshes the screen, copies session values from the
    ''' reply and runs any reply script.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            Dim ret As Object
            ret = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            If ret <> "-1" Then
                ' Stored as "True#btnHidden" so btnHdnErrMsg_ServerClick can split it and return
                ' focus to this button after the message closes.
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim)
                FnGetOMTaskGroup(dsFlds)
            Else
                FnRetriveFromDs()
                FnAssgnSessValFrmOM()
                ' evOMSplValue comes from the business reply and is registered unchanged as a
                ' startup script. It must already be a complete script block.
                If FnRtnColValue("evOMSplValue") <> "" Then
                    Dim StrScpt As String
                    StrScpt = FnRtnColValue("evOMSplValue")
                    RegisterStartupScript("btnHidden", StrScpt)
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' ProcBtnUp registers the navigation script first. The marker then tells the next page
            ' load that reads it to run its parent-return branch.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try


    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the answer from the client message box. "Y" retries the previous action with
    ''' override allowed. Any other answer either leaves a refused menu, restores focus after an
    ''' event message, or reverts the toolbar to its previous state.
    ''' </summary>
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Try
            Dim strYesORNo As String
            strYesORNo = HdnErrMsgvalue.Value
            If strYesORNo = "Y" Then
                blnAllowOverride = True

                ' Restores the operation tag saved before the failed action, so the retried action
                ' runs in the same context. The True argument also suppresses a second audit
                ' entry.
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                If ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    ViewState("IsFromPostBack") = "False"
                Else
                    If Not IsNothing(ViewState("IsFromEvent")) Then
                        Dim arrParams() As String
                        ' For example, "True#btnHidden" splits into two parts. IsFromEvent becomes
                        ' "True" and focus goes to btnHidden; the check below then resets it to
                        ' "False".
                        arrParams = ViewState("IsFromEvent").Split("#")
                        Select Case arrParams.Length
                            Case 0
                                ViewState("IsFromEvent") = "False"
                            Case 1
                                ViewState("IsFromEvent") = arrParams(0)
                            Case 2
                                ViewState("IsFromEvent") = arrParams(0)
                                SetFocus(arrParams(1))
                        End Select
                    End If
                    ' Anything other than "True", including no value at all, means the message
                    ' came from a toolbar action. In that case the screen, tag and toolbar are
                    ' reverted.
                    If ViewState("IsFromEvent") <> "True" Then
                        FnRetriveFromDs()
                        FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                        ToolTxt.Value = ViewState("PreTBAction")
                        FnChangeToPreTBAction()

                    Else
                        ViewState("IsFromEvent") = "False"
                    End If
                End If

            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

    ''' <summary>
    ''' Drops the page's references once the response is finished. Nothing here is read again,
    ''' because each request gets a new page instance.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Try
            objOMan = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            objErr = Nothing
            strlang = Nothing 'Language Code for Error Messages
            dsXML = Nothing
            StrErrMsg = Nothing 'Init to "NOVALIDATE" to skip validation in Client, "" to follow client validations
            blnAllowOverride = Nothing
            StrRtnErrMsg = Nothing
            StrXmlCaption = Nothing 'MenuCaption XML with Values
            StrDetXmlSchema = Nothing 'Schema for DetailXML Generation
            dsFlds = Nothing
            objAudTrl = Nothing
            objSecurity = Nothing
            ObjWELNONO = Nothing
            objXmlMsg = Nothing
            ObjOmMgr = Nothing
            ColnEntVar = Nothing
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number(), Err.Description(), strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#Region " User Defined Functions "

    ''' <summary>
    ''' Builds 25 entries, indices 0 to 24. Collection.Add takes the value first and the key second,
    ''' so each entry holds its value under "INNERTEXT" and its variable name under "NAME".
    ''' FnRtnColValue and FnChangeColValues look entries up by that name.
    ''' </summary>
    Private Sub procInitEntVar()
        Try
            ReDim ColnEntVar(24)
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
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")
            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")
            ColnEntVar(6) = New Collection
            ' evOprtnTag starts as "Z". FnShowMsgPage treats "Z" like "E" and "PB", giving ok-only
            ' buttons.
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
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")
            ColnEntVar(18) = New Collection
            ' Reads evRptCode, which FnInitScrSessions may have just set from the ReportId query
            ' value. Page_Load calls that function before this one.
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")
            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")
            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")
            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")
            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")
            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")
            ColnEntVar(24) = New Collection
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the parent menu entry and registers a client script that navigates to it. When no
    ''' row comes back, nothing is registered and the page stays put.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim objDs As DataSet
        Dim strUrl, strTempUrl, StrPath, strOtherPath, StrMnuType, StrScpt, StrOldQryString As String

        Try
            ' The first argument joins screen id, user id and current time of day into one string
            ' for FnGetUpMenuDetl.
            objDs = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, _
                                                   FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If objDs.Tables.Count > 0 AndAlso objDs.Tables(0).Rows.Count > 0 Then
                Dim drBtnUp As DataRow = objDs.Tables(0).Rows(0)
                StrOldQryString = HdnPageQryStrVal.Value
                ' HdnPageQryStrVal is temporarily rewritten to the target's values so
                ' FnRetPageHdnVal can read them back when building the URL. It is restored
                ' afterwards.
                HdnPageQryStrVal.Value = FnChkDBNull(drBtnUp.Item("MId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drBtnUp.Item("ScrId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drBtnUp.Item("MenuPath"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drBtnUp.Item("AccessRights"), "String")
                strUrl = FnChkDBNull(drBtnUp.Item("link"), "String")
                StrMnuType = FnChkDBNull(drBtnUp.Item("MnuType"), "String")
                ' Entries of type "M" use the link as it is. Others get ACR, MID, SCR and MPT
                ' appended, the same names FnInitScrSessions reads. For example, MId "10", ScrId
                ' "S1", MenuPath "A>B" and rights "R" give link?ACR=R&MID=10&SCR=S1&MPT=A>B.
                If StrMnuType = "M" Then
                    strTempUrl = strUrl
                Else
                    strTempUrl = strUrl & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                ' Puts this page's own identity back, because the same request still uses the
                ' hidden value for its session keys.
                HdnPageQryStrVal.Value = StrOldQryString
                drBtnUp = Nothing

                StrScpt = "<SCRIPT language='javascript'>FnLinkUp('" & strTempUrl & "')</SCRIPT>"
                RegisterStartupScript("UpMenu", StrScpt)
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as ProcBtnUp, but uses the top menu entry from FnGetTopMenuDetl and the
    ''' "CloseMenu" script key.
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim objDs As DataSet
        Dim strUrl, strTempUrl, StrPath, strOtherPath, StrMnuType, StrScpt, StrOldQryString As String

        Try
            objDs = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, _
                                                   FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If objDs.Tables.Count > 0 AndAlso objDs.Tables(0).Rows.Count > 0 Then
                Dim drBtnClose As DataRow = objDs.Tables(0).Rows(0)
                StrOldQryString = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(drBtnClose.Item("MId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drBtnClose.Item("ScrId"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drBtnClose.Item("MenuPath"), "String") & "|"
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnChkDBNull(drBtnClose.Item("AccessRights"), "String")
                strUrl = FnChkDBNull(drBtnClose.Item("link"), "String")
                StrMnuType = FnChkDBNull(drBtnClose.Item("MnuType"), "String")
                If StrMnuType = "M" Then
                    strTempUrl = strUrl
                Else
                    strTempUrl = strUrl & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If
                HdnPageQryStrVal.Value = StrOldQryString
                drBtnClose = Nothing

                StrScpt = "<SCRIPT language='javascript'>FnLinkUp('" & strTempUrl & "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", StrScpt)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Keys on the screen id, so different screens open in one session keep separate collections.
    ''' With an empty screen id the key is just "EntColl".
    ''' </summary>
    Private Sub AsgnEntColintoStorage()
        Dim StrScreenId As String
        Try
            StrScreenId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(StrScreenId & "EntColl") Is Nothing) Then
                Session.Add(StrScreenId & "EntColl", ColnEntVar)
            Else
                Session(StrScreenId & "EntColl") = ColnEntVar
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to a fresh procInitEntVar when this screen has nothing stored yet, for example
    ''' the first request after the session key was removed.
    ''' </summary>
    Private Sub GetEntColFrmStorage()
        Dim StrScreenId As String
        Try
            StrScreenId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrScreenId & "EntColl") Is Nothing Then
                ColnEntVar = CType(Session(StrScreenId & "EntColl"), Collection())
            Else
                procInitEntVar()
            End If
        Catch
            Throw
        End Try
    End Sub
    Private Sub AsgnDsfldsintoSession()
        Dim StrScreenId As String
        Try
            StrScreenId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Session(StrScreenId & "Dsflds") Is Nothing Then
                Session.Add(StrScreenId & "Dsflds", dsFlds)
            Else
                Session(StrScreenId & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When nothing is stored, dsFlds is left untouched. On a postback that means it stays Nothing.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Dim StrScreenId As String
        Try
            StrScreenId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(StrScreenId & "Dsflds") Is Nothing Then
                dsFlds = CType(Session(StrScreenId & "Dsflds"), DataSet)
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The browser language is preferred for error messages and caption resources. The branch
    ''' default language is used only when none is set.
    ''' </summary>
    Private Sub ProcRefreshSessions()
        Try
            If (Not IsNothing(Session("evUsrBrwLang"))) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId") 'Consider Branch language by default
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            sbDatePnl.InnerText = Now.Date()
        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Fills the page header from the hidden screen identity and the session values set at login.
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
    ''' Sends the print request. On "-1", the report URL in TBLCONTROLDEF row 0, as it stands after
    ''' the reply, is opened in a popup. On anything else the returned message is shown.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim ret As Object
            ret = FnPrintValues()
            If ret <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim dr As DataRow
                dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(dr.Item("URL"))
                dr = Nothing
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ProcPrintAction, with one addition: focus returns to the first input after a
    ''' successful run.
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim ret As Object
            ret = FnExecuteValues()
            If ret <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim)
            Else
                Dim dr As DataRow
                dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                ProcGenerateRpt(dr.Item("URL"))
                dr = Nothing
                FnFocusToFirstCtl()
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Clears the data first and the controls second, so a later FnRetriveFromDs shows the same
    ''' blank state.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the client toolbar for the stored screen type. "N" is used when none was handed
    ''' over.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strScpt, strScrType As String

            If (ViewState("ScrType") <> Nothing) Then
                strScrType = ViewState("ScrType")
            Else
                strScrType = "N"
            End If
            HdnScrType.Value = Trim(strScrType)
            strScpt = "<SCRIPT language='javascript'>objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strScpt)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' All focus requests share the "focus" key. RegisterStartupScript ignores a second script with
    ''' the same key, so only the first SetFocus in a request takes effect. The client also skips
    ''' disabled controls.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strScpt As String
            strScpt = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strScpt)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Two keys let a default group, registered after "OMTask" is already taken in this request,
    ''' still reach the client alongside the first one.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim StrScpt As String
            StrScpt = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", StrScpt)
            Else
                RegisterStartupScript("DefaultOMTask", StrScpt)
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Blanks every column of every TBLOMTASK row but keeps the rows. FnOMTaskGroupsProp then emits
    ''' nothing until a business reply fills them again.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Dim intCnt As Integer

        Try
            For intCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(intCnt)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dataview names carry the menu id plus one separator character in front of the control name.
    ''' Mid from prefix length + 2 strips both; for example, menu id "M12" and name "M12_BrID" give
    ''' "BrID". Matching nodes get the view's Value as their caption.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim i As Integer
        Dim strCtlPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Dim strFinStr As String
        Dim objXMLNodeList As XmlNodeList
        Dim objXMLNode As XmlNode

        Try
            For i = 0 To DView.Count - 1
                strFinStr = "DETAIL/Table[PageCtlName='" & Mid(DView.Item(i).Item("Name"), strCtlPrefix.Length + 2) & "']/PageCtlName"
                objXMLNode = xmlDoc.SelectSingleNode(strFinStr)

                If Not (IsNothing(objXMLNode)) Then
                    objXMLNodeList = objXMLNode.ParentNode.SelectNodes("PageCtlCaption") 'Link the Parent Node
                    If objXMLNodeList.Count > 0 Then
                        objXMLNodeList.Item(0).InnerText = DView.Item(i).Item("Value")
                    End If
                End If
            Next

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Backslashes are doubled so the path survives as a JavaScript string literal; for example,
    ''' a\b becomes a\\b. The popup is always named "OpenReport", so a second report reuses the same
    ''' window.
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)


        Try
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim strScript As String
            strScript = "<script language='javascript'>window.open('" + StrReportPath + "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", strScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each caption is looked up as menu id + "_" + control name in the resource for strlang. If no
    ''' value is found, the English text passed alongside is used instead.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim strMenuId As String
            strMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Generate files to NPA", "PGCaption", objTdll.FNReadResource(strMenuId & "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(strMenuId & "_BrID", strlang, "CAPTION"))
            LTXTFromDt.Text = FnAsgnCaptn(xmlDoc, "From date", "FromDt", objTdll.FNReadResource(strMenuId & "_FromDt", strlang, "CAPTION"))
            LTTDToDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "To Date", "ToDt", objTdll.FNReadResource(strMenuId & "_ToDt", strlang, "CAPTION"))
            LCHKChkAllBr.Text = FnAsgnCaptn(xmlDoc, "Check For All Branches", "ChkAllBr", objTdll.FNReadResource(strMenuId & "_ChkAllBr", strlang, "CAPTION"))

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves the last character of the current operation tag before switching, so it can be
    ''' restored later. "L" clears, "P" prints and "E" executes. Audit entries are written only when
    ''' the call does not come from a message retry or hand-off, and any other letter just saves the
    ''' state.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Dim StrPageID As String
        Try
            ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            StrPageID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L" 'Clear
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P" 'Print
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    ' Print and execute put the previous tag back once done. Clear leaves the tag
                    ' as "L".
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))
                Case "E" 'Execute
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"))

            End Select
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()

        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Resolves the screen code typed in txtGetIt. When it is found, the target screen's menu
    ''' identity and a "CALLED" string are stored in session, then that screen is opened. A Nothing
    ''' result just returns focus to the box.
    ''' </summary>
    Private Function FnGetIt() As Object
        Dim strCtrlVal As String
        Dim objCom As Collection
        Dim AppFocus As String
        Dim StrPassedDate As String

        Try
            strCtrlVal = Request.Form("txtGetIt").ToUpper
            objCom = objUIFunctions.FnGetItCommon(strCtrlVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(objCom) Then
                SetFocus("txtGetIt")
                Exit Function

            Else
                Session("BtnTriggered") = "btnGetIt"
                If objCom("HasValues") = -1 Then
                    Dim StrOldQryString As String
                    StrOldQryString = HdnPageQryStrVal.Value
                    HdnPageQryStrVal.Value = objCom("MnuId") + "|"
                    HdnPageQryStrVal.Value += objCom("ScreenId") + "|"
                    HdnPageQryStrVal.Value += objCom("MenuPath") + "|"
                    HdnPageQryStrVal.Value += objCom("AccessRights")
                    ' The parts are joined as ScrAcronym, ScrType, Mode, then KeyFields. That puts
                    ' Mode at index 2 and the key fields from index 3 on, which is the layout
                    ' ProcRetKeyFldValFrmSes expects.
                    Session(objCom("ScreenId") & "CALLED") = objCom("ScrAcronym") + StrSeperator

                    Session(objCom("ScreenId") & "CALLED") += objCom("ScrType") + StrSeperator

                    Session(objCom("ScreenId") & "CALLED") += objCom("Mode") + StrSeperator

                    Session(objCom("ScreenId") & "CALLED") += objCom("KeyFields")

                    Session(objCom("ScreenId") & "PrntTlBarAXN") = objCom("Mode")
                    ' Types "EV" and "N" get a client script that opens a new window. Anything
                    ' else is a server redirect with endResponse False, so the rest of this method
                    ' and page still run.
                    If objCom("SplitLength") > 1 Then
                        Select Case UCase(objCom("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", CStr(objCom("PageType")))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", CStr(objCom("PageType")))
                            Case Else
                                Response.Redirect(CStr(objCom("PageType")), False)
                        End Select
                    Else
                        Response.Redirect(CStr(objCom("PageType")), False)
                    End If
                    ' Restores this page's own identity after the target's values were used to
                    ' build the session keys.
                    HdnPageQryStrVal.Value = StrOldQryString
                End If

            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A Collection cannot replace an item by key, so the value is removed and re-added. With
    ''' Append the old and new values are joined with +; for example, "A" and "B" give "AB".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Dim i As Integer
        Dim strOldVal As Object
        Try
            For i = 0 To UBound(ColnEntVar)
                If ColnEntVar(i).Item("NAME") = ItemName Then
                    strOldVal = ColnEntVar(i).Item("INNERTEXT")
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(i).Add(strOldVal + ItemValue, "INNERTEXT")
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
    ''' Returns the first entry whose NAME matches. If no name matches, or the array is Nothing, it
    ''' returns an empty string.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim i As Integer
        Dim strReturn As String
        Try
            strReturn = ""
            If Not IsNothing(ColnEntVar) Then
                For i = 0 To UBound(ColnEntVar)
                    If ColnEntVar(i).Item("NAME") = ItemName Then
                        Return ColnEntVar(i).Item("INNERTEXT")
                    End If
                Next
            End If
        Catch
            Throw
        End Try
        Return strReturn
    End Function


    ''' <summary>
    ''' True when the ERRMSG root has at least one child element with the given name. Otherwise the
    ''' Boolean result stays at its default, False. The XML resolver is cleared so external
    ''' references in the message are not resolved.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim objXDoc As New XmlDocument
        Dim objXNode As XmlNode
        Dim intMsgCnt As Integer
        Try
            objXDoc.XmlResolver = Nothing
            objXDoc.LoadXml(StrXML)
            objXNode = objXDoc.SelectSingleNode("ERRMSG")
            intMsgCnt = objXNode.SelectNodes(MsgType).Count
            If intMsgCnt > 0 Then
                FnIsMsgTypeExist = True
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Reads the button set, default focus and default event from ERRMSG/MSGBOXSET and passes them
    ''' back through the ByRef arguments.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Dim objXNode As XmlElement
        Try
            objXNode = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = objXNode.Item("BTNTYPE").InnerText
            StrDefFocus = objXNode.Item("DEFFOCUS").InnerText
            StrDefEvent = objXNode.Item("DEFEVENT").InnerText
            objXNode = Nothing
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Builds a client FnDispMsg call from StrRtnErrMsg. Button settings come from MSGBOXSET when
    ''' present; otherwise actions "E", "PB" and "Z" get "ok" for all three, and other actions leave
    ''' them empty. Each value is JavaScript-encoded before it is embedded.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim objRoot As XmlNode
        Dim strScpt, StrBtnType, StrDefFocus, StrDefEvent, strScrType As String
        Dim objXd As New XmlDocument
        Try
            objXd.XmlResolver = Nothing
            objXd.LoadXml(StrRtnErrMsg)
            objRoot = objXd.SelectSingleNode("ERRMSG") 'Link the Root Node
            If objRoot.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(objXd, StrBtnType, StrDefFocus, StrDefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        StrBtnType = "ok"
                        StrDefFocus = "ok"
                        StrDefEvent = "ok"
                End Select
            End If

            strScpt = "<SCRIPT language='javascript'>FnDispMsg('" & HttpUtility.JavaScriptStringEncode(StrRtnErrMsg) & "','','','" & HttpUtility.JavaScriptStringEncode(StrBtnType) & "', 'Alert',true,'" & HttpUtility.JavaScriptStringEncode(StrDefFocus) & "','" & HttpUtility.JavaScriptStringEncode(StrDefEvent) & "');"
            ' After a toolbar action, a PROCESS message also calls FnAfterTBaction. A VALIDATIONS
            ' message instead restores the previous toolbar letter and rebuilds the toolbar.
            If AfterTbAction And FnIsMsgTypeExist(StrRtnErrMsg, UCase("Process")) Then
                If (ViewState("ScrType") <> Nothing) Then
                    strScrType = ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                HdnScrType.Value = Trim(strScrType)
                strScpt = strScpt & "FnAfterTBaction('" & Trim(strScrType) & "');"
            ElseIf FnIsMsgTypeExist(StrRtnErrMsg, UCase("Validations")) Then
                ToolTxt.Value = ViewState("PreTBAction")
                If (ViewState("ScrType") <> Nothing) Then
                    strScrType = ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                HdnScrType.Value = Trim(strScrType)
                strScpt = strScpt & "objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');"

            End If
            strScpt = strScpt & "</SCRIPT>"

            RegisterStartupScript("ErrorMsg", strScpt)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Reads a 1-based field from the pipe list: 1 is menu id, 2 screen id, 3 menu path and 4
    ''' access rights. For example, "10|S1|A&gt;B|R" with position 2 gives "S1", and position 5
    ''' gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Dim Vals() As String
        Try
            Vals = Split(Value, "|")
            If Vals.Length >= ForMenuOrScreenOrPathOrRights Then
                Return Vals(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the four-part identity. Each part comes from its query value when non-empty,
    ''' otherwise from the previous hidden value. Access rights are copied into HdnStrTag, and
    ''' ReportId becomes evRptCode for procInitEntVar.
    ''' </summary>
    Private Function FnInitScrSessions()
        Dim strOldQryString As String
        Dim StrReportId As String

        Try
            strOldQryString = HdnPageQryStrVal.Value
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(strOldQryString, 1) & "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(strOldQryString, 2) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(strOldQryString, 3) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & FnRetPageHdnVal(strOldQryString, 4)
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

            If Request.QueryString("ReportId") <> "" Then
                StrReportId = Request.QueryString("ReportId")
                Session("evRptCode") = StrReportId
            End If

        Catch
            Throw
        End Try

    End Function

    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String

        Try
            ' Late-bound, so any control with a Checked property works. It returns "Y" or "N".
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Only "Y" checks the control. Anything else unchecks it, including "", "N" and the
            ' "False" that FnClearCtls passes.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' DBNull becomes "" for "String" and 0 for the listed numeric type names. The value is then
    ''' turned into a string with CR and LF removed and trimmed; for example, " a" &amp; vbCrLf
    ''' &amp; "b " gives "ab".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Dim StrNewVal As String
        Try
            StrNewVal = UCase(Trim(CType(StrType, String)))
            Select Case StrNewVal
                Case UCase("String")
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select
            strValue = Replace(CType(strValue, String), vbCrLf, "")
            strValue = Replace(CType(strValue, String), vbCr, "")
            strValue = Replace(CType(strValue, String), vbLf, "")
            FnChkDBNull = Trim(CType(strValue, String))
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies the hand-off from FnGetIt only when both the saved mode and the CALLED string exist
    ''' for this screen.
    ''' </summary>
    Private Function FnGetItAction()
        Dim StrScreenId As String
        Try
            StrScreenId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(StrScreenId & "PrntTlBarAXN") Is Nothing = False) AndAlso (Session(StrScreenId & "CALLED") Is Nothing = False) Then
                FnChangeColValues("evOprtnTag", Session(StrScreenId & "PrntTlBarAXN"))
                ProcRetKeyFldValFrmSes(CStr(Session(StrScreenId & "CALLED")))
            End If

        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Emits one FnTaskGroupsProp call per row with a non-empty CTLID, with the flags in lower case
    ''' and each call on its own line. For example, CTLID "TXTBrID" with ENABLE "N" gives
    ''' FnTaskGroupsProp('TXTBrID','n','','','',''). When several rows set a focus target, the last
    ''' one wins.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Dim i As Integer
        Dim strReturn As String
        Dim StrCtlId As String
        Dim StrEnable As String
        Dim StrVisible As String
        Dim StrReadonly As String
        Dim StrRowHide As String
        Dim StrClearCtl As String
        Dim StrFocusToCtrl As String

        Try
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(i)
                    StrCtlId = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    StrEnable = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    StrVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    StrReadonly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    StrRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    StrClearCtl = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    StrFocusToCtrl = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))
                    If StrCtlId <> "" Then
                        strReturn = strReturn & "FnTaskGroupsProp('" & StrCtlId & "','" & StrEnable & "','" & StrVisible & "','" & StrReadonly & "','" & StrRowHide & "','" & StrClearCtl & "')" & vbCrLf
                        If StrFocusToCtrl <> "" Then
                            ViewState("FocusToCtrl") = StrFocusToCtrl
                        End If
                    End If
                End With
            Next
            FnOMTaskGroupsProp = strReturn
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The first group in a request goes under "OMTask" and later ones under "DefaultOMTask".
    ''' Either way the text is kept in ViewState for Page_PreRender to re-register.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Dim strOmGrp As String
        Try
            strOmGrp = FnOMTaskGroupsProp(dsFlds)
            If strOmGrp <> "" Then
                If IsStartupScriptRegistered("OMTask") = False Then
                    ViewState("OMTaskGroup") = strOmGrp
                    ProcRegStartOMTask(strOmGrp)
                Else
                    ViewState("OMTaskGroup") = strOmGrp
                    ProcRegStartOMTask(strOmGrp, True)
                End If
                If ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(ViewState("FocusToCtrl"))
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, _
                                                        ByVal ResValue As String) As String
        Dim i, KeyIndex As Integer
        Dim objXel As XmlElement
        Dim blnCapSet As Boolean = False
        Try
            ' In VB an empty string equals Nothing, so an empty resource value also falls back to
            ' the default caption.
            If Not ResValue = (Nothing) Then
                Dim strStr As String
                Dim strFinStr As String
                Dim objXMLNodeList As XmlNodeList
                Dim objXMLNode As XmlNode

                strFinStr = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                objXMLNode = xmlDoc.SelectSingleNode(strFinStr)

                If Not (IsNothing(objXMLNode)) Then
                    objXMLNodeList = objXMLNode.ParentNode.SelectNodes("PageCtlCaption") 'Link the Parent Node
                    If objXMLNodeList.Count > 0 Then
                        objXMLNodeList.Item(0).InnerText = ResValue
                        blnCapSet = True
                    End If
                End If
            End If
            ' The resource value is returned only when it was actually written into the caption
            ' XML. Otherwise the supplied default text is returned.
            If blnCapSet Then
                FnAsgnCaptn = ResValue
            Else
                FnAsgnCaptn = strCaptn
            End If

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' evOMSessionValue holds comma-separated "key|value" pairs; for example, "evA|1,evB|2" sets
    ''' Session("evA") = "1" and Session("evB") = "2". Empty entries and empty keys are skipped.
    ''' Each non-empty entry must contain a "|".
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Dim strTmp As String
        Dim i As Integer
        Dim arrTmp() As String
        Dim arrSession() As String
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then
                strTmp = FnRtnColValue("evOMSessionValue")
                arrSession = FnSplit(strTmp, ",")
                For i = 0 To (arrSession.Length - 1)
                    If arrSession(i) <> "" Then
                        arrTmp = FnSplit(arrSession(i), "|")
                        If arrTmp(0) <> "" Then
                            Session(arrTmp(0)) = arrTmp(1)
                        End If
                    End If
                Next
            End If

        Catch
            Throw
        End Try

    End Function


    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function


    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Dim tobeReturned As Object
        Dim StrChekValue As String
        Try
            Select Case CtlID

            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits the CALLED string and fills the screen from index 3 on: the all-branches flag, branch
    ''' id, from date and to date. A shorter list fills only what is present. The controls are set
    ''' before FnToolbarActions, so an "E" run sends those values.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String) As Object
        Dim SplittedValues() As String
        Dim Cntr As Int32
        Try
            SplittedValues = Split(KeyWords, StrSeperator)
            For Cntr = 3 To SplittedValues.Length - 1
                Select Case Cntr
                    Case 3
                        FnSetBlnValue(CHKChkAllBr, SplittedValues(3))
                    Case 4
                        TXTBrID.Text = SplittedValues(4)
                    Case 5
                        TXTFromDt.Text = SplittedValues(5)
                    Case 6
                        TTDToDt.Text = SplittedValues(6)
                End Select
            Next
            ' Index 2 is the mode. "E" executes at once and any other mode clears. With fewer than
            ' three parts the letter becomes "Z" and no action runs.
            If SplittedValues.Length > 2 Then
                Select Case SplittedValues(2)
                    Case "E"
                        ToolTxt.Value = SplittedValues(2)
                    Case Else
                        ToolTxt.Value = "L"
                End Select
                FnToolbarActions(ToolTxt.Value, True)
            Else
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try

    End Function

    'Purpose    :   Initilize the dataset
    Public Function FnInitDataset() As Object
        ' Each table gets one row before its columns are added. The row still receives the new
        ' columns, with DBNull values, so row 0 exists from the start.
        Try
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")

            Dim dr As DataRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            With dsFlds.Tables("TBLCONTROL").Columns
                .Add("OprBrID", Type.GetType("System.String"))
                'Code for Control Type CheckBox
                .Add("ChkAllBr", Type.GetType("System.String"))
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("FromDt", Type.GetType("System.String"))
                .Add("ToDt", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            dr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            With dsFlds.Tables("TBLCONTROLDEF").Columns
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            'Table for Tasks
            dsFlds.Tables.Add("TBLOMTASK")
            dr = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            With dsFlds.Tables("TBLOMTASK").Columns
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try

    End Function

    'Purpose    :   Assign the dataset
    Public Function FnAssignToDataset() As Object
        ' Copies the controls into row 0 and creates the row if it is missing. OM task rows are
        ' then blanked so earlier instructions are not sent back with the request.
        Try
            Dim dr As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If
            dr = dsFlds.Tables("TBLCONTROL").Rows(0)
            dr("OprBrID") = HDNOprBrID.Value
            dr("ChkAllBr") = FnRtnBlnValue(CHKChkAllBr)
            dr("DBrID") = DTXTBrID.Text
            dr("BrID") = TXTBrID.Text
            dr("FromDt") = TXTFromDt.Text
            dr("ToDt") = TTDToDt.Text
            dr = Nothing

            Dim drTbl As DataRow
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drTbl = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drTbl)
            End If

            drTbl = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            drTbl("HDU_PK_ID") = HDN_HDU_PK_ID.Value
            drTbl("URL") = HDN_URL.Value
            drTbl("DynTlBrChange") = HdnDynTlBrChange.Value
            drTbl("DisableAll") = HDNDisableAll.Value

            drTbl = Nothing

            'Table for OmTasks
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            End If
            ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try
    End Function


    'Purpose    : Retrive records from dataset and show on screen
    Public Function FnRetriveFromDs() As Object
        ' Reverse of FnAssignToDataset. The status bar is filled from the env collection and the
        ' controls from row 0 of each table. FnGetOMTaskGroup then re-registers any control-state
        ' instructions the last reply left in TBLOMTASK.
        Try
            'Common
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim dr As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If


            dr = dsFlds.Tables("TBLCONTROL").Rows(0)
            HDNOprBrID.Value = FnChkDBNull(dr("OprBrID"), "String")
            FnSetBlnValue(CHKChkAllBr, FnChkDBNull(dr("ChkAllBr"), "String"))
            DTXTBrID.Text = FnChkDBNull(dr("DBrID"), "String")
            TXTBrID.Text = FnChkDBNull(dr("BrID"), "String")
            TXTFromDt.Text = FnChkDBNull(dr("FromDt"), "String")
            TTDToDt.Text = FnChkDBNull(dr("ToDt"), "String")

            dr = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            End If
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)

            HDN_HDU_PK_ID.Value = FnChkDBNull(dr("HDU_PK_ID"), "String")
            HDN_URL.Value = FnChkDBNull(dr("URL"), "String")
            HdnDynTlBrChange.Value = FnChkDBNull(dr("DynTlBrChange"), "String")
            HDNDisableAll.Value = FnChkDBNull(dr("DisableAll"), "String")
            dr = Nothing

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            End If
            FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try
    End Function
    'Purpose    :   Clear the screen
    Public Function FnClearCtls() As Object

        Try
            HDNOprBrID.Value = ""
            FnSetBlnValue(CHKChkAllBr, CStr(False))
            DTXTBrID.Text = ""
            TXTBrID.Text = ""
            TXTFromDt.Text = ""
            TTDToDt.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Sends focus to the branch id box only while it is enabled.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try

            If TXTBrID.Enabled = True Then
                SetFocus("TXTBrID")
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When SetXml is True, copies a single cell from row 0 of the named table into Hdnxml. When it
    ''' is False, nothing happens.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                Hdnxml.Value = CType(dsFlds.Tables(TableName).Rows(0).Item(CtlName), String)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes empty strings rather than DBNull. That still clears the checkbox, because
    ''' FnSetBlnValue checks it only for "Y".
    ''' </summary>
    Public Function FnClearDataset() As Object

        Try
            Dim dr As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(dr)
            End If

            dr = dsFlds.Tables("TBLCONTROL").Rows(0)
            dr("OprBrID") = ""
            dr("ChkAllBr") = ""
            dr("DBrID") = ""
            dr("BrID") = ""
            dr("FromDt") = ""
            dr("ToDt") = ""

            dr = Nothing

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dr)
            End If
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            dr("HDU_PK_ID") = ""
            dr("URL") = ""
            dr("DynTlBrChange") = ""
            dr("DisableAll") = ""
            dr = Nothing

            'OMTask
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dr = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dr)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shared request pattern: copy the screen into dsFlds and stamp evDateTime as date, two
    ''' spaces, then time. The env and data are sent as XML, and the reply is read back into the
    ''' same collection, dataset and message. Element 0 of the result is "-1" on success.
    ''' </summary>
    Public Function FnExecuteValues() As Object
        Try

            Dim strRetMessage() As String 'Collection to Hold Return Message
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strRetMessage = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetMessage(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return strRetMessage(0)
        Catch
            Throw
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Sends the same FnSetToDB request as FnExecuteValues. The business layer tells them apart
    ''' only by evOprtnTag, which FnToolbarActions sets to "P" or "E" first.
    ''' </summary>
    Public Function FnPrintValues() As Object
        Try

            Dim strRetMessage() As String 'Collection to Hold Return Message

            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strRetMessage = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetMessage(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return strRetMessage(0)
        Catch
            Throw
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Like FnExecuteValues, but passes the control and event names so the business layer can react
    ''' to that UI event.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim strRetMessage() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strRetMessage = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetMessage(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return strRetMessage(0)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Page-start variant of the same request pattern, run once on first load through FnInitPage.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Dim strRetMessage() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString)
            strRetMessage = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(strRetMessage(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            Return strRetMessage(0)
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' With a function name it builds one client call per pipe token; for example, "T1|T2" with
    ''' "FnExecuteTasks" gives FnExecuteTasks('T1');FnExecuteTasks('T2');. With an empty name it
    ''' runs FnExeCuteServerTasks for each token instead.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim StrTokens() As String
        Dim intCtr As Integer
        Dim StrFnCall As String
        Try
            StrTokens = Split(Value, "|")
            For intCtr = 0 To StrTokens.Length - 1
                If FnName <> "" Then
                    StrFnCall = StrFnCall & FnName & "('" & StrTokens(intCtr) & "');"
                Else
                    FnExeCuteServerTasks(StrTokens(intCtr))
                End If
            Next
            FnSplitTaskGrp = StrFnCall
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the tasks named in evTaskName on both sides: a client script under "ExecuteTask" or
    ''' "DefaultExecuteTask", then the server task pass. The env collection is saved afterwards.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim strTaskScpt As String
        Try
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If ViewState("ScrTaskName") <> "" Then
                strTaskScpt = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", strTaskScpt)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strTaskScpt)
                End If
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Fixed caption XML. Its PageCtlName values must match the names passed to FnAsgnCaptn in
    ''' ProcAsgnValToCaptn, or those captions fall back to their default text.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>Branch ID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ChkAllBr</PageCtlName>    <PageCtlCaption>Check For All Branches</PageCtlCaption>  </Table>  <Table>    <PageCtlName>FromDt</PageCtlName>    <PageCtlCaption>From date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>Generate files to NPA</PageCtlCaption>  </Table>  <Table>    <PageCtlName>ToDt</PageCtlName>    <PageCtlCaption>To Date</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try

    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String) As Object

    End Function

#End Region

End Class
