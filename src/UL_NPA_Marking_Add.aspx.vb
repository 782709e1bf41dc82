' Declares the server-side state of an ASP.NET entry page. This covers the markup controls it
' binds: account, branch and product ID inputs with their lookup buttons, balance and amount text
' controls, two date controls, a remarks box, toolbar buttons, status-bar cells, and hidden inputs
' that carry values between postbacks. It also covers the helper objects the page works through.
' Helpers and starting values come from field initializers, which run in declaration order as each
' page instance is built, so every request gets its own set. Beyond the fields there is only an
' empty designer hook and an empty constructor.
Imports System.Xml
Imports WELNONOFRW.FRW.TTAuditTrail
Imports WELNONO.SAM
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.OM_NPA
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDateWeb.TTControl

Partial Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' The body is empty, yet VB runs every field initializer in this class inside this
    ''' constructor, after the base Page constructor. So the helper objects and default strings
    ''' already exist before any page event fires.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Variable Declaration"
    ''' <summary>
    ''' Each Protected WithEvents field stands for the markup control with the same ID and lets
    ''' handlers attach through Handles clauses. A field renamed apart from its markup ID no longer
    ''' refers to that control.
    ''' </summary>
    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' This must stay above StrSeperator. Field initializers run top to bottom, so if it were
    ''' declared later, the next line would call FnGetDelimiter on Nothing and throw during
    ''' construction.
    ''' </summary>
    Dim objUIFunctions As New clsUIFunctions
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Dim strlang As String
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Created empty here so it can be filled without a Nothing check, unlike dsFlds below, which
    ''' stays Nothing until assigned.
    ''' </summary>
    Dim dsXML As DataSet = New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than Nothing, so it is already a well-formed XML
    ''' fragment before any message is put in it.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Stays False unless code sets it during the request; a fresh page instance always resets it.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton


    'Text Controls
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents HdnMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Declared without New, so any use before assignment raises a NullReferenceException.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As New DAL_AuditTrial
    Dim objSecurity As New ClsSecurity
    Dim ObjWELNONO As New clsWELNONO
    Protected WithEvents LBLCmpName As System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As System.Web.UI.HtmlControls.HtmlTableCell
    Dim objXmlMsg As New clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    Protected WithEvents sbModifiedBy As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbOprTag As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As System.Web.UI.WebControls.Label
    Protected WithEvents HdnStrTag As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A dynamic array with no bounds: it is Nothing until ReDim'd, so indexing it earlier throws.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim StrScrType As String
    Protected WithEvents HDN_HDU_PK_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Dim objOMan As New OM_Marking
    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' IsChildPage defaults to False and ActionTag to Nothing until set during the request.
    ''' </summary>
    Dim IsChildPage As Boolean
    Dim ActionTag As String
    Dim objErr As New ErrorHandler
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    Dim objTdll As New StrManip
    Dim objEncoder As New Encoder
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Page file names kept as plain strings. StrAddPageName equals this page's own file name, so
    ''' renaming either .aspx file means changing the matching string here.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_NPA_Marking_View.aspx"
    Dim StrAddPageName As String = "UL_NPA_Marking_Add.aspx"
    Protected WithEvents DTXTAcctID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTPrdID As System.Web.UI.WebControls.TextBox
    Protected WithEvents HDNBusnsDt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNHDNOldDt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Labels named with a leading L pair by name with the input control that follows the L, such
    ''' as LTXTAcctID with TXTAcctID.
    ''' </summary>
    Protected WithEvents LMULRemarks As System.Web.UI.WebControls.Label
    Protected WithEvents LTTCRealBal As System.Web.UI.WebControls.Label
    Protected WithEvents LTTCShadowBal As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDNPADt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDRegularizeDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTTNNPAAmount As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAccStatus As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents MULRemarks As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' These inputs use the TTtext and TTDateWeb control types rather than standard WebControls, so
    ''' their markup tags must come from those libraries for binding to succeed.
    ''' </summary>
    Protected WithEvents TTCRealBal As TTtext.FRW.TTtext
    Protected WithEvents TTCShadowBal As TTtext.FRW.TTtext
    Protected WithEvents TTDNPADt As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDRegularizeDt As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTFTXTAcctID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTFTXTPrdID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TTNNPAAmount As TTtext.FRW.TTtext
    Protected WithEvents TXTAccStatus As TTtext.FRW.TTtext
    Protected WithEvents TXTAcctID As TTtext.FRW.TTtext
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext
    Protected WithEvents TXTPrdID As TTtext.FRW.TTtext
    ''' <summary>
    ''' Labels with a leading V exist only for the IDs, the NPA amount, the two dates and
    ''' HDNBusnsDt, not for every input.
    ''' </summary>
    Protected WithEvents VHDNBusnsDt As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDNPADt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDRegularizeDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTNNPAAmount As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTAcctID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTPrdID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Unlike StrErrMsg, this one has no initializer and is Nothing until something assigns it.
    ''' </summary>
    Dim StrRtnErrMsg As String
#End Region

End Class
