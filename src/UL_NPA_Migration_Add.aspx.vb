' Declares the server-side state of a web page for adding migration records: helper objects, a
' dataset, XML and error-message strings, and the controls the markup binds to. No event handlers
' or page logic run here, so the only executed code is the constructor plus the field initializers
' that VB runs right after MyBase.New, in declaration order. Because ASP.NET builds a new page
' instance for each request, every helper declared with New is re-created per request rather than
' shared.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports WELNONO.DAL_WELNONO
Imports System.Xml
Imports System.Web
Imports WELNONO.OM_NPA
Imports System.Math
Imports System.Data
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Web.UI.Page
Imports WELNONOFRW.FRW


Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page

    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' The delimiter is fetched once, while the page instance is being constructed, by passing the
    ''' fixed argument "GetIt"; it is not looked up again during the request.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")

    Dim dsXML As New DataSet()
    ''' <summary>
    ''' Starting value is an ERRMSG element with no content.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Defaults to False, so overriding is off unless code sets it.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    Dim dsFlds As DataSet
    ''' <summary>
    ''' Like the other helpers above and below, created eagerly with the page even when a request
    ''' never uses it.
    ''' </summary>
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage

    Dim objOMan As New OM_NPAMigration
    Dim ActionTag As String
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private blnHasChildPage As Boolean = False
    ''' <summary>
    ''' Page file names are held as plain strings; nothing here checks that the files exist.
    ''' </summary>
    Private StrOpenPageName As String = "UL_NPA_Migration_View.aspx"
    Private StrAddPageName As String = "UL_NPA_Migration_Add.aspx"

    ''' <summary>
    ''' Calls only the base constructor, but VB inserts the field initializers immediately after
    ''' MyBase.New, so all the helpers above are created at this point.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    'The body of this method is generated in the designer
    'Use the designer to add event handlers). Do not add handlers using the
    'editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Protected WithEvents fields let the page framework assign the markup controls with matching
    ''' IDs and allow handlers to be attached with Handles clauses.
    ''' </summary>
    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label

    Protected WithEvents btnGHUHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' The hidden inputs carry values between the browser and the server across postbacks.
    ''' </summary>
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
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

    Protected WithEvents HdnDynTlBrChange As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents HDN_URL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNDisableAll As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The DT text boxes share suffixes with the L and V labels below and with the date and text
    ''' controls, giving each of the three inputs a matching set of controls.
    ''' </summary>
    Protected WithEvents DTTDFromDt As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTTDToDt As System.Web.UI.WebControls.TextBox
    Protected WithEvents DTXTBrID As System.Web.UI.WebControls.TextBox

    Protected WithEvents HDNBusnsDt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNOprBrID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTTDFromDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTTDToDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTBrID As System.Web.UI.WebControls.Label


    ''' <summary>
    ''' Date-picker controls from the TTDateWeb library, one per date field.
    ''' </summary>
    Protected WithEvents TTDFromDt As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDToDt As TTDateWeb.TTControl.TTDateWeb

    ''' <summary>
    ''' Button paired with the TXTBrID text control of the same suffix.
    ''' </summary>
    Protected WithEvents TTFTXTBrID As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TXTBrID As TTtext.FRW.TTtext

    Protected WithEvents VTTDFromDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDToDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTXTBrID As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Server-side div containers, typed as HtmlGenericControl so code can change their content or
    ''' attributes.
    ''' </summary>
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl
End Class
