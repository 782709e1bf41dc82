' Supports the NPA consolidation add page with several groups of helpers: checkbox/flag
' conversion, DB value cleanup, query-string and session handling, client task scripts, and
' wrappers around the object manager's save, fetch and delete calls. Each DB wrapper runs in the
' same order. FnAssignToDataset copies form controls into dsFlds and evDateTime is stamped. The
' dataset and ColnEntVar are then serialized to XML for objOMan, the reply XML is parsed back into
' them, and FnExecuteTask(False) runs. FnInitDataset builds the three-table DETAIL schema that
' FnAssignToDataset and FnOMTaskGroupsProp read, so it has to run first. Session keys are formed
' by prefixing a page identifier to fixed suffixes, and ViewState carries focus, task script and
' toolbar state across postbacks.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports Microsoft.VisualBasic
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Data
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse
Imports WELNONO.OM_NPA
Imports System.Web.Mail
Partial Class UL_NPAConsolidation_Add
    Inherits System.Web.UI.Page
#Region "PreGenerated CODE..."

#Region "Function Return BoolValue"
    ''' <summary>
    ''' The control is late-bound, so any object with a Checked property works: checked gives "Y",
    ''' anything else gives "N". An object without Checked fails at run time and the error is
    ''' rethrown.
    ''' </summary>
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Function to Set Value to a checkbox"
    ''' <summary>
    ''' The inverse of FnRtnBlnValue, except that only an exact "Y" checks the box, so "y", "" or
    ''' Nothing all clear it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "function to check Null Values "
    ''' <summary>
    ''' Turns DBNull into "" for String or 0 for Int16/Int32/Int64/Double. The type name is trimmed
    ''' and compared case-insensitively, so " int32" also matches. Every result then has its line
    ''' breaks removed and is trimmed; for example DBNull with "Double" comes back as "0", and "a"
    ''' &amp; vbCrLf &amp; "b" as "ab".
    ''' </summary>
    Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select
            ' CR LF pairs go first, then any lone CR or LF, so the value ends up on one line.
            ' FnOMTaskGroupsProp depends on this because it embeds values inside single-line
            ' script calls.
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function
#End Region

#End Region


#Region "Page Variables"

