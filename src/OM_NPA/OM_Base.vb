Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace OM_NPA

    ''' <summary>
    ''' What every OM class shares: it reads the page's message into the entity variables and the
    ''' screen's fields, and answers String() {"-1" on success, else "0"; the reply message}.
    ''' </summary>
    Public MustInherit Class OM_Base

        ''' <summary>The screen's caption XML, set by the page.</summary>
        Public Property ScrXmlCaption As String
        ''' <summary>The schema of the screen's fields, set by the page; the request and reply are read with it.</summary>
        Public Property ScrXmlSchema As String

        Protected objDAL As New clsWELNONO
        Protected ColnEntVar() As Collection
        Protected dsFlds As DataSet

        ''' <summary>Reads the page's request message.</summary>
        Protected Sub FnLoad(ByVal StrXml As String)
            Dim StrMsg As String = ""
            Call New clsXMLMessage().FuncGetXMLString(StrXml, ColnEntVar, dsFlds, StrMsg, ScrXmlSchema)
        End Sub

        Protected Function FnEnt(ByVal StrName As String) As String
            For Each objCol As Collection In ColnEntVar
                If objCol("NAME") = StrName Then Return CStr(objCol("INNERTEXT"))
            Next
            Return ""
        End Function

        Protected Sub FnSetEnt(ByVal StrName As String, ByVal StrValue As String)
            For Each objCol As Collection In ColnEntVar
                If objCol("NAME") = StrName Then
                    objCol.Remove("INNERTEXT")
                    objCol.Add(StrValue, "INNERTEXT")
                End If
            Next
        End Sub

        ''' <summary>A field of the screen (first row of the table), "" when empty.</summary>
        Protected Function FnFld(ByVal StrName As String, Optional ByVal StrTable As String = "TBLCONTROL") As String
            Dim objTable As DataTable = dsFlds.Tables(StrTable)
            If objTable.Rows.Count = 0 OrElse IsDBNull(objTable.Rows(0)(StrName)) Then Return ""
            Return Trim(CStr(objTable.Rows(0)(StrName)))
        End Function

        Protected Sub FnSetFld(ByVal StrName As String, ByVal objValue As Object, Optional ByVal StrTable As String = "TBLCONTROL")
            Dim objTable As DataTable = dsFlds.Tables(StrTable)
            If objTable.Rows.Count = 0 Then objTable.Rows.Add(objTable.NewRow())
            objTable.Rows(0)(StrName) = If(objValue Is Nothing OrElse IsDBNull(objValue), "", objValue)
        End Sub

        ''' <summary>A message as the pages read it: &lt;ERRMSG&gt;&lt;TYPE&gt;&lt;MSGVALUE&gt;text&lt;/MSGVALUE&gt;&lt;/TYPE&gt;&lt;/ERRMSG&gt;.</summary>
        Public Shared Function FnMsgXml(ByVal StrType As String, ByVal StrText As String) As String
            Dim objDoc As New XmlDocument
            objDoc.AppendChild(objDoc.CreateElement("ERRMSG")).AppendChild(objDoc.CreateElement(StrType)) _
                .AppendChild(objDoc.CreateElement("MSGVALUE")).InnerText = StrText
            Return objDoc.OuterXml
        End Function

        ''' <summary>The reply: success ("-1") or refusal ("0") with a message of the given type ("" for none).</summary>
        Protected Function FnReply(ByVal blnDone As Boolean, Optional ByVal StrType As String = "", Optional ByVal StrText As String = "") As String()
            Dim StrMsg As String = If(StrType = "", "<ERRMSG></ERRMSG>", FnMsgXml(StrType, StrText))
            Return New String() {If(blnDone, "-1", "0"), New clsXMLMessage().FuncSetXMLString(ColnEntVar, dsFlds, StrMsg)}
        End Function

        Protected Function FnRefuse(ByVal StrText As String) As String()
            Return FnReply(False, "VALIDATIONS", StrText)
        End Function

        ''' <summary>Reads a date field in Global_asax.DateFormat; False when it is empty or no date.</summary>
        Protected Function FnDate(ByVal StrValue As String, ByRef dtValue As Date) As Boolean
            Return Date.TryParseExact(StrValue, Global_asax.DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue)
        End Function

        Protected Function FnFmtDate(ByVal objValue As Object) As String
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
            Return CDate(objValue).ToString(Global_asax.DateFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date and time as the status bar and the reports show it.</summary>
        Protected Function FnFmtTime(ByVal objValue As Object) As String
            Return CDate(objValue).ToString(Global_asax.DateFormat & " HH:mm", CultureInfo.InvariantCulture)
        End Function

        Protected Function FnFmtAmount(ByVal objValue As Object) As String
            Return CDec(objValue).ToString("0.00", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The name of a branch, or Nothing when it does not exist.</summary>
        Protected Function FnBranchName(ByVal StrBrId As String) As String
            Return objDAL.FnGetValue("SELECT br_name FROM npa_branch WHERE br_id = @p0", StrBrId)
        End Function

        ''' <summary>Fills DBrID with the name of the branch in BrID ("" when none is entered); the refusal message when the branch does not exist, else Nothing.</summary>
        Protected Function FnDescribeBranch(ByVal StrTable As String) As String
            FnSetFld("DBrID", "", StrTable)
            If FnFld("BrID", StrTable) = "" Then Return Nothing
            FnSetFld("DBrID", FnBranchName(FnFld("BrID", StrTable)), StrTable)
            If FnFld("DBrID", StrTable) = "" Then Return "Branch " & FnFld("BrID", StrTable) & " does not exist"
            Return Nothing
        End Function

        ''' <summary>Writes a file under the served folder Reports and returns its address.</summary>
        Protected Function FnWriteReport(ByVal StrName As String, ByVal arrLines As IEnumerable(Of String)) As String
            Dim StrFile As String = StrName & "_" & Now.ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture) & ".txt"
            Dim StrFolder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "Reports")
            Directory.CreateDirectory(StrFolder)
            File.WriteAllLines(Path.Combine(StrFolder, StrFile), arrLines)
            Return "/Reports/" & StrFile
        End Function

    End Class

End Namespace
