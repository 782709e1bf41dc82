' Moves an NPA consolidation form's values between the shared dataset dsFlds and the page
' controls, and sends the form to the server-side object objOMan. FnRetriveFromDs and
' FnClearDataset each make sure TBLCONTROL, TBLCONTROLDEF and TBLOMTASK hold a row 0 before
' reading or writing it. FnExecuteValues, FnPrintValues, FnUIEventRtnFuncs and FnPageInitFuncs
' share one round trip: stamp evDateTime, serialize to XML, call objOMan, parse element 1 of the
' reply back into dsFlds, return element 0. Each round trip then calls FnExecuteTask, which turns
' the pipe-separated evTaskName into client startup script.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Threading
Partial Public Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page

#Region " Code to Retrieve Controls Values From DataSet and Assign to the Controls on the Page "

    ''' <summary>
    ''' Copies row 0 of TBLCONTROL and TBLCONTROLDEF into the text boxes and hidden fields, and the
    ''' four status labels from the evRec* and evModified* entity values. An empty table first gets
    ''' a blank row so that Rows(0) does not throw; TBLOMTASK gets one the same way before
    ''' FnGetOMTaskGroup reads dsFlds.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim Dr As DataRow
            Dim DefDr As DataRow
            Dim OMTaskDr As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dr = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(Dr)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                TTDAsOnDate.Text = FnChkDBNull(.Item("AsOnDate"), "String")

                HDNHdnMnuID.Value = FnChkDBNull(.Item("HdnMnuID"), "String")
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                HDNBusnsdt.Value = FnChkDBNull(.Item("Busnsdt"), "String")

            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                DefDr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DefDr)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                OMTaskDr = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(OMTaskDr)
            End If


            FnGetOMTaskGroup(dsFlds)


        Catch

            ' A bare Throw rethrows the caught exception with its stack trace intact; every method
            ' here uses the same pattern.
            Throw

        Finally

        End Try
    End Function

#End Region

#Region " Code to Clear Controls on the Page "
    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Clears only the hidden fields; the branch ID text boxes are left as they are, and AsOnDate
    ''' is cleared separately by FnClearKeyCtls.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            HDNHdnMnuID.Value = ""
            HDNOprBrID.Value = ""
            HDNBusnsdt.Value = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""

        Catch
            Throw
        Finally
        End Try
    End Function

    Public Function FnClearParentFrmKeyCtls()
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnClearKeyCtls()
        Try
            TTDAsOnDate.Text = ""
        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnFocusToFirstCtl()
        Try
            ' On a child page nothing gets focus.
            If IsChildPage Then Exit Function
        Catch
            Throw
        Finally
        End Try
    End Function
#End Region

#Region " Code to Enable and Disable Controls On the Page "

    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function

    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function

    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' TXTBrID and TTDAsOnDate form the key group, which FnShowNonKeyFlds enables whenever the
    ''' non-key fields are hidden.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try
            TXTBrID.Enabled = Enabled
            TTDAsOnDate.Enabled = Enabled
        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' TTFTXTBrID is an HTML control, so it is switched through Disabled rather than Enabled.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            TTFTXTBrID.Disabled = Not Enabled
            ' The class attribute is removed before it is added again, so the control ends with
            ' just one class value, "find" when enabled and "finddisabled" when disabled.
            TTFTXTBrID.Attributes.Remove("Class")
            If Enabled = True Then
                TTFTXTBrID.Attributes.Add("Class", "find")
            Else
                TTFTXTBrID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        Finally
        End Try
    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        Finally
        End Try
    End Function
#End Region

#Region " Code for User Methods "
    ''' <summary>
    ''' Only the SetXml = True branch does anything: it copies column CtlName of row 0 of TableName
    ''' into Hdnxml. That table must already have a row, or Rows(0) throws.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try

            If SetXml = True Then
                Hdnxml.Value = (dsFlds.Tables(TableName).Rows(0).Item(CtlName))

            End If
        Catch
            Throw
        Finally
        End Try
    End Function


#End Region

#Region " Code to Assign Values to Dataset "

    ''' <summary>
    ''' Resets dsFlds the way FnRetriveFromDs reads it, first creating row 0 in any empty table.
    ''' Each field is set to "" rather than DBNull, and ProcClearOMTaskDS is called last, once
    ''' TBLOMTASK has a row.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim Dr As DataRow
            Dim DefDr As DataRow
            Dim OMTaskDr As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dr = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(Dr)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("AsOnDate") = ""

                .Item("HdnMnuID") = ""
                .Item("OprBrID") = ""
                .Item("Busnsdt") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                DefDr = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DefDr)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                OMTaskDr = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(OMTaskDr)
            End If


            ProcClearOMTaskDS(dsFlds)


        Catch
            Throw
        Finally
        End Try
    End Function

#End Region

