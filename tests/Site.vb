' Drives the running site (./test starts it) the way a browser does: GET, then the form post or the page-method call.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Site
    Public Const Page As String = "http://127.0.0.1:8080/OP/ConsolidateAdvanceEntry.aspx"
    ''' <summary>
    ''' The cookie container keeps the session cookie from Open for the later posts and page-method
    ''' calls.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    ''' <summary>
    ''' Kept so that Post sends the form back to the same URL that Open loaded.
    ''' </summary>
    Private query As String
    Public Html As String
    ''' <summary>
    ''' Rebuilt by every Load from the returned HTML, so each Post sends the current page's fields,
    ''' hidden state included, plus the overrides.
    ''' </summary>
    Public Form As Dictionary(Of String, String)

    Public Function Open(ByVal pageQuery As String) As String
        query = pageQuery
        Return Load(client.GetAsync(Page & query).Result)
    End Function

    ' Posts the form back as __doPostBack(target) does, with the fields given as "name=value" changed.
    Public Function Post(ByVal target As String, ByVal ParamArray fields() As String) As String
        Form("__EVENTTARGET") = target
        Form("__EVENTARGUMENT") = ""
        For Each field As String In fields
            ' The text is split at the first '=', so a value may itself contain '='; a field with
            ' no '=' makes Substring throw.
            Form(field.Substring(0, field.IndexOf("="c))) = field.Substring(field.IndexOf("="c) + 1)
        Next
        Return Load(client.PostAsync(Page & query, New FormUrlEncodedContent(Form)).Result)
    End Function

    Private Function Load(ByVal response As HttpResponseMessage) As String
        ' EnsureSuccessStatusCode throws on any non-success status, which fails the calling test
        ' before any HTML is parsed.
        Html = response.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
        Form = New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim name As String = Attr(tag.Value, "name"), type As String = Attr(tag.Value, "type")
            ' Submit and button inputs are left out, as are unchecked checkboxes; a checked box
            ' posts "on", and an input with no value attribute posts "".
            If name IsNot Nothing AndAlso type <> "submit" AndAlso type <> "button" AndAlso (type <> "checkbox" OrElse tag.Value.Contains("checked")) Then
                Form(name) = If(type = "checkbox", "on", If(Attr(tag.Value, "value"), ""))
            End If
        Next
        For Each list As Match In Regex.Matches(Html, "<select name=""([^""]+)""[\s\S]*?</select>")
            Dim chosen As Match = Regex.Match(list.Value, "<option selected=""selected"" value=""([^""]*)""")
            ' Without a selected option, the browser default of the first option is used; a select
            ' with no options ends up as "".
            If Not chosen.Success Then chosen = Regex.Match(list.Value, "<option value=""([^""]*)""")
            Form(list.Groups(1).Value) = WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea name=""([^""]+)""[^>]*>([\s\S]*?)</textarea>")
            Form(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
        Return Html
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim found As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    ' What the page shows in the element of that id: a field's value or a label's text.
    Public Function Shown(ByVal id As String) As String
        ' Label or div text takes precedence and is trimmed; otherwise the posted form value is
        ' returned, or Nothing when the id matches neither.
        Dim label As Match = Regex.Match(Html, "<(?:label|div) id=""" & id & """[^>]*>([^<]*)<")
        If label.Success Then Return WebUtility.HtmlDecode(label.Groups(1).Value).Trim()
        Return If(Form.ContainsKey(id), Form(id), Nothing)
    End Function

    Public Function PageMethod(ByVal name As String, ByVal json As String) As Dictionary(Of String, Object)
        Dim response As HttpResponseMessage = client.PostAsync(Page & "/" & name, New StringContent(json, Encoding.UTF8, "application/json")).Result
        ' The JSON reply wraps its result in "d", which is unwrapped here and returned as a
        ' dictionary.
        Return New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)("d")
    End Function

    ' A new cash advance taken as the cashier does: patient typed and looked up, amount typed, Save. Answers its serial.
    Public Function SaveCash(ByVal ptno As String, ByVal amount As String) As String
        Open("?Module=OP")
        Post("btnadvsav", "txtPatientID=" & ptno, "hidPtno=" & ptno, "txtCashAmt=" & amount, "hdnedit=S", "hdfCheck=OP")
        Return Shown("hdnarslno")
    End Function

    Public Shared Function Sql(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Using con As New NpgsqlConnection("Host=127.0.0.1;Database=advance;Username=advance;Password=advance")
            con.Open()
            Dim cmd As New NpgsqlCommand(text, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
