''' <summary>
''' Drives the medicine request page over HTTP as a browser does: the session cookie, the form's fields
''' (disabled ones are not posted), postbacks, image buttons and page methods. The base URL comes from PAGE_URL.
''' </summary>
Public Class PageClient
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("PAGE_URL"), "http://127.0.0.1:8080")
    Public Const PagePath As String = "/Dialysis/DialysisMedicineRequest.aspx"
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Property Url As String
    Public Property Html As String
    Public ReadOnly Fields As New Dictionary(Of String, String)

    ''' <summary>The screen for the patient, after signing in through the stand-in.</summary>
    Public Shared Function Open(Optional ByVal patientNo As String = "IP000123") As PageClient
        Dim page As New PageClient
        page.GetPage(PagePath & "?Pt_No=" & patientNo & "&DoCode=D001")
        page.SignIn()
        Return page
    End Function

    Public Sub GetPage(ByVal path As String)
        Load(_client.GetAsync(BaseUrl & path).Result)
    End Sub

    Public Sub SignIn()
        Fields("TxtUserCode") = "NURSE1"
        Fields("TxtHoCode") = "KN"
        Submit("BtnSignIn", "Sign in")
    End Sub

    ''' <summary>Posts the form with these fields (name, value, name, value ...) changed or added.</summary>
    Public Sub Submit(ByVal ParamArray extra() As String)
        Dim values As New Dictionary(Of String, String)(Fields)
        For i As Integer = 0 To extra.Length - 2 Step 2
            values(extra(i)) = extra(i + 1)
        Next
        Dim action As String = WebUtility.HtmlDecode(Attr(Regex.Match(Html, "<form\b[^>]*>").Value, "action"))
        Load(_client.PostAsync(New Uri(New Uri(Url), action), New FormUrlEncodedContent(values)).Result)
    End Sub

    ''' <summary>What a button that calls __doPostBack posts.</summary>
    Public Sub PostBack(ByVal target As String)
        Submit("__EVENTTARGET", target, "__EVENTARGUMENT", "")
    End Sub

    ''' <summary>Clicks the image button whose name ends with the suffix (the index-th of them).</summary>
    Public Sub ClickImage(ByVal suffix As String, Optional ByVal index As Integer = 0)
        Dim name As String = NamesEndingWith(suffix)(index)
        Submit(name & ".x", "4", name & ".y", "4")
    End Sub

    ''' <summary>Fills the entry row as its pickers do, then clicks its tick.</summary>
    Public Sub AddLine(ByVal generic As String, ByVal genericCode As String, ByVal medicine As String, ByVal medicineCode As String,
                       ByVal unitAmount As Double, ByVal qty As Integer)
        SetField("TxtGenericName", generic)
        SetField("hidFootGenericCode", genericCode)
        SetField("TxtMedicineName", medicine)
        SetField("hidFootMedicineCode", medicineCode)
        SetField("HidUnitAmount", unitAmount.ToString(Globalization.CultureInfo.InvariantCulture))
        SetField("TxtQty", qty.ToString())
        SetField("TxtAmount", (qty * unitAmount).ToString("0.00", Globalization.CultureInfo.InvariantCulture))
        ClickImage("imgAdd")
    End Sub

    ''' <summary>Sets a field that the form posts; one that it does not post (disabled) cannot be set.</summary>
    Public Sub SetField(ByVal suffix As String, ByVal value As String)
        Fields(FieldName(suffix)) = value
    End Sub

    Public Function Field(ByVal suffix As String) As String
        Return Fields(FieldName(suffix))
    End Function

    Private Function FieldName(ByVal suffix As String) As String
        Return Fields.Keys.First(Function(n) n = suffix OrElse n.EndsWith("$" & suffix))
    End Function

    ''' <summary>The names on the page that are the suffix or end with "$" and the suffix, in their order.</summary>
    Public Function NamesEndingWith(ByVal suffix As String) As List(Of String)
        Return (From m As Match In Regex.Matches(Html, "\sname=""([^""]*)""") Select n = m.Groups(1).Value
                Where n = suffix OrElse n.EndsWith("$" & suffix)).ToList()
    End Function

    ''' <summary>The text of the element whose id ends with the suffix.</summary>
    Public Function Text(ByVal idSuffix As String) As String
        Return Regex.Match(Html, "id=""[^""]*" & idSuffix & """[^>]*>([^<]*)<").Groups(1).Value.Trim()
    End Function

    ''' <summary>The grid's shown lines as "medicine code x quantity = amount".</summary>
    Public Function Lines() As List(Of String)
        Return (From name In NamesEndingWith("hidMedicineCode") Let row = name.Substring(0, name.LastIndexOf("$"c) + 1)
                Select Fields(name) & " x " & Fields(row & "hidQty") & " = " & Fields(row & "hidAmount")).ToList()
    End Function

    ''' <summary>Opens the request listed under View Previous.</summary>
    Public Sub OpenRequest(ByVal reqNo As String)
        PostBack("btnView")
        ClickImage("imgView", Regex.Matches(Html, "KN\d{6}(?=\s*</td>)").Cast(Of Match)().Select(Function(m) m.Value).ToList().IndexOf(reqNo))
    End Sub

    Public Function CallMethod(ByVal name As String, ByVal json As String) As JsonElement
        Dim response As HttpResponseMessage = _client.PostAsync(BaseUrl & PagePath & "/" & name, New StringContent(json, Encoding.UTF8, "application/json")).Result
        response.EnsureSuccessStatusCode()
        Return JsonDocument.Parse(response.Content.ReadAsStringAsync().Result).RootElement.GetProperty("d")
    End Function

    Private Sub Load(ByVal response As HttpResponseMessage)
        response.EnsureSuccessStatusCode()
        Url = response.RequestMessage.RequestUri.ToString()
        Html = response.Content.ReadAsStringAsync().Result
        Fields.Clear()
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim name As String = Attr(input.Value, "name")
            If name Is Nothing OrElse input.Value.Contains(" disabled=") OrElse {"submit", "image", "button"}.Contains(Attr(input.Value, "type")) Then Continue For
            Fields(name) = If(Attr(input.Value, "value"), "")
        Next
        For Each list As Match In Regex.Matches(Html, "<select\b[^>]*>.*?</select>", RegexOptions.Singleline)
            Dim tag As String = Regex.Match(list.Value, "<select\b[^>]*>").Value
            If tag.Contains(" disabled=") Then Continue For
            Dim options As List(Of String) = (From m As Match In Regex.Matches(list.Value, "<option\b[^>]*>") Select m.Value).ToList()
            Dim chosen As String = If(options.FirstOrDefault(Function(o) o.Contains(" selected=")), options.FirstOrDefault())
            If chosen IsNot Nothing Then Fields(Attr(tag, "name")) = Attr(chosen, "value")
        Next
    End Sub

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function
End Class
