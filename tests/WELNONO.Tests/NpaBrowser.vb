''' <summary>
''' A user's browser for the tests: keeps the session cookie, reads the form of the last page and
''' posts it back the way the page's script does (a server button through __EVENTTARGET).
''' </summary>
Public Class NpaBrowser

    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("NPA_BASE_URL"), "http://127.0.0.1:8480")
    Private ReadOnly objClient As HttpClient
    Public Property Html As String = ""
    Public Property Url As String = ""

    Public Sub New()
        objClient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    End Sub

    Public Function Open(ByVal StrPath As String) As String
        Dim objResp As HttpResponseMessage = objClient.GetAsync(StrPath).Result
        Return FnKeep(objResp)
    End Function

    Public Shared Function SignedIn(ByVal StrUsrId As String) As NpaBrowser
        Dim objBrowser As New NpaBrowser
        objBrowser.Open("/UI_login.aspx")
        objBrowser.Post("", New Dictionary(Of String, String) From {{"txtUsrId", StrUsrId}, {"btnLogin", "Sign in"}})
        Return objBrowser
    End Function

    ''' <summary>Field changes to post, as name, value, name, value ….</summary>
    Public Shared Function Changes(ParamArray arrPairs() As String) As Dictionary(Of String, String)
        Dim objChanges As New Dictionary(Of String, String)
        For i As Integer = 0 To arrPairs.Length - 1 Step 2
            objChanges(arrPairs(i)) = arrPairs(i + 1)
        Next
        Return objChanges
    End Function

    ''' <summary>Signs in, opens the screen of the menu id and runs the toolbar action with the field changes.</summary>
    Public Shared Function ActedOn(ByVal StrUsrId As String, ByVal StrMnuId As String, ByVal StrLetter As String, ByVal objChanges As Dictionary(Of String, String)) As NpaBrowser
        Dim objBrowser As NpaBrowser = SignedIn(StrUsrId)
        objBrowser.OpenScreen(StrMnuId)
        objBrowser.Tool(StrLetter, objChanges)
        Return objBrowser
    End Function

    ''' <summary>Opens a screen from the signed-in menu by its menu id.</summary>
    Public Function OpenScreen(ByVal StrMnuId As String) As String
        Open("/UI_login.aspx")
        Return Open(WebUtility.HtmlDecode(Regex.Match(Html, "href=""([^""]*MID=" & StrMnuId & "[^""]*)""").Groups(1).Value))
    End Function

    ''' <summary>The form's fields as the browser would post them (with the disabled ones when blnDisabled).</summary>
    Public Function Fields(Optional ByVal blnDisabled As Boolean = False) As Dictionary(Of String, String)
        Dim objFields As New Dictionary(Of String, String)
        For Each objTag As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim StrName As String = Attr(objTag.Value, "name")
            Dim StrType As String = Attr(objTag.Value, "type").ToLower()
            If StrName = "" OrElse StrType = "button" OrElse StrType = "submit" OrElse (Not blnDisabled AndAlso Regex.IsMatch(objTag.Value, "\sdisabled\b")) Then Continue For
            If StrType = "checkbox" AndAlso Not objTag.Value.Contains("checked") Then Continue For
            objFields(StrName) = If(StrType = "checkbox" AndAlso Attr(objTag.Value, "value") = "", "on", Attr(objTag.Value, "value"))
        Next
        For Each objTag As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            objFields(Attr(objTag.Groups(1).Value, "name")) = WebUtility.HtmlDecode(objTag.Groups(2).Value.TrimStart(ControlChars.Lf, ControlChars.Cr))
        Next
        Return objFields
    End Function

    ''' <summary>Posts the form with the given changes; StrTarget is the server button that posts it ("" for none).</summary>
    Public Function Post(ByVal StrTarget As String, Optional ByVal objChanges As Dictionary(Of String, String) = Nothing) As String
        Dim objFields As Dictionary(Of String, String) = Fields()
        objFields("__EVENTTARGET") = StrTarget
        objFields("__EVENTARGUMENT") = ""
        If objChanges IsNot Nothing Then
            For Each objPair In objChanges
                If objPair.Value Is Nothing Then objFields.Remove(objPair.Key) Else objFields(objPair.Key) = objPair.Value
            Next
        End If
        Dim StrAction As String = WebUtility.HtmlDecode(Attr(Regex.Match(Html, "<form\b[^>]*>").Value, "action"))
        Dim objUri As New Uri(New Uri(Url), StrAction)
        Return FnKeep(objClient.PostAsync(objUri, New FormUrlEncodedContent(objFields)).Result)
    End Function

    ''' <summary>A toolbar action: the letter in ToolTxt, posted through btnToolHidden.</summary>
    Public Function Tool(ByVal StrLetter As String, Optional ByVal objChanges As Dictionary(Of String, String) = Nothing) As String
        If objChanges Is Nothing Then objChanges = New Dictionary(Of String, String)
        objChanges("ToolTxt") = StrLetter
        Return Post("btnToolHidden", objChanges)
    End Function

    ''' <summary>The value of a form field of the last page.</summary>
    Public Function Field(ByVal StrName As String) As String
        Dim StrValue As String = Nothing
        Return If(Fields(True).TryGetValue(StrName, StrValue), StrValue, Nothing)
    End Function

    ''' <summary>The text of the element with the id (a label, a cell).</summary>
    Public Function Text(ByVal StrId As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "id=""" & StrId & """[^>]*>([^<]*)<").Groups(1).Value)
    End Function

    ''' <summary>The message the page shows with FnDispMsg (its first argument, a well-formed script string), "" when none.</summary>
    Public Function Message() As String
        Return Regex.Unescape(Regex.Match(Html, "FnDispMsg\('((?:[^'\\]|\\.)*)',").Groups(1).Value)
    End Function

    ''' <summary>The address the page opens with window.open, "" when none.</summary>
    Public Function OpenedUrl() As String
        Return Regex.Match(Html, "window\.open\('([^']*)'").Groups(1).Value
    End Function

    ''' <summary>The address the page sends the browser to with FnLinkUp, "" when none.</summary>
    Public Function LinkUp() As String
        Return Regex.Match(Html, "FnLinkUp\('([^']*)'\)").Groups(1).Value
    End Function

    Public Function GetText(ByVal StrPath As String) As String
        Return objClient.GetStringAsync(StrPath).Result
    End Function

    Private Function FnKeep(ByVal objResp As HttpResponseMessage) As String
        Html = objResp.Content.ReadAsStringAsync().Result
        Url = objResp.RequestMessage.RequestUri.ToString()
        Return Html
    End Function

    Private Shared Function Attr(ByVal StrTag As String, ByVal StrName As String) As String
        Dim objMatch As Match = Regex.Match(StrTag, "\b" & StrName & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not objMatch.Success Then Return ""
        Return WebUtility.HtmlDecode(objMatch.Groups(2).Value & objMatch.Groups(3).Value)
    End Function

End Class
