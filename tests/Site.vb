Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser's session on the started page (DIETARY_URL) and the database behind it (CAS_DB).</summary>
Public Class Site
    Public Shared ReadOnly PageUrl As String = If(Environment.GetEnvironmentVariable("DIETARY_URL"), "http://localhost:8080/Dietary/DietaryBilling.aspx")
    Public Shared ReadOnly Db As String = If(Environment.GetEnvironmentVariable("CAS_DB"), "Host=localhost;Database=cas;Username=cas;Password=cas")
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Private url As String
    ''' <summary>The posted fields of the last page, as a browser would send them back (a disabled list is not sent).</summary>
    Public Form As New Dictionary(Of String, String)
    Public Html As String

    ''' <summary>Opens the page (with the query, if any) in a new session.</summary>
    Public Sub New(Optional ByVal query As String = "")
        url = PageUrl & query
        Load(client.GetStringAsync(url).Result)
    End Sub

    Private Sub Load(ByVal page As String)
        Html = page
        Form.Clear()
        For Each m As Match In Regex.Matches(page, "<input ([^>]*)>")
            Dim name = Attr(m.Value, "name"), type = Attr(m.Value, "type")
            If name <> "" AndAlso type <> "image" AndAlso type <> "button" AndAlso type <> "submit" AndAlso type <> "checkbox" Then Form(name) = Attr(m.Value, "value")
        Next
        For Each m As Match In Regex.Matches(page, "<select name=""([^""]+)""(?! disabled=)[\s\S]*?</select>")
            Dim sel = Regex.Match(m.Value, "<option selected=""selected"" value=""([^""]*)""")
            Form(m.Groups(1).Value) = If(sel.Success, sel.Groups(1).Value, Regex.Match(m.Value, "<option value=""([^""]*)""").Groups(1).Value)
        Next
    End Sub

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function

    ''' <summary>The name of a footer box of the item list, such as RptBillDetl$ctl02$TxtItem.</summary>
    Public Function Footer(ByVal box As String) As String
        Return Form.Keys.Last(Function(k) k.StartsWith("RptBillDetl$") AndAlso k.EndsWith("$" & box))
    End Function

    ''' <summary>Posts the form back as a click on a server control (__EVENTTARGET) or an image button (name.x).</summary>
    Public Function Click(ByVal target As String, Optional ByVal image As Boolean = False) As String
        Dim fields As New Dictionary(Of String, String)(Form)
        fields("__EVENTTARGET") = If(image, "", target)
        fields("__EVENTARGUMENT") = ""
        If image Then fields(target & ".x") = "5" : fields(target & ".y") = "5"
        Dim response = client.PostAsync(url, New FormUrlEncodedContent(fields)).Result
        Load(response.Content.ReadAsStringAsync().Result)
        Return Html
    End Function

    ''' <summary>Puts an item into the footer and clicks Add.</summary>
    Public Function AddItem(ByVal name As String, ByVal code As String, ByVal units As String, ByVal rate As String) As String
        Form(Footer("TxtItem")) = name
        Form(Footer("hidItemCode")) = code
        Form(Footer("txtUnits")) = units
        Form(Footer("txtRate")) = rate
        Form(Footer("txtNetAmount")) = (Val(units) * Val(rate)).ToString("0.00")
        Return Click(Footer("TxtItem").Replace("$TxtItem", "$imgAdd"), True)
    End Function

    ''' <summary>Calls a page method as the page script does; returns its answer ("d").</summary>
    Public Function Method(ByVal name As String, Optional ByVal paramData As Object = Nothing) As Object
        Dim body = If(paramData Is Nothing, "{}", New JavaScriptSerializer().Serialize(New With {paramData}))
        Dim response = client.PostAsync(PageUrl & "/" & name, New StringContent(body, Encoding.UTF8, "application/json")).Result
        Return New JavaScriptSerializer().DeserializeObject(response.Content.ReadAsStringAsync().Result)("d")
    End Function

    Public Shared Function Sql(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Using con As New NpgsqlConnection(Db)
            con.Open()
            Dim cmd As New NpgsqlCommand(text, con)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