#End Region
#Region "Function to Verify the CHILD QueryString"
    ''' <summary>
    ''' Sets IsChildPage from the CHILD query value. A missing value gives False, "YES" gives True
    ''' and "NO" gives False. Any other value leaves IsChildPage as it was, and that value is still
    ''' copied to ViewState.
    ''' </summary>
    Private Function FnVerifyChildPage()
        Try
            If Request.QueryString("CHILD") Is Nothing Then
                Me.IsChildPage = False
            Else
                If Request.QueryString("CHILD") = "YES" Then
                    Me.IsChildPage = True
                ElseIf Request.QueryString("CHILD") = "NO" Then
                    Me.IsChildPage = False
                End If
            End If
            ViewState("IsChildPage") = Me.IsChildPage
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Functions to ascertain and prepare for the ItemAction to be performed"
    ''' <summary>
    ''' Builds two session keys from the page identifier returned by FnRetPageHdnVal; for identifier
    ''' "P1" these are "P1PrntTlBarAXN" and "P1CALLED". The toolbar action goes into evOprtnTag and
    ''' the key string is unpacked by ProcRetKeyFldValFrmSes.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            Dim PageHdnVal As String
            'Gets the Unique Page Identifier
            PageHdnVal = FnRetPageHdnVal(Me.HdnPageQryStrVal.Value, 2)

            Dim ItActionSesVarName As String
            ItActionSesVarName = PageHdnVal & "PrntTlBarAXN"

            Dim DetailSesVarName As String

            DetailSesVarName = PageHdnVal & "CALLED"

            ' Both keys must be present, otherwise nothing is applied and the page keeps its
            ' current action and key fields.
            If Not Session(ItActionSesVarName) Is Nothing AndAlso Not Session(DetailSesVarName) Is Nothing Then
                FnChangeColValues("evOprtnTag", Session(ItActionSesVarName), False)
                ProcRetKeyFldValFrmSes(Session(DetailSesVarName))


            End If
        Catch
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Emits one FnTaskGroupsProp call per TBLOMTASK row with a non-blank CTLID, with the flags
    ''' lower-cased and each call followed by CRLF. For example, CTLID "TXTBrID" with ENABLE "N" and
    ''' the rest null gives FnTaskGroupsProp('TXTBrID','n','','','',''). If no row qualifies, the
    ''' result is Nothing, which VB compares equal to "".
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try


            Dim i, iMax As Integer
            Dim OMTaskGroup As String
            Dim CtlID, FocusToCtrl As String

            Dim EnableProp, VisProp, ReadOnlyProp, RowHideProp, ClearCtlProp As String
            ' With zero rows iMax is -1 and the loop body never runs.
            iMax = dsFlds.Tables("TBLOMTASK").Rows.Count - 1

            For i = 0 To iMax
                Dim dRow As DataRow
                dRow = dsFlds.Tables("TBLOMTASK").Rows(i)

                CtlID = Trim(FnChkDBNull(dRow("CTLID"), "String"))

                EnableProp = LCase(Trim(FnChkDBNull(dRow("ENABLE"), "String")))

                VisProp = LCase(Trim(FnChkDBNull(dRow("VISIBLE"), "String")))

                ReadOnlyProp = LCase(Trim(FnChkDBNull(dRow("READONLY"), "String")))


                RowHideProp = LCase(Trim(FnChkDBNull(dRow("ROWHIDE"), "String")))


                ClearCtlProp = LCase(Trim(FnChkDBNull(dRow("CLEARCTL"), "String")))

                FocusToCtrl = Trim(FnChkDBNull(dRow("FOCUSTOCTRL"), "String"))

                ' A row with a blank CTLID is skipped entirely, so its FOCUSTOCTRL is ignored as
                ' well.
                If CtlID <> "" Then

                    OMTaskGroup = OMTaskGroup & "FnTaskGroupsProp('" & CtlID & "','" & EnableProp & "','" & VisProp & "','" & ReadOnlyProp & "','" & RowHideProp & "','" & ClearCtlProp & "')" & vbCrLf

                    If FocusToCtrl <> "" Then
                        ' Later rows overwrite earlier ones, so the last non-blank focus target
                        ' wins, and it stays in ViewState for later postbacks.
                        ViewState("FocusToCtrl") = FocusToCtrl
                    End If

                End If

                dRow = Nothing
            Next
            Return OMTaskGroup
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Saves the generated script in ViewState and passes it to ProcRegStartOMTask. The second
    ''' argument is True when a startup script under the key "OMTask" is already registered for this
    ''' request.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim OMTaskGroup As String
            OMTaskGroup = FnOMTaskGroupsProp(dsFlds)
            If OMTaskGroup <> "" Then
                If IsStartupScriptRegistered("OMTask") = False Then
                    ViewState("OMTaskGroup") = OMTaskGroup
                    ProcRegStartOMTask(OMTaskGroup, False)

                Else
                    ViewState("OMTaskGroup") = OMTaskGroup
                    ProcRegStartOMTask(OMTaskGroup, True)
                End If
                ' This value is never cleared here, so a focus target saved on an earlier postback
                ' is applied again when it has not been overwritten.
                If ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(CStr(ViewState("FocusToCtrl")))
                End If
            End If
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' When ResValue is given, looks up the DETAIL/Table element whose PageCtlName equals StrName,
    ''' overwrites its PageCtlCaption in xmlDoc, and returns ResValue; otherwise it returns
    ''' strCaptn. An empty ResValue counts as Nothing in VB, so "" leaves the caption untouched.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim IsCaptnChngd As Boolean = False

            If ResValue <> Nothing Then
                Dim xmlnode As XmlNode
                Dim Elstr As String
                ' For StrName "TXTBrID" this yields
                ' DETAIL/Table[PageCtlName='TXTBrID']/PageCtlName, and the code then steps to the
                ' parent to find the caption.
                Elstr = "DETAIL/Table" & "[" & "PageCtlName='" & StrName & "'" & "]" & "/" & "PageCtlName"

                xmlnode = xmlDoc.SelectSingleNode(Elstr)


                If Not IsNothing(xmlnode) Then
                    Dim xmlNodeCol As XmlNodeList
                    xmlNodeCol = xmlnode.ParentNode.SelectNodes("PageCtlCaption")
                    ' Only the first PageCtlCaption under that Table is rewritten. With no caption
                    ' element, the original caption is returned.
                    If xmlNodeCol.Count > 0 Then
                        xmlNodeCol.Item(0).InnerText = ResValue
                        IsCaptnChngd = True
                    End If
                End If
            End If
            If IsCaptnChngd = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

