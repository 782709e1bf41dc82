Imports System.Web.UI
Partial Public Class UL_NPA_Migration_Add
    Inherits System.Web.UI.Page

#Region "GENERATED CODE: Generated Control Declarations. DO NOT EDIT!"

#End Region

#Region "GENERATED CODE: Private stuff used by the generated code."
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            If Ctrl.Checked = True Then
                FnRtnBlnValue = "Y"

            Else
                FnRtnBlnValue = "N"
            End If
        Catch
            Throw
        End Try
    End Function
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
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try
            'Trace nulls
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If

                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            FnChkDBNull = Trim(strValue)
        Catch
            Throw
        End Try
    End Function

    Private Function FnVerifyChildPage()
        Try

            If Request.QueryString("CHILD") Is Nothing Then
                IsChildPage = False
            ElseIf Request.QueryString("CHILD") = "YES" Then
                IsChildPage = True

            ElseIf Request.QueryString("CHILD") = "NO" Then
                IsChildPage = False
            End If
            Me.ViewState("IsChildPage") = IsChildPage
        Catch
            Throw
        End Try
    End Function


    Private Function FnGetItAction()

        Try
            Dim CurrQryStrVal As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(CurrQryStrVal & "PrntTlBarAXN") Is Nothing AndAlso Not Session(CurrQryStrVal & "CALLED") Is Nothing Then
                FnChangeColValues("evOprtnTag", CStr(Session(CurrQryStrVal & "PrntTlBarAXN")), False)

                ProcRetKeyFldValFrmSes(CStr(Session(CurrQryStrVal & "CALLED")))

            End If

            'evOprtnTag = Entry Variable for Operation Tag


        Catch
            Throw
        End Try
    End Function

    'Procedure  to get the properties of a Task Group from a Dataset
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim CtlID, Enable, [Readonly] As String
            Dim Visible, RowHide, ClearCtl As String
            Dim RowCount As Integer
            Dim TabDataCount As Integer
            Dim drFlds As DataRow
            Dim ReturnOMTaskGroups As String
            Dim FocusToCtrl As String
            ' Loop around all records in the Dataset for Task Groups & 
            ' get the Properties & values for each row
            RowCount = dsFlds.Tables("TBLOMTASK").Rows.Count() - 1
            For TabDataCount = 0 To RowCount
                drFlds = dsFlds.Tables("TBLOMTASK").Rows(TabDataCount)
                'Initialize variables
                CtlID = Trim(FnChkDBNull(drFlds("CTLID"), "String"))

                Enable = LCase(Trim(FnChkDBNull(drFlds("ENABLE"), "String")))
                Visible = LCase(Trim(FnChkDBNull(drFlds("VISIBLE"), "String")))
                [Readonly] = LCase(Trim(FnChkDBNull(drFlds("READONLY"), "String")))
                RowHide = LCase(Trim(FnChkDBNull(drFlds("ROWHIDE"), "String")))
                ClearCtl = LCase(Trim(FnChkDBNull(drFlds("CLEARCTL"), "String")))
                FocusToCtrl = Trim(FnChkDBNull(drFlds("FOCUSTOCTRL"), "String"))
                If CtlID <> "" Then
                    ReturnOMTaskGroups = ReturnOMTaskGroups & "FnTaskGroupsProp('" & CtlID & "','" & Enable & "','" & Visible & "','" & [Readonly] & "','" & RowHide & "','" & ClearCtl & "')" & vbCrLf
                    If FocusToCtrl <> "" Then
                        ViewState("FocusToCtrl") = FocusToCtrl
                    End If
                End If
                drFlds = Nothing
            Next TabDataCount
            Return ReturnOMTaskGroups
        Catch
            Throw
        End Try
    End Function

    'Gets the Properties of a Task Group from OMTABLES into JavaScript called FnTaskGroupProp
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim StrTaskGroupsProp As String

            StrTaskGroupsProp = FnOMTaskGroupsProp(dsFlds)
            'Check whether any Task Group has any property. If not 
            'then don't register the Startup script
            If StrTaskGroupsProp <> "" Then
                'Check whether function FnTaskGroupProp has already been registered.
                'If not then register the startup script for the special task. If it
                'has already been registered then register it with a different name
                'and call the function with different name to avoid duplicate function
                'definition
                If Not IsStartupScriptRegistered("OMTask") Then
                    ViewState("OMTaskGroup") = StrTaskGroupsProp
                    ProcRegStartOMTask(StrTaskGroupsProp, False)
                Else
                    ViewState("OMTaskGroup") = StrTaskGroupsProp
                    ProcRegStartOMTask(StrTaskGroupsProp, True)
                End If
                If ViewState("FocusToCtrl") <> Nothing Then
                    SetFocus(CStr(ViewState("FocusToCtrl")))
                End If

            End If
        Catch
            Throw
        End Try
    End Function
    Private Function FnAsgnCaptn(ByRef xmlDoc As Xml.XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            'Do we need to update Caption from the Data Island or Node below from Page Control
            Dim CtrlCapnColl As Xml.XmlNodeList
            Dim CtrlModCaptn As Xml.XmlNode
            Dim strPath As String
            Dim IsCapnUpdated As Boolean = False

            If ResValue <> Nothing Then
                strPath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                CtrlModCaptn = xmlDoc.SelectSingleNode(strPath)
                If Not IsNothing(CtrlModCaptn) Then
                    CtrlCapnColl = CtrlModCaptn.ParentNode.SelectNodes("PageCtlCaption")
                    If CtrlCapnColl.Count > 0 Then
                        CtrlCapnColl.Item(0).InnerText = ResValue
                        IsCapnUpdated = True

                    End If
                End If
            End If
            If IsCapnUpdated Then
                FnAsgnCaptn = ResValue
            Else
                FnAsgnCaptn = strCaptn
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnAssgnSessValFrmOM()
        Try

            If FnRtnColValue("evOMSessionValue") <> "" Then
                Dim arrKeyValues() As String
                Dim ConstCount As Integer
                arrKeyValues = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For ConstCount = 0 To arrKeyValues.Length - 1

                    If arrKeyValues(ConstCount) <> "" Then

                        Dim arrKeyVal() As String
                        arrKeyVal = FnSplit(arrKeyValues(ConstCount), "|")

                        If arrKeyVal(0) <> "" Then
                            Session(arrKeyVal(0)) = arrKeyVal(1)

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


            FnSplit = Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function


    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
        Catch
            Throw
        End Try
    End Function

    Private Function FnRecModifyStatus(Optional ByVal IsFrmErrMsg As Boolean = False)
        Try
            If IsFrmErrMsg = False Then
                If HdnDynTlBrChange.Value <> "" Then
                    Dim chkArr() As String
                    chkArr = Split(HdnDynTlBrChange.Value, "#")
                    If chkArr(0) <> ToolTxt.Value Then
                        ViewState("DynTlBar") = HdnDynTlBrChange.Value
                        HdnDynTlBrChange.Value = ""
                    End If

                End If
            Else
                If ViewState("DynTlBar") <> "" Then
                    Dim chkArr() As String

                    chkArr = Split(ViewState("DynTlBar"), "#")
                    If chkArr(0) = ToolTxt.Value Then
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

#Region "GENERATED CODE: Data Functions"
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Dim ConstCount As Integer
        Try
            'Format of the key fields are Page Qry String,Target Page Name,Screen Name and Tool bar Operation Action
            Dim arrKeyValues() As String
            arrKeyValues = Split(KeyWords, StrSeperator)
            '-------------------------
            For ConstCount = 3 To arrKeyValues.Length - 1

                Select Case ConstCount

                    Case 3
                        TXTBrID.Text = arrKeyValues(3)

                    Case 4
                        TTDFromDt.Text = arrKeyValues(4)

                    Case 5
                        TTDToDt.Text = arrKeyValues(5)

                End Select

            Next
            '-------------------------
            If arrKeyValues.Length > 2 Then
                Select Case arrKeyValues(2)
                    Case "C"
                        ToolTxt.Value = arrKeyValues(2)
                        FnToolbarActions("M", True)
                    Case ""
                        ToolTxt.Value = "Z"
                        FnToolbarActions("Z", True)
                    Case Else
                        ToolTxt.Value = arrKeyValues(2)
                        FnToolbarActions(ToolTxt.Value, True)
                End Select
            Else
                ToolTxt.Value = "Z"
            End If
        Catch
            Throw
        End Try
    End Function
    Public Function FnAsgnSessionVar()
        Try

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

    Public Function FnRetSessionVar()

        Try
            'In case it comes to refresh from the Child or Linked Tab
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

    Public Function FnSaveValues()
        Try
            Dim StrArray() As String
            Dim retStr As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), False)

            StrArray = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            retStr = StrArray(0)
            FnExecuteTask(False)
            Return retStr

        Catch
            Throw
        End Try
    End Function
    Public Function FnRetValues() As String
        Try
            Dim StrArray() As String
            Dim retStr As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), False)


            StrArray = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            retStr = StrArray(0)

            FnExecuteTask(False)
            Return (retStr)

        Catch
            Throw
        End Try
    End Function
    Public Function FnGetUnauthorised() As String
        Try
            Dim StrArray() As String
            Dim retStr As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), False)
            'Retrieving For Modify
            StrArray = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            retStr = StrArray(0)

            FnExecuteTask(False)
            Return (retStr)

        Catch
            Throw
        End Try
    End Function
    Public Function FnGetHistoryValues() As String
        Try
            Dim StrArray() As String
            Dim retStr As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), False)
            'Retrieving For Modify
            StrArray = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            retStr = StrArray(0)

            FnExecuteTask(False)
            Return (retStr)

        Catch
            Throw
        End Try
    End Function
    Public Function FnGetDraftValues() As String
        Try
            Dim StrArray() As String
            Dim retStr As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), False)
            'Retrieving For Modify
            StrArray = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            retStr = StrArray(0)

            FnExecuteTask(False)
            Return (retStr)

        Catch
            Throw
        End Try
    End Function
    Public Function FnDeleteValues() As String
        Try
            Dim StrArray() As String
            Dim retStr As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) + "  " + Now.TimeOfDay.ToString(), False)
            StrArray = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)

            objXmlMsg.FuncGetXMLString(StrArray(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            retStr = StrArray(0)

            FnExecuteTask(False)
            Return retStr

        Catch
            Throw
        End Try
    End Function
    Public Function FnInitDataset()
        Try

            dsFlds = New DataSet()
            dsFlds.DataSetName = "DETAIL"
            '-----------------------------------------------
            ' Added for Dataset
            '-----------------------------------------------
            Dim drFlds As DataRow
            Dim dtFlds As DataColumnCollection

            dsFlds.Tables.Add("TBLCONTROL")
            drFlds = dsFlds.Tables("TBLCONTROL").NewRow()
            dsFlds.Tables("TBLCONTROL").Rows.Add(drFlds)
            dtFlds = dsFlds.Tables("TBLCONTROL").Columns
            With dtFlds
                .Add("DBrID", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("DFromDt", System.Type.GetType("System.String"))
                .Add("FromDt", System.Type.GetType("System.String"))
                .Add("DToDt", System.Type.GetType("System.String"))
                .Add("ToDt", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("BusnsDt", System.Type.GetType("System.String"))
            End With
            dsFlds.Tables.Add("TBLCONTROLDEF")
            drFlds = dsFlds.Tables("TBLCONTROLDEF").NewRow()
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drFlds)
            dtFlds = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dtFlds
                .Add("HDU_PK_ID", System.Type.GetType("System.String"))
                .Add("URL", System.Type.GetType("System.String"))
                .Add("DynTlBrChange", System.Type.GetType("System.String"))
                .Add("DisableAll", System.Type.GetType("System.String"))
            End With
            dsFlds.Tables.Add("TBLOMTASK")
            drFlds = dsFlds.Tables("TBLOMTASK").NewRow()
            dsFlds.Tables("TBLOMTASK").Rows.Add(drFlds)
            dtFlds = dsFlds.Tables("TBLOMTASK").Columns
            With dtFlds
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
    Public Function FnAssignToDataset()
        Try
            Dim drFlds As DataRow
            Dim drPhyDtLs As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drPhyDtLs = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drPhyDtLs)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("DBrID") = DTXTBrID.Text
                .Item("BrID") = TXTBrID.Text
                .Item("DFromDt") = DTTDFromDt.Text
                .Item("FromDt") = TTDFromDt.Text
                .Item("DToDt") = DTTDToDt.Text
                .Item("ToDt") = TTDToDt.Text
                .Item("OprBrID") = HDNOprBrID.Value
                .Item("BusnsDt") = HDNBusnsDt.Value
            End With


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drFlds = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drFlds)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value
                .Item("URL") = HDN_URL.Value
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value
                .Item("DisableAll") = HDNDisableAll.Value
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drPhyDtLs = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drPhyDtLs)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
#End Region


End Class
