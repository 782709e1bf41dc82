' The code moves values between this page's input and hidden controls and the first row of each
' table in the shared dataset dsFlds, and it enables, clears and focuses those controls.
' FnAssignToDataset copies control values into the rows and FnRetriveFromDs copies them back. Both
' first add an empty row to any of the five tables that has none, so that row 0 can be indexed.
' The server-call paths stamp evDateTime, serialize dsFlds with objXmlMsg, pass the string to
' objOMan, load the returned string back into dsFlds, and then run FnExecuteTask. FnExecuteTask
' turns the task list in the evTaskName column into a client startup script and server-side task
' calls. Every method rethrows any exception unchanged.
Imports System.Web.UI.WebControls
Imports System
#Region " Namespaces copied from Base Page "
Imports System.Data
Imports System.Web.UI
Imports System.Text
Imports System.Web.HttpContext
Imports System.Math
Imports System.Web.HttpUtility
#End Region
Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

#Region "GloBal Declarations"
#End Region

#Region " Events Declarations "
#End Region

#Region "Dataset Assignemnts--Generated Code End"

    ''' <summary>
    ''' Copies the current control values into row 0 of NPA_tAcctDetl, TBLCONTROL, LON_tInstEnt and
    ''' TBLCONTROLDEF. FnExecuteValues, FnPrintValues and FnUIEventRtnFuncs call it before
    ''' serializing dsFlds, so the data they send reflects what is on screen. Key IDs are written to
    ''' both the D-prefixed column and the plain column, each from its own control.
    ''' </summary>
    Public Function FnAssignToDataset()
        Try
            ' A blank row is added only when the table is empty, because the With block indexes
            ' Rows(0) and would throw on an empty table. When rows already exist, only row 0 is
            ' overwritten and any further rows are left as they are.
            If dsFlds.Tables("NPA_tAcctDetl").Rows.Count <= 0 Then
                Dim drNPA_tAcctDetl As DataRow
                drNPA_tAcctDetl = dsFlds.Tables("NPA_tAcctDetl").NewRow
                dsFlds.Tables("NPA_tAcctDetl").Rows.Add(drNPA_tAcctDetl)
            End If
            With dsFlds.Tables("NPA_tAcctDetl").Rows(0)
                .Item("DBrID") = Me.DTXTBrID.Text.ToString
                .Item("BrID") = Me.TXTBrID.Text.ToString
                .Item("DPrdID") = Me.DTXTPrdID.Text.ToString
                .Item("PrdID") = Me.TXTPrdID.Text.ToString
                .Item("DAcctID") = Me.DTXTAcctID.Text.ToString
                .Item("AcctID") = Me.TXTAcctID.Text.ToString
                .Item("NPADt") = Me.TTDNPADt.Text.ToString
                ' Numeric controls supply NumericValue rather than Text, so the amount column gets
                ' a number. FnClearDataset matches this by resetting the same column to 0 instead
                ' of an empty string.
                .Item("NPAAmount") = Me.TTNNPAAmount.NumericValue
                .Item("RegularizeDt") = Me.TTDRegularizeDt.Text.ToString
                ' Remarks is stored after objEncoder.Encode, and FnRetriveFromDs applies
                ' objEncoder.Decode when reading it back. Change both places together or the text
                ' will not round-trip.
                .Item("Remarks") = objEncoder.Encode(Me.MULRemarks.Text.ToString())
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drTBLCONTROL As DataRow
                drTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                ' Hidden-field values are taken from Value, not Text, and stored as strings in
                ' TBLCONTROL.
                .Item("OprBrID") = Me.HDNOprBrID.Value.ToString
                .Item("HDNOldDt") = Me.HDNHDNOldDt.Value.ToString
                .Item("BusnsDt") = Me.HDNBusnsDt.Value.ToString
                .Item("RealBal") = Me.TTCRealBal.NumericValue
                .Item("ShadowBal") = Me.TTCShadowBal.NumericValue
            End With
            If dsFlds.Tables("LON_tInstEnt").Rows.Count <= 0 Then
                Dim drLON_tInstEnt As DataRow
                drLON_tInstEnt = dsFlds.Tables("LON_tInstEnt").NewRow
                dsFlds.Tables("LON_tInstEnt").Rows.Add(drLON_tInstEnt)
            End If
            With dsFlds.Tables("LON_tInstEnt").Rows(0)
                .Item("AccStatus") = Me.TXTAccStatus.Text.ToString
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drTBLCONTROLDEF As DataRow
                drTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = Me.HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = Me.HDN_URL.Value.ToString
                .Item("DynTlBrChange") = Me.HdnDynTlBrChange.Value.ToString
                .Item("DisableAll") = Me.HDNDisableAll.Value.ToString
            End With
            ' No control writes into TBLOMTASK here; it only gets its guard row before
            ' ProcClearOMTaskDS is called with the whole dataset.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drTBLOMTASK As DataRow
                drTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drTBLOMTASK)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "User defined functions"
    '-----------------------------------------------------------------------------------------------------
    '------                                  User defined functions     
    '-----------------------------------------------------------------------------------------------------