#Region "Session Functions"

    ''' <summary>
    ''' Reads evOMSessionValue as comma-separated name|value pairs, so "BrCode|101,Mode|A" sets
    ''' Session("BrCode")="101" and Session("Mode")="A". Empty entries and entries with an empty
    ''' name are skipped. An entry with no "|" has no element 1 and throws, and in "a|b|c" only "b"
    ''' is stored.
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            If FnRtnColValue("evOMSessionValue") <> "" Then

                Dim StrSesnArr() As String
                Dim StrSesnVal() As String

                Dim i, iMaxCnt As Integer

                StrSesnArr = FnSplit(FnRtnColValue("evOMSessionValue"), ",")

                iMaxCnt = (StrSesnArr.Length) - 1

                For i = 0 To iMaxCnt

                    If StrSesnArr(i) <> "" Then

                        StrSesnVal = FnSplit(StrSesnArr(i), "|")
                        If StrSesnVal(0) <> "" Then
                            Session(StrSesnVal(0)) = StrSesnVal(1)

                        End If

                    End If

                Next
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses VB Split, so an empty Value returns a one-element array holding "" rather than an empty
    ''' array.
    ''' </summary>
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Control Specific Tasks"
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Dim CtrlID As String
            CtrlID = CtlID
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Restore the HdnDynTlBrChange"
    ''' <summary>
    ''' HdnDynTlBrChange holds an action code before the first "#". On the normal path, a value
    ''' whose action differs from ToolTxt is moved into ViewState("DynTlBar") and the hidden field
    ''' is cleared. On the error-message path, a stashed value whose action matches ToolTxt is
    ''' restored and the stash emptied. For example, "M#..." with ToolTxt "A" is stashed, then
    ''' restored once ToolTxt is "M".
    ''' </summary>
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            If IsFrmErrMsg = False Then
                If HdnDynTlBrChange.Value <> "" Then
                    Dim StrDtlsArr() As String
                    StrDtlsArr = Split(HdnDynTlBrChange.Value, "#")
                    If StrDtlsArr(0) <> ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else
                If ViewState("DynTlBar") <> "" Then
                    Dim StrDtlsArr() As String
                    StrDtlsArr = Split(ViewState("DynTlBar"), "#")
                    If StrDtlsArr(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""

                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Procedures to be added manually."

#Region "Retrive Keyfield values from session"
    ''' <summary>
    ''' Splits KeyWords on StrSeperator. Part 2 is the toolbar action, part 3 goes to TXTBrID and
    ''' part 4 to TTDAsOnDate; parts 0 and 1 are not read here. For example, parts
    ''' [p0,p1,"V","001",d] set the branch to "001", the date to d, and run the toolbar with "V".
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            '*************************************************Method Section Begin*************************************************'
            Dim arr() As String
            Dim i, iMaxArr As Integer
            arr = Split(KeyWords, StrSeperator)
            iMaxArr = arr.Length - 1
            'Assign the KeyFieldValues to the appropriate Part.
            For i = 3 To iMaxArr
                Select Case i
                    Case 3
                        Me.TXTBrID.Text = arr(3)
                    Case 4
                        Me.TTDAsOnDate.Text = arr(4)
                End Select
            Next
            If arr.Length > 2 Then
                ' Action "C" keeps ToolTxt as "C" but drives the toolbar with "M". An empty action
                ' becomes "Z" in both places, and any other action is passed through unchanged.
                Select Case arr(2)
                    Case "C"
                        ToolTxt.Value = arr(2)
                        FnToolbarActions("M", True)
                    Case ""
                        ToolTxt.Value = "Z"
                        FnToolbarActions("Z", True)
                    Case Else
                        ToolTxt.Value = arr(2)
                        FnToolbarActions(ToolTxt.Value, True)
                End Select
            Else
                ' With fewer than three parts there is no action at all, so ToolTxt is set to "Z" without
                ' running the toolbar.
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Assign Varible to Session"
    ''' <summary>
    ''' Stores the first character of the pending ViewState OprtnTagTemp, or of evOprtnTag when that
    ''' is absent, as ParentPgAction. "G" is stored as "N", so "GX" gives "N" and "M1" gives "M",
    ''' while an empty tag stores "".
    ''' </summary>
    Public Function FnAsgnSessionVar()
        Try
            If ViewState("OprtnTagTemp") <> Nothing Then
                If (Left(ViewState("OprtnTagTemp"), 1)) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = (Left(ViewState("OprtnTagTemp"), 1))
                End If
            Else
                If (Left(FnRtnColValue("evOprtnTag"), 1)) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = (Left(FnRtnColValue("evOprtnTag"), 1))
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Assign Session Variable to Varible"
    ''' <summary>
    ''' The reverse of FnAsgnSessionVar: view-only screens (StrScrType "V") are forced to "V",
    ''' otherwise the parent's action is taken from session. The action is then written to
    ''' evOprtnTag before the dataset is refreshed from the form.
    ''' </summary>
    Public Function FnRetSessionVar()

        Try
            If StrScrType = "V" Then
                ToolTxt.Value = "V"
            Else
                ToolTxt.Value = Session("ParentPgAction")
            End If

            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)

            FnAssignToDataset()

        Catch
            Throw
        End Try

    End Function

