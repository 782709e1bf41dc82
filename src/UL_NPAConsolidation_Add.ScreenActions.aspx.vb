' Handles the toolbar actions of the NPA consolidation add screen and the helper steps they share.
' Cancel, clear, edit, add, main-page-open and view-page-open each validate or reset the controls,
' then record in ViewState whether key and non-key fields should be cleared by the next clear
' action, and put the current toolbar code in front of HdnDynTlBrChange. Several helpers emit
' client script through RegisterStartupScript under fixed keys, where a second registration under
' the same key in one request is ignored. Other helpers rebuild the child menu XML, rewrite
' captions in an XML document and blank task-control rows, and every method rethrows any exception
' unchanged.
Imports WELNONO.Global_asax
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Xml

Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Resets the screen to its starting state: blanks the status labels and their matching
    ''' columns, hides the child menu, flags both field groups for clearing, drops the stored
    ''' toolbar action and hides the non-key fields. Parent frame controls are cleared only when
    ''' this page is not a child page.
    ''' </summary>
    Private Sub ProcCancelAction()
        Try
            If IsChildPage = False Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If
            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)
            Xml2.Visible = False
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing
            ' The session key is the screen segment of the hidden query value followed by
            ' "PrntTlBarAXN", so each screen keeps its own entry.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN") = Nothing
            ViewState("OMTaskGroup") = Nothing
            FnChangeColValues("evTaskName", "", False)
            FnClearCtls()
            FnClearDataset()
            FnClearKeyCtls()
            FnShowNonKeyFlds(False, True)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcClearAction()
        Try
            ' The flags left by the other actions decide what is cleared. After ProcEditAction
            ' both are False, so only the dataset is cleared. After ProcAddAction only the non-key
            ' controls are cleared.
            If ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If IsChildPage = False Then FnClearParentFrmKeyCtls()
                ' Focus is moved only if no "focus" script is registered yet in this request, so
                ' an earlier SetFocus call takes precedence.
                If IsStartupScriptRegistered("focus") = False Then FnFocusToFirstKCtl()
            End If
            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If IsChildPage = False Then FnClearParentFrmCtls()
                If IsStartupScriptRegistered("focus") = False Then FnFocusToFirstCtl()
            End If
            FnClearDataset()
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcEditAction()
        Try
            Dim validate
            validate = FnRetValues()
            ' FnRetValues returns "-1" when the input passes; any other value stops the action and
            ' passes the trimmed toolbar code to FnShowMsgPage.
            If validate <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            FnRetriveFromDs()
            ' For a record marked modified, "D|Y:" is inserted after the code and its "#". For
            ' example, code "E" with an earlier value "A#" gives "E#D|Y:A#", and an unmodified
            ' record gives "E#A#".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value + "#D|Y:" + HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            End If
            ' Both flags are False so that a later clear action keeps the loaded record on screen.
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
            ' With HDNDisableAll set to "Y", the record is shown but its controls and sub-controls
            ' are locked again after the buttons are enabled.
            If HDNDisableAll.Value = "Y" Then
                FnEnableCtls(False)
                FnEnableSubCtls(False)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAddAction()
        Try
            Dim validate
            validate = FnRetValues()
            If validate <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            If IsChildPage = False Then
                FnClearParentFrmCtls()
            End If
            FnClearCtls()
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ' Key fields are kept and only non-key fields are cleared by the next clear action, so
            ' another record can be added under the same key.
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcMainPgOpenAction()
        Try
            Dim StrACR As String
            Dim strMnuId, StrMPT, StrMnuScr As String
            ' Hidden value segments 1 to 4 hold the menu id, screen, menu path and access rights,
            ' which are passed on in the query string.
            strMnuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrMnuScr = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            Dim validate
            validate = FnRetValues()
            If validate <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ' DoLdCMenu records whether the open went ahead: "N" when validation fails and "Y"
                ' once the values have been stored.
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"
            If IsChildPage = True Then
                ' Passing False to Redirect lets the current request run to its end instead of
                ' stopping it here. Child pages get the extra CHILD=YES parameter.
                Response.Redirect(StrOpenPageName & "?ACR=" & StrACR & "&MID=" & strMnuId & "&SCR=" & StrMnuScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
            Else
                Response.Redirect(StrOpenPageName & "?ACR=" & StrACR & "&MID=" & strMnuId & "&SCR=" & StrMnuScr & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcViewPgOpenAction()
        Try
            ' Forces the toolbar code to "V" before the toolbar script is built, then loads the
            ' record with all controls disabled and focuses txtGetIt.
            ToolTxt.Value = "V"
            FnChangeToPreTBAction()
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")
        Catch
            Throw
        End Try
    End Sub

    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrScript As String
            Dim StrScreenType As String
            ' A screen type stored in ViewState wins; otherwise it is "Y" when the page has a
            ' child page and "N" when it does not.
            If ViewState("ScrType") <> Nothing Then
                StrScreenType = ViewState("ScrType")
            ElseIf blnHasChildPage Then
                StrScreenType = "Y"
            Else
                StrScreenType = "N"
            End If
            HdnScrType.Value = Trim(StrScreenType)
            StrScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScreenType) & "');objTB.fnChangeTBBtn('" & Trim(StrScreenType) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrScript)
        Catch
            Throw
        End Try
    End Sub

    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim StrScript As String
            ' The script focuses the element only when it is not disabled. It is registered under
            ' "focus", the key that ProcClearAction checks.
            StrScript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", StrScript)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim StrScript As String
            StrScript = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            ' The two keys let a regular task script and a default one both be emitted in the same
            ' request, while a second script under the same key is dropped.
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", StrScript)
            Else
                RegisterStartupScript("DefaultOMTask", StrScript)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim rowCount As Integer
            ' With no rows the count is -1 and the loop does not run. Otherwise each row is kept,
            ' but its control settings are emptied.
            rowCount = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For iCount As Integer = 0 To rowCount
                With dsFlds.Tables("TBLOMTASK").Rows(iCount)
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

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Try
            Dim iCount As Integer
            Dim xmlNode As XmlNodeList
            Dim xmlParentNode As XmlNode
            Dim strCtlName As String
            Dim strXPath As String
            Dim strCtlPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            For iCount = 0 To DView.Count - 1
                ' Mid is 1-based, so starting at prefix length plus 2 drops the menu-id prefix and
                ' one separator. For example, prefix "M1" and name "M1_BrID" give "BrID".
                strCtlName = Mid(DView.Item(iCount).Item("Name"), strCtlPrefix.Length + 2)
                strXPath = "DETAIL/Table[PageCtlName='" & strCtlName & "']/PageCtlName"
                xmlParentNode = xmlDoc.SelectSingleNode(strXPath)
                ' Names with no matching PageCtlName in the document are skipped. A match gets its
                ' PageCtlCaption replaced with the row's Value.
                If Not IsNothing(xmlParentNode) Then
                    xmlNode = xmlParentNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNode.Count > 0 Then
                        xmlNode.Item(0).InnerText = DView.Item(iCount).Item("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcChildMenu(ByVal StrToolTxt As String)
        Try
            Dim dsXmlData As DataSet
            Dim relDataRelation As DataRelation
            Dim Indx1, Indx2 As Integer
            Dim StrXmlFileRoot As String
            Dim strMnuId As String
            Dim XmlDoc1 As New XmlDocument
            ' A menu id in the query string takes precedence over segment 1 of the hidden value.
            If Request.QueryString("MID") <> "" Then
                strMnuId = Request.QueryString("MID")
            Else
                strMnuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            End If
            ' The first argument joins the user id, the screen segment, the formatted date, two
            ' spaces and the time of day.
            dsXmlData = ObjOmMgr.FnGetChildMnuDetl(Session("evUsrId") + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Format(Now.Date, DateFormat) + "  " + Now.TimeOfDay.ToString, StrToolTxt, Session("evUsrId"), strMnuId, Session("evJobRole"))
            dsXmlData.DataSetName = "menubars"
            If dsXmlData.Tables.Count > 0 Then
                dsXmlData.Tables(0).TableName = "menus"
                ' A first column named "Exit" means no menu is shown, and so does an empty second
                ' table.
                If dsXmlData.Tables(0).Columns(0).ColumnName = "Exit" Then
                    Xml2.Visible = False
                    Exit Sub
                End If
            End If
            If dsXmlData.Tables.Count > 1 Then
                If dsXmlData.Tables(1).Rows.Count = 0 Then
                    Xml2.Visible = False
                    Exit Sub
                End If
                dsXmlData.Tables(1).TableName = "items"
                ' Creating the relation with constraints makes Relations.Add throw when parent
                ' keys repeat or child rows lack a parent, and the error is rethrown.
                relDataRelation = New DataRelation("items", dsXmlData.Tables(0).Columns(0), dsXmlData.Tables(1).Columns(0), True)
                dsXmlData.Relations.Add(relDataRelation)
                relDataRelation.Nested = True
            End If
            Indx1 = dsXmlData.Tables.Count - 1
            For Indx2 = 1 To Indx1
                ' Every table after the first is renamed "items1", "items2" and so on, overriding
                ' the earlier "items" name. Column 1 of each level is linked to column 0 of the
                ' next, and nesting makes GetXml write each level inside its parent row.
                dsXmlData.Tables(Indx2).TableName = "items" & Indx2
                If Indx2 + 1 <= dsXmlData.Tables.Count - 1 Then
                    relDataRelation = New DataRelation("items" & Indx2, dsXmlData.Tables(Indx2).Columns(1), dsXmlData.Tables(Indx2 + 1).Columns(0), True)
                    dsXmlData.Relations.Add(relDataRelation)
                    relDataRelation.Nested = True
                End If
            Next
            StrXmlFileRoot = dsXmlData.GetXml
            If dsXmlData.Tables.Count > 1 Then
                Indx1 = dsXmlData.Tables.Count - 1
                For Indx2 = 1 To Indx1
                    ' The numbered tags are folded back to a single element name, so "<items2>"
                    ' and "</items2>" become "<items>" and "</items>" at every depth.
                    StrXmlFileRoot = Replace(StrXmlFileRoot, "<items" & Indx2 & ">", "<items>")
                    StrXmlFileRoot = Replace(StrXmlFileRoot, "</items" & Indx2 & ">", "</items>")
                Next
            End If
            ' With no tables at all, Xml2 keeps whatever visibility it already had.
            If dsXmlData.Tables.Count > 0 Then
                XmlDoc1.LoadXml(StrXmlFileRoot)
                Xml2.Document = XmlDoc1
                Xml2.Visible = True
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            Dim StrScript As String

            ' Backslashes are doubled so that a file path keeps them inside the JavaScript string
            ' literal.
            StrReportPath = StrReportPath.Replace("\", "\\")
            StrScript = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", StrScript)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim MenuID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            ' Each caption is built by FnAsgnCaptn from the document, a default text, a control
            ' key and the resource entry named by the menu id, "_" and that key in the current
            ' language.
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "NPA Consolidation", "PGCaption", objTdll.FNReadResource(MenuID + "_PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "BranchID", "BrID", objTdll.FNReadResource(MenuID + "_BrID", strlang, "CAPTION"))
            LTTDAsOnDate_TEXT.Text = FnAsgnCaptn(xmlDoc, "AsOnDate", "AsOnDate", objTdll.FNReadResource(MenuID + "_AsOnDate", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

End Class
