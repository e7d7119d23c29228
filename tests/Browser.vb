Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.RegularExpressions

''' <summary>Drives the started site as a browser does: cookies, redirects and form post-backs.</summary>
Public Class Browser
    Public ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    ''' <summary>A browser signed in through the sign-in stand-in, as user "tester".</summary>
    Public Shared Function SignedIn() As Browser
        Dim b As New Browser
        b.Client.GetStringAsync("SignIn.axd?UserName=tester&ReturnUrl=%2FremitList.aspx").Wait()
        Return b
    End Function

    Public Function GetPage(url As String) As String
        Return Client.GetStringAsync(url).Result
    End Function

    ''' <summary>Posts the page at url back with its hidden fields, the given fields and the button's name.</summary>
    Public Function PostBack(url As String, button As String, fields As Dictionary(Of String, String), Optional fileName As String = Nothing, Optional fileBytes As Byte() = Nothing) As HttpResponseMessage
        Dim form As New MultipartFormDataContent
        For Each m As Match In Regex.Matches(GetPage(url), "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form.Add(New StringContent(m.Groups(2).Value), m.Groups(1).Value)
        Next
        For Each field In fields
            form.Add(New StringContent(field.Value), field.Key)
        Next
        If fileName IsNot Nothing Then
            Dim file As New ByteArrayContent(fileBytes)
            file.Headers.ContentDisposition = New ContentDispositionHeaderValue("form-data") With {.Name = """FileUpload1""", .FileName = """" & fileName & """"}
            form.Add(file)
        End If
        form.Add(New StringContent("x"), button)
        Return Client.PostAsync(url, form).Result
    End Function
End Class
