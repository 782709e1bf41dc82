Imports System.IO
Imports System.Xml

Namespace Global.WELNONOFRW.FRW.TTXMLMessage

    ''' <summary>
    ''' The message the pages and the OM classes exchange:
    ''' &lt;MESSAGE&gt;&lt;ENTVAR&gt;one element per entity variable&lt;/ENTVAR&gt;&lt;DETAIL&gt;the screen's fields&lt;/DETAIL&gt;&lt;ERRMSG&gt;…&lt;/ERRMSG&gt;&lt;/MESSAGE&gt;
    ''' </summary>
    Public Class clsXMLMessage

        ''' <summary>Writes the entity variables (collections of NAME and INNERTEXT), the fields and the message into one XML string.</summary>
        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal dsFlds As DataSet, ByVal StrErrMsg As String) As String
            Dim objDoc As New XmlDocument
            Dim objRoot As XmlElement = objDoc.AppendChild(objDoc.CreateElement("MESSAGE"))
            Dim objEnt As XmlElement = objRoot.AppendChild(objDoc.CreateElement("ENTVAR"))
            For Each objCol As Collection In ColnEntVar
                objEnt.AppendChild(objDoc.CreateElement(CStr(objCol("NAME")))).InnerText = CStr(objCol("INNERTEXT"))
            Next
            Dim objDetail As XmlDocumentFragment = objDoc.CreateDocumentFragment()
            objDetail.InnerXml = dsFlds.GetXml()
            objRoot.AppendChild(objDetail)
            Dim objMsg As XmlDocumentFragment = objDoc.CreateDocumentFragment()
            objMsg.InnerXml = If(StrErrMsg = "", "<ERRMSG></ERRMSG>", StrErrMsg)
            objRoot.AppendChild(objMsg)
            Return objDoc.OuterXml
        End Function

        ''' <summary>Reads a message back: the entity variables, the fields (by the screen's schema) and the message XML.</summary>
        Public Function FuncGetXMLString(ByVal StrXml As String, ByRef ColnEntVar() As Collection, ByRef dsFlds As DataSet, _
                                         ByRef StrRtnErrMsg As String, ByVal StrSchema As String) As Boolean
            Dim objDoc As New XmlDocument
            objDoc.XmlResolver = Nothing
            objDoc.LoadXml(StrXml)
            Dim objEnt As XmlNodeList = objDoc.DocumentElement.SelectNodes("ENTVAR/*")
            Dim arrCols(objEnt.Count - 1) As Collection
            For i As Integer = 0 To objEnt.Count - 1
                arrCols(i) = New Collection
                arrCols(i).Add(objEnt(i).InnerText, "INNERTEXT")
                arrCols(i).Add(objEnt(i).Name, "NAME")
            Next
            ColnEntVar = arrCols
            Dim dsNew As New DataSet
            dsNew.ReadXmlSchema(New StringReader(StrSchema))
            Dim objDetail As XmlNode = objDoc.DocumentElement.SelectSingleNode(dsNew.DataSetName)
            If objDetail IsNot Nothing Then dsNew.ReadXml(New XmlNodeReader(objDetail), XmlReadMode.IgnoreSchema)
            dsFlds = dsNew
            StrRtnErrMsg = objDoc.DocumentElement.SelectSingleNode("ERRMSG").OuterXml
            Return True
        End Function

    End Class

End Namespace