#End Region

#Region "Function to Save the Values in DB"
    ''' <summary>
    ''' The dataset is refreshed from the controls first so the XML sent matches the form. FnSetToDB
    ''' returns an array whose element 0 is the status returned to the caller and whose element 1 is
    ''' reply XML. The return value is set before FnExecuteTask runs, but an exception there still
    ''' propagates.
    ''' </summary>
    Public Function FnSaveValues()
        Try
            '*************************************************Method Section Begin*************************************************'
            Dim StrRetSts() As String
            'Set the datetime on the array.

            FnAssignToDataset()

            ' The stamp is the date formatted by Global_asax.DateFormat, two spaces, and TimeSpan
            ' text such as "14:05:09.1234567".
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            StrRetSts = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)


            ' The reply refills ColnEntVar and dsFlds, so FnExecuteTask and later readers see the
            ' server's values, not the form's.
            objXmlMsg.FuncGetXMLString(StrRetSts(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)


            '*************************************************Method Section End*************************************************'
            FnSaveValues = StrRetSts(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Retrieve the Values from the DB"
    ''' <summary>
    ''' Follows the same sequence as FnSaveValues, but through FnFetchFrmDB.
    ''' </summary>
    Public Function FnRetValues() As String
        Try
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim StrRetSts() As String
            StrRetSts = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrRetSts(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)


            '*************************************************Method Section End*************************************************'
            FnRetValues = StrRetSts(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Get Unauthorised Values"
    ''' <summary>
    ''' Makes exactly the same FnFetchFrmDB call as FnRetValues. Which records come back depends
    ''' only on what is already in ColnEntVar and dsFlds, such as evOprtnTag.
    ''' </summary>
    Public Function FnGetUnauthorised() As String
        Try
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim StrRetSts() As String
            StrRetSts = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrRetSts(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            '*************************************************Method Section End*************************************************'
            FnGetUnauthorised = StrRetSts(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Get History Values"
    ''' <summary>
    ''' This is another FnFetchFrmDB round trip that differs from FnRetValues only in the values
    ''' already set in ColnEntVar and dsFlds.
    ''' </summary>
    Public Function FnGetHistoryValues() As String
        Try
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim StrRetSts() As String
            StrRetSts = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrRetSts(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)


            '*************************************************Method Section End*************************************************'
            FnGetHistoryValues = StrRetSts(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Get Draft Values"
    ''' <summary>
    ''' This is the same fetch round trip again, and the draft selection comes only from the current
    ''' column and dataset values.
    ''' </summary>
    Public Function FnGetDraftValues() As String
        Try
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim StrRetSts() As String
            StrRetSts = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRetSts(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            '*************************************************Method Section End*************************************************'
            FnGetDraftValues = StrRetSts(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Delete the Values in DB"
    ''' <summary>
    ''' Follows the same sequence through FnDeleteFrmDB. The form is copied into dsFlds first so the
    ''' delete request carries the current branch and key fields.
    ''' </summary>
    Public Function FnDeleteValues() As String
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim StrRetSts() As String
            StrRetSts = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrRetSts(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)


            '*************************************************Method Section End*************************************************'
            FnDeleteValues = StrRetSts(0)

            FnExecuteTask(False)

        Catch
            Throw
        End Try
    End Function

#End Region

#End Region

#Region "Dataset Structure."


#Region "Initialise dataset schema"
    ''' <summary>
    ''' Replaces dsFlds with a new dataset named DETAIL with three all-string tables, so any values
    ''' held before are lost. The table and column names must match those read by FnAssignToDataset
    ''' and FnOMTaskGroupsProp.
    ''' </summary>
    Public Function FnInitDataset()
        Try
            Dim dRow As DataRow
            Dim dColln As DataColumnCollection

            'Initialise the new Dataset.
            dsFlds = New DataSet

            'Name the newly created dataset.
            dsFlds.DataSetName = "DETAIL"


            'Create the Structure of the dataset. i.e. No of Tables and the structure of the tables.
            dsFlds.Tables.Add("TBLCONTROL")
            ' The row is added before the columns exist, so each column added afterwards gives
            ' this row a DBNull in that field.
            dRow = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(dRow)

            dColln = dsFlds.Tables("TBLCONTROL").Columns
            With dColln
                .Add("DBrID", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("AsOnDate", System.Type.GetType("System.String"))
                .Add("HdnMnuID", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("Busnsdt", System.Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            dRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dRow)

            dColln = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dColln
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
                .Add("URL", System.Type.GetType("System.String"))
                .Add("DynTlBrChange", System.Type.GetType("System.String"))
                .Add("DisableAll", System.Type.GetType("System.String"))
            End With

            ' TBLOMTASK starts with one all-null row. FnOMTaskGroupsProp skips it because its
            ' CTLID cleans to "".
            dsFlds.Tables.Add("TBLOMTASK")
            dRow = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(dRow)

            dColln = dsFlds.Tables("TBLOMTASK").Columns
            With dColln
                .Add("CTLID", System.Type.GetType("System.String"))
                .Add("ENABLE", System.Type.GetType("System.String"))
                .Add("VISIBLE", System.Type.GetType("System.String"))
                .Add("READONLY", System.Type.GetType("System.String"))
                .Add("ROWHIDE", System.Type.GetType("System.String"))
                .Add("CLEARCTL", System.Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", System.Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function

#End Region
#Region "Assign Values to the Dataset"
    ''' <summary>
    ''' Copies the form controls into row 0 of TBLCONTROL and TBLCONTROLDEF, adding a row first if a
    ''' table is empty. It requires FnInitDataset to have run; otherwise dsFlds is Nothing and the
    ''' first access throws.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try

            Dim dRow As DataRow
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                dRow = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(dRow)
            End If


            ' Only row 0 is written, so any further rows, such as ones filled from a reply, keep
            ' their values.
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = DTXTBrID.Text
                .Item("BrID") = TXTBrID.Text
                .Item("AsOnDate") = TTDAsOnDate.Text
                .Item("HdnMnuID") = HDNHdnMnuID.Value
                .Item("OprBrID") = HDNOprBrID.Value
                .Item("Busnsdt") = HDNBusnsdt.Value
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dRow)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value
                .Item("URL") = HDN_URL.Value
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value
                .Item("DisableAll") = HDNDisableAll.Value
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dRow = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(dRow)
            End If

            ' TBLOMTASK is made to hold at least one row before the dataset is handed to
            ' ProcClearOMTaskDS.
            Call ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function

#End Region

#End Region

End Class
