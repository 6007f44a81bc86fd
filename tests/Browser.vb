''' <summary>
''' What the page tests need of a browser: it signs in through the sign-in stand-in, keeps the
''' session cookie, and posts back the fields of the form as a browser does.
''' </summary>
Public Class Browser

    Public Const Site As String = "http://127.0.0.1:8080/"
    Public Const Database As String = "Data Source=tcp:127.0.0.1,14330;Initial Catalog=site;User ID=site;Password=site"

    Private ReadOnly client As HttpClient
    Public Html As String
    Public Location As String

    Public Sub New(Optional user As String = "admin")
        client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer})
        client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(user & ":" & user)))
    End Sub

    Public Function Open(path As String) As Browser
        Return Receive(client.GetAsync(Site & path).Result)
    End Function

    ''' <summary>Posts the form back as a click on target; a field set to Nothing is left out (an unchecked box).</summary>
    Public Function Click(target As String, ParamArray changes() As String) As Browser
        Dim posted = Fields()
        posted("__EVENTTARGET") = target
        For i = 0 To changes.Length - 1 Step 2
            If changes(i + 1) Is Nothing Then posted.Remove(changes(i)) Else posted(changes(i)) = changes(i + 1)
        Next
        Return Receive(client.PostAsync(Site & "add.aspx", New FormUrlEncodedContent(posted)).Result)
    End Function

    Private Function Receive(response As HttpResponseMessage) As Browser
        Location = If(response.Headers.Location?.ToString(), "")
        Html = response.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    ''' <summary>The fields that a browser posts: enabled inputs, checked boxes and radios, text areas.</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input ((?:[^>""]|""[^""]*"")*)>")
            Dim tag = input.Groups(1).Value
            Dim type = Attribute(tag, "type")
            Dim box = type = "checkbox" OrElse type = "radio"
            If tag.Contains("disabled=") OrElse (box AndAlso Not tag.Contains("checked=")) Then Continue For
            result(Attribute(tag, "name")) = If(Attribute(tag, "value"), If(box, "on", ""))
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea [^>]*name=""([^""]+)""[^>]*>\r?\n?([^<]*)</textarea>")
            result(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
        Return result
    End Function

    ''' <summary>The lines of RandomPasswords that are not blank.</summary>
    Public Function Passwords() As String()
        Return Fields()("RandomPasswords").Split({vbCrLf, vbLf}, StringSplitOptions.None).Select(Function(l) l.Trim()).Where(Function(l) l <> "").ToArray()
    End Function

    Public Function Tag(id As String) As String
        Return Regex.Match(Html, "<[^>]*\bid=""" & id & """[^>]*>").Value
    End Function

    Public Function Disabled(id As String) As Boolean
        Return Tag(id).Contains("disabled=")
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        Dim found = Regex.Match(tag, "\b" & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    Public Shared Function Query(sql As String) As DataTable
        Dim table As New DataTable
        Using adapter As New SqlDataAdapter(sql, Database)
            adapter.Fill(table)
        End Using
        Return table
    End Function

End Class