#Region "Dataset Manipulations--Generated Code whole function : FnRetriveFromDs()"
    '%TableDecStart%  :Don Not Delete this Comment 
    ''This Function is generated once only
    Public Function FnRetriveFromDs()
        ' The reverse of FnAssignToDataset: row 0 of each table fills the matching controls, and
        ' every column value passes through FnChkDBNull with a type label.
        Try
            ' The four status labels take their text from FnRtnColValue by column name, separately
            ' from the table rows read below.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")
            ' Reading uses the same empty-table guard, so a page with no loaded data still gets a
            ' row 0. The controls then receive whatever FnChkDBNull returns for that row's unset
            ' columns.
            If dsFlds.Tables("NPA_tAcctDetl").Rows.Count <= 0 Then
                Dim drNPA_tAcctDetl As DataRow
                drNPA_tAcctDetl = dsFlds.Tables("NPA_tAcctDetl").NewRow
                dsFlds.Tables("NPA_tAcctDetl").Rows.Add(drNPA_tAcctDetl)
            End If
            With dsFlds.Tables("NPA_tAcctDetl").Rows(0)
                Me.DTXTBrID.Text = FnChkDBNull(.Item("DBrID"), "String")
                Me.TXTBrID.Text = FnChkDBNull(.Item("BrID"), "String")
                Me.DTXTPrdID.Text = FnChkDBNull(.Item("DPrdID"), "String")
                Me.TXTPrdID.Text = FnChkDBNull(.Item("PrdID"), "String")
                Me.DTXTAcctID.Text = FnChkDBNull(.Item("DAcctID"), "String")
                Me.TXTAcctID.Text = FnChkDBNull(.Item("AcctID"), "String")
                Me.TTDNPADt.Text = FnChkDBNull(.Item("NPADt"), "String")
                ' Numeric columns are read with the "Double" label into Text, which mirrors the
                ' NumericValue writes in FnAssignToDataset.
                Me.TTNNPAAmount.Text = FnChkDBNull(.Item("NPAAmount"), "Double")
                Me.TTDRegularizeDt.Text = FnChkDBNull(.Item("RegularizeDt"), "String")
                Me.MULRemarks.Text = objEncoder.Decode(FnChkDBNull(.Item("Remarks"), "String"))
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drTBLCONTROL As DataRow
                drTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                Me.HDNOprBrID.Value = FnChkDBNull(.Item("OprBrID"), "String")
                Me.HDNHDNOldDt.Value = FnChkDBNull(.Item("HDNOldDt"), "String")
                Me.HDNBusnsDt.Value = FnChkDBNull(.Item("BusnsDt"), "String")
                Me.TTCRealBal.Text = FnChkDBNull(.Item("RealBal"), "Double")
                Me.TTCShadowBal.Text = FnChkDBNull(.Item("ShadowBal"), "Double")
            End With
            If dsFlds.Tables("LON_tInstEnt").Rows.Count <= 0 Then
                Dim drLON_tInstEnt As DataRow
                drLON_tInstEnt = dsFlds.Tables("LON_tInstEnt").NewRow
                dsFlds.Tables("LON_tInstEnt").Rows.Add(drLON_tInstEnt)
            End If
            With dsFlds.Tables("LON_tInstEnt").Rows(0)
                Me.TXTAccStatus.Text = FnChkDBNull(.Item("AccStatus"), "String")
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drTBLCONTROLDEF As DataRow
                drTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Me.HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                Me.HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                Me.HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                Me.HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drTBLOMTASK As DataRow
                drTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drTBLOMTASK)
            End If
            ' FnGetOMTaskGroup receives the dataset once all controls are filled. In
            ' FnAssignToDataset, ProcClearOMTaskDS is called at the same point instead.
            FnGetOMTaskGroup(dsFlds)

        Catch
            Throw
        End Try
    End Function
    '%TableDecEnd%
