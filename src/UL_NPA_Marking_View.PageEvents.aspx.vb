#Region "  Change Log "
'  System         : Thememes 
'  Module         :Time Based Account Marking as NPA
'  File Name      : UI_NPA_Marking.aspx.vb
'  Creation Date  :26-APR-2012
'  Description    :UL_NPA_Marking_View Class
#End Region
#Region "Namespace List"
Imports System.Data
Imports System.Reflection
Imports System
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Web.UI
Imports WELNONO.Global_asax
#End Region
Partial Public Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page

#Region "Controls"
    '''<summary>
    '''HDN_URL control.
    '''</summary>
    Protected WithEvents HDN_URL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNDisableAll control.
    '''</summary>
    Protected WithEvents HDNDisableAll As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DTXTAcctID control.
    '''</summary>
    Protected WithEvents DTXTAcctID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DTXTBrID control.
    '''</summary>
    Protected WithEvents DTXTBrID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DTXTPrdID control.
    '''</summary>
    Protected WithEvents DTXTPrdID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HDNBusnsDt control.
    '''</summary>
    Protected WithEvents HDNBusnsDt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNHDNOldDt control.
    '''</summary>
    Protected WithEvents HDNHDNOldDt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNOprBrID control.
    '''</summary>
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LMULRemarks control.
    '''</summary>
    Protected WithEvents LMULRemarks As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTTCRealbal control.
    '''</summary>
    Protected WithEvents LTTCRealbal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTTCshadowbal control.
    '''</summary>
    Protected WithEvents LTTCshadowbal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTTDNPADt_TEXT control.
    '''</summary>
    Protected WithEvents LTTDNPADt_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTXTAccStatus control.
    '''</summary>
    Protected WithEvents LTXTAccStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTXTAcctID control.
    '''</summary>
    Protected WithEvents LTXTAcctID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTXTBrID control.
    '''</summary>
    Protected WithEvents LTXTBrID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTXTPrdID control.
    '''</summary>
    Protected WithEvents LTXTPrdID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LVLBNPAAmount control.
    '''</summary>
    Protected WithEvents LVLBNPAAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LVLBRegularizeDt control.
    '''</summary>
    Protected WithEvents LVLBRegularizeDt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''MULRemarks control.
    '''</summary>
    Protected WithEvents MULRemarks As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TTCRealbal control.
    '''</summary>
    Protected WithEvents TTCRealbal As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTCshadowbal control.
    '''</summary>
    Protected WithEvents TTCshadowbal As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTDNPADt control.
    '''</summary>
    Protected WithEvents TTDNPADt As Global.TTDateWeb.TTControl.TTDateWeb

    '''<summary>
    '''TTFTXTAcctID control.
    '''</summary>
    Protected WithEvents TTFTXTAcctID As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TTFTXTBrID control.
    '''</summary>
    Protected WithEvents TTFTXTBrID As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TTFTXTPrdID control.
    '''</summary>
    Protected WithEvents TTFTXTPrdID As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TXTAccStatus control.
    '''</summary>
    Protected WithEvents TXTAccStatus As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TXTAcctID control.
    '''</summary>
    Protected WithEvents TXTAcctID As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TXTBrID control.
    '''</summary>
    Protected WithEvents TXTBrID As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TXTPrdID control.
    '''</summary>
    Protected WithEvents TXTPrdID As Global.TTtext.FRW.TTtext

    '''<summary>
    '''VLBNPAAmount control.
    '''</summary>
    Protected WithEvents VLBNPAAmount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''VLBRegularizeDt control.
    '''</summary>
    Protected WithEvents VLBRegularizeDt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''VTTDNPADt_TEXT control.
    '''</summary>
    Protected WithEvents VTTDNPADt_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''VTXTAcctID control.
    '''</summary>
    Protected WithEvents VTXTAcctID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''VTXTBrID control.
    '''</summary>
    Protected WithEvents VTXTBrID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''VTXTPrdID control.
    '''</summary>
    Protected WithEvents VTXTPrdID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTXTPGCaption control.
    '''</summary>
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnHidden control.
    '''</summary>
    Protected WithEvents btnHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''divDet control.
    '''</summary>
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divKeyF control.
    '''</summary>
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl
#End Region

#Region "Page Methods"
    ''' *************************************************************
    '''     Procedure      : Page_Init
    ''' *************************************************************
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' The error page is served on a separate request, so the message travels in Session.
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ****************************************************************
    '''     Procedure  :   Page_Load
    '''     Description    :   Event triggered on Page Load
    ''' ****************************************************************
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strJvsc As String
        Dim strCalendar As String
        Dim LoginScript As String
        Dim strArrAccRule() As String

        ' Order matters: session timer, login check, menu access check, screen type, entity
        ' storage, then first-load setup or postback restore. Entity values and the dataset are
        ' saved back at the end only if no step before them exits.
        Try
            ' The client timer fires when the server session would expire. Timeout is in minutes,
            ' so 20 minutes gives 20 * 60 * 1000 = 1,200,000 ms before FnSessionEnded runs.
            strJvsc = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & (Session.Timeout * 60 * 1000) & ")</script>"
            Page.RegisterStartupScript("SessionExp", strJvsc)

            ' A missing session value compares equal to "" in VB, so an expired session also goes
            ' to login. Exit Sub here skips the access check, the audit entry and the storage
            ' writes.
            If Session("evUsrId") = "" Then
                LoginScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                Page.RegisterStartupScript("Login", LoginScript)
                Exit Sub
            End If
            If IsPostBack = False Then
                FnVerifyChildPage()
                FnInitScrSessions()
            Else
                ' Postbacks take IsChildPage from ViewState. A missing entry converts to False, so
                ' the page is then treated as a top-level screen.
                IsChildPage = CBool(Me.ViewState("IsChildPage"))
            End If
            ' The session ID serves as the unique ID for both the menu access check and the audit
            ' entry.
            Session("UNQID") = Session.SessionID
            strArrAccRule = objSecurity.FuncisMnuValid(CStr(Session("UNQID")), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            ' Any result other than "-1" denies access. The first denial shows the message in
            ' element 1 and sets the flag. A later request with the flag set goes up to the parent
            ' instead.
            If Not (strArrAccRule(0) = "-1") Then
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                End If
                Me.ViewState("IsFromPostBack") = "True"
                StrRtnErrMsg = strArrAccRule(1)
                FnShowMsgPage("PB", False)
                Exit Sub
            End If
            ' The screen type is read once and then cleared in Session, so it does not carry into
            ' the next screen. ViewState and HdnScrType keep it for this page's postbacks.
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If
            ' Entity values must be loaded before any FnRtnColValue call below, including the
            ' "evOprtnTag" checks.
            GetEntColFrmStorage()
            ProcRefreshSessions()
            If IsPostBack = False Then
                '  When the screen is clicked from Tool Bar( Not to be clicked when called in CHILD SCREEN 
                If IsChildPage = False Then BtnParent.Visible = False
                BtnClose.Visible = False
                ' An operation tag starting with "V" is view mode. The dataset comes from Session
                ' instead of being initialised.
                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    FnInitDataset()
                    procInitEntVar()
                Else
                    'Code for fetching dataset from Session
                    GetDsfldsFrmSession()
                End If
                ProcAsgnEntValues()
                'extract XML from screen for column caption
                StrXmlCaption = FnXMLforCaption()
                Dim xmldoc As Xml.XmlDocument
                xmldoc = New Xml.XmlDocument
                xmldoc.LoadXml(StrXmlCaption)
                ProcAsgnValToCaptn(xmldoc)
                StrXmlCaption = xmldoc.InnerXml
                ' Caption XML and schema are built only on first load. They are cached in
                ' ViewState because postbacks restore them from there, without rebuilding.
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema

                ' The audit entry is written only on the first load of the screen, not on
                ' postbacks.
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, DateFormat), "PageLoad")
                strCalendar = Format(TTDNPADt.Text, DateFormat)
                'Invoking procedures
                '----------------------
                If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then ProcViewPgOpenAction()
                ' The trigger flag is removed before it is acted on, so later loads do not repeat
                ' the action.
                If Session("BtnTriggered") IsNot Nothing Then
                    'If the Get It button is clicked for fetching data for BlockLevel Screen
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                        'when Parent Screen has been triggered from Toolbar with CoreParent Option 
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")

                        Dim strParenttlbar As String
                        strParenttlbar = CType(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"), String)
                        ' If no toolbar action was stored for the parent, Page_Load ends here.
                        ' Entity values and the dataset are then not saved back at the end.
                        If strParenttlbar = "" Then Exit Sub
                        FnChangeColValues("evOprtnTag", strParenttlbar, False)
                        GetEntColFrmStorage()
                        GetDsfldsFrmSession()
                        ' The parent's dataset is placed in the shared "Dsflds" slot for the task
                        ' and toolbar steps. It is read back into dsFlds and the slot is removed.
                        Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                        FnExecuteTask(False)
                        FnRetriveFromDs()
                        ToolTxt.Value = CType(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"), String)
                        FnToolbarActions(ToolTxt.Value, True)
                        dsFlds = CType(Session("Dsflds"), DataSet)
                        Session.Remove("Dsflds")
                        FnRetriveFromDs()
                    End If
                End If

                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    ' Child screens get the Parent button. Top-level screens get Close instead.
                    ' Both were hidden earlier in this first-load block.
                    If IsChildPage = True Then
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        'if called via toolbar, this flow gets executed
                        If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then
                            ProcCancelAction()
                        End If
                    End If
                    Dim retVal As Object
                    retVal = FnPageInitFuncs()
                    ' "-1" means the init functions succeeded. Any other value shows the message
                    ' page for the operation letter and stops the load.
                    If Not retVal = "-1" Then
                        Me.ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    End If
                    FnRetriveFromDs()
                    ' The current action is prefixed with "#". For example, action "M" and an
                    ' empty hidden value give "M#".
                    HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
                    Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                End If
            Else
                ' On postback, captions and schema come from the ViewState values stored on first
                ' load.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' Written back on every load that reaches here, so the next request reads the latest
            ' entity values and dataset.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ********************************************************************
    '''     Procedure  :   Page_PreRender
    '''     Description    :   Page PreRender Event
    ''' ********************************************************************
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim strJScript As String
        Try
            Dim strNavID As String
            ' PreRender runs after Page_Load has read this page's keyed session entries.
            strNavID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not IsPostBack Then
                ' On first load, the parent toolbar action and the "CALLED" marker for this nav
                ' ID are removed once used. This stops a later load of the same screen from seeing
                ' them.
                If Session(strNavID & "PrntTlBarAXN") IsNot Nothing Then
                    Session.Remove(strNavID & "PrntTlBarAXN")
                End If
                If Session(strNavID & "CALLED") IsNot Nothing Then
                    Session.Remove(strNavID & "CALLED")
                End If
            End If
            ' The task runs here only if no earlier step in this request registered the
            ' "ExecuteTask" script.
            If (Not IsStartupScriptRegistered("ExecuteTask")) Then
                FnExecuteTask(True)
            End If
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"), False)
            End If

            ' fnOnProcessEnd is registered on every render that gets this far, so the client side
            ' can close its processing state.
            strJScript = "<script language=JavaScript>"
            strJScript = strJScript + "fnOnProcessEnd();<"
            strJScript = strJScript + "/script>"
            Page.RegisterStartupScript("OnProcessEnd", strJScript)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ********************************************************************
    '''     Procedure  :   btnToolHidden_ServerClick
    '''     Description    :   Hidden Button Server Click
    ''' ********************************************************************
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' ToolTxt holds the action code set on the client before the hidden button posts back.
            ' It is trimmed because the code is compared as a string.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ********************************************************************
    '''     Procedure  :   btnHidden_ServerClick
    '''     Description    :   Request is made from OfficeManager and Response returned
    '''                with data table
    ''' ********************************************************************
    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidden.ServerClick
        Dim RetVal As Object

        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            RetVal = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' Here too "-1" means success. Any other value shows the message page and loads the OM
            ' task group, and the retrieve step is skipped.
            If Not RetVal = "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)

                Exit Sub
            Else
                FnRetriveFromDs()
                'Aasign to session ans evOMSplValue should be accesed eminently
                FnAssgnSessValFrmOM()
                If FnRtnColValue("evOMSplValue") <> "" Then
                    Dim strStartup As String
                    strStartup = FnRtnColValue("evOMSplValue")
                    ' The two-argument RegisterStartupScript emits the string as it is. The value
                    ' must therefore already be a complete script block.
                    Page.RegisterStartupScript("btnHidden", strStartup)
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ********************************************************************
    '''     Procedure  :   btnGHUHidden_ServerClick
    '''     Description    :   Hidden Button Server Click
    ''' ********************************************************************
    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            'If fnPANOtificaiton is unable to pick LXRD with correct parameters, we need to 
            'Stop the processing and move to main menu. Because next lxrds are never going to succeed
            'coz of currupt parameters
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ********************************************************************
    '''     Procedure  :   BtnParent_ServerClick
    '''     Description    :   Event triggered when Parent Button is Clicked
    ''' ********************************************************************
    Private Sub BtnParent_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' The flag is set only after ProcBtnUp returns. If ProcBtnUp throws, Page_Load never
            ' sees "BtnParent".
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent" 'Flag for Close process
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' *************************************************************
    ''' Procedure      : BtnClose_ServerClick
    '''     Description    :   Event triggered when close Button is Clicked
    ''' *************************************************************
    Private Sub BtnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' ******************************************************************
    '''     Procedure   :   btnGetIt_ServerClick
    '''     Description :   Event triggered when btnGetIt is Clicked
    '''
    ''' ******************************************************************
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region
End Class
