' Server-side handlers for the toolbar actions of the UL_NPA_Marking_Add page, plus helpers for
' captions, the child menu and client scripts. Most actions follow one pattern: call a data
' method, treat a result of "-1" as success and otherwise show a message keyed by ToolTxt and
' stop; on success, reload controls through FnRetriveFromDs and prepend ToolTxt and "#" to
' HdnDynTlBrChange. Actions also set the ViewState flags ClrKeyFlds and ClrNonKeyFlds, which
' ProcClearAction reads on a later call to decide which controls to wipe. Client-side work such as
' focus, toolbar rebuilding, task scripts and opening a report is done through startup scripts
' registered under fixed keys. An ASP.NET page adds only one script per key, so the first
' registration in a request wins.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml

Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

#Region "Other Procedures"

    ''' <summary>
    ''' Fills the page header from entries 1, 2 and 3 of HdnPageQryStrVal and from the bank, branch,
    ''' company, product, user and job-role session values.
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
    ''' Saves a draft. On success it sets both clear flags so the next ProcClearAction wipes key and
    ''' non-key controls, marks HdnErrMsgTxt as "-1", and shows message code "F".
    ''' </summary>
    Private Sub ProcDraftAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnSaveValues()

            ' TmpStr is an Object, so this is a late-bound comparison; any result other than "-1"
            ' is treated as a failure and reported through the current toolbar text.
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            ' The history keeps growing from the left. For example, ToolTxt "A" with an existing
            ' value "E#X" gives "A#E#X".
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("F", True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads history. Both clear flags are set False so the loaded values survive a later clear,
    ''' non-key fields are shown, and focus goes to txtGetIt.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnGetHistoryValues()
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, True)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads a saved draft and leaves it editable: both clear flags are False and FnShowNonKeyFlds
    ''' is called with (True, True), where history uses (False, True).
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnGetDraftValues()

            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads unauthorised records for review. The key and sub-key controls are disabled, so only
    ''' the buttons stay usable on the loaded record.
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Try
            Dim TmpStr As Object
            TmpStr = FnGetUnauthorised()
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(False, False)
            FnEnableKeyCtls(False)
            FnEnableSubKeyCtls(False)
            FnEnableBtnCtls(True)
            SetFocus("txtGetIt")

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Approval, reject and confirm share the save path of ProcDraftAction and differ only in the
    ''' message code passed on success: "AP", "R" or "CN".
    ''' </summary>
    Private Sub ProcApprovalAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnSaveValues()

            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("AP", True)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcRejectAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnSaveValues()

            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("R", True)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcConfirmAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnSaveValues()
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("CN", True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other save-type actions, execute does not reload from the dataset, touch
    ''' HdnDynTlBrChange or change the clear flags. It only reports success with code "E".
    ''' </summary>
    Private Sub ProcExecuteAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnExecuteValues()  'Change to Execute
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("E", True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Prints through FnPrintValues, then opens the URL in the first row of TBLCONTROLDEF in a
    ''' popup. That table must have at least one row, or Rows(0) throws.
    ''' </summary>
    Private Sub ProcPrintAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnPrintValues()
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            Dim DR As DataRow
            Dim StrRptPath As String
            DR = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            StrRptPath = DR("URL")
            ProcGenerateRpt(StrRptPath)
            DR = Nothing
            FnFocusToFirstCtl()

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, reloads and shows code "D". The clear flags are left as the previous action set
    ''' them.
    ''' </summary>
    Private Sub ProcDeleteAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnDeleteValues()

            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("D", True)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Resets the whole screen: parent-frame controls when this is not a child page, the status-bar
    ''' texts and their matching column values, the child menu, the ViewState markers, and the
    ''' toolbar action stored in session for this screen.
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
            ' The session key is screen-specific: entry 2 of HdnPageQryStrVal followed by
            ' "PrntTlBarAXN".
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing

            ViewState("OMTaskGroup") = Nothing
            FnChangeColValues("evTaskName", "", False)

            ' Controls, dataset and key controls are cleared before the non-key fields are
            ' re-shown, so they reappear empty.
            FnClearCtls()
            FnClearDataset()
            FnClearKeyCtls()
            FnShowNonKeyFlds(False, True)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the flags left by the previous action. For example, after ProcAddAction only the
    ''' non-key controls are wiped, so the entered key stays.
    ''' </summary>
    Private Sub ProcClearAction()
        Try
            If ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If IsChildPage = False Then FnClearParentFrmKeyCtls()
                ' Focus moves to the first control only if nothing else registered the "focus"
                ' script in this request, so an earlier SetFocus call is kept.
                If IsStartupScriptRegistered("focus") = False Then FnFocusToFirstKCtl()
            End If
            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If IsChildPage = False Then FnClearParentFrmCtls()
                If IsStartupScriptRegistered("focus") = False Then FnFocusToFirstCtl()
            End If
            ' The dataset is cleared whatever the flags say.
            FnClearDataset()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads a record for editing. When HDNDisableAll is "Y", the fields are shown but all controls
    ''' and sub-controls are disabled, leaving only the buttons active.
    ''' </summary>
    Private Sub ProcEditAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnRetValues()
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            ' A record whose evRecModifiedStatus is "Y" gets "D|Y:" after the "#". For example,
            ' ToolTxt "E" and an old value "X" give "E#D|Y:X" instead of "E#X".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                'If Deleted record, show authorise|Delete
                HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y:" & HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            End If

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)

            If HDNDisableAll.Value = "Y" Then
                FnEnableCtls(False)
                FnEnableSubCtls(False)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Starts an add. Non-key controls, and parent-frame controls when this is not a child page,
    ''' are cleared before FnRetriveFromDs runs, so only what the dataset supplies is filled in.
    ''' </summary>
    Private Sub ProcAddAction()
        Try
            Dim TmpStr As Object
            TmpStr = FnRetValues()
            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            If IsChildPage = False Then FnClearParentFrmCtls()
            FnClearCtls()

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ' Keys are kept and non-key fields are cleared on the next clear, so another record
            ' can be entered under the same key.
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True
            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the target page named by StrOpenPageName. It stores entity columns and dataset fields
    ''' first, so the next page can read them, then redirects with entries 1 to 4 of
    ''' HdnPageQryStrVal and the screen type as query values.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Try
            Dim TmpStr As Object
            Dim StrACR As String
            Dim StrMenuId As String
            Dim StrScrId As String
            Dim StrMPT As String

            StrMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            TmpStr = FnRetValues()

            If TmpStr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ' DoLdCMenu records whether the child menu should be loaded. It is "N" when the
                ' lookup failed and "Y" before the redirect.
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If

            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"
            If IsChildPage = True Then
                ' Each value is URL-encoded so separators inside it cannot break the query string.
                ' Passing False to Redirect does not end the response at once, so the rest of the
                ' request still runs. CHILD=YES is added only for child pages.
                Response.Redirect(StrOpenPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMenuId) & "&SCR=" & HttpUtility.UrlEncode(StrScrId) & "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType) & "&CHILD=YES", False)
            Else
                Response.Redirect(StrOpenPageName & "?ACR=" & HttpUtility.UrlEncode(StrACR) & "&MID=" & HttpUtility.UrlEncode(StrMenuId) & "&SCR=" & HttpUtility.UrlEncode(StrScrId) & "&MPT=" & HttpUtility.UrlEncode(StrMPT) & "&SCRTYP=" & HttpUtility.UrlEncode(StrScrType), False)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the page read-only. ToolTxt is forced to "V" first, so the toolbar history gets a "V#"
    ''' prefix, and all controls and sub-controls are disabled while the buttons stay enabled.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()
        Try
            ToolTxt.Value = "V"

            FnChangeToPreTBAction()

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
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

    ''' <summary>
    ''' Rebuilds the client toolbar for the screen type. The type comes from ViewState("ScrType"),
    ''' or else is "Y" or "N" depending on blnHasChildPage.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()
        Try
            Dim StrScrTyp As String
            Dim StrFnCall As String

            'ScrType From ViewState sets at load of page [Server]
            If ViewState("ScrType") <> Nothing Then
                StrScrTyp = CStr(ViewState("ScrType"))
            Else
                If blnHasChildPage = True Then
                    StrScrTyp = "Y"
                Else
                    StrScrTyp = "N"
                End If
            End If
            'Assign sorcrType to Hidden input variable 
            'as it will be accessible at client side [Javascript]
            HdnScrType.Value = Trim(StrScrTyp)
            'Build toolbar as per the screen type
            StrFnCall = "<SCRIPT language='javascript'>objTB.Build('" & Trim(StrScrTyp) & "');" & "objTB.fnChangeTBBtn('" & Trim(StrScrTyp) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", StrFnCall)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Registers a script that focuses the element with the given id, but only when it is not
    ''' disabled. Registration uses the "focus" key, which ProcClearAction checks before setting its
    ''' own focus.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strFocusScript As String 'JavaScript Focusing
            strFocusScript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};" & "</SCRIPT>"
            RegisterStartupScript("focus", strFocusScript)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the given text in a script tag without changing it. The separate keys let a regular
    ''' task script and a default one both be registered in the same request, each only once.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try

            Dim StrFnCall As String

            'On Page Load handles client side event when page get loaded. 
            'ToolBar buttons are renaming on that event resides javascript.
            StrFnCall = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", StrFnCall)
            Else
                RegisterStartupScript("DefaultOMTask", StrFnCall)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Blanks the seven control-setting columns of every TBLOMTASK row and keeps the rows
    ''' themselves. The parameter shadows the page-level dsFlds, so the passed DataSet is the one
    ''' changed. An empty table runs no iterations.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try

            Dim Intctr As Integer
            Dim IntTaskctr As Integer

            IntTaskctr = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For Intctr = 0 To IntTaskctr

                'Assigning taskdetails to corresponding variable's
                Dim DR As DataRow
                DR = dsFlds.Tables("TBLOMTASK").Rows(Intctr)
                DR("CTLID") = ""
                DR("ENABLE") = ""
                DR("VISIBLE") = ""
                DR("READONLY") = ""
                DR("ROWHIDE") = ""
                DR("CLEARCTL") = ""
                DR("FOCUSTOCTRL") = ""
                DR = Nothing
            Next

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies each view row's Value into the PageCtlCaption of the DETAIL/Table node whose
    ''' PageCtlName matches the row's Name without its prefix. Rows with no matching node, or with
    ''' no caption element, are skipped.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)

        Dim IntRcvCnt As Integer
        Dim IntCtr As Integer
        Dim oNodes As XmlNodeList
        Dim oNode As XmlNode
        Dim StrCtlPrefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

        Try
            IntRcvCnt = DView.Count - 1
            For IntCtr = 0 To IntRcvCnt
                Dim StrPgCtlNm As String
                'fetching corresponding node
                StrPgCtlNm = "DETAIL/Table[PageCtlName='" & Mid(DView.Item(IntCtr)("Name"), StrCtlPrefix.Length + 2) & "']/PageCtlName"
                oNode = xmlDoc.SelectSingleNode(StrPgCtlNm)
                If Not IsNothing(oNode) Then
                    oNodes = oNode.ParentNode.SelectNodes("PageCtlCaption")
                    If oNodes.Count > 0 Then oNodes.Item(0).InnerText = DView.Item(IntCtr)("Value")

                End If
            Next

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the child-menu XML for the Xml2 control from the tables returned by
    ''' FnGetChildMnuDetl. It links them through nested relations so each table's rows appear inside
    ''' their parent rows.
    ''' </summary>
    Private Sub ProcChildMenu(ByVal StrToolTxt As String)
        Try
            Dim ds As DataSet
            Dim ctr As Integer
            Dim i As Integer
            Dim rel As DataRelation
            Dim StrMenuId As String
            Dim strVal As String
            Dim xmlDoc As New XmlDocument

            If Request.QueryString("MID") <> "" Then
                StrMenuId = Request.QueryString("MID")
            Else
                StrMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            End If

            ' The first argument joins the user id, the screen id (entry 2), today's date in
            ' Global_asax.DateFormat, two spaces and the current time of day.
            ds = ObjOmMgr.FnGetChildMnuDetl(Session("evUsrId") + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString, StrToolTxt, Session("evUsrId"), StrMenuId, Session("evJobRole"))

            ds.DataSetName = "menubars"
            If ds.Tables.Count > 0 Then
                ds.Tables(0).TableName = "menus"

                ' A first column named "Exit" hides the menu and stops. So does an empty second
                ' table.
                If ds.Tables(0).Columns(0).ColumnName = "Exit" Then
                    Xml2.Visible = False
                    Exit Sub
                End If
            End If

            If ds.Tables.Count > 1 Then
                If ds.Tables(1).Rows.Count = 0 Then
                    Xml2.Visible = False
                    Exit Sub
                End If
                ds.Tables(1).TableName = "items"
                ' With constraints enabled, adding the relation also adds unique and foreign-key
                ' constraints. It throws if parent keys repeat or if a child value has no parent.
                rel = New DataRelation("items", ds.Tables(0).Columns(0), ds.Tables(1).Columns(0), True)
                ds.Relations.Add(rel)
                rel.Nested = True

            End If

            ' This loop renames table 1 again, from "items" to "items1", so tables 1..n become
            ' items1..itemsn. Each one is chained by its second column to the first column of the
            ' next table.
            For ctr = 1 To ds.Tables.Count - 1
                ds.Tables(ctr).TableName = "items" & ctr
                If ctr + 1 <= ds.Tables.Count - 1 Then
                    rel = New DataRelation("items" & ctr, ds.Tables(ctr).Columns(1), ds.Tables(ctr + 1).Columns(0), True)
                    ds.Relations.Add(rel)
                    rel.Nested = True
                End If
            Next
            strVal = ds.GetXml()
            If ds.Tables.Count > 1 Then
                For i = 1 To ds.Tables.Count - 1
                    ' Table names must be unique, so the levels were given numbered names. Here
                    ' they are folded back to one element name. For example, with three tables
                    ' "<items2>" becomes "<items>", and the same for the closing tags.
                    strVal = Replace(strVal, "<items" & i & ">", "<items>")
                    strVal = Replace(strVal, "</items" & i & ">", "</items>")
                Next
            End If
            If ds.Tables.Count > 0 Then
                xmlDoc.LoadXml(strVal)
                Xml2.Document = xmlDoc
                Xml2.Visible = True
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Opens the report URL in a popup window through a startup script registered under
    ''' "OpenReport".
    ''' </summary>
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)

        Try
            Dim StrFnCall As String
            ' Backslashes are doubled so the path survives inside the single-quoted JavaScript
            ' string. For example, "C:\Rpt\a.rpt" is emitted as "C:\\Rpt\\a.rpt".
            StrReportPath = StrReportPath.Replace("\", "\\")

            'On Page Load Generate Report event resides in javascript.

            StrFnCall = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", StrFnCall)

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets each label through FnAsgnCaptn, passing the caption XML, a default English text, the
    ''' control key, and the resource text found under the menu id, "_" and that key in the current
    ''' language.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim StrMenuId As String
            StrMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "NPA Marking", "PGCaption", objTdll.FNReadResource(StrMenuId & "_PGCaption", strlang, "CAPTION"))
            LTTCRealBal.Text = FnAsgnCaptn(xmlDoc, "Real Balance", "RealBal", objTdll.FNReadResource(StrMenuId & "_RealBal", strlang, "CAPTION"))
            LTTCShadowBal.Text = FnAsgnCaptn(xmlDoc, "Shadow Balance", "ShadowBal", objTdll.FNReadResource(StrMenuId & "_ShadowBal", strlang, "CAPTION"))
            LMULRemarks.Text = FnAsgnCaptn(xmlDoc, "Remarks", "Remarks", objTdll.FNReadResource(StrMenuId & "_Remarks", strlang, "CAPTION"))
            LTTDRegularizeDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Regularize Date", "RegularizeDt", objTdll.FNReadResource(StrMenuId & "_RegularizeDt", strlang, "CAPTION"))
            LTXTAccStatus.Text = FnAsgnCaptn(xmlDoc, "Acct. Status", "AccStatus", objTdll.FNReadResource(StrMenuId & "_AccStatus", strlang, "CAPTION"))
            LTTDNPADt_TEXT.Text = FnAsgnCaptn(xmlDoc, "NPA Date", "NPADt", objTdll.FNReadResource(StrMenuId & "_NPADt", strlang, "CAPTION"))
            LTTNNPAAmount.Text = FnAsgnCaptn(xmlDoc, "NPA Amount", "NPAAmount", objTdll.FNReadResource(StrMenuId & "_NPAAmount", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "BrID", "BrID", objTdll.FNReadResource(StrMenuId & "_BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "PrdID", "PrdID", objTdll.FNReadResource(StrMenuId & "_PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "AcctID", "AcctID", objTdll.FNReadResource(StrMenuId & "_AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

#End Region 'User Defined Procedures for Page Level Function 

End Class