#Region " Code to Show Controls on the Page "

    ''' <summary>
    ''' Key and non-key controls always get opposite states. For example, ShwNonKeyflds = True
    ''' enables the non-key groups and disables TXTBrID, TTDAsOnDate and the find button.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try

            ' On a child page all four parent-frame groups are disabled whatever ShwNonKeyflds is;
            ' otherwise they follow the same split as this page's own groups.
            If IsChildPage = True Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not ShwNonKeyflds)
                FnEnableParentFrmSubKeyCtls(Not ShwNonKeyflds)
            End If

            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not ShwNonKeyflds)
            FnEnableSubKeyCtls(Not ShwNonKeyflds)

            If IsSetFocus = True Then
                ' Focus goes to the group that was just enabled: the first non-key control, or
                ' TXTBrID for the key group.
                If ShwNonKeyflds Then FnFocusToFirstCtl() Else FnFocusToFirstKCtl()
            End If

        Catch
            Throw
        Finally
        End Try
    End Function
    Public Function FnFocusToFirstKCtl()
        Try
            ' Both branches do the same thing: TXTBrID gets focus only if it is enabled, because
            ' focusing a disabled control would not take.
            If IsChildPage = True Then
                If TXTBrID.Enabled = True Then
                    SetFocus("TXTBrID")
                End If
            Else
                If TXTBrID.Enabled = True Then
                    SetFocus("TXTBrID")
                End If
            End If
        Catch
            Throw
        Finally
        End Try
    End Function

#End Region

#Region " Code to Execute Form "

    ''' <summary>
    ''' Page values are copied into dsFlds before serializing, so the XML sent to FnSetToDB holds
    ''' what the user entered.
    ''' </summary>
    Function FnExecuteValues()
        Try
            FnAssignToDataset()
            ' evDateTime is the date in Global_asax.DateFormat, two spaces, then TimeOfDay, for
            ' example the date followed by "  14:05:09.1234567" when the time has a fractional
            ' part.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            Dim StrXMLAdd() As String

            ' The reply is an array: element 1 is XML that FuncGetXMLString parses back into
            ' ColnEntVar and dsFlds, and element 0 becomes this function's return value.
            StrXMLAdd = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            'This function will set the output results into the array of collections for all th details tables
            objXmlMsg.FuncGetXMLString(StrXMLAdd(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = StrXMLAdd(0)

            ' Runs only after the reply has been parsed back into ColnEntVar and dsFlds.
            FnExecuteTask()
        Catch
            Throw
        Finally
        End Try

    End Function
#End Region

#Region " Code to Print Form "

    ''' <summary>
    ''' Follows the same sequence as FnExecuteValues, including the same FnSetToDB call.
    ''' </summary>
    Function FnPrintValues()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            Dim StrXMLAdd() As String
            StrXMLAdd = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrXMLAdd(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = StrXMLAdd(0)
            FnExecuteTask()
        Catch
            Throw
        Finally
        End Try

    End Function
#End Region

#Region " Code to Execute form's code for UI Events like OnTextChanged of Controls, etc "
    ''' <summary>
    ''' Sends the control name and event name with the form XML through FnCallFrmUIEvent, so the
    ''' server can run the handler for that control's event; the reply is handled as in
    ''' FnExecuteValues.
    ''' </summary>
    Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            Dim StrXMLAdd() As String
            StrXMLAdd = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrXMLAdd(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = StrXMLAdd(0)
            FnExecuteTask()
        Catch
            Throw
        Finally
        End Try
    End Function
#End Region

#Region " Code to Execute form's code when Page_Init Event Occurs "
    ''' <summary>
    ''' Unlike the other round trips, this one does not call FnAssignToDataset, so the XML carries
    ''' dsFlds as it already stands.
    ''' </summary>
    Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now().TimeOfDay.ToString, False)
            Dim StrXMLAdd() As String

            StrXMLAdd = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrXMLAdd(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = StrXMLAdd(0)
            FnExecuteTask()
        Catch
            Throw
        Finally
        End Try
    End Function
#End Region

#Region " Code to Split the TaskGroupInfo and Register Script "
    ''' <summary>
    ''' Splits Value on "|" and handles each piece. With a function name it builds one client call
    ''' per piece; for example "A|B" with "FnExecuteTasks" gives
    ''' "FnExecuteTasks('A');FnExecuteTasks('B');". With FnName = "" it passes each piece to
    ''' FnExeCuteServerTasks, and StrCmd is never assigned, so the result is Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim i, MaxCnt As Integer
        Dim StrList() As String
        Dim StrCmd As String
        Try
            StrList = Split(Value, "|")
            MaxCnt = StrList.Length - 1
            For i = 0 To MaxCnt
                If FnName <> "" Then
                    StrCmd = StrCmd & FnName & "('" & StrList(i) & "');"
                Else
                    FnExeCuteServerTasks(StrList(i))
                End If
            Next
            FnSplitTaskGrp = StrCmd
        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Keeps the task list in ViewState("ScrTaskName") so it survives the postback; an empty task
    ''' name skips all task handling.
    ''' </summary>
    Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim StrTaskScript As String
        Try

            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If ViewState("ScrTaskName") <> "" Then
                ' Each task name is placed inside single quotes in the generated script.
                StrTaskScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                ' Postbacks register under "DefaultExecuteTask" and other calls under
                ' "ExecuteTask". A startup script key is registered only once per page, so the two
                ' paths keep separate scripts.
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", StrTaskScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrTaskScript)
                End If
                ' The same task list is split a second time with no function name, this time to
                ' run each task through FnExeCuteServerTasks.
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If

        Catch
            Throw
        Finally
        End Try
    End Function

#End Region

#Region " XML String for Page Caption "

    ''' <summary>
    ''' Returns a fixed XML list with one Table element per control, pairing PageCtlName with its
    ''' PageCtlCaption. BrID is shown as "BranchID", and the PGCaption entry holds the page title
    ''' "NPA Consolidation".
    ''' </summary>
    Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  <Table>    <PageCtlName>AsOnDate</PageCtlName>    <PageCtlCaption>AsOnDate</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>BranchID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Busnsdt</PageCtlName>    <PageCtlCaption>Busnsdt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>HdnMnuID</PageCtlName>    <PageCtlCaption>HdnMnuID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>NPA Consolidation</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        Finally
        End Try
    End Function

#End Region

#Region " Function to Execute Server Tasks "
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function
#End Region

End Class
