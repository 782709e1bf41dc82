#Region "Imports "

Imports System
Imports System.Xml
Imports System.Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Math

Imports System.io
Imports TTDateWeb
Imports System.Web.Mail
Imports System.ComponentModel
Imports WELNONOFRW.FRW

#End Region

Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

#Region "    Dimension Section    "

    'Defining dimension for common Message framing...

#End Region


#Region "    Function Sectin    "

    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String

        'Purpose    : Return Radiobutton Status
        'Arugments  ; Radio button , Boolrean 

        Try

            ' This is late bound, so any object with a Checked property works. The result is
            ' always "Y" or "N".
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try

    End Function

    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)

        'Purpose    : SEt Bol Value
        'Arugments  ; WebCOntrol, String 

        Try
            ' Only an exact "Y" checks the control. Lowercase "y", empty or any other value
            ' unchecks it.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If

        Catch
            Throw
        End Try
    End Function

    Function FnChkDBNull(ByVal strValue, ByVal StrType)
        ' Purpose   : The function does basic error coding and replaces Dbnull and conditions 
        '             With blank or zero according to the type. It can take an integer, string ,
        '             single or Float value
        '             
        'Arguments : One is the value to analyse and replace
        '            Second argument specifies the type of conversion handling that is required 
        Try


            ' The type name is trimmed and compared without regard to case. Types other than
            ' String, Int16, Int32, Int64 and Double get no DBNull replacement. A numeric null
            ' comes back as "0", because the result is always trimmed text.
            Select Case UCase(Trim(StrType))

                Case UCase("String")
                    'Return String
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If

                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    'Integer Value Type Specified
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If

            End Select
            ' Line breaks are removed from every value, not only replaced nulls.
            ' FnOMTaskGroupsProp puts these values inside one generated script line, and a break
            ' there would split the FnTaskGroupsProp call.
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return (Trim(strValue))
        Catch
            Throw
        End Try

    End Function

    Private Function FnVerifyChildPage()

        'Purpose    : TO verifty whether its parent page or child page, CHILD = Yes , Parent Page
        'Arugments  ; NONE
        Try
            ' A missing CHILD means parent page. "YES" and "NO" must match exactly. Any other
            ' value leaves IsChildPage as it was.
            If Request.QueryString("CHILD") Is Nothing Then
                IsChildPage = False
            ElseIf Request.QueryString("CHILD") = "YES" Then
                IsChildPage = True
            ElseIf Request.QueryString("CHILD") = "NO" Then
                IsChildPage = False
            End If
            ' The flag is kept in ViewState so that postbacks can use it without the query string.
            ViewState("IsChildPage") = IsChildPage
        Catch
            Throw
        End Try

    End Function

    Private Function FnGetItAction()

        'Purpose    : TO handle Qrystrval from child.
        Try
            Dim StrScrId As String
            StrScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' The child hand-back runs only when both session entries exist under the prefix taken
            ' from slot 2 of the hidden value.
            If Not Session(StrScrId & "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrScrId & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrScrId & "PrntTlBarAXN"), False)
                    ProcRetKeyFldValFrmSes(Session(StrScrId & "CALLED"))
                End If
            End If
        Catch
            Throw
        End Try

    End Function
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        'Purpose    : When coming from Child, Xml messaage from logic layer will be added to dataset.
        '             Used to set the property of controls with TaskGroups Values
        Try
            Dim DsRows As DataRow
            Dim i As Integer
            Dim StrOMTaskGrps As String
            Dim StrCtlId As String
            Dim StrEnable As String
            Dim StrReadOnly As String
            Dim StrVisible As String
            Dim StrRowHide As String
            Dim StrFocusToCtrl As String
            Dim StrClrCtl As String
            StrOMTaskGrps = ""
            ' This builds one FnTaskGroupsProp call per row that has a CTLID, joined by CrLf. The
            ' flag values are lowercased, but the control ID and focus target keep their case. For
            ' example, CTLID TXTAcctID with ENABLE "N" and the rest empty gives
            ' FnTaskGroupsProp('TXTAcctID','n','','','',''). The empty row that FnInitDataset adds
            ' is skipped here because its CTLID is blank.
            For i = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                DsRows = dsFlds.Tables("TBLOMTASK").Rows(i)

                StrCtlId = Trim(FnChkDBNull(DsRows("CTLID"), "String"))
                StrEnable = LCase(Trim(FnChkDBNull(DsRows("ENABLE"), "String")))
                StrVisible = LCase(Trim(FnChkDBNull(DsRows("VISIBLE"), "String")))
                StrReadOnly = LCase(Trim(FnChkDBNull(DsRows("READONLY"), "String")))
                StrRowHide = LCase(Trim(FnChkDBNull(DsRows("ROWHIDE"), "String")))
                StrClrCtl = LCase(Trim(FnChkDBNull(DsRows("CLEARCTL"), "String")))
                StrFocusToCtrl = Trim(FnChkDBNull(DsRows("FOCUSTOCTRL"), "String"))
                If StrCtlId <> "" Then
                    StrOMTaskGrps = StrOMTaskGrps & "FnTaskGroupsProp('" & StrCtlId & "','" & StrEnable & "','" & StrVisible & "','" & StrReadOnly & "','" & StrRowHide & "','" & StrClrCtl & "')" & ControlChars.CrLf

                    ' Only non-empty focus targets are stored, so the last one in the table wins.
                    ' A value stored on an earlier request stays in ViewState until it is
                    ' overwritten.
                    If StrFocusToCtrl <> "" Then
                        ViewState("FocusToCtrl") = StrFocusToCtrl
                    End If

                End If
                DsRows = Nothing
            Next
            FnOMTaskGroupsProp = StrOMTaskGrps

        Catch
            Throw
        End Try

    End Function


    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)

        Try
            Dim StrOMTaskGroup As String
            Dim BlnIsStrtUpScrptReg As Boolean

            StrOMTaskGroup = FnOMTaskGroupsProp(dsFlds)

            If StrOMTaskGroup <> "" Then
                BlnIsStrtUpScrptReg = IsStartupScriptRegistered("OMTask")
                If Not BlnIsStrtUpScrptReg Then
                    ViewState("OMTaskGroup") = StrOMTaskGroup
                    ' Both branches store the script in ViewState. The second argument only tells
                    ' ProcRegStartOMTask whether the "OMTask" startup script is already
                    ' registered.
                    ProcRegStartOMTask(StrOMTaskGroup, False)
                Else
                    ViewState("OMTaskGroup") = StrOMTaskGroup
                    ProcRegStartOMTask(StrOMTaskGroup, True)
                End If

                ' Focus is applied only when this request produced task-group script. It uses the
                ' target held in ViewState, which may come from an earlier request.
                If ViewState("FocusToCtrl") <> Nothing Then

                    SetFocus(ViewState("FocusToCtrl"))

                End If
            End If
        Catch
            Throw
        End Try

    End Function


    Private Function FnAsgnCaptn(ByRef xmlDoc As System.Xml.XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim BlnObjProcessed As Boolean
            BlnObjProcessed = False

            ' A missing or empty resource value keeps the existing caption. In Visual Basic, a
            ' string compared with Nothing is also equal when it is empty.
            If ResValue = Nothing Then
                Return strCaptn
            Else
                Dim StrPath As String
                Dim PgCtlNmNode As System.Xml.XmlNode
                Dim PgCtlCapNodes As System.Xml.XmlNodeList

                ' StrName is placed in the XPath inside single quotes. Only the first
                ' PageCtlCaption of the matching row is changed, and xmlDoc is edited in place.
                StrPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                PgCtlNmNode = xmlDoc.SelectSingleNode(StrPath)
                If Not IsNothing(PgCtlNmNode) Then
                    PgCtlCapNodes = PgCtlNmNode.ParentNode.SelectNodes("PageCtlCaption")

                    If PgCtlCapNodes.Count > 0 Then
                        PgCtlCapNodes.Item(0).InnerText = ResValue
                        BlnObjProcessed = True
                    End If
                End If
            End If

            ' The resource text is returned only when a caption node was actually updated.
            ' Otherwise the original caption comes back.
            If BlnObjProcessed Then
                Return ResValue
            Else
                Return strCaptn
            End If

        Catch
            Throw
        End Try
    End Function

    Private Function FnAssgnSessValFrmOM()

        'Purpose    : Method used to assign the Sessions which was set by the OM.
        Try

            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim StrArrSessVal() As String
                Dim StrArrVal() As String
                Dim i As Integer

                ' The expected format is "key|value,key|value". For example, "A|1,B|2" sets
                ' Session("A") to "1" and Session("B") to "2". A value containing ',' or '|' is
                ' cut at that character.
                StrArrSessVal = FnSplit(FnRtnColValue("evOMSessionValue"), ",")

                For i = 0 To StrArrSessVal.Length - 1
                    If StrArrSessVal(i) <> "" Then
                        StrArrVal = FnSplit(StrArrSessVal(i), "|")
                        ' Each non-empty entry must contain a '|'. Without one, index 1 is out of
                        ' range and the error is rethrown to the caller.
                        If StrArrVal(0) <> "" Then
                            Session(StrArrVal(0)) = StrArrVal(1)
                        End If
                    End If

                Next
            End If
        Catch
            Throw
        End Try
    End Function
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()

        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID

            End Select
        Catch
            Throw
        End Try
    End Function


    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)

        Try

            'Purpose    : THis function is used to set the tool bar for the value if it has been
            '             changed from URL. Like Transaction or IP Approve is clicked and user has opeted
            '             for Child page wherein user approves records and the come back to the main page
            Dim StrDynTlBrChngInfo() As String
            ' On a normal request, a pending toolbar change whose action (the part before the
            ' first '#') differs from the current toolbar is moved into ViewState, and the hidden
            ' field is cleared.
            If Not IsFrmErrMsg Then
                If HdnDynTlBrChange.Value <> "" Then
                    StrDynTlBrChngInfo = Split(HdnDynTlBrChange.Value, "#")
                    If StrDynTlBrChngInfo(0) <> ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If
                End If
            Else
                ' On the error-message path, the parked change is put back once the toolbar action
                ' matches it again. For example, "A#..." is restored only while ToolTxt is "A".
                If ViewState("DynTlBar") <> "" Then
                    StrDynTlBrChngInfo = Split(ViewState("DynTlBar"), "#")
                    If StrDynTlBrChngInfo(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState("DynTlBar")
                        ViewState("DynTlBar") = ""
                    End If
                End If
            End If

        Catch
            Throw
        End Try

    End Function

    Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)

        ' Purpose   : THis procedure is called when the session is set in Logic.asa
        '             
        '             
        'Arguments : One is the array value of sessions where they are stored using a 
        '             Common Key Define through Constants
        '. 
        Try

            Dim KeyVal() As String
            Dim Cntr As Integer
            ' Positions 0 to 2 are not copied to the screen. Positions 3, 4 and 5 fill branch,
            ' product and account, in that order. Any position past 5 is ignored.
            KeyVal = Split(KeyWords, StrSeperator)

            'If the item needs to be updated in the screen add the control as below
            For Cntr = 3 To KeyVal.Length - 1
                Select Case Cntr
                    Case 3
                        TXTBrID.Text = KeyVal(3).ToString
                    Case 4
                        TXTPrdID.Text = KeyVal(4).ToString
                    Case 5
                        TXTAcctID.Text = KeyVal(5).ToString

                End Select
            Next

            If KeyVal.Length > 2 Then
                Select Case KeyVal(2)
                    ' Action "C" is shown as "C" in ToolTxt, but the toolbar is set up as for "M".
                    Case "C"
                        ToolTxt.Value = KeyVal(2)
                        FnToolbarActions("M", True)
                    ' An empty action falls back to "Z" and still runs the toolbar set-up.
                    Case ""
                        ToolTxt.Value = "Z"
                        FnToolbarActions("Z", True)
                    Case Else
                        ToolTxt.Value = KeyVal(2)
                        FnToolbarActions(ToolTxt.Value, True)
                End Select
            Else
                ' With fewer than three items there is no action, so only ToolTxt is set to "Z". No toolbar
                ' actions run in this case.
                ToolTxt.Value = "Z"

            End If
        Catch
            Throw
        End Try

    End Function

    Function FnAsgnSessionVar()

        ' Purpose   : This function is called just before the URL REDIRECTION is used from APplication logic 
        '             accepted from CBS_INCLUDE_Common_Functions.aspx.vb file
        '
        'Arguments : No Argument
        '            

        Try

            'To Handle the scenario wherein Action Variable is Called However a posback happens becuase Last button was clicked
            'In that case retrive from ViewState else take it from hidden variable evOprtnTag

            If ViewState("OprtnTagTemp") <> Nothing Then
                If Left(ViewState("OprtnTagTemp"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(ViewState("OprtnTagTemp"), 1)
                End If
            Else
                If Left(FnRtnColValue("evOprtnTag"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(FnRtnColValue("evOprtnTag"), 1)
                End If
            End If
        Catch
            Throw
        End Try
    End Function


    Function FnRetSessionVar()

        'Purpose    : Returns the session variables when the child page is triggered   
        '             and the value of screen type variable is retained.
        '             This function should be called in Page_Load Event to retrieve
        '             the appropriate values
        Try
            'Asignning Toolbar
            If StrScrType = "V" Then
                ToolTxt.Value = "V"
            Else
                ToolTxt.Value = Session("ParentPgAction")
            End If

            ' The operation tag and the dataset are refreshed from ToolTxt and the screen, so the
            ' next business-layer call sees the restored action.
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()

        Catch
            Throw
        End Try
    End Function


    Function FnSaveValues() As Object
        'Functions:        This function saves values keyed in by the user.
        '                  Data insertion, modifications are done by this function
        '                  The whole dataset is passed to the logic, as Values dictated
        '                  by the logic is utilised by this function.
        'Arguements:       None
        '                  return errormessages generated.
        '

        Try

            ' Every business-layer call below follows the same order: load the screen into the
            ' dataset, stamp the time, send the XML, then parse the returned XML (element 1) back
            ' into ColnEntVar and dsFlds. The status in element 0 is returned only after that.
            FnAssignToDataset()

            ' The timestamp is the date in Global_asax.DateFormat, two spaces, then the time of
            ' day, such as "14:05:09.1234567".
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim fnArrReturn() As String

            fnArrReturn = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(fnArrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            Return fnArrReturn(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function


    Function FnRetValues() As String
        ' Purpose   : This function brings the unauthorised records into the screen for checking
        '             accepted from CBS_INCLUDE_Common_Functions.aspx.vb file
        '             
        '             
        'Arguments : No Argument
        '. 
        Try

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim fnArrReturn() As String

            ' FnRetValues, FnGetUnauthorised, FnGetHistoryValues and FnGetDraftValues send the
            ' same fetch call. The request differs only by what the screen collections hold at the
            ' time of the call.
            fnArrReturn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(fnArrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            Return fnArrReturn(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try

    End Function

    Function FnGetUnauthorised() As String
        ' Purpose   : This function brings the unauthorised records into the screen for checking
        '             accepted from CBS_INCLUDE_Common_Functions.aspx.vb file
        '             
        '             
        'Arguments : No Argument
        '. 
        Try

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim fnArrReturn() As String

            fnArrReturn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(fnArrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            Return fnArrReturn(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try

    End Function

    Function FnGetHistoryValues() As String
        'Purpose    : THis function brings the authorised record into the screen based on tranaction number 
        '             passed as nationality code is defined as primary key
        '             This also retrieves the Dr and CR total from DB
        Try

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim fnArrReturn() As String

            fnArrReturn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(fnArrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            Return fnArrReturn(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    Function FnGetDraftValues() As String
        'Purpose    : THis function brings the draft record into the screen based on keyfield passed
        '             as a criteria, such as transaction number generally


        Try

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim fnArrReturn() As String

            fnArrReturn = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(fnArrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            Return fnArrReturn(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    Function FnDeleteValues() As String
        'Purpose    : This function is called when the record is called for Delete using Toolbar "D" option
        '             This also takes care of delte in the DB using Component method
        '             When a Single Row Key is to be deleted the primary key field is retrived from the screen
        '             to simplyfy dataset issue
        Try

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            Dim fnArrReturn() As String

            fnArrReturn = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(fnArrReturn(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            Return fnArrReturn(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

    Function FnInitDataset()
        'Purpose    : This methis is used to define the table structure used in page
        '             Table structure mean that the columns and the column nature
        '             Common Message Fram work always have two tables
        '             one table will be parent table which will store the values of screen in
        '             column name specified and other will be control table which will store all
        '             the non-screen related information for which columns will have to be added
        '             as specified below 
        'Arguements:    None
        '
        'Returns    : None
        'Dataset Parent table  :DETAIL   
        '           control    :TBLCONTROL

        '           Logic Pasing defined xml as follows  (This is mentioned as sample if needs to be modified 
        '                                                                   :TBLOMTASK

        Try

            ' Each table gets exactly one row before its columns are added, so field values live
            ' at Rows(0). Columns added afterwards start as DBNull in that row.
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"

            dsFlds.Tables.Add("NPA_tAcctDetl")
            Dim DRow As DataRow
            Dim ColNames As DataColumnCollection
            DRow = dsFlds.Tables("NPA_tAcctDetl").NewRow()
            dsFlds.Tables("NPA_tAcctDetl").Rows.Add(DRow)

            ColNames = dsFlds.Tables("NPA_tAcctDetl").Columns
            With ColNames
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("NPADt", Type.GetType("System.String"))
                ' NPAAmount is the only Double on the detail table. A null amount must go through
                ' FnChkDBNull with a numeric type to read as 0.
                .Add("NPAAmount", Type.GetType("System.Double"))
                .Add("RegularizeDt", Type.GetType("System.String"))
                .Add("Remarks", Type.GetType("System.String"))

            End With


            dsFlds.Tables.Add("TBLCONTROL")
            DRow = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(DRow)

            ColNames = dsFlds.Tables("TBLCONTROL").Columns
            With ColNames

                .Add("OprBrID", Type.GetType("System.String"))
                .Add("HDNOldDt", Type.GetType("System.String"))
                .Add("BusnsDt", Type.GetType("System.String"))
                .Add("RealBal", Type.GetType("System.Double"))
                .Add("ShadowBal", Type.GetType("System.Double"))


            End With

            dsFlds.Tables.Add("LON_tInstEnt")
            DRow = dsFlds.Tables("LON_tInstEnt").NewRow()
            dsFlds.Tables("LON_tInstEnt").Rows.Add(DRow)

            ColNames = dsFlds.Tables("LON_tInstEnt").Columns
            With ColNames
                .Add("AccStatus", Type.GetType("System.String"))
            End With

            '**************************Table Declared for non screen variables********************************

            dsFlds.Tables.Add("TBLCONTROLDEF")
            DRow = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(DRow)

            ColNames = dsFlds.Tables("TBLCONTROLDEF").Columns
            With ColNames

                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))


            End With

            '******************************This table is used to serialised
            '                                   the task data to be used by Ommanger
            dsFlds.Tables.Add("TBLOMTASK")
            ' This starting row has no CTLID, so FnOMTaskGroupsProp produces no script for it.
            DRow = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(DRow)
            ColNames = dsFlds.Tables("TBLOMTASK").Columns
            With ColNames
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))


            End With
        Catch
            Throw
        End Try
    End Function

#End Region


End Class