#End Region

#Region "Page Content Manipulations--Generated Code whole function : FnClearParentFrmCtls()"
    ''' <summary>
    ''' This method has no statements inside its Try, so calling it changes nothing on this page.
    ''' </summary>
    Public Function FnClearParentFrmCtls()
        Try
            'Nothing to Clear
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears the non-key controls and most hidden fields. The branch, product and account IDs are
    ''' not touched here, and HDNOprBrID and HDNBusnsDt also keep their values. MULRemarks is set
    ''' through objEncoder.Decode rather than assigned directly.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            Me.TTDNPADt.Text = ""
            Me.TTNNPAAmount.Text = ""
            Me.TTDRegularizeDt.Text = ""
            Me.MULRemarks.Text = objEncoder.Decode("")
            Me.HDNHDNOldDt.Value = ""
            Me.TXTAccStatus.Text = ""
            Me.TTCRealBal.Text = ""
            Me.TTCShadowBal.Text = ""
            Me.HDN_HDU_PK_ID.Value = ""
            Me.HDN_URL.Value = ""
            Me.HdnDynTlBrChange.Value = ""
            Me.HDNDisableAll.Value = ""

        Catch
            Throw
        End Try
    End Function

    Public Function FnClearParentFrmKeyCtls()
        Try
            'Nothing to Clear
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears product and account IDs only; neither DTXTBrID nor TXTBrID is cleared, so the branch
    ''' survives a key reset.
    ''' </summary>
    Public Function FnClearKeyCtls()
        Try
            Me.DTXTPrdID.Text = ""
            Me.TXTPrdID.Text = ""
            Me.DTXTAcctID.Text = ""
            Me.TXTAcctID.Text = ""
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The child-page and normal branches do the same thing. Focus goes to the client element
    ''' TTDNPADt_TEXT only when the date control is enabled; otherwise focus is left where it is.
    ''' </summary>
    Public Function FnFocusToFirstCtl()
        Try
            If IsChildPage Then
                If Me.TTDNPADt.Enabled = True Then
                    Me.SetFocus("TTDNPADt_TEXT")
                End If
            Else
                If Me.TTDNPADt.Enabled = True Then
                    Me.SetFocus("TTDNPADt_TEXT")
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try
            'Nothing to Disable
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets Enabled on the same seven non-key controls for either value of the flag. Hidden fields
    ''' and key controls are not affected.
    ''' </summary>
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try
            Me.TTDNPADt.Enabled = Enabled
            Me.TTNNPAAmount.Enabled = Enabled
            Me.TTDRegularizeDt.Enabled = Enabled
            Me.MULRemarks.Enabled = Enabled
            Me.TXTAccStatus.Enabled = Enabled
            Me.TTCRealBal.Enabled = Enabled
            Me.TTCShadowBal.Enabled = Enabled

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try
            'Parent Form Button Controls Are Not Available
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try
            'Buttons Are Not Available
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try
            'Nothing to Disable
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the plain ID textboxes are toggled; the D-prefixed ID controls keep whatever state they
    ''' already have.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try
            Me.TXTBrID.Enabled = Enabled
            Me.TXTPrdID.Enabled = Enabled
            Me.TXTAcctID.Enabled = Enabled
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try
            'Sub Code Not Available
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The three lookup elements use Disabled, the inverse of the flag. The Class attribute is
    ''' removed before one is added, so exactly one of find or finddisabled remains. For example,
    ''' Enabled = False gives Disabled = True and Class = finddisabled.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            Me.TTFTXTBrID.Disabled = Not Enabled
            Me.TTFTXTPrdID.Disabled = Not Enabled
            Me.TTFTXTAcctID.Disabled = Not Enabled

            Me.TTFTXTBrID.Attributes.Remove("Class")
            Me.TTFTXTPrdID.Attributes.Remove("Class")
            Me.TTFTXTAcctID.Attributes.Remove("Class")

            If Enabled Then
                Me.TTFTXTBrID.Attributes.Add("Class", "find")
                Me.TTFTXTPrdID.Attributes.Add("Class", "find")
                Me.TTFTXTAcctID.Attributes.Add("Class", "find")
            Else
                Me.TTFTXTBrID.Attributes.Add("Class", "finddisabled")
                Me.TTFTXTPrdID.Attributes.Add("Class", "finddisabled")
                Me.TTFTXTAcctID.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try
            'Sub Code Not Available
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try
            'Sub Code Not Available
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When SetXml is True, this copies the CtlName column of row 0 of TableName into Hdnxml; when
    ''' it is False, nothing happens. The table must already hold a row, or Rows(0) throws.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                Me.Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Resets row 0 of every table: string columns become empty strings and the three numeric
    ''' columns become 0, the same types FnAssignToDataset writes. Unlike FnClearCtls, it also
    ''' blanks the key IDs and the OprBrID and BusnsDt columns.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            If dsFlds.Tables("NPA_tAcctDetl").Rows.Count <= 0 Then
                Dim drNPA_tAcctDetl As DataRow
                drNPA_tAcctDetl = dsFlds.Tables("NPA_tAcctDetl").NewRow
                dsFlds.Tables("NPA_tAcctDetl").Rows.Add(drNPA_tAcctDetl)
            End If
            With dsFlds.Tables("NPA_tAcctDetl").Rows(0)
                .Item("DBrID") = ""
                .Item("BrID") = ""
                .Item("DPrdID") = ""
                .Item("PrdID") = ""
                .Item("DAcctID") = ""
                .Item("AcctID") = ""
                .Item("NPADt") = ""
                .Item("NPAAmount") = 0
                .Item("RegularizeDt") = ""
                ' Remarks is blanked directly, without passing through objEncoder.Encode.
                .Item("Remarks") = ""
            End With
            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                Dim drTBLCONTROL As DataRow
                drTBLCONTROL = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drTBLCONTROL)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                .Item("OprBrID") = ""
                .Item("HDNOldDt") = ""
                .Item("BusnsDt") = ""
                .Item("RealBal") = 0
                .Item("ShadowBal") = 0
            End With
            If dsFlds.Tables("LON_tInstEnt").Rows.Count <= 0 Then
                Dim drLON_tInstEnt As DataRow
                drLON_tInstEnt = dsFlds.Tables("LON_tInstEnt").NewRow
                dsFlds.Tables("LON_tInstEnt").Rows.Add(drLON_tInstEnt)
            End If
            With dsFlds.Tables("LON_tInstEnt").Rows(0)
                .Item("AccStatus") = ""
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                Dim drTBLCONTROLDEF As DataRow
                drTBLCONTROLDEF = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drTBLCONTROLDEF)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("URL") = ""
                .Item("DynTlBrChange") = ""
                .Item("DisableAll") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                Dim drTBLOMTASK As DataRow
                drTBLOMTASK = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drTBLOMTASK)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Enabling/Disabling Fields --Generated Code :Function FnShowNonKeyFlds()"

    ''' <summary>
    ''' Switches the form between key entry and detail entry. True enables the detail controls and
    ''' disables the key textboxes and lookup elements; False does the opposite. On a child page
    ''' every parent-form hook receives False, whatever the argument.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try
            If IsChildPage Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not (ShwNonKeyflds))
                FnEnableParentFrmSubKeyCtls(Not (ShwNonKeyflds))
            End If
            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not (ShwNonKeyflds))
            FnEnableSubKeyCtls(Not (ShwNonKeyflds))
            ' Focus moves only when IsSetFocus is True, which is the default. It goes to the first
            ' detail control or the first key control, and each focus method checks that its
            ' control ended up enabled after the calls above.
            If IsSetFocus = True Then
                If ShwNonKeyflds = True Then FnFocusToFirstCtl() Else FnFocusToFirstKCtl()
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Enabling/Disabling Fields --Generated Code :Function FnFocusToFirstKCtl()"

    ''' <summary>
    ''' As in FnFocusToFirstCtl, both branches are the same. This method focuses the server ID
    ''' TXTBrID rather than a _TEXT client element.
    ''' </summary>
    Public Function FnFocusToFirstKCtl()
        Try
            If IsChildPage Then
                If Me.TXTBrID.Enabled = True Then
                    Me.SetFocus("TXTBrID")
                End If
            Else
                If Me.TXTBrID.Enabled = True Then
                    Me.SetFocus("TXTBrID")
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Object Model Interface Calling Code --Generated Code whole function : FnExecuteValues()"
    '%OMCallStart%  :Don Not Delete this Comment 
    Public Function FnExecuteValues()
        ' The order matters. Controls are copied into dsFlds, evDateTime is stamped, and the
        ' dataset is serialized and sent through objOMan.FnSetToDB. Element 1 of the reply is then
        ' parsed back into ColnEntVar and dsFlds, and element 0 becomes the return value.
        Try
            '=================================================================Assigning Back values from Dataset to Entity Collection STARTS HERE=============================================================
            FnAssignToDataset()
            ' The timestamp is the date in Global_asax.DateFormat, two spaces, then
            ' TimeOfDay.ToString. For example, at 14:05:09.5 the time part reads 14:05:09.5000000.
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtnVals() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(StrRtnVals(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = StrRtnVals(0)
            ' FnExecuteTask runs only after FuncGetXMLString has processed the reply.
            FnExecuteTask()
            '===================================================================================================================================================
        Catch
            Throw
        End Try
    End Function
    '%OMCallEnd%
#End Region

#Region "Printing Facility--Generated Code whole function : FnPrintValues()"
    '%PrintStart%  :Don Not Delete this Comment 
    Public Function FnPrintValues()
        ' This is the same sequence as FnExecuteValues, including the FnSetToDB call, so printing
        ' also submits the current control values.
        Try
            FnAssignToDataset()
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtnVals() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CStr(blnAllowOverride))
            objXmlMsg.FuncGetXMLString(StrRtnVals(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPrintValues = StrRtnVals(0)
            FnExecuteTask()

        Catch
            Throw
        End Try
    End Function
    '%PrintEnd%
#End Region

#Region "OM Calling Function From Client Around Code "

    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Try
            FnAssignToDataset()
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            ' objOMan.FnCallFrmUIEvent additionally receives the control name and event name.
            ' blnAllowOverride is passed as it is rather than through CStr.
            Dim StrRtnVals() As String = objOMan.FnCallFrmUIEvent(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), CtlName, EventName, blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVals(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = StrRtnVals(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "OM Init Page Code "

    Public Function FnPageInitFuncs() As String
        Try
            ' Unlike the other server calls, this one does not run FnAssignToDataset first, so
            ' dsFlds is sent with whatever it already holds.
            Me.FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim StrRtnVals() As String = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRtnVals(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = StrRtnVals(0)
            FnExecuteTask()
        Catch e As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Execute Task Functions "
    'Splits the Task String for Each Task    
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        ' Splits Value on the pipe character and handles each piece in one of two ways. When
        ' FnName is set, "A|B" becomes FnName('A');FnName('B'); and that string is returned. When
        ' FnName is empty, FnExeCuteServerTasks is called for A and then for B, and no string is
        ' built.
        Try
            Dim strout() As String
            strout = Split(Value, "|")
            Dim intCtr As Integer
            Dim strRet As String
            For intCtr = 0 To strout.Length - 1
                If FnName <> "" Then
                    strRet = strRet & FnName & "('" & strout(intCtr) & "');"
                Else
                    FnExeCuteServerTasks(strout(intCtr))
                End If
            Next
            Return strRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stores evTaskName in ViewState("ScrTaskName"). When that value is not empty, it registers a
    ''' startup script that calls the client FnExecuteTasks once per task, runs the same tasks on
    ''' the server, and then calls AsgnEntColintoStorage. IsFromPB selects the script key,
    ''' ExecuteTask or DefaultExecuteTask, so both can be registered in one request under different
    ''' keys.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try
            Me.ViewState("ScrTaskName") = FnRtnColValue("evTaskName")
            If Me.ViewState("ScrTaskName") <> "" Then
                Dim strTaskScript As String
                ' For evTaskName "T1|T2", the script body is
                ' FnExecuteTasks('T1');FnExecuteTasks('T2'); wrapped in a SCRIPT element.
                strTaskScript = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    Me.RegisterStartupScript("ExecuteTask", strTaskScript)
                Else
                    Me.RegisterStartupScript("DefaultExecuteTask", strTaskScript)
                End If
                ' The client script is registered before the server tasks run. The server pass
                ' reuses the same ViewState value, and AsgnEntColintoStorage follows only when a
                ' task list was present.
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
                AsgnEntColintoStorage()
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

#End Region

End Class
