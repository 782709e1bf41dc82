' Moves values between the page's controls and the shared dataset dsFlds. Its TBLCONTROL,
' TBLCONTROLDEF and TBLOMTASK tables each keep one working row at index 0, which is added when
' missing so reads and writes never index an empty table. FnShowNonKeyFlds drives the enable and
' focus helpers, passing the inverse flag to the key controls. The server round trips put a
' timestamp in evDateTime, serialize dsFlds through objXmlMsg and send it to objOMan. They then
' load the reply back into dsFlds and call FnExecuteTask, which turns the pipe-separated
' evTaskName value into a client startup script.
Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the status labels from the entity values, then copies row 0 of each table into
    ''' controls. D-prefixed columns go to the DTXT/DTTD controls, the plain columns to the editable
    ''' inputs, and each value first passes through FnChkDBNull with "String". The method ends by
    ''' handing the whole dataset to FnGetOMTaskGroup.
    ''' </summary>
    Public Function FnRetriveFromDs() '----Rows into controls  
        Try
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            ' An empty TBLCONTROL gets a blank row so that Rows(0) below exists; without it the
            ' indexer would throw. The new row's columns start as DBNull.
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drControl As DataRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drControl)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                DTTDFromDt.Text = FnChkDBNull(.Item("DFromDt"), "String")
                TTDFromDt.Text = FnChkDBNull(.Item("FromDt"), "String")
                DTTDToDt.Text = FnChkDBNull(.Item("DToDt"), "String")
                TTDToDt.Text = FnChkDBNull(.Item("ToDt"), "String")
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                HDNBusnsDt.Value = FnChkDBNull(.Item("BusnsDt"), "String")
            End With
            ' The same row guarantee for TBLCONTROLDEF, whose row 0 feeds the hidden fields below.
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drControl As DataRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drControl)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With
            ' TBLOMTASK is not read here, but it is given a row before FnGetOMTaskGroup receives
            ' the dataset.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowset As DataRow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowset)
            End If
            FnGetOMTaskGroup(dsFlds)
        Catch
            ' Rethrows the exception unchanged, so callers see the original error and stack; the
            ' same Catch/Throw pattern recurs in the methods below.
            Throw
        End Try
    End Function
    Public Function FnClearParentFrmCtls()
        '----clear parent page input fields, generally table  and paging related fields
        Try
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets only the hidden fields. The key date boxes are reset by FnClearKeyCtls, and TXTBrID
    ''' and DTXTBrID are reset by neither method.
    ''' </summary>
    Public Function FnClearCtls()
        '----clear all input
        Try
            HDNOprBrID.Value = ""
            HDNBusnsDt.Value = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function
    Public Function FnClearParentFrmKeyCtls()
        '----clear parent page key fields
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnClearKeyCtls()
        '----Clear key input fields
        Try
            DTTDFromDt.Text = ""
            TTDFromDt.Text = ""
            DTTDToDt.Text = ""
            TTDToDt.Text = ""
        Catch
            Throw
        End Try
    End Function
    Public Function FnFocusToFirstCtl()
        Try
            If IsChildPage = True Then Exit Function
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        '----disable parent page related input fields
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        '----disable page non key controls   
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        '--disable parent page related buttons
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        '-----disable page related key ctls
        Try
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Toggles only the three editable key inputs; the D-prefixed counterparts filled in
    ''' FnRetriveFromDs keep their state.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        '----disable key input in form 
        Try
            TXTBrID.Enabled = Enabled
            TTDFromDt.Enabled = Enabled
            TTDToDt.Enabled = Enabled
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        '-----disable page related key ctls
        Try
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' TTFTXTBrID uses Disabled, so the flag is inverted. Its Class attribute is removed and then
    ''' set again: "find" when enabled, "finddisabled" otherwise.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            TTFTXTBrID.Disabled = Not Enabled
            TTFTXTBrID.Attributes.Remove("Class")
            If Enabled = True Then
                TTFTXTBrID.Attributes.Add("Class", "find")
            Else
                TTFTXTBrID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try

    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        '-----disable page related key ctls
        Try
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only the SetXml = True direction acts. It copies column CtlName of row 0 of TableName into
    ''' Hdnxml. Unlike FnRetriveFromDs, no row is added here, so the table must already have a row 0
    ''' or the indexer throws.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        '----setting and retriving value from hidden element to dataset and hidden element to another hidden element
        Try
            If SetXml = True Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Mirrors FnRetriveFromDs in reverse. It applies the same row guarantee per table and sets the
    ''' same columns to empty strings rather than DBNull. It then passes the dataset to
    ''' ProcClearOMTaskDS. The evRec* status values shown in the labels are not touched here.
    ''' </summary>
    Public Function FnClearDataset()
        '---- clear values from dataset 
        Try
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drControl As DataRow = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drControl)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DFromDt") = ""
                .Item("FromDt") = ""
                .Item("DToDt") = ""
                .Item("ToDt") = ""
                .Item("OprBrID") = ""
                .Item("BusnsDt") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drControl As DataRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drControl)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowset As DataRow = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowset)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Switches the form between key entry and non-key editing. With ShwNonKeyflds = True on a
    ''' non-child page, the non-key and sub controls are enabled and the key inputs are disabled:
    ''' TXTBrID, TTDFromDt and TTDToDt are switched off and TTFTXTBrID gets "finddisabled". Focus
    ''' then goes through FnFocusToFirstCtl. With False the roles swap and FnFocusToFirstKCtl is
    ''' used.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        'key flds control and non key fields control disabled
        Try 'based on key operationspage level related control content are disabled
            ' On a child page the parent-form helpers always receive False, whatever ShwNonKeyflds
            ' is.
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
            ' Passing IsSetFocus = False applies the enable state without moving focus.
            If IsSetFocus = True Then
                If ShwNonKeyflds = True Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Focus goes to TXTBrID only while it is enabled, on both child and non-child pages; when it
    ''' is disabled no focus is set.
    ''' </summary>
    Public Function FnFocusToFirstKCtl()
        Try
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
        End Try
    End Function
    ''' <summary>
    ''' The order matters. Controls are copied into dsFlds first, then the timestamp is set, then
    ''' the dataset is serialized for FnSetToDB. Result(1) is the reply XML, which is loaded back
    ''' into ColnEntVar and dsFlds, and Result(0) is returned. FnExecuteTask runs only after that
    ''' load.
    ''' </summary>
    Public Function FnExecuteValues()
        Dim Result() As String
        Dim StrReturn As String  '----- This means return value for doing some functionality return values, nornally it is sets to empty
        Try
            FnAssignToDataset()
            ' Now.Date carries no time, so the time part comes only from TimeOfDay. The value is
            ' the formatted date, two spaces, then a time such as "14:05:09.1234567" with
            ' fractional seconds.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Result = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(Result(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) '----->>> True Save and return
            StrReturn = Result(0)
            FnExecuteTask()
            Return StrReturn
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same sequence as FnExecuteValues, including the FnSetToDB call and the task
    ''' execution afterwards.
    ''' </summary>
    Public Function FnPrintValues()
        Dim Result() As String
        Dim StrReturn As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Result = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(Result(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema) '----->>> True Save and return
            StrReturn = Result(0)
            FnExecuteTask()
            Return StrReturn
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same round trip, but through FnCallFrmUIEvent with the triggering CtlName and EventName.
    ''' Result(0) is assigned to the function name and then returned.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim Result() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Result = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(Result(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = Result(0)
            FnExecuteTask()
            Return FnUIEventRtnFuncs
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' No FnAssignToDataset call here, so FnInitPage receives dsFlds as it stands rather than the
    ''' current control values.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Dim Result() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Result = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(Result(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = Result(0)
            FnExecuteTask()
            Return FnPageInitFuncs
        Catch
            Throw
        End Try
    End Function
    '------------- initail code
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Dim intCnt, intRW As Integer
        Dim Result() As String
        Dim StrTask As String
        Try
            ' Works in two modes. With a FnName, each entry becomes a script call: "A|B" with
            ' "FnExecuteTasks" gives "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty
            ' FnName, each entry goes to FnExeCuteServerTasks and StrTask is never assigned, so
            ' Nothing is returned.
            Result = Split(Value, "|")
            intRW = Result.Length - 1
            For intCnt = 0 To intRW
                If FnName <> "" Then
                    StrTask = StrTask & FnName & "('" & Result(intCnt) & "');"
                Else
                    FnExeCuteServerTasks(Result(intCnt))
                End If
            Next
            Return StrTask
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Keeps evTaskName in ViewState("ScrTaskName"). When it is not empty, the task list is wrapped
    ''' in a script block for the browser and also passed through the server pass. The entity values
    ''' are then stored with AsgnEntColintoStorage.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim StrScript As String
        Try
            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If ViewState("ScrTaskName") <> "" Then
                StrScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                ' Separate keys are used because RegisterStartupScript keeps only one script per
                ' key. A postback call and a normal call can therefore both register in the same
                ' response.
                If Not IsFromPB Then
                    RegisterStartupScript("ExecuteTask", StrScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", StrScript)
                End If
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a fixed caption table: a DETAIL root with one Table element per control, pairing
    ''' PageCtlName with the caption to show. The PGCaption entry holds the page title, and the
    ''' entries are ordered by control name.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            FnXMLforCaption = "<DETAIL>" & _
                                  "  <Table>" & _
                                    "    <PageCtlName>BrID</PageCtlName>" & _
                                    "    <PageCtlCaption>Branch ID</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                    "    <PageCtlName>BusnsDt</PageCtlName>" & _
                                    "    <PageCtlCaption>BusnsDt</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                    "    <PageCtlName>FromDt</PageCtlName>" & _
                                    "    <PageCtlCaption>From Date</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                    "    <PageCtlName>OprBrID</PageCtlName>" & _
                                    "    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                    "    <PageCtlName>PGCaption</PageCtlName>" & _
                                    "    <PageCtlCaption>NPA Migration</PageCtlCaption>" & _
                                  "  </Table>" & _
                                  "  <Table>" & _
                                    "    <PageCtlName>ToDt</PageCtlName>" & _
                                    "    <PageCtlCaption>ToDate</PageCtlCaption>" & _
                                  "  </Table>" & _
                                "</DETAIL>"
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Receives each task name from FnSplitTaskGrp when that method is called with an empty FnName.
    ''' </summary>
    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function

End Class
