#Region " Namespace Imports "

Imports System.Xml

#End Region
Partial Public Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page

#Region " Private Declarations "

    '''******************************************************************************
    ''' BrID   :  NPA_UL_MRKNG_VIEW_LS
    '''******************************************************************************
#End Region

#Region " Utilitary Functions "

    ''''******************************************************************************
    '''' <summary>
    '''' Returns Y if Form Ctrl is Checked and N if not
    '''' </summary>
    '''' <param name="Ctrl" type="control."></param>
    '''' <returns><c>Y</c> if Ctrl is checked; <c>N</c> otherwise.</returns>
    ''''******************************************************************************
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Checked is resolved at run time, so Ctrl must expose a Checked property or the call
            ' throws.
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function
    '''******************************************************************************
    ''' <summary>
    ''' Function to set the if the Data from DB is Y then Check box is Checked
    ''' </summary>
    ''' <param name="Ctrl" type="Object"></param>
    ''' <param name="CtrlValue" type="string"></param>
    '''****************************************************************************
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Only an exact "Y" checks the box. "y", an empty string and any other value uncheck
            ' it.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function
    '''******************************************************************************
    ''' <summary>
    ''' Support Routine: Checks for the DB null Values format and converts it into Blank
    ''' </summary>
    ''' <param name="strValue" ByVal="Values from Database"></param>
    ''' <param name="StrType" ByVal="Values from Database formats"></param>
    '''******************************************************************************
    Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Dim strTypeName As String
        Try
            ' A null String becomes an empty string and a null Int16, Int32, Int64 or Double
            ' becomes 0. Every result then loses its CR and LF characters and outer spaces and
            ' comes back as a string. So "  12\r\n " returns "12" and a null Double returns "0".
            ' The type name is trimmed and compared case-insensitively, so " int32" counts as
            ' Int32.
            strTypeName = UCase(Trim(StrType))

            If strTypeName = UCase("String") Then
                If IsDBNull(strValue) Then
                    strValue = ""
                End If
            ElseIf strTypeName = UCase("Int16") Or strTypeName = UCase("Int32") Or strTypeName = UCase("Int64") Or strTypeName = UCase("Double") Then
                If IsDBNull(strValue) Then
                    strValue = 0
                End If
            End If
            strValue = Replace(strValue, vbCrLf, "") 'New Line
            strValue = Replace(strValue, vbCr, "") 'Carriage Return
            strValue = Replace(strValue, vbLf, "")
            FnChkDBNull = Trim(strValue)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Child or Parent "
    '''*****************************************************************************************
    ''' <summary>
    ''' Function to check the page who call the page Child or Parent
    ''' </summary>
    '''******************************************************************************************
    Private Function FnVerifyChildPage()
        Try
            ' A missing CHILD means a parent page. A value other than YES or NO leaves IsChildPage
            ' as it was. The result goes to ViewState because page fields start over on every
            ' request.
            If Request.QueryString.Item("CHILD") Is Nothing Then
                IsChildPage = False
            ElseIf Request.QueryString.Item("CHILD") = "YES" Then
                IsChildPage = True
            ElseIf Request.QueryString.Item("CHILD") = "NO" Then
                IsChildPage = False
            End If
            ViewState.Item("IsChildPage") = IsChildPage

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Get Action Tag from the Screen Which Call this Screen this was done for the parent child screen"

    '''******************************************************************************
    ''' <summary>
    ''' Get which action take place i.e. Enter Query Mode, Modify, Authorize, Unauthorize
    ''' </summary>
    ''' <remarks></remarks>
    '''****************************************************************************
    Private Function FnGetItAction()
        Try

            Dim StrNavID As String
            ' Session keys carry the code at position 2 of the hidden query-string value as a
            ' prefix. Both PrntTlBarAXN and CALLED must be present under that prefix, or nothing
            ' is taken from the parent.
            StrNavID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session.Item(StrNavID & "PrntTlBarAXN") Is Nothing Then
                If Not Session.Item(StrNavID & "CALLED") Is Nothing Then
                    'Put the ToolBar Action in the Main XML Message in Server Side
                    FnChangeColValues("evOprtnTag", Session.Item(StrNavID & "PrntTlBarAXN"), False)
                    ' Runs after the operation tag is written, so the message already holds the
                    ' parent's action when this call applies the keys and runs the toolbar action.
                    ProcRetKeyFldValFrmSes(Session.Item(StrNavID & "CALLED"))

                End If
            End If

        Catch
            Throw
        End Try
    End Function

#End Region


#Region " Get OM Tasks And Bind To Html Tags "

    '''******************************************************************************
    ''' <summary>
    ''' Function to generate the Code Behind the Task of the OM with property(ies) and value(s).
    ''' </summary>
    ''' <param name="dsFlds">DataSet containing all controls props from OM</param>
    ''' <returns>String with OM Control task group.</returns>
    '''<remarks></remarks>
    '''****************************************************************************
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim StrProp, StrValue As String, StrCTLID, StrVisible, StrEnable, StrReadOnly, StrRowHide, StrClearCTL, StrFocusToCTRL As String
            Dim inti, intCtr As Integer
            ' An empty table skips the loop and returns Nothing. FnGetOMTaskGroup treats Nothing
            ' as an empty string, so no script is registered.
            intCtr = dsFlds.Tables("TBLOMTASK").Rows.Count - 1
            For inti = 0 To intCtr
                With dsFlds.Tables("TBLOMTASK").Rows.Item(inti)
                    StrCTLID = Trim(FnChkDBNull(.Item("CTLID"), "String"))
                    StrEnable = LCase(Trim(FnChkDBNull(.Item("ENABLE"), "String")))
                    StrVisible = LCase(Trim(FnChkDBNull(.Item("VISIBLE"), "String")))
                    StrReadOnly = LCase(Trim(FnChkDBNull(.Item("READONLY"), "String")))
                    StrRowHide = LCase(Trim(FnChkDBNull(.Item("ROWHIDE"), "String")))
                    StrClearCTL = LCase(Trim(FnChkDBNull(.Item("CLEARCTL"), "String")))
                    StrFocusToCTRL = Trim(FnChkDBNull(.Item("FOCUSTOCTRL"), "String"))
                    ' Rows with no CTLID produce no script call, and their FOCUSTOCTRL is ignored.
                    ' This includes the blank row that FnInitDataset puts in TBLOMTASK.
                    If StrCTLID <> "" Then
                        ' Adds one script line per control. Every flag except the control id is
                        ' lower-cased. For example, CTLID "TXTBrID" with ENABLE "N" and the other
                        ' flags empty gives FnTaskGroupsProp('TXTBrID','n','','','','').
                        StrProp = StrProp & "FnTaskGroupsProp('" & StrCTLID & "','" & StrEnable & "','" & _
                        StrVisible & "','" & StrReadOnly & "','" & StrRowHide & "','" & StrClearCTL & "')" & vbCrLf
                        'Capture the FocusToCtrl Control From Dataset and Store the Value to Viewstate variable
                        'so that, which is used for the SetFocus to Control which is returned from ObjectModel
                        If StrFocusToCTRL <> "" Then
                            ' Later rows overwrite earlier ones, so the last non-empty FOCUSTOCTRL
                            ' wins. It stays in ViewState across postbacks until another row
                            ' replaces it.
                            ViewState.Item("FocusToCtrl") = StrFocusToCTRL
                        End If
                    End If
                End With
            Next inti
            FnOMTaskGroupsProp = StrProp
        Catch
            Throw
        End Try
    End Function
    '**************************************************************************************************************
    '''******************************************************************************
    ''' <summary>
    ''' Function to Register Startup Script for thec current page for the Given string of OMTaskGroup. 
    ''' which is used for Running the Task through Object Model
    ''' </summary>
    ''' <param name="dsFlds">DataSet containing all controls props from OM</param>
    '''<remarks></remarks>
    '''****************************************************************************
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            'Get the OMTask
            Dim strOMTaskGroup As String = FnOMTaskGroupsProp(dsFlds)
            If strOMTaskGroup <> "" Then
                If IsStartupScriptRegistered("OMTask") = False Then
                    ' The latest task group is kept in ViewState on both branches. Only the second
                    ' argument differs, depending on whether the startup script was already
                    ' registered in this request.
                    ViewState.Item("OMTaskGroup") = strOMTaskGroup
                    ProcRegStartOMTask(strOMTaskGroup, False)
                Else
                    'On OM Return results from the App Server, Not Register the Startup Script as the Page State is Updated
                    'but explicitly raise the client event which runs the OMTask, again for New OMTask which is returned from the Object Model
                    ViewState.Item("OMTaskGroup") = strOMTaskGroup
                    ProcRegStartOMTask(strOMTaskGroup, True)
                End If
                'Set the Focus on the Control of the Page
                If ViewState.Item("FocusToCtrl") <> Nothing Then
                    'Set Focus On this Control
                    SetFocus(ViewState.Item("FocusToCtrl"))
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    '''******************************************************************************
    ''' <summary>
    ''' Code for Assign the Control Captions from the OM XML Doc for the Current Page.
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <param name="strCaptn"></param>
    ''' <param name="StrName"></param>
    ''' <param name="ResValue"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    '''****************************************************************************
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String,
    ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim intI As Integer = 0
            Dim intCnt As Integer = 0
            Dim StrNodes As String = ""
            Dim XMLMSG As System.Xml.XmlNode
            Dim XmlLstOPtags As System.Xml.XmlNodeList
            Dim XMLMsgNew As System.Xml.XmlNode
            Dim XmlCaptn As System.Xml.XmlNode
            Dim XmlTempCaptn As System.Xml.XmlNodeList
            Dim blnIsCaptnFnd As Boolean = False
            ' Comparing with Nothing is also True for an empty string. An empty resource value
            ' leaves the document untouched and returns strCaptn.
            If Not ResValue = Nothing Then
                StrNodes = "DETAIL/Table[PageCtlName='" &
                StrName & "']/PageCtlName"
                XmlCaptn = xmlDoc.SelectSingleNode(StrNodes)
                If Not IsNothing(XmlCaptn) Then
                    ' Only the first PageCtlCaption under the matching Table is overwritten, and
                    ' xmlDoc is changed in place for the caller. ResValue is returned only when
                    ' that node was found.
                    XmlTempCaptn = XmlCaptn.ParentNode.SelectNodes("PageCtlCaption")
                    If XmlTempCaptn.Count > 0 Then
                        XmlTempCaptn.Item(0).InnerText = ResValue
                        blnIsCaptnFnd = True
                    End If
                End If
            End If
            If blnIsCaptnFnd Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

#End Region


#Region " Assign the Session Value From the OM Return Value "

    '''******************************************************************************
    ''' <summary>
    '''  Assign the Session Value From the OM Return Value
    ''' </summary>
    '''****************************************************************************
    Private Function FnAssgnSessValFrmOM()
        Try
            Dim inti, intCnt As Integer
            Dim strSessionValArr() As String
            Dim strArr() As String
            ' evOMSessionValue holds name|value pairs separated by commas. For example,
            ' "BrCode|001,Mode|V" sets Session("BrCode") to "001" and Session("Mode") to "V".
            ' Entries left empty by doubled or trailing commas are skipped, as are entries with an
            ' empty name.
            If FnRtnColValue("evOMSessionValue") <> "" Then
                strSessionValArr = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                intCnt = strSessionValArr.Length - 1
                For inti = 0 To intCnt
                    If strSessionValArr(inti) <> "" Then
                        strArr = FnSplit(strSessionValArr(inti), "|")
                        If strArr(0) <> "" Then
                            Session(strArr(0)) = strArr(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    '''******************************************************************************
    ''' <summary>
    ''' Code for Splitting of String 
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <param name="Splitter"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    '''*********************************************************************************
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region " Control Specific Tasks "
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Code for Record Modify Status"

    '''******************************************************************************
    ''' <summary>
    ''' Track whether record is modified or not
    ''' </summary>
    ''' <remarks></remarks>
    '''****************************************************************************
    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            Dim StrDynTlBar() As String

            If IsFrmErrMsg = False Then
                If HdnDynTlBrChange.Value = "" Then Exit Function

                ' The first '#' segment of HdnDynTlBrChange is the toolbar action it was recorded
                ' under. When that differs from ToolTxt, the whole value moves into ViewState and
                ' the hidden field is cleared. For example, "M#..." with ToolTxt "V" is moved.
                StrDynTlBar = Split(HdnDynTlBrChange.Value, "#")

                If StrDynTlBar(0) <> ToolTxt.Value Then
                    ViewState.Item("DynTlBar") = HdnDynTlBrChange.Value
                    HdnDynTlBrChange.Value = ""
                End If
            Else
                ' The error path reverses this. When the current action matches the saved one
                ' again, the value goes back into the hidden field and ViewState is cleared, so it
                ' is restored at most once.
                If ViewState.Item("DynTlBar") <> "" Then
                    StrDynTlBar = Split(ViewState.Item("DynTlBar"), "#")
                    If StrDynTlBar(0) = ToolTxt.Value Then
                        HdnDynTlBrChange.Value = ViewState.Item("DynTlBar")
                        ViewState.Item("DynTlBar") = ""
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function

#End Region
#Region " Return and Set Key Field Values from Session Variable "

    '''******************************************************************************
    '''<summary>
    ''' Return and Set Key Field Values from Session Variable
    ''' This method is used by Parent Child Screens
    '''</summary>
    '''******************************************************************************
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim inti, intCnt As Integer
            Dim strKeyFields() As String
            'Split Key Fields
            strKeyFields = Split(KeyWords, StrSeperator)
            intCnt = strKeyFields.Length - 1

            For inti = 3 To intCnt

                Select Case inti

                    Case 3
                        TXTBrID.Text = strKeyFields(3)
                    Case 4
                        TXTPrdID.Text = strKeyFields(4)
                    Case 5
                        TXTAcctID.Text = strKeyFields(5)
                    Case 6
                        TTDNPADt.Text = strKeyFields(6)
                End Select
            Next

            If strKeyFields.Length > 2 Then
                Select Case strKeyFields(2)
                    ' "C" is kept in ToolTxt, but the toolbar action runs as "M". An empty action
                    ' becomes "Z".
                    Case "C"
                        ToolTxt.Value = strKeyFields(2)
                        FnToolbarActions("M", True)
                    Case ""
                        ToolTxt.Value = "Z"
                        FnToolbarActions("Z", True)
                    Case Else
                        ToolTxt.Value = strKeyFields(2)
                        FnToolbarActions(ToolTxt.Value, True)
                End Select
            Else
                ' With fewer than two separators in KeyWords, ToolTxt is set to "Z", but no toolbar
                ' action is run.
                ToolTxt.Value = "Z"
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

#Region " Assign Session Variable from This page for parent child relation "


    Public Function FnAsgnSessionVar()
        Try
            ' A tag saved in OprtnTagTemp takes precedence over evOprtnTag in the message. Only
            ' the first letter is passed to the parent, and a tag starting with G is passed as
            ' "N".
            If ViewState.Item("OprtnTagTemp") <> Nothing Then
                If Left(ViewState.Item("OprtnTagTemp"), 1) = "G" Then
                    Session.Item("ParentPgAction") = "N"
                Else
                    Session.Item("ParentPgAction") = Left(ViewState.Item("OprtnTagTemp"), 1)
                End If
            Else
                If Left(FnRtnColValue("evOprtnTag"), 1) = "G" Then
                    Session.Item("ParentPgAction") = "N"
                Else
                    Session.Item("ParentPgAction") = Left(FnRtnColValue("evOprtnTag"), 1)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

#End Region


#Region " Retrieve Session Value set From Parent Page"

    Public Function FnRetSessionVar()
        Try
            ' Screen type V always opens in view mode, whatever action the parent stored.
            If StrScrType = "V" Then
                'Never Assign "X" To ToolTxt Object, Which raises JS Error
                ToolTxt.Value = "V"
            Else
                'Never Assign "X" To ToolTxt Object, Which raises JS Error
                ToolTxt.Value = Session.Item("ParentPgAction")
            End If
            ' The chosen action is written into the message and the dataset refreshed, so the next
            ' business-layer call carries it.
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Local Database related code"

#Region "Overrriden Page Methods"
    Public Function FnSaveValues()
        Try
            Dim arrResults() As String
            Dim strValCurrMsg As String           'String to pass the values to Save
            Dim strNodes As String                'Variable to build the String for the Addresses

            ' Control values are copied into dsFlds first, so the message sent matches what is on
            ' screen. The fetch, history, draft, pending and delete methods below follow the same
            ' order.
            FnAssignToDataset()

            ' The stamp is the date in Global_asax.DateFormat, then two spaces, then the time of
            ' day with fractional seconds. An example is the formatted date followed by "
            ' 14:05:09.1234567".
            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, False)

            ' arrResults(0) becomes the method's return value. arrResults(1) is the reply message,
            ' parsed back into ColnEntVar and dsFlds in place of what was sent.
            arrResults = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrResults(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = arrResults(0)
            ' Runs only after the reply is parsed, so the tasks act on the returned values.
            FnExecuteTask(False)
            Exit Function
        Catch
            Throw
        End Try
    End Function
    Public Function FnRetValues() As String
        Try
            Dim arrResults() As String            'Holds the return value from the Object Manager
            Dim strValCurrMsg As String           'String to pass the values to Save
            Dim strNodes As String                'Variable to build the String for the Addresses

            'Assign values to the dataset
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, False)

            arrResults = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrResults(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnRetValues = arrResults(0)
            FnExecuteTask(False)
            Exit Function
        Catch
            Throw
        End Try
    End Function
    Public Function FnGetUnauthorised() As String
        Try
            Dim arrResults() As String            'Holds the return value from the Object Manager
            Dim strValCurrMsg As String           'String to pass the values to Save
            Dim strNodes As String                'Variable to build the String for the Addresses

            'Assign values to the dataset
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, False)

            ' Makes the same fetch call as FnRetValues. Pending, history and draft lists differ
            ' only in what the outgoing message carries.
            arrResults = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrResults(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnGetUnauthorised = arrResults(0)
            FnExecuteTask(False)
            Exit Function
        Catch
            Throw
        End Try
    End Function
    Public Function FnGetHistoryValues() As String
        Try
            Dim arrResults() As String            'To execute Code At server level
            Dim strValCurrMsg As String           'String to pass the values to Save
            Dim strNodes As String                'Variable to build the String for the Addresses
            Dim ScriptCall As String

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, False)

            arrResults = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrResults(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnGetHistoryValues = arrResults(0)

            FnExecuteTask(False)
            Exit Function
        Catch
            Throw
        End Try
    End Function
    Public Function FnGetDraftValues() As String
        Try
            Dim arrResults() As String            'To execute Code At server level
            Dim strValCurrMsg As String           'String to pass the values to Save
            Dim strNodes As String                'Variable to build the String for the Addresses
            Dim ScriptCall As String                      'Variable TO Build Script to Register authorisation message 

            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, False)

            arrResults = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrResults(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnGetDraftValues = arrResults(0)

            FnExecuteTask(False)
            Exit Function
        Catch
            Throw
        End Try
    End Function
    Public Function FnDeleteValues() As String
        Try
            Dim arrResults() As String            'Holds the return value from the Object Manager
            Dim strValCurrMsg As String           'String to pass the values to Save
            Dim strNodes As String                'Variable to build the String for the Addresses

            'Assign values to the dataset
            FnAssignToDataset()

            FnChangeColValues("evDateTime", Format(System.DateTime.Now.Date, Global_asax.DateFormat) & "  " & System.DateTime.Now.TimeOfDay.ToString, False)

            ' Sends the same message shape as a save, but through the delete call. The reply is
            ' parsed back the same way.
            arrResults = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(arrResults(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)

            FnDeleteValues = arrResults(0)
            FnExecuteTask(False)
            Exit Function
        Catch
            Throw
        End Try
    End Function

#End Region

    Public Function FnInitDataset()
        Try

            'This Function Is to Initialise the Fields on this Page (that is Create the Dataset)

            'Create Dataset
            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"


            '*** Main Details ***
            dsFlds.Tables.Add("NPA_tAcctDetl")

            Dim dRow As DataRow
            Dim colColl As DataColumnCollection
            ' Each table gets one blank row before its columns are added. Columns added afterwards
            ' still apply to that row, so every table starts with exactly one row of nulls.
            dRow = dsFlds.Tables("NPA_tAcctDetl").NewRow
            dsFlds.Tables("NPA_tAcctDetl").Rows.Add(dRow)
            colColl = dsFlds.Tables("NPA_tAcctDetl").Columns

            With colColl
                .Add("DBrID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("DPrdID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("DAcctID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("NPADt", Type.GetType("System.String"))
                .Add("NPAAmount", Type.GetType("System.String"))
                .Add("RegularizeDt", Type.GetType("System.String"))
                .Add("Remarks", Type.GetType("System.String"))
            End With
            '***Table (1) TBLCONTROL    *** TblCode="COM_CONT"
            dsFlds.Tables.Add("TBLCONTROL")
            dRow = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(dRow)
            colColl = dsFlds.Tables("TBLCONTROL").Columns

            With colColl
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("HDNOldDt", Type.GetType("System.String"))
                .Add("BusnsDt", Type.GetType("System.String"))
                ' The two balance columns are the only Double columns. Every other field travels
                ' as a string.
                .Add("Realbal", Type.GetType("System.Double"))
                .Add("shadowbal", Type.GetType("System.Double"))
            End With

            '*** Table (2) For the Profile Status ***
            dsFlds.Tables.Add("LON_tInstEnt")
            dRow = dsFlds.Tables("LON_tInstEnt").NewRow
            dsFlds.Tables("LON_tInstEnt").Rows.Add(dRow)
            colColl = dsFlds.Tables("LON_tInstEnt").Columns
            With colColl

                .Add("AccStatus", Type.GetType("System.String"))
            End With
            '*** TABLE (DataTable) TBLCONTROLDEF    *** TblCode="COM_CNDF"
            dsFlds.Tables.Add("TBLCONTROLDEF")
            dRow = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dRow)
            colColl = dsFlds.Tables("TBLCONTROLDEF").Columns
            With colColl
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With

            '*** TABLE (DataTable) TBLOMTASK    ***
            dsFlds.Tables.Add("TBLOMTASK")
            dRow = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(dRow)
            colColl = dsFlds.Tables("TBLOMTASK").Columns
            With colColl
                ' These column names must match the ones read in FnOMTaskGroupsProp.
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With

            Exit Function
        Catch
            Throw
        End Try
    End Function
#End Region
End Class
