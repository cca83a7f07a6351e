Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

' A browser on the site that start.sh serves: it keeps its cookies and the last page, and posts its form back.
Public Class Browser
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Url, Html As String

    Public Sub New()
        ' As for a browser that runs scripts, the page renders its client-side validation.
        Client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 Chrome/120.0")
    End Sub

    Public Shared Function SignedIn(Optional staffID As String = "7") As Browser
        Return New Browser().Open("stubs/Login.aspx").Post("txtStaffID", staffID, "btSignIn", "Sign in")
    End Function

    Public Function Open(path As String) As Browser
        Return Send(New HttpRequestMessage(HttpMethod.Get, "http://127.0.0.1:8080/" & path))
    End Function

    ' Posts the page's hidden fields and text boxes back, with the given names and values on top.
    Public Function Post(ParamArray fields As String()) As Browser
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*type=""(hidden|text)""[^>]*>")
            form(Attr(tag.Value, "name")) = If(Attr(tag.Value, "value"), "")
        Next
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Send(New HttpRequestMessage(HttpMethod.Post, Url) With {.Content = New FormUrlEncodedContent(form)})
    End Function

    ' Clicks a grid link such as "Result$ctl02$lnkEdit" (ctl02 is the first row).
    Public Function Click(link As String) As Browser
        Return Post("__EVENTTARGET", link)
    End Function

    Private Function Send(request As HttpRequestMessage) As Browser
        Dim response = Client.SendAsync(request).Result
        Url = response.RequestMessage.RequestUri.ToString()
        Html = response.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    ' An attribute of the element with the given id ("" where it has none), or Nothing where the page lacks it.
    Public Function Value(id As String, Optional attribute As String = "value") As String
        Dim tag = Regex.Match(Html, "<[^>]* id=""" & id & """[^>]*>")
        Return If(tag.Success, If(Attr(tag.Value, attribute), ""), Nothing)
    End Function

    Public Function Options() As String()
        Return (From m As Match In Regex.Matches(Html, "<td>([^<]*)</td>") Select WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ' Stores a new question with the given options in the site's database and returns its QDDID.
    Public Shared Function NewQuestion(name As String, ParamArray options As String()) As Long
        Using cnn As New MySqlConnection("Server=127.0.0.1;Database=pos;Uid=pos;Pwd=pos;SslMode=None")
            cnn.Open()
            Dim cmd As New MySqlCommand("INSERT INTO QuestionDefineData(QDDName) VALUES(@name)", cnn)
            cmd.Parameters.AddWithValue("@name", name)
            cmd.ExecuteNonQuery()
            For Each optionName In options
                Dim add As New MySqlCommand("INSERT INTO QuestionDefineOption(QDDID,OptionName) VALUES(@id,@name)", cnn)
                add.Parameters.AddWithValue("@id", cmd.LastInsertedId)
                add.Parameters.AddWithValue("@name", optionName)
                add.ExecuteNonQuery()
            Next
            Return cmd.LastInsertedId
        End Using
    End Function
End Class
