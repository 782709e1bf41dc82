Imports System.Xml

Namespace Global.WELNONOFRW.FRW.TTDeveloper

    ''' <summary>
    ''' Reads captions and messages from the resource store App_Data/Resources.xml:
    ''' RES elements with KEY, LANG and TYPE (CAPTION or MSG) attributes.
    ''' </summary>
    Public Class StrManip

        Private Shared objStore As XmlDocument

        ''' <summary>The text stored for the key, language and type, or Nothing when the store has none.</summary>
        Public Function FNReadResource(ByVal StrKey As String, ByVal StrLang As String, ByVal StrType As String) As String
            If objStore Is Nothing Then
                Dim objDoc As New XmlDocument
                objDoc.Load(IO.Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Resources.xml"))
                objStore = objDoc
            End If
            For Each objNode As XmlElement In objStore.DocumentElement.SelectNodes("RES")
                If objNode.GetAttribute("KEY") = StrKey AndAlso objNode.GetAttribute("LANG") = StrLang _
                        AndAlso objNode.GetAttribute("TYPE") = StrType Then
                    Return objNode.InnerText
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
