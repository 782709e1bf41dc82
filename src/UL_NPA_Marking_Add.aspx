<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UL_NPA_Marking_Add" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<%@ Register TagPrefix="ttd" Namespace="TTDateWeb.TTControl" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
  <title>NPA Marking</title>
  <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
  <script type="text/javascript" src="/Includes/npa.js"></script>
</head>
<body style="font-family: Arial, sans-serif; font-size: 13px; margin: 8px;">
<form id="Form1" runat="server">
  <table style="width: 100%; border-collapse: collapse; background: #e8eef7;">
    <tr>
      <td><asp:Label id="LBLCmpName" runat="server" /></td>
      <td id="tdBankName" runat="server"></td>
      <td id="tdBusDt" runat="server" style="text-align: right;"></td>
    </tr>
    <tr>
      <td id="tdMenuPath" runat="server"></td>
      <td id="tdPrdDesc" runat="server"></td>
      <td style="text-align: right;">
        <input type="button" id="BtnParent" runat="server" value="Parent" />
        <input type="button" id="BtnClose" runat="server" value="Close" />
        <input type="button" id="btnChildMnu" runat="server" value="Menu" />
        <input type="button" id="BtnHome" runat="server" value="Home" />
        <input type="button" id="BtnLogout" runat="server" value="Logout" />
        <input type="button" id="BtnExit" runat="server" value="Exit" />
        <input type="button" id="BtnHelp" runat="server" value="Help" />
      </td>
    </tr>
  </table>

  <h3 style="margin: 8px 0;"><asp:Label id="LTXTPGCaption" runat="server" /></h3>
  <div id="divToolbar"></div>
  <div><asp:Label id="msgvalue" runat="server" style="color: #a00;" /></div>

  <div id="divKeyF" runat="server">
    <table>
      <tr>
        <td><asp:Label id="LTXTBrID" runat="server" /></td>
        <td>
          <tt:TTtext id="TXTBrID" runat="server" onchange="FnKeyLeave()" />
          <input type="button" id="TTFTXTBrID" runat="server" value="..." />
          <asp:TextBox id="DTXTBrID" runat="server" />
          <asp:Label id="VTXTBrID" runat="server" style="color: #a00;" />
        </td>
      </tr>
      <tr>
        <td><asp:Label id="LTXTPrdID" runat="server" /></td>
        <td>
          <tt:TTtext id="TXTPrdID" runat="server" onchange="FnKeyLeave()" />
          <input type="button" id="TTFTXTPrdID" runat="server" value="..." />
          <asp:TextBox id="DTXTPrdID" runat="server" />
          <asp:Label id="VTXTPrdID" runat="server" style="color: #a00;" />
        </td>
      </tr>
      <tr>
        <td><asp:Label id="LTXTAcctID" runat="server" /></td>
        <td>
          <tt:TTtext id="TXTAcctID" runat="server" onchange="FnKeyLeave()" />
          <input type="button" id="TTFTXTAcctID" runat="server" value="..." />
          <asp:TextBox id="DTXTAcctID" runat="server" />
          <asp:Label id="VTXTAcctID" runat="server" style="color: #a00;" />
        </td>
      </tr>
    </table>
  </div>

  <div id="divDet" runat="server">
    <table>
      <tr>
        <td><asp:Label id="LTXTAccStatus" runat="server" /></td>
        <td><tt:TTtext id="TXTAccStatus" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label id="LTTCRealBal" runat="server" /></td>
        <td><tt:TTtext id="TTCRealBal" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label id="LTTCShadowBal" runat="server" /></td>
        <td><tt:TTtext id="TTCShadowBal" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label id="LTTDNPADt_TEXT" runat="server" /></td>
        <td>
          <ttd:TTDateWeb id="TTDNPADt" runat="server" />
          <asp:Label id="VTTDNPADt_TEXT" runat="server" style="color: #a00;" />
        </td>
      </tr>
      <tr>
        <td><asp:Label id="LTTNNPAAmount" runat="server" /></td>
        <td><tt:TTtext id="TTNNPAAmount" runat="server" />
          <asp:Label id="VTTNNPAAmount" runat="server" style="color: #a00;" /></td>
      </tr>
      <tr>
        <td><asp:Label id="LTTDRegularizeDt_TEXT" runat="server" /></td>
        <td>
          <ttd:TTDateWeb id="TTDRegularizeDt" runat="server" />
          <asp:Label id="VTTDRegularizeDt_TEXT" runat="server" style="color: #a00;" />
        </td>
      </tr>
      <tr>
        <td><asp:Label id="LMULRemarks" runat="server" /></td>
        <td><asp:TextBox id="MULRemarks" runat="server" TextMode="MultiLine" Rows="3" Columns="50" /></td>
      </tr>
      <tr>
        <td></td>
        <td><asp:Label id="VHDNBusnsDt" runat="server" style="color: #a00;" /></td>
      </tr>
    </table>
  </div>

  <div style="margin: 8px 0;">
    <input type="text" id="txtGetIt" runat="server" />
    <input type="button" id="btnGetIt" runat="server" value="Get It" />
  </div>

  <asp:Xml id="Xml1" runat="server" />
  <asp:Xml id="Xml2" runat="server" />

  <table style="width: 100%; border-collapse: collapse; background: #eee; font-size: 12px;">
    <tr>
      <td id="sbUsrPnl" runat="server"></td>
      <td id="sbDatePnl" runat="server"></td>
      <td id="sbOprTag" runat="server"></td>
      <td id="sbModifiedBy" runat="server"></td>
      <td id="sbModifiedDate" runat="server"></td>
      <td id="sbRecStatus" runat="server"></td>
      <td id="sbRecModifiedStatus" runat="server"></td>
      <td><asp:Label id="sbProcess" runat="server" /></td>
    </tr>
  </table>

  <div style="display: none;">
    <input type="button" id="btnToolHidden" runat="server" value="T" style="display:none" />
    <input type="button" id="btnHidden" runat="server" value="H" style="display:none" />
    <input type="button" id="btnHdnErrMsg" runat="server" value="M" style="display:none" />
    <input type="button" id="btnGHUHidden" runat="server" value="G" style="display:none" />
    <input type="hidden" id="HDNCommon" runat="server" />
    <input type="hidden" id="HdnPageQryStrVal" runat="server" />
    <input type="hidden" id="HdnScrType" runat="server" />
    <input type="hidden" id="HdnErrMsgvalue" runat="server" />
    <input type="hidden" id="ToolTxt" runat="server" />
    <input type="hidden" id="PrevToolTxt" runat="server" />
    <input type="hidden" id="HdnErrMsgTxt" runat="server" />
    <input type="hidden" id="HdnMenuID" runat="server" />
    <input type="hidden" id="HdnScreenID" runat="server" />
    <input type="hidden" id="Hdnxml" runat="server" />
    <input type="hidden" id="hdndt" runat="server" />
    <input type="hidden" id="HdnStrTag" runat="server" />
    <input type="hidden" id="HDN_HDU_PK_ID" runat="server" />
    <input type="hidden" id="HdnDynTlBrChange" runat="server" />
    <input type="hidden" id="HDN_URL" runat="server" />
    <input type="hidden" id="HDNDisableAll" runat="server" />
    <input type="hidden" id="HDNOprBrID" runat="server" />
    <input type="hidden" id="HDNBusnsDt" runat="server" />
    <input type="hidden" id="HDNHDNOldDt" runat="server" />
  </div>
</form>
</body>
</html>
