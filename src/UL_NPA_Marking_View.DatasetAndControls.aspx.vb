' Moves values between the page's controls and row 0 of five tables in dsFlds, and runs server
' round trips that send that dataset as XML. FnAssignToDataset copies controls into the rows and
' FnRetriveFromDs copies them back; both first add an empty row to any table that has none, so
' Rows(0) can be read. FnExecuteValues, FnPrintValues and FnUIEventRtnFuncs save the screen, stamp
' evDateTime, send the XML through objOMan, load the reply back into dsFlds and call
' FnExecuteTask; FnPageInitFuncs does the same but skips the save. FnExecuteTask turns the
' pipe-separated evTaskName into browser script and server-side task calls. FnShowNonKeyFlds
' switches the page between entering keys and entering details.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports TTDateWeb
Imports System.Runtime.InteropServices
Imports TTtext
Imports WELNONO.OM_NPA

Partial Public Class UL_NPA_Marking_View : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes the current screen into row 0 of each table, in the same table order FnRetriveFromDs
    ''' reads them back. Every column set here needs a matching line there, or the value is lost on
    ''' the next reload.
    ''' </summary>
    Public Function FnAssignToDataset()

        Try
            ' Rows(0) throws when the table is empty, so a blank row is added before any column is
            ' written.
            If dsFlds.Tables("NPA_tAcctDetl").Rows.Count <= 0 Then
                Dim drowNPA_tAcctDetl As DataRow
                drowNPA_tAcctDetl = dsFlds.Tables("NPA_tAcctDetl").NewRow()
                dsFlds.Tables("NPA_tAcctDetl").Rows.Add(drowNPA_tAcctDetl)
            End If


            With dsFlds.Tables("NPA_tAcctDetl").Rows(0)
                .Item("DBrID") = DTXTBrID.Text
                .Item("BrID") = TXTBrID.Text
                .Item("DPrdID") = DTXTPrdID.Text
                .Item("PrdID") = TXTPrdID.Text
                .Item("DAcctID") = DTXTAcctID.Text
                .Item("AcctID") = TXTAcctID.Text
                .Item("NPADt") = TTDNPADt.Text
                .Item("NPAAmount") = VLBNPAAmount.Text
                .Item("RegularizeDt") = VLBRegularizeDt.Text
                ' Remarks is stored encoded, and FnRetriveFromDs decodes it, so the two calls must
                ' stay paired.
                .Item("Remarks") = objEncoder.Encode(MULRemarks.Text)
            End With


            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drowTBLCONTROL As DataRow
                drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            End If


            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = HDNOprBrID.Value
                .Item("HDNOldDt") = HDNHDNOldDt.Value
                .Item("BusnsDt") = HDNBusnsDt.Value
                ' The balances go in as NumericValue rather than Text, and are read back with the
                ' "Double" label.
                .Item("Realbal") = TTCRealbal.NumericValue
                .Item("shadowbal") = TTCshadowbal.NumericValue
            End With


            If dsFlds.Tables("LON_tInstEnt").Rows.Count <= 0 Then
                Dim drowLON_tInstEnt As DataRow
                drowLON_tInstEnt = dsFlds.Tables("LON_tInstEnt").NewRow()
                dsFlds.Tables("LON_tInstEnt").Rows.Add(drowLON_tInstEnt)
            End If


            With dsFlds.Tables("LON_tInstEnt").Rows(0)
                .Item("AccStatus") = TXTAccStatus.Text
            End With


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drowTBLCONTROLDEF As DataRow
                drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            End If


            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value
                .Item("URL") = HDN_URL.Value
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value
                .Item("DisableAll") = HDNDisableAll.Value
            End With


            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowTBLOMTASK As DataRow
                drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            End If

            ' The TBLOMTASK row is created first, so ProcClearOMTaskDS has a row to work on when
            ' it receives the whole dataset.
            Call ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Reverse of FnAssignToDataset. The status-bar texts come from FnRtnColValue, then each column
    ''' goes through FnChkDBNull with a type label before it reaches its control. It ends with
    ''' FnGetOMTaskGroup, after every table has a row.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try

            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            If dsFlds.Tables("NPA_tAcctDetl").Rows.Count <= 0 Then
                Dim drowNPA_tAcctDetl As DataRow
                drowNPA_tAcctDetl = dsFlds.Tables("NPA_tAcctDetl").NewRow()
                dsFlds.Tables("NPA_tAcctDetl").Rows.Add(drowNPA_tAcctDetl)
            End If
            With dsFlds.Tables("NPA_tAcctDetl").Rows(0)
                DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                DTXTPrdID.Text = FnChkDBNull(.Item("DPrdID"), "String")
                TXTPrdID.Text = FnChkDBNull(.Item("PrdID"), "String")
                DTXTAcctID.Text = FnChkDBNull(.Item("DAcctID"), "String")
                TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                TTDNPADt.Text = FnChkDBNull(.Item("NPADt"), "String")
                VLBNPAAmount.Text = FnChkDBNull(.Item("NPAAmount"), "String")
                VLBRegularizeDt.Text = FnChkDBNull(.Item("RegularizeDt"), "String")
                MULRemarks.Text = objEncoder.Decode(FnChkDBNull(.Item("Remarks"), "String"))
            End With


            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drowTBLCONTROL As DataRow
                drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                HDNHDNOldDt.Value = FnChkDBNull(.Item("HDNOldDt"), "String")
                HDNBusnsDt.Value = FnChkDBNull(.Item("BusnsDt"), "String")
                ' The balance columns use the "Double" label, while all other columns use
                ' "String".
                TTCRealbal.Text = FnChkDBNull(.Item("Realbal"), "Double")
                TTCshadowbal.Text = FnChkDBNull(.Item("shadowbal"), "Double")
            End With


            If dsFlds.Tables("LON_tInstEnt").Rows.Count <= 0 Then
                Dim drowLON_tInstEnt As DataRow
                drowLON_tInstEnt = dsFlds.Tables("LON_tInstEnt").NewRow()
                dsFlds.Tables("LON_tInstEnt").Rows.Add(drowLON_tInstEnt)
            End If
            With dsFlds.Tables("LON_tInstEnt").Rows(0)
                TXTAccStatus.Text = FnChkDBNull(.Item("AccStatus"), "String")
            End With


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drowTBLCONTROLDEF As DataRow
                drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With


            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowTBLOMTASK As DataRow
                drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            End If
            Call FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try

    End Function

    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blanks only the detail controls and some hidden fields. The key controls and HDNOprBrID and
    ''' HDNBusnsDt keep their values, and dsFlds is not touched, so a later FnAssignToDataset writes
    ''' the blanks into the dataset.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            VLBNPAAmount.Text = ""
            VLBRegularizeDt.Text = ""
            MULRemarks.Text = objEncoder.Decode("")
            HDNHDNOldDt.Value = ""
            TXTAccStatus.Text = ""
            TTCRealbal.Text = ""
            TTCshadowbal.Text = ""
            HDN_HDU_PK_ID.Value = ""
            HDN_URL.Value = ""
            HdnDynTlBrChange.Value = ""
            HDNDisableAll.Value = ""
        Catch
            Throw
        End Try
    End Function

    Public Function FnClearParentFrmKeyCtls()

        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears the product, account and NPA date keys with their D-prefixed partners. The branch
    ''' pair (DTXTBrID, TXTBrID) is kept, so the branch survives a key reset.
    ''' </summary>
    Public Function FnClearKeyCtls()

        Try
            DTXTPrdID.Text = ""
            TXTPrdID.Text = ""
            DTXTAcctID.Text = ""
            TXTAcctID.Text = ""
            TTDNPADt.Text = ""

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gives focus to VLBNPAAmount only while it is enabled. Child and standalone pages act the
    ''' same way here.
    ''' </summary>
    Public Function FnFocusToFirstCtl()

        Try
            If IsChildPage = True Then
                If VLBNPAAmount.Enabled = True Then
                    SetFocus("VLBNPAAmount")
                End If
            Else
                If VLBNPAAmount.Enabled = True Then
                    SetFocus("VLBNPAAmount")
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)

        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Switches only the detail inputs. The D-prefixed key partners and the hidden fields are never
    ''' disabled by this method.
    ''' </summary>
    Public Function FnEnableCtls(ByVal Enabled As Boolean)

        Try
            VLBNPAAmount.Enabled = Enabled
            VLBRegularizeDt.Enabled = Enabled
            MULRemarks.Enabled = Enabled
            TXTAccStatus.Enabled = Enabled
            TTCRealbal.Enabled = Enabled
            TTCshadowbal.Enabled = Enabled


        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)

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

        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Switches the editable key inputs for branch, product, account and NPA date. FnShowNonKeyFlds
    ''' always passes the opposite of what it gives FnEnableCtls.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)

        Try

            TXTBrID.Enabled = Enabled
            TXTPrdID.Enabled = Enabled
            TXTAcctID.Enabled = Enabled
            TTDNPADt.Enabled = Enabled

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)

        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Switches the three find buttons. Disabled is set to the inverse of Enabled, and the Class
    ''' attribute is removed before a new one is added, so each button ends up styled as either find
    ''' or finddisabled to match its state.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)

        Try


            TTFTXTBrID.Disabled = Not (Enabled)
            TTFTXTPrdID.Disabled = Not (Enabled)
            TTFTXTAcctID.Disabled = Not (Enabled)
            TTFTXTBrID.Attributes.Remove("Class")
            TTFTXTPrdID.Attributes.Remove("Class")
            TTFTXTAcctID.Attributes.Remove("Class")

            If Enabled = True Then
                TTFTXTBrID.Attributes.Add("Class", "find")
                TTFTXTPrdID.Attributes.Add("Class", "find")
                TTFTXTAcctID.Attributes.Add("Class", "find")
            Else
                TTFTXTBrID.Attributes.Add("Class", "finddisabled")
                TTFTXTPrdID.Attributes.Add("Class", "finddisabled")
                TTFTXTAcctID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)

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
    ''' Does something only when SetXml is True. It then copies column CtlName of row 0 of TableName
    ''' into Hdnxml, and it throws if the table has no rows or no such column.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)

        Try
            If SetXml = True Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets row 0 of each table without touching the controls, creating rows as needed just as
    ''' FnAssignToDataset does. Text columns become empty strings and the two balances become 0.
    ''' </summary>
    Public Function FnClearDataset()

        Try
            If dsFlds.Tables("NPA_tAcctDetl").Rows.Count <= 0 Then
                Dim drowNPA_tAcctDetl As DataRow
                drowNPA_tAcctDetl = dsFlds.Tables("NPA_tAcctDetl").NewRow()
                dsFlds.Tables("NPA_tAcctDetl").Rows.Add(drowNPA_tAcctDetl)
            End If

            With dsFlds.Tables("NPA_tAcctDetl").Rows(0)
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DPrdID") = ""
                .Item("PrdID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("NPADt") = ""
                .Item("NPAAmount") = ""
                .Item("RegularizeDt") = ""
                .Item("Remarks") = ""
            End With

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drowTBLCONTROL As DataRow
                drowTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow()
                dsFlds.Tables("TBLCONTROL").Rows.Add(drowTBLCONTROL)
            End If

            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = ""
                .Item("HDNOldDt") = ""
                .Item("BusnsDt") = ""
                ' The balances get the number 0 rather than text, which fits the NumericValue and
                ' "Double" handling used elsewhere.
                .Item("Realbal") = 0
                .Item("shadowbal") = 0
            End With

            If dsFlds.Tables("LON_tInstEnt").Rows.Count <= 0 Then
                Dim drowLON_tInstEnt As DataRow
                drowLON_tInstEnt = dsFlds.Tables("LON_tInstEnt").NewRow()
                dsFlds.Tables("LON_tInstEnt").Rows.Add(drowLON_tInstEnt)
            End If

            With dsFlds.Tables("LON_tInstEnt").Rows(0)
                .Item("AccStatus") = ""
            End With

            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drowTBLCONTROLDEF As DataRow
                drowTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drowTBLCONTROLDEF)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drowTBLOMTASK As DataRow
                drowTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(drowTBLOMTASK)
            End If

            Call ProcClearOMTaskDS(dsFlds)

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' ShwNonKeyflds True turns on the detail and sub controls and turns off the key and sub-key
    ''' ones; False does the reverse. For example, FnShowNonKeyFlds(True) disables TXTBrID, enables
    ''' VLBNPAAmount and focuses it. On a child page every parent-frame group is disabled, whatever
    ''' the argument.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)

        Try


            If IsChildPage = True Then
                ' A child page never enables parent-frame controls, whatever mode is asked for.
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
            ' Focus follows the group that was just enabled, and callers can skip it by passing
            ' IsSetFocus False.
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
    ''' Focuses TXTBrID only while it is enabled, which is after FnShowNonKeyFlds(False) has run.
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
    ''' Saves the screen to dsFlds, stamps evDateTime, and sends the dataset XML to
    ''' objOMan.FnSetToDB. The returned array holds the result text at index 0 and the reply XML at
    ''' index 1, and the reply XML is loaded back into dsFlds. The controls are not refreshed here;
    ''' FnRetriveFromDs does that.
    ''' </summary>
    Public Function FnExecuteValues()
        Try
            Call FnAssignToDataset()
            ' evDateTime is the date in Global_asax.DateFormat, two spaces, then TimeSpan text.
            ' For example, 14:05:09 plus a fraction gives a value ending in "14:05:09.1234567".
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Dim strResult As String
            Dim strRtnArr() As String
            ' FnAssignToDataset must run before this point, or the XML would carry stale dataset
            ' values instead of what is on screen.
            strRtnArr = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            ' The reply overwrites dsFlds, so evTaskName and every other column now hold the
            ' server's values.
            Call objXmlMsg.FuncGetXMLString(strRtnArr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strResult = strRtnArr(0)
            ' FnExecuteTask runs after the reply is loaded, so it reads the task list the server
            ' returned.
            Call FnExecuteTask()
            Return strResult
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as FnExecuteValues, including the same FnSetToDB call and the same
    ''' result handling.
    ''' </summary>
    Public Function FnPrintValues()
        Try
            Call FnAssignToDataset()
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Dim strResult As String
            Dim strRtnArr() As String
            strRtnArr = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            Call objXmlMsg.FuncGetXMLString(strRtnArr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strResult = strRtnArr(0)
            Call FnExecuteTask()
            Return strResult
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same steps as FnExecuteValues, but the dataset goes to FnCallFrmUIEvent together with the
    ''' name of the control and the event that fired.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            Call FnAssignToDataset()
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Dim strResult As String
            Dim strRtnArr() As String
            strRtnArr = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            Call objXmlMsg.FuncGetXMLString(strRtnArr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strResult = strRtnArr(0)
            Call FnExecuteTask()
            Return strResult
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' There is no FnAssignToDataset call, so the dataset is sent as it stands and not what the
    ''' controls show.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            Call FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString(), False)
            Dim strResult As String
            Dim strRtnArr() As String
            strRtnArr = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            Call objXmlMsg.FuncGetXMLString(strRtnArr(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            strResult = strRtnArr(0)
            Call FnExecuteTask()
            Return strResult
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits Value on "|". With a FnName it builds one script call per item, for example "A|B"
    ''' with "FnExecuteTasks" gives "FnExecuteTasks('A');FnExecuteTasks('B');". With an empty FnName
    ''' it passes each item to FnExeCuteServerTasks instead and returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim I As Integer
            Dim ArrStr() As String
            ArrStr = Split(Value, "|")
            Dim TaskLength As Integer = ArrStr.Length - 1

            ' A trailing "|" yields an empty last item. In "A|", that item becomes
            ' FnExecuteTasks('') or an empty server task.
            For I = 0 To TaskLength
                If FnName <> "" Then
                    FnSplitTaskGrp += FnName & "('" & ArrStr(I) & "');"
                Else
                    Call FnExeCuteServerTasks(ArrStr(I))
                End If
            Next
            Return FnSplitTaskGrp
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Keeps evTaskName in ViewState("ScrTaskName"). When it is non-empty, the method registers a
    ''' browser script that calls FnExecuteTasks for each task, runs the same tasks on the server,
    ''' then calls AsgnEntColintoStorage. IsFromPB only picks the script key.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim strTaskScript As String = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    ' RegisterStartupScript ignores a key that is already registered, so a second
                    ' call in the same request under the same key adds no script.
                    RegisterStartupScript("ExecuteTask", strTaskScript)
                Else
                    RegisterStartupScript("DefaultExecuteTask", strTaskScript)
                End If
                ' The server-side pass runs after the script is built, on the same task list, and
                ' both sides see every task.
                Call FnSplitTaskGrp(Me.ViewState("ScrTaskName"), "")

                Call AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a fixed XML table of 14 entries. Each entry maps a dataset column name (not a
    ''' control ID) to its display caption, and PGCaption holds the page title. The D-prefixed
    ''' columns and the TBLCONTROLDEF columns have no entry.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            FnXMLforCaption = "<DETAIL>  <Table>    <PageCtlName>AccStatus</PageCtlName>    <PageCtlCaption>Acct. Status</PageCtlCaption>  </Table>  <Table>    <PageCtlName>AcctID</PageCtlName>    <PageCtlCaption>AcctID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BrID</PageCtlName>    <PageCtlCaption>BrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>BusnsDt</PageCtlName>    <PageCtlCaption>BusnsDt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>HDNOldDt</PageCtlName>    <PageCtlCaption>HDNOldDt</PageCtlCaption>  </Table>  <Table>    <PageCtlName>NPAAmount</PageCtlName>    <PageCtlCaption>NPA Amount</PageCtlCaption>  </Table>  <Table>    <PageCtlName>NPADt</PageCtlName>    <PageCtlCaption>NPA Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>OprBrID</PageCtlName>    <PageCtlCaption>OprBrID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PGCaption</PageCtlName>    <PageCtlCaption>NPA Marking</PageCtlCaption>  </Table>  <Table>    <PageCtlName>PrdID</PageCtlName>    <PageCtlCaption>PrdID</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Realbal</PageCtlName>    <PageCtlCaption>Real Balance</PageCtlCaption>  </Table>  <Table>    <PageCtlName>RegularizeDt</PageCtlName>    <PageCtlCaption>Regularize Date</PageCtlCaption>  </Table>  <Table>    <PageCtlName>Remarks</PageCtlName>    <PageCtlCaption>Remarks</PageCtlCaption>  </Table>  <Table>    <PageCtlName>shadowbal</PageCtlName>    <PageCtlCaption>Shadow Balance</PageCtlCaption>  </Table></DETAIL>"
        Catch
            Throw
        End Try
    End Function

End Class
