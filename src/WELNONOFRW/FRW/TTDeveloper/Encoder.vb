Namespace Global.WELNONOFRW.FRW.TTDeveloper

    ''' <summary>Encodes free text (remarks) for the trip inside the request XML, and decodes it back.</summary>
    Public Class Encoder

        Public Function Encode(ByVal StrText As String) As String
            Return HttpUtility.HtmlEncode(StrText)
        End Function

        Public Function Decode(ByVal StrText As String) As String
            Return HttpUtility.HtmlDecode(StrText)
        End Function

    End Class

End Namespace
