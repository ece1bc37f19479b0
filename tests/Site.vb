Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports Npgsql

''' <summary>
''' Reaches the running site (started by start.sh) as a browser would: a visitor with its own session
''' cookie, reading and posting the page's form.
''' </summary>
Public Class Visitor
    Public Const BaseUrl As String = "http://127.0.0.1:8080"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    Public Property LastUrl As String

    Public Shared Function SignedIn() As Visitor
        Dim visitor As New Visitor()
        visitor.Post("/SignIn.aspx", New Dictionary(Of String, String) From {{"UserCode", "U1"}, {"HoCode", "H1"}})
        Return visitor
    End Function

    Public Function GetPage(url As String) As String
        Dim response = client.GetAsync(url).Result
        LastUrl = response.RequestMessage.RequestUri.PathAndQuery
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Public Function Post(url As String, fields As IDictionary(Of String, String)) As String
        Dim response = client.PostAsync(url, New FormUrlEncodedContent(fields)).Result
        LastUrl = response.RequestMessage.RequestUri.PathAndQuery
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Opens the page, then posts its form back to it as the control eventTarget does, with the changed fields.</summary>
    Public Function PostBack(url As String, eventTarget As String, changes As IDictionary(Of String, String)) As String
        Dim fields = Form(GetPage(url))
        fields("__EVENTTARGET") = eventTarget
        For Each change In changes
            fields(change.Key) = change.Value
        Next
        Return Post(url, fields)
    End Function

    ''' <summary>The fields that the page's form posts, with their current values.</summary>
    Public Shared Function Form(page As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(page, "<input ([^>]*)>")
            Dim attributes = Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").Cast(Of Match)().ToDictionary(Function(m) m.Groups(1).Value, Function(m) HttpUtility.HtmlDecode(m.Groups(2).Value))
            If attributes.ContainsKey("name") AndAlso attributes("type") <> "button" Then fields(attributes("name")) = If(attributes.ContainsKey("value"), attributes("value"), "")
        Next
        For Each list As Match In Regex.Matches(page, "<select name=""(\w+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected = Regex.Match(list.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not selected.Success Then selected = Regex.Match(list.Groups(2).Value, "<option value=""([^""]*)""")
            fields(list.Groups(1).Value) = HttpUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        For Each area As Match In Regex.Matches(page, "<textarea name=""(\w+)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            fields(area.Groups(1).Value) = HttpUtility.HtmlDecode(area.Groups(2).Value)
        Next
        Return fields
    End Function
End Class

''' <summary>The site's database, for the rows a test makes and the records it checks.</summary>
Public Module Db
    Public Function Query(sql As String, ParamArray values As Object()) As DataTable
        Using connection As New NpgsqlConnection("Host=localhost;Database=cas;Username=cas;Password=cas")
            connection.Open()
            Dim command As New NpgsqlCommand(sql, connection)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            Dim table As New DataTable()
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    ''' <summary>A number no earlier test run has used, for this test's visit, patient or admission.</summary>
    Public Function NewKey(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function
End Module
