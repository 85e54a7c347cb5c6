''' <summary>
''' The page as a browser uses it: signs in through the sign-in stand-in, opens pages and posts
''' the form back with its fields.
''' </summary>
Public Class PageClient
    Public Const Site As String = "http://127.0.0.1:8080/"
    Private ReadOnly objHttp As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private strUrl As String
    Public Property Html As String

    Public Sub New(ByVal strStore As String, ByVal strHospital As String)
        Open("SignIn.aspx")
        PostBack("", New Dictionary(Of String, String) From {{"txtStore", strStore}, {"txtHospital", strHospital}, {"cmdSignIn", "Sign in"}})
    End Sub

    Public Function Open(ByVal strPath As String) As String
        Return Receive(objHttp.GetAsync(Site & strPath).Result)
    End Function

    ''' <summary>
    ''' Posts the form's hidden and text fields and ticked boxes, with dicFields over them, as a
    ''' click on strTarget (__EVENTTARGET). A field set to Nothing is not sent: its box is unticked.
    ''' </summary>
    Public Function PostBack(ByVal strTarget As String, ByVal dicFields As Dictionary(Of String, String)) As String
        Dim dicForm As New Dictionary(Of String, String)
        For Each objInput As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim strType As String = Attr(objInput.Value, "type")
            If Attr(objInput.Value, "name") <> "" AndAlso (strType = "hidden" OrElse strType = "text" OrElse Regex.IsMatch(objInput.Value, "\schecked")) Then
                ' A ticked box with no value of its own is sent as "on", as browsers do.
                dicForm(Attr(objInput.Value, "name")) = If(strType = "checkbox" AndAlso Attr(objInput.Value, "value") = "", "on", Attr(objInput.Value, "value"))
            End If
        Next
        dicForm("__EVENTTARGET") = strTarget
        For Each objField In dicFields
            dicForm(objField.Key) = objField.Value
        Next
        Return Receive(objHttp.PostAsync(strUrl, New FormUrlEncodedContent(dicForm.Where(Function(f) f.Value IsNot Nothing))).Result)
    End Function

    ''' <summary>
    ''' The posted name of a field in the supplier row of strSupplier, such as chkmark.
    ''' </summary>
    Public Function SupplierField(ByVal strSupplier As String, ByVal strField As String) As String
        Dim strRow As String = Regex.Match(Html, "<tr[^>]*data-sucode=""" & strSupplier & """[\s\S]*?</tr>").Value
        Return Regex.Match(strRow, "name=""([^""]*\$" & strField & ")""").Groups(1).Value
    End Function

    Public Shared Function Attr(ByVal strTag As String, ByVal strName As String) As String
        Dim objMatch As Match = Regex.Match(strTag, "\s" & strName & "=(""([^""]*)""|'([^']*)')")
        Return WebUtility.HtmlDecode(objMatch.Groups(2).Value & objMatch.Groups(3).Value)
    End Function

    Private Function Receive(ByVal objResponse As HttpResponseMessage) As String
        strUrl = objResponse.RequestMessage.RequestUri.ToString()
        Html = objResponse.Content.ReadAsStringAsync().Result
        Return Html
    End Function
End Class
