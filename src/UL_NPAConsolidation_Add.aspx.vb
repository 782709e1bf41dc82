' Holds the server-side state of an ASP.NET page: Protected WithEvents fields bound to markup
' controls by ID, and private helper objects, strings and flags set up as field initializers.
' Nothing runs beyond construction, where the base Page constructor is followed by the
' initializers in declaration order. ASP.NET builds a new page object for each request, so every
' helper and value here is created fresh per request and never shared between requests.
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Web
Imports TTtext.FRW
Imports TTDateWeb.TTControl
Imports System.Data.DataRow
Imports WELNONO.DAL_WELNONO
Imports WELNONO.OM_NPA

Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET assigns each Protected field below to the markup control with the same ID; a field
    ''' with no matching control stays Nothing. WithEvents lets handler methods attach to these
    ''' controls through Handles clauses.
    ''' </summary>
    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedBy As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNBusnsdt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNHdnMnuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDAsOnDate_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' This field is typed as the TTtext control class rather than a standard web control, so the
    ''' markup element with this ID must be of that type or binding the control fails.
    ''' </summary>
    Protected WithEvents TXTBrID As Global.TTtext.FRW.TTtext

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Initializers run top to bottom, so objUIFunctions must stay above the next line; if they
    ''' were swapped, the delimiter call would run on Nothing and fail.
    ''' </summary>
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' The delimiter is fetched once per page object, which means once per request.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Starts as False on every request, because a new page object is built each time.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False

    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New WELNONO.SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage

    Dim objOMan As New WELNONO.OM_NPA.OM_NPAConsolidation
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Starts as False on every request, like the other flags.
    ''' </summary>
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_NPAConsolidation_View.aspx"
    Dim StrAddPageName As String = "UL_NPAConsolidation_Add.aspx"

    ''' <summary>
    ''' MyBase.New runs the Page constructor first, and only then does VB run the field
    ''' initializers, so every helper above is built after the base page exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

End Class
