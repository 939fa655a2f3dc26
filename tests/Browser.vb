Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' A visitor of the site at http://127.0.0.1:8080/, keeping its session cookie between pages.
Public Class Browser
    Private ReadOnly Http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri("http://127.0.0.1:8080/")}
    Public Page As String

    Public Function Open(ByVal path As String) As String
        Page = Http.GetAsync(path).Result.Content.ReadAsStringAsync().Result
        Return Page
    End Function

    ' Posts the open page's form back with its hidden fields and the given name, value pairs.
    Public Function Submit(ByVal path As String, ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Page, "type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Page = Http.PostAsync(path, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
        Return Page
    End Function

    Public Function LogIn(ByVal userID As String, ByVal password As String) As String
        Open("Login.aspx")
        Return Submit("Login.aspx", "txtUserID", userID, "txtUserPassword", password, "btnSubmit", "Login")
    End Function
End Class
