Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.OleDb

Imports WELNONOFRW

Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page

#Region "Procedures"

#Region "Terms of reference"
    '*** 
    '   The procedure performs cancel functionality at page level. Steps as follows:
    '   1. Clears parent form
    '   2. Clears key controls
    '   3. Clears non key controls
    '   4. Clears key fields of dataset
    '   5. Clears non key fields dataset
    '   6. Clear sub form dataset

#End Region

    Private Sub ProcCancelAction()
        Try
            'On Cancel the page is not reloaded, so parent form controls are cleared here
            If Not IsChildPage Then
                FnClearParentFrmCtls()
                ' Clearing the parent form key
                FnClearParentFrmKeyCtls()
            End If

            'Added for cancel button not work properly after add a record
            sbRecStatus.InnerText = ""
            sbRecModifiedStatus.InnerText = ""
            sbModifiedBy.InnerText = ""
            sbModifiedDate.InnerText = ""
            FnChangeColValues("evRecStatus", "", False)
            FnChangeColValues("evRecModifiedStatus", "", False)
            FnChangeColValues("evModifiedBy", "", False)
            FnChangeColValues("evModifiedDate", "", False)

            ' Hiding the xml object
            Xml2.Visible = False
            ViewState("ClrKeyFlds") = True
            ViewState("ClrNonKeyFlds") = True

            ViewState("FocusToCtrl") = Nothing

            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN") = Nothing
            ViewState("OMTaskGroup") = Nothing
            FnChangeColValues("evTaskName", "", False)
            FnClearCtls()
            FnClearDataset()
            ' Clearing the Child key
            FnClearKeyCtls()

            FnShowNonKeyFlds(False, True)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Terms of reference"
    '*** 
    '   The procedure performs clear functionality at page level. Steps as follows:
    '   Case A: When clear triggered from key controls
    '   1. Clears fields.
    '   2. Set focus to first key control.

    '   Case B: When clear triggered from non key controls
    '   1. Clears fields.
    '   2. Set focus to first non key control.

#End Region
    Private Sub ProcClearAction()
        Try
            'checks if page is opened in Keys ready mode
            If ViewState("ClrKeyFlds") = True Then
                'need not to clear parent form keys and controls while click on Clr button in child form
                'Clears the keys 
                FnClearKeyCtls()
                ' Clearing the parent form key
                If Not IsChildPage Then
                    FnClearParentFrmKeyCtls()
                End If
                If Not IsStartupScriptRegistered("focus") Then
                    'Focus to First Key Field
                    FnFocusToFirstKCtl()
                End If
            End If
            ' checks for non key ready mode or when a focus is set at a non key field
            If ViewState("ClrNonKeyFlds") = True Then
                'Clears Non key controls
                FnClearCtls()
                ' Clearing the parent form controls
                If Not IsChildPage Then
                    FnClearParentFrmCtls()
                End If
                ' setting focus to first non key control
                If Not IsStartupScriptRegistered("focus") Then
                    FnFocusToFirstCtl()
                End If
            End If

            'makes ds empty
            FnClearDataset()
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Terms of reference"
    '*** 
    '   The procedure performs actions when a user clicks Edit from the toolbar. Steps as follows:
    '   1. Calls the function FnRetValues(). Shows the message page if it does not return -1
    '   2. Makes the page into edit/nonkey mode
    '   3. Calls the FnShowNonKeyFlds() function for edit functionality

#End Region
    Private Sub ProcEditAction()
        Try
            If FnRetValues() <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            End If

            ' Get the security profile for the function. This is done in read mode
            FnRetriveFromDs()

            'Depending on whether record is for update mode or not, we can conclude whether it is used 
            ' for update or delete function
            If FnRtnColValue("evRecModifiedStatus") = "Y" Then
                HdnDynTlBrChange.Value = ToolTxt.Value & "#D|Y:" & HdnDynTlBrChange.Value
            Else
                HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            End If

            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, True)

            ' Enable/disable Tool bar button

            FnEnableBtnCtls(True)
            ' Disable all controls on page if DisableAll flag is set
            If HDNDisableAll.Value = "Y" Then FnEnableCtls(False) : FnEnableSubCtls(False)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Terms of reference"
    '*** 
    '   The procedure performs actions when a user clicks Add from the toolbar. Steps as follows:
    '   1. Calls the function FnRetValues(). Shows the message page if it does not return -1
    '   2. Clears the non key fields
    '   3. Make the page into Non key ready mode
    '   4. Calls the FnShowNonKeyFlds() function for add functionality

