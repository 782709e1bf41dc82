' Handles the toolbar and taskbar actions of the NPA marking view page, turning each posted action
' into a server call, a message page, a reload of fields from the dataset and client script. Most
' handlers share one path: call a Fn*Values routine, treat any result other than "-1" as failure
' and show the message page for the code in ToolTxt, otherwise reload controls with
' FnRetriveFromDs and prepend the action code plus "#" to HdnDynTlBrChange. The ClrKeyFlds and
' ClrNonKeyFlds ViewState flags those handlers set are read later by ProcClearAction to decide
' which controls to blank. Focus, toolbar rebuilding, task scripts and report windows reach the
' browser as startup scripts under fixed keys, so only the first script registered under a key in
' a request is kept. The remaining routines build the child menu XML and fill screen captions from
' XML and resource text.
#Region "Imports"
Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
#End Region


Partial Public Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page

#Region "Class level variables declaration"

#End Region

#Region "Functions derived from Toolbar / Taskbar actions"

    '' *************************************************************************************
    ''-- Process based on Save / Draft Actions performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcDraftAction() 
        ' Saves the screen as a draft and, on success, reloads controls, marks both key and
        ' non-key fields for clearing and shows the "F" message page. The Catch only rethrows, so
        ' any exception reaches the caller with its stack intact.
        Try
            Dim LcValues As Object


            LcValues = FnSaveValues()
            

            ' FnSaveValues signals success with "-1"; any other value counts as failure, so the
            ' message page is shown for the current toolbar code with False and the reload and
            ' flag changes below are skipped. Because LcValues is an Object, this comparison is
            ' resolved at run time.
            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            ''-- Retrive the Dataset from the DB Table
            FnRetriveFromDs()
            ' Prepends the action code and "#" to the existing toolbar-change string; for example,
            ' action code A with a prior value P gives "A#P", so earlier entries are kept behind
            ' the latest action.
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ' Both flags True make the next ProcClearAction blank key and non-key controls,
            ' returning the screen to an empty entry state after the save.
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True

            ' Resets the error text to the "-1" success marker before the success message page is
            ' shown.
            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("F", True)


        Catch

            Throw
        End Try

    End Sub

    '' *************************************************************************************
    ''-- Process based on History Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcGetHistoryAction() 
        ' Loads history values for the entered key and shows the non-key fields, leaving both
        ' clear flags False so the loaded data survives a following Clear.
        Try

            Dim LcValues As Object

            LcValues = FnGetHistoryValues()

            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            FnShowNonKeyFlds(False, True)
            FnEnableBtnCtls(True)

            ' Asks for focus on txtGetIt through the "focus" startup script; the script focuses
            ' the element only when it is not disabled.
            SetFocus("txtGetIt")

        Catch

            Throw
        End Try

    End Sub

    '' *************************************************************************************
    ''-- Process based on Get Draft Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcGetDraftAction() 
        ' Follows the history path but fetches the draft through FnGetDraftValues and passes True
        ' as the first argument of FnShowNonKeyFlds; no focus script is registered.
        Try

            Dim LcValues As Object

            LcValues = FnGetDraftValues()

            If LcValues <> "-1" Then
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

    '' *************************************************************************************
    ''-- Process based on Unauthorise Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcGetUnauthorised() 
        ' Fetches an unauthorised record and keeps it on screen with both clear flags False. Key
        ' and sub-key controls are then switched off through FnEnableKeyCtls and
        ' FnEnableSubKeyCtls with False, while button controls stay enabled.
        Try

            Dim LcValues As Object

            LcValues = FnGetUnauthorised()

            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            FnShowNonKeyFlds(False, False)

            ' Runs after FnShowNonKeyFlds so the key controls end up disabled regardless of what
            ' that call set.
            FnEnableKeyCtls(False)
            FnEnableSubKeyCtls(False)

            FnEnableBtnCtls(True)

            SetFocus("txtGetIt")

        Catch

            Throw
        End Try

    End Sub

    '' *************************************************************************************
    ''-- Process based on Approval Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcApprovalAction() 
        ' Approval, Reject and Confirm all go through FnSaveValues and set both clear flags True;
        ' they differ only in the message code passed on success: "AP", "R" and "CN".
        Try

            Dim LcValues As Object

            LcValues = FnSaveValues()


            If LcValues <> "-1" Then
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


    '' *************************************************************************************
    ''-- Process based on Reject Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcRejectAction() 
        ' Reject follows the approval path; only the success code "R" differs.
        Try

            Dim LcValues As Object

            LcValues = FnSaveValues()


            If LcValues <> "-1" Then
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

    '' *************************************************************************************
    ''-- Process based on Confirm Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcConfirmAction() 
        ' Confirm follows the approval path with success code "CN".
        Try

            Dim LcValues As Object

            LcValues = FnSaveValues()

            If LcValues <> "-1" Then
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

    '' *************************************************************************************
    ''-- Process based on Execute Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcExecuteAction() 
        ' Execute calls FnExecuteValues and, unlike the save-based actions, does not reload from
        ' the dataset, update HdnDynTlBrChange or change the clear flags; on success it shows the
        ' "E" message page.
        Try

            Dim LcValues As Object

            LcValues = FnExecuteValues()


            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            HdnErrMsgTxt.Value = "-1"
            FnShowMsgPage("E", True)

        Catch

            Throw
        End Try

    End Sub

    '' *************************************************************************************
    ''-- Process based on Print Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcPrintAction() 
        Try

            Dim LcValues As Object

            LcValues = FnPrintValues()

            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            ' The report address is read from the URL column of the first TBLCONTROLDEF row in the
            ' dsFlds dataset; if that table has no rows, Rows(0) raises an exception, which the
            ' Catch rethrows.
            Dim dRow As DataRow
            ''--- Assigning Report Path for current action --- 
            dRow = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ' ProcGenerateRpt turns the address into a popup window script.
            ProcGenerateRpt(dRow("URL"))
            dRow = Nothing

            ' Focus goes back to the first control once the report script is registered.
            FnFocusToFirstCtl()
        Catch

            Throw
        End Try

    End Sub


    '' *************************************************************************************
    ''-- Process based on Delete Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcDeleteAction() 
        ' Delete reloads from the dataset and shows the "D" message page but leaves the clear
        ' flags alone, so a following Clear uses whatever values the previous action set.
        Try

            Dim LcValues As Object

            LcValues = FnDeleteValues()


            If LcValues <> "-1" Then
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

    '' *************************************************************************************
    ''-- Process based on Cancel Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcCancelAction()
        ' Cancel resets the page without a server call: it empties the status bar, hides the child
        ' menu, forgets the parent toolbar action held in Session and the task group in ViewState,
        ' and clears controls and the dataset.
        Try
            ' Parent-form controls are cleared only when this page is not a child page.
            If Not IsChildPage Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If

            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""

            ' The same four status values are blanked in the column store through
            ' FnChangeColValues, not just in the displayed text.
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)

            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)

            Xml2.Visible = False
            ' Both flags True make a Clear after Cancel blank key and non-key fields too.
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True
            ViewState("FocusToCtrl") = Nothing

            ' The Session key is the screen id from part 2 of the hidden query value followed by
            ' "PrntTlBarAXN", so each screen keeps its own parent toolbar action; setting it to
            ' Nothing drops it.
            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing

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

    '' *************************************************************************************
    ''-- Process based on Clear Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcClearAction() 
        ' Clears according to the flags left by the last action: key controls when ClrKeyFlds is
        ' True, non-key controls when ClrNonKeyFlds is True. When a flag was never set, its
        ' ViewState entry is Nothing and that branch is skipped.
        Try

            ''-- Clear Key Fields
            If ViewState("ClrKeyFlds") = True Then

                FnClearKeyCtls()

                If IsChildPage <> True Then
                    FnClearParentFrmKeyCtls()
                End If

                ''-- Focus to the first key control
                ''-- Do not change the below condition
                If IsStartupScriptRegistered("focus") = False Then
                    ' Runs only when no "focus" script is registered yet, so a focus already
                    ' requested in this request, such as by SetFocus, is not replaced.
                    FnFocusToFirstKCtl()
                End If
                
            End If

            If ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If IsChildPage <> True Then
                    FnClearParentFrmCtls()
                End If

                ''-- Focus to the first control
                ''-- Do not change the below condition
                If IsStartupScriptRegistered("focus") = False Then
                    ' Uses the same "focus" check, so this focus call is skipped whenever an
                    ' earlier focus script is already registered.
                    FnFocusToFirstCtl()
                End If

            End If

            ' The dataset is cleared whatever the flags hold.
            FnClearDataset()

        Catch

            Throw
        End Try
    End Sub

    '' *************************************************************************************
    ''-- Process based on Edit Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcEditAction() 
        ' Edit retrieves the record for change and shows the non-key fields with both clear flags
        ' False, so a later Clear keeps the loaded record.
        Try

            Dim LcValues As Object

            LcValues = FnRetValues()

            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            FnRetriveFromDs()

            ' When the record's evRecModifiedStatus is "Y", a "D|Y:" segment is inserted between
            ' the action code and the previous value; for example, action code A with prior value
            ' P gives "A#D|Y:P" instead of "A#P".
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & "D|Y" & ":" & HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            End If

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False

            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)

            ' When HDNDisableAll holds "Y", all controls and sub-controls are disabled after
            ' loading, leaving the record view-only while buttons stay enabled.
            If HDNDisableAll.Value = "Y" Then
                FnEnableCtls(False)
                FnEnableSubCtls(False)
            End If
        Catch

            Throw
        End Try
    End Sub

    '' *************************************************************************************
    ''-- Process based on Add Action performed on the Toolbar / Taskbar 
    '' *************************************************************************************
    Private Sub ProcAddAction() 
        ' Add reads values, then blanks non-key controls before reloading, so fields from an
        ' earlier record do not carry over. ClrKeyFlds False with ClrNonKeyFlds True means a later
        ' Clear keeps the key but empties the rest.
        Try

            Dim LcValues As Object

            LcValues = FnRetValues()

            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If

            If IsChildPage <> True Then
                FnClearParentFrmCtls()
            End If

            FnClearCtls()
            FnRetriveFromDs()
            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True

            FnShowNonKeyFlds(True, True)
            FnEnableBtnCtls(True)

        Catch

            Throw
        End Try

    End Sub

    '' *************************************************************************************
    ''-- Process Based On Main Page Open Action
    '' *************************************************************************************
    Private Sub ProcMainPgOpenAction() 
        ' Opens the screen named in StrOpenPageName by redirecting with the four parts of the
        ' hidden query value plus the screen type, after storing entity columns and dataset fields
        ' through AsgnEntColintoStorage and AsgnDsfldsintoSession.
        Try

            Dim StrMID As String
            Dim StrSCR As String
            Dim StrMPT As String
            Dim StrACR As String
            Dim LcValues As Object

            ' Parts 1 to 4 of the hidden query value become the MID, SCR, MPT and ACR query
            ' parameters of the redirect.
            StrMID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrSCR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            StrACR = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            LcValues = FnRetValues()

            ' On failure DoLdCMenu is set to "N" and no redirect happens; on success it is set to
            ' "Y".
            If LcValues <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If

            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            ViewState("DoLdCMenu") = "Y"
            ' Child pages add CHILD=YES to the query string. Passing False to Response.Redirect
            ' lets the current request keep running instead of ending it, so no
            ' ThreadAbortException reaches the Catch.
            If IsChildPage = True Then
                Response.Redirect(StrOpenPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
            Else
                Response.Redirect(StrOpenPageName & "?ACR=" & StrACR & "&MID=" & StrMID & "&SCR=" & StrSCR & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
            End If

        Catch

            Throw
        End Try
    End Sub

    '' *************************************************************************************
    ''-- Process Based On View  Page Open Action
    '' *************************************************************************************
    Private Sub ProcViewPgOpenAction() 
        Try
            ' Forces the toolbar code to "V" before the toolbar is rebuilt and the code is
            ' prepended to HdnDynTlBrChange. The record is then loaded with editing controls and
            ' sub-controls disabled and only buttons enabled.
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
#End Region

#Region "Functions derived from Toolbar / Taskbar common actions"

    '' *************************************************************************************
    ''-- Change to Predefined Toolbar Action
    '' *************************************************************************************
    Private Sub FnChangeToPreTBAction() 
        ' Picks the screen type flag and sends a script that rebuilds the client toolbar with it.
        ' A value already held in ViewState("ScrType") wins; otherwise "Y" is used when
        ' blnHasChildPage is True and "N" when it is not.
        Try

            Dim strScript As String
            Dim lstrScrtyp As String

            ''-- Screen Type Flag is set based on Sub Screen Accessed by this Screen

            ''-- Check whether the hidden variable "ScrType" has been set, if not do the following
            If ViewState("ScrType") <> Nothing Then
                lstrScrtyp = ViewState("ScrType")
            Else
                If blnHasChildPage = True Then
                    lstrScrtyp = "Y"
                Else
                    lstrScrtyp = "N"
                End If
            End If

            ' The same trimmed flag goes into HdnScrType and into the objTB.Build and
            ' objTB.fnChangeTBBtn calls, so the hidden field and the client toolbar carry the same
            ' value.
            HdnScrType.Value = Trim(lstrScrtyp)

            ''-- Setting the Screen Type
            ''-- For Tranasction Screen Type 'T' to be passed
            ''-- For Subscreen Screen Type 'S' to be passed
            ''-- For Popup Appl. Screen Type 'P' to be passed
            ''-- For Listing Screen Type 'L' to be passed
            strScript = "<SCRIPT language='javascript'>" & _
                        "objTB.Build('" & Trim(lstrScrtyp) & "');" & _
                        "objTB.fnChangeTBBtn('" & Trim(lstrScrtyp) & "');" & _
                        "<" & "/SCRIPT>"

            ' Registered under the key ChangeToPreTBAction, so a second call in the same request
            ' adds no second script.
            RegisterStartupScript("ChangeToPreTBAction", strScript)
        Catch

            Throw
        End Try
    End Sub

    '' *************************************************************************************
    ''-- SetFocus - Generic Function generate the Javascript for Focus
    '' *************************************************************************************
    Private Sub SetFocus(ByVal ctrl As String)
        ' Emits a script that focuses the element with the given id only when that element is not
        ' disabled. It uses the key "focus", which ProcClearAction checks with
        ' IsStartupScriptRegistered so it does not override a focus already chosen.
        Try

            Dim strFocusScript As String

            strFocusScript = "<SCRIPT language='javascript'>" & _
                "if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};" & _
                "<" & "/SCRIPT>"

            RegisterStartupScript("focus", strFocusScript)

        Catch

            Throw
        End Try
    End Sub

    '' *************************************************************************************
    ''-- Evaluates OMTask in Page Load & register's javascript block
    '' *************************************************************************************
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)

        ' Wraps the given task-group script text in a script block. Calls with IsFromPB False use
        ' the key "OMTask" and calls with True use "DefaultOMTask", so one of each can be
        ' registered per request while repeats under the same key are dropped.
        Try
            Dim strscript As String

            strscript = "<SCRIPT language='javascript'>" & strTaskGroup & "<" & "/SCRIPT>"

            ''--- Logic for registration of the Script 
            ''---	- In Form load if 'DefaultOMTask' is called each time will be registered irrespective of the page condition
            ''--- 	- If not registered in Form load based on the conditions with 'OMTask'
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strscript)
            Else
                RegisterStartupScript("DefaultOMTask", strscript)
            End If

        Catch

            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Blanks CTLID, ENABLE, VISIBLE, READONLY, ROWHIDE, CLEARCTL and FOCUSTOCTRL in every
    ''' TBLOMTASK row of the passed dataset, changing it in place; the rows themselves stay, so the
    ''' row count is unchanged.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet) 
        Try
            ''--- Resetting the values to Default --- 
            Dim i As Integer
            Dim intLoopLen As Integer

            ' With no rows, intLoopLen is -1 and the loop body never runs.
            intLoopLen = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For i = 0 To intLoopLen
                With dsFlds.Tables("TBLOMTASK").Rows(i)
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

    '' ******************************************************************************
    ''Procedure Name      : ProcAsgnCaptn
    ''Input Parameters    : ByRef xmlDoc As XmlDocument, DView As DataView
    ''Output Parameters   : None
    ''Purpose             : Assigns Captions of the Screen from Xml to data available in PageControls Dataview
    '' ******************************************************************************
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim i As Integer
        Dim j As Integer
        Dim CtlsOfTypes As XmlNodeList
        Dim nodeFound As XmlNode
        Dim PageID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Dim StrFindCmd As String
        Try
            ' With an empty view j is -1 and nothing is changed. All changes go into the passed
            ' XmlDocument itself.
            j = DView.Count - 1
            For i = 0 To j
                ' Mid starting at PageID.Length + 2 drops the page id and the one character after
                ' it; for example, with PageID "ABC" and Name "ABC_Remarks" it starts at position
                ' 5 and yields "Remarks", so the query becomes
                ' DETAIL/Table[PageCtlName='Remarks']/PageCtlName.
                StrFindCmd = "DETAIL/Table[PageCtlName='" & Mid(DView(i)("Name"), PageID.Length + 2) & "']/PageCtlName"
                nodeFound = xmlDoc.SelectSingleNode(StrFindCmd)
                ' Rows with no matching Table node are skipped; when one is found, the first
                ' PageCtlCaption under that Table gets the row's Value, and a Table without
                ' PageCtlCaption is left as it is.
                If Not IsNothing(nodeFound) Then
                    CtlsOfTypes = nodeFound.ParentNode.SelectNodes("PageCtlCaption")
                    If CtlsOfTypes.Count > 0 Then
                        CtlsOfTypes.Item(0).InnerText = DView(i)("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Others (Menu Options and Report Generation)"

    '' *************************************************************************************
    ''-- Generate Child Menu
    '' *************************************************************************************
    Private Sub ProcChildMenu(ByVal StrToolTxt As String)
        ' Builds the child menu for the given toolbar code from the dataset returned by
        ' ObjOmMgr.FnGetChildMnuDetl, turns it into nested XML and shows it in the Xml2 control.
        ' The menu is hidden when the result is an "Exit" marker or has no item rows.
        Try

            Dim xds As DataSet
            Dim xtr As Integer
            Dim xtr1 As Integer
            Dim strmenuid As String
            Dim xmlstr As String
            Dim xdr As DataRelation
            Dim xmldoc As New XmlDocument

            ' The menu id comes from the MID query parameter, falling back to part 1 of the hidden
            ' query value when the parameter is missing or empty.
            If Request.QueryString("MID") <> "" Then
                strmenuid = Request.QueryString("MID")
            Else
                strmenuid = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)

            End If
            ' The first argument joins the user id, the screen id from hidden part 2, today's date
            ' in Global_asax.DateFormat, two spaces and the current time of day.
            xds = ObjOmMgr.FnGetChildMnuDetl(Session("evUsrId") + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString, StrToolTxt, Session("evUsrId"), strmenuid, Session("evJobRole"))

            xds.DataSetName = "menubars"

            If xds.Tables.Count > 0 Then
                xds.Tables(0).TableName = "menus"

                ' A first table whose first column is named "Exit" means no menu: Xml2 is hidden
                ' and nothing is loaded.
                If xds.Tables(0).Columns(0).ColumnName = "Exit" Then
                    Xml2.Visible = False
                    Exit Sub
                End If
            End If

            If xds.Tables.Count > 1 Then
                If xds.Tables(1).Rows.Count = 0 Then
                    Xml2.Visible = False
                    Exit Sub
                End If
                xds.Tables(1).TableName = "items"
                ' Links menus to items on their first columns and nests the relation, so GetXml
                ' writes item rows inside their menu element. Because constraints are requested,
                ' duplicate values in the parent column raise an exception.
                xdr = New DataRelation("items", xds.Tables(0).Columns(0), xds.Tables(1).Columns(0), True)
                xds.Relations.Add(xdr)
                xdr.Nested = True
            End If

            ' Every table from index 1 is renamed itemsN, which also replaces the name "items"
            ' given to table 1 above, and each level is nested under the one before it by joining
            ' its second column to the next table's first column. For three tables this gives
            ' menus, items1 and items2, with items1 rows inside menus and items2 rows inside
            ' items1.
            For xtr1 = 1 To xds.Tables.Count - 1
                xds.Tables(xtr1).TableName = "items" & xtr1
                If xtr1 + 1 <= xds.Tables.Count - 1 Then
                    xdr = New DataRelation("items" & xtr1, xds.Tables(xtr1).Columns(1), xds.Tables(xtr1 + 1).Columns(0), True)
                    xds.Relations.Add(xdr)
                    xdr.Nested = True
                End If
            Next
            ' GetXml writes each level under its own table name, so the loop below renames every
            ' <itemsN> and </itemsN> tag to items, giving one element name at all depths; the
            ' closing > in each pattern stops items1 from matching inside items10.
            xmlstr = xds.GetXml
            If xds.Tables.Count > 1 Then
                For xtr = 1 To xds.Tables.Count - 1
                    xmlstr = Replace(xmlstr, "<items" & xtr & ">", "<items>")
                    xmlstr = Replace(xmlstr, "</items" & xtr & ">", "</items>")
                Next
            End If
            ' When the call returned no tables, no XML is loaded and Xml2 keeps its current
            ' visibility.
            If xds.Tables.Count > 0 Then
                xmldoc.LoadXml(xmlstr)
                Xml2.Document = xmldoc
                Xml2.Visible = True
            End If
        Catch

            Throw
        End Try
    End Sub

    ' ***********************************************************************************************
    '*** Function   : ProcGenerateRpt 
    '*** Arguments  : Report Path
    '*** Purpose    : Trigger Generate Report 
    '                 Allign the path with the current platform format of path
    ' ***********************************************************************************************
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        ' Opens the report address in a popup window named OpenReport through a startup script.
        ' Backslashes are doubled because the path sits inside a JavaScript string literal, where
        ' a single backslash starts an escape; for example, Reports\A.rpt becomes Reports\\A.rpt
        ' in the script and is read back as Reports\A.rpt.
        Try
            Dim strScript As String

            StrReportPath = StrReportPath.Replace("\", "\\")

            strScript = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"

            RegisterStartupScript("OpenReport", strScript)


        Catch

            Throw
        End Try
    End Sub

#End Region

#Region "Functions realted to XmlCaptions"

    '' ******************************************************************************
    ''Procedure Name      : ProcAsgnValToCaptn
    ''Input Parameters    : ByRef xmlDoc As XmlDocument
    ''Output Parameters   : None
    ''Purpose             : Assigns values to captions of the Screen from Xml
    '' ******************************************************************************
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try

            Dim strPageSource As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            ' Each label gets its text from FnAsgnCaptn, given a default English caption, the
            ' control key and the text objTdll.FNReadResource returns for the key "<page
            ' id>_<control key>" in the language held in strlang. For example, with page id P the
            ' Remarks label asks for resource key P_Remarks.
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "NPA Marking", "PGCaption", objTdll.FNReadResource(strPageSource & "_" & "PGCaption", strlang, "CAPTION"))
            LTTCRealbal.Text = FnAsgnCaptn(xmlDoc, "Real Balance", "Realbal", objTdll.FNReadResource(strPageSource & "_" & "Realbal", strlang, "CAPTION"))
            LTTCshadowbal.Text = FnAsgnCaptn(xmlDoc, "Shadow Balance", "shadowbal", objTdll.FNReadResource(strPageSource & "_" & "shadowbal", strlang, "CAPTION"))
            LMULRemarks.Text = FnAsgnCaptn(xmlDoc, "Remarks", "Remarks", objTdll.FNReadResource(strPageSource & "_" & "Remarks", strlang, "CAPTION"))
            LVLBRegularizeDt.Text = FnAsgnCaptn(xmlDoc, "Regularize Date", "RegularizeDt", objTdll.FNReadResource(strPageSource & "_" & "RegularizeDt", strlang, "CAPTION"))
            LTXTAccStatus.Text = FnAsgnCaptn(xmlDoc, "Acct. Status", "AccStatus", objTdll.FNReadResource(strPageSource & "_" & "AccStatus", strlang, "CAPTION"))
            LTTDNPADt_TEXT.Text = FnAsgnCaptn(xmlDoc, "NPA Date", "NPADt", objTdll.FNReadResource(strPageSource & "_" & "NPADt", strlang, "CAPTION"))
            LVLBNPAAmount.Text = FnAsgnCaptn(xmlDoc, "NPA Amount", "NPAAmount", objTdll.FNReadResource(strPageSource & "_" & "NPAAmount", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "BrID", "BrID", objTdll.FNReadResource(strPageSource & "_" & "BrID", strlang, "CAPTION"))
            LTXTPrdID.Text = FnAsgnCaptn(xmlDoc, "PrdID", "PrdID", objTdll.FNReadResource(strPageSource & "_" & "PrdID", strlang, "CAPTION"))
            LTXTAcctID.Text = FnAsgnCaptn(xmlDoc, "AcctID", "AcctID", objTdll.FNReadResource(strPageSource & "_" & "AcctID", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