#End Region
    Private Sub ProcAddAction()
        Try
            If FnRetValues() <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            End If
            ' Reason: While clicking parent form toolbar "add", parent form controls are not cleared
            If Not IsChildPage Then
                FnClearParentFrmCtls()
            End If
            FnClearCtls()
            ' Get the security profile for the function. This is done in read mode
            FnRetriveFromDs()

            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = True
            FnShowNonKeyFlds(True, True)

            ' Enable/disable Tool bar button
            FnEnableBtnCtls(True)
        Catch ex As Exception
            Throw
        End Try


    End Sub

#Region "Terms of reference"
    '*** 
    '   The procedure handles events when a user triggers an event from the main page. Steps as follows:

#End Region
    Private Sub ProcMainPgOpenAction()
        Try
            Dim StrMenuId As String
            Dim StrScrId As String
            Dim StrMPT As String
            Dim rtrnval As Object
            StrMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            StrMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strSecurityKey As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            rtrnval = FnRetValues()
            If rtrnval <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                ViewState("DoLdCMenu") = "N"
                Exit Sub
            End If
            'Save the Entire Collection
            AsgnEntColintoStorage()
            'Save Datset to session
            AsgnDsfldsintoSession()

            ' sets the ViewState variable for whether we need to go ahead for generating child 
            ' sub system menus 
            ViewState("DoLdCMenu") = "Y"

            If IsChildPage Then 'only for child pages send CHILD
                Response.Redirect(StrOpenPageName & "?ACR=" & strSecurityKey & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType & "&CHILD=YES", False)
            Else
                Response.Redirect(StrOpenPageName & "?ACR=" & strSecurityKey & "&MID=" & StrMenuId & "&SCR=" & StrScrId & "&MPT=" & StrMPT & "&SCRTYP=" & StrScrType, False)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcViewPgOpenAction()
        Try
            ToolTxt.Value = "V"

            '*** 
            '   Change the toolbar based on the security as follows.
            '   Build the toolbar in the form of mode and button
            FnChangeToPreTBAction()
            FnRetriveFromDs()

            HdnDynTlBrChange.Value = ToolTxt.Value & "#" & HdnDynTlBrChange.Value
            ViewState("ClrKeyFlds") = False
            ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)

            ' Enable/disable Tool bar button
            FnEnableCtls(False)
            FnEnableSubCtls(False)
            FnEnableBtnCtls(True)
            'setting focus to first textbox on the page in "View" case
            SetFocus("txtGetIt")
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub FnChangeToPreTBAction()
        Try
            Dim strconstructor As String
            Dim tmpStr As String
            If ViewState("ScrType") <> Nothing Then
                tmpStr = ViewState("ScrType")
            ElseIf blnHasChildPage = True Then
                tmpStr = "Y"
            Else
                tmpStr = "N"
            End If
            HdnScrType.Value = Trim(tmpStr)
            strconstructor = "<SCRIPT language='javascript'>objTB.Build('" & Trim(tmpStr) & "');objTB.fnChangeTBBtn('" & Trim(tmpStr) & "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", strconstructor)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strFocusScript As String
            strFocusScript = "<SCRIPT language='javascript'>if (document.getElementById('" & ctrl & "').disabled == false){document.getElementById('" & ctrl & "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strFocusScript)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Dim strFinalTask As String
        Try
            strFinalTask = "<SCRIPT language='javascript'>" & strTaskGroup & "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strFinalTask)
            Else
                RegisterStartupScript("DefaultOMTask", strFinalTask)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        'This procedure is to clear the OM task rows of the dataset
        Try
            Dim intRowCnt As Integer
            Dim intCnt As Integer

            intRowCnt = dsFlds.Tables("TBLOMTASK").Rows.Count - 1

            For intCnt = 0 To intRowCnt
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
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        'This Function is to loop through the delivery channel table and assign the local caption
        Dim strPath As String
        Dim TmpNode As XmlNode
        Dim Prefix As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
        Dim NodeList As XmlNodeList
        Dim intCnt As Integer
        Try
            'Assigns the Local caption
            For intCnt = 0 To DView.Count - 1
                strPath = "DETAIL/Table[PageCtlName='" & Mid(DView(intCnt).Item("Name"), Prefix.Length + 2) & "']/PageCtlName"
                TmpNode = xmlDoc.SelectSingleNode(strPath)

                If Not IsNothing(TmpNode) Then
                    NodeList = TmpNode.ParentNode.SelectNodes("PageCtlCaption")

                    If NodeList.Count > 0 Then
                        NodeList.Item(0).InnerText = DView(intCnt).Item("Value")
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcChildMenu(ByVal StrToolTxt As String)
        Dim dss As DataSet
        Dim dtrr As DataRelation
        Dim idx As Integer
        Dim Tblname As String
        Dim MenuID As String
        Dim strResult As String
        Dim docXML As New XmlDocument

        Try
            If Request.QueryString("MID") <> "" Then
                MenuID = Request.QueryString("MID")
            Else
                MenuID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            End If

            dss = ObjOmMgr.FnGetChildMnuDetl(Session("evUsrId") + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString, StrToolTxt, Session("evUsrId"), MenuID, Session("evJobRole"))

            dss.DataSetName = "menubars"

            If dss.Tables.Count > 0 Then
                dss.Tables(0).TableName = "menus"

                If dss.Tables(0).Columns(0).ColumnName = "Exit" Then
                    Xml2.Visible = False
                    Exit Sub
                End If

            End If

            If dss.Tables.Count > 1 Then
                If dss.Tables(1).Rows.Count = 0 Then
                    Xml2.Visible = False
                    Exit Sub
                End If

                dss.Tables(1).TableName = "items"
                dtrr = New DataRelation("items", dss.Tables(0).Columns(0), dss.Tables(1).Columns(0), True)
                dss.Relations.Add(dtrr)
                dtrr.Nested = True
            End If

            For idx = 1 To (dss.Tables.Count - 1)
                dss.Tables(idx).TableName = "items" & idx
                If idx + 1 <= dss.Tables.Count - 1 Then
                    dtrr = New DataRelation("items" & idx, dss.Tables(idx).Columns(1), dss.Tables(idx + 1).Columns(0), True)
                    dss.Relations.Add(dtrr)
                    dtrr.Nested = True
                End If
            Next

            strResult = dss.GetXml
            If dss.Tables.Count > 1 Then

                For idx = 1 To (dss.Tables.Count - 1)
                    strResult = Replace(strResult, "<items" & idx & ">", "<items>")
                    strResult = Replace(strResult, "</items" & idx & ">", "</items>")
                Next
            End If
            If dss.Tables.Count > 0 Then
                docXML.LoadXml(strResult)
                Xml2.Document = docXML
                Xml2.Visible = True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            Dim strScript As String
            'Replace the \ character with \\
            StrReportPath = StrReportPath.Replace("\", "\\")
            strScript = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", strScript)
        Catch ex As Exception
            Throw
        End Try

    End Sub


#End Region

#Region "Terms of Reference"
    '***   The procedure assigns values to the captions
    'Step 1: Expecting PageName_CtlName
    '       1.1	Get the PageName from the hidden query string value
    'Step 2: Assign the caption
#End Region

    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As XmlDocument)
        Try
            Dim PageName As String
            PageName = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "NPA Migration", "PGCaption", objTdll.FNReadResource(PageName & "_" & "PGCaption", strlang, "CAPTION"))
            LTXTBrID.Text = FnAsgnCaptn(xmlDoc, "Branch ID", "BrID", objTdll.FNReadResource(PageName & "_" & "BrID", strlang, "CAPTION"))
            LTTDFromDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "From Date", "FromDt", objTdll.FNReadResource(PageName & "_" & "FromDt", strlang, "CAPTION"))
            LTTDToDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "ToDate", "ToDt", objTdll.FNReadResource(PageName & "_" & "ToDt", strlang, "CAPTION"))
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
