Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

' One visitor with its own session: gets the served pages and posts their forms back as a browser does.
Public Class Browser

    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SYSDATA_URL"), "http://127.0.0.1:8080/")
    Private ReadOnly Cookies As New CookieContainer
    Public Url As String
    Public Html As String

    Public Function [Get](ByVal page As String) As String
        Return Send(BaseUrl & page, Nothing)
    End Function

    ' Posts the form of the current page: its fields as they stand (disabled ones left out), changed by
    ' fields; a button is named by fields, a list or grid click by target (__EVENTTARGET).
    Public Function Post(ByVal fields As NameValueCollection, Optional ByVal target As String = "") As String
        Dim form As New NameValueCollection
        For Each m As Match In Regex.Matches(Html, "<input ([^>]*)>")
            If Attr(m.Value, "disabled") Is Nothing AndAlso Not "submit checkbox".Contains(Attr(m.Value, "type")) Then form(Attr(m.Value, "name")) = WebUtility.HtmlDecode(If(Attr(m.Value, "value"), ""))
        Next
        For Each m As Match In Regex.Matches(Html, "<select ([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim opt As Match = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not opt.Success Then opt = Regex.Match(m.Groups(2).Value, "<option value=""([^""]*)""")
            If Attr(m.Value, "disabled") Is Nothing AndAlso opt.Success Then form(Attr(m.Value, "name")) = WebUtility.HtmlDecode(opt.Groups(1).Value)
        Next
        form("__EVENTTARGET") = target
        For Each key As String In fields.AllKeys
            form(key) = fields(key)
        Next
        Dim body As New StringBuilder
        For Each key As String In form.AllKeys
            body.Append(Uri.EscapeDataString(key) & "=" & Uri.EscapeDataString(form(key)) & "&")
        Next
        Return Send(Url, body.ToString())
    End Function

    Private Function Send(ByVal address As String, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        request.CookieContainer = Cookies
        request.Timeout = 120000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            request.GetRequestStream().Write(bytes, 0, bytes.Length)
        End If
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            Url = response.ResponseUri.ToString()
            Html = New IO.StreamReader(response.GetResponseStream(), Encoding.UTF8).ReadToEnd()
        End Using
        Return Html
    End Function

    ' The messages of the page's alert() calls.
    Public Function Alerts() As List(Of String)
        Return Regex.Matches(Html, "alert\('(.*?)'\)").Cast(Of Match)().Select(Function(m) Regex.Unescape(m.Groups(1).Value)).ToList()
    End Function

    Public Function Field(ByVal name As String) As String
        Dim m As Match = Regex.Match(Html, "<input [^>]*name=""" & Regex.Escape(name) & """[^>]*>")
        Return WebUtility.HtmlDecode(If(Attr(m.Value, "value"), ""))
    End Function

    ' The options of a list, as value, and whether it is selected.
    Public Function Options(ByVal name As String) As List(Of String)
        Dim m As Match = Regex.Match(Html, "<select [^>]*name=""" & name & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Return Regex.Matches(m.Groups(1).Value, "<option (selected=""selected"" )?value=""([^""]*)""").Cast(Of Match)().
            Select(Function(o) o.Groups(2).Value & If(o.Groups(1).Success, "*", "")).ToList()
    End Function

    ' The __EVENTTARGET of the postback link that the given text follows (a grid's row or page link).
    Public Function Target(ByVal after As String) As String
        Return Regex.Match(Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)""" & Regex.Escape(after)).Groups(1).Value
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\b" & name & "=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    Public Shared Function SignIn(ByVal account As String, ByVal password As String, Optional ByVal returnPage As String = Nothing) As Browser
        Dim b As New Browser
        b.Get("FrmLogin.aspx" & If(returnPage Is Nothing, "", "?ReturnUrl=" & Uri.EscapeDataString(returnPage)))
        b.Post(New NameValueCollection From {{"TBAccount", account}, {"TBPassword", password}, {"BtnLogin", "登入"}})
        Return b
    End Function

    ' Runs SQL on the database, with @p0, @p1, ... for the values; returns the first value.
    Public Shared Function Sql(ByVal sqlText As String, ParamArray values As Object()) As Object
        Return ToolsFun.MsDbFun.GetDbVal(sqlText, values.Select(Function(v, i) New SqlParameter("@p" & i, If(v, DBNull.Value))), Nothing, Nothing, -1)
    End Function

    ' A new department ("dep") or team ("tea") named "名稱" and its code; returns the code.
    Public Shared Function NewCode(ByVal kind As String, Optional ByVal stopDate As String = Nothing) As String
        Dim code As String = Unique(kind)
        Sql("Insert Into " & If(kind = "dep", "basDep", "basTeam") & " (" & kind & "Code, " & kind & "Name, " & kind & "StopDate) Values (@p0, @p1, @p2)", code, "名稱" & code, stopDate)
        Return code
    End Function

    Public Shared Function Unique(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' A new user in a department, with a unique account; returns the account (also the password).
    Public Shared Function NewUser(ByVal depCode As String, Optional ByVal name As String = "測試者") As String
        Dim account As String = Unique("u")
        Sql("Insert Into sysBaseUser (usrAlias, usrPwd, usrName, depCode) Values (@p0, @p1, @p2, @p3)", account, DB.SystemData.DAT.SysDataDT.HashPassword(account), name, depCode)
        Return account
    End Function

End Class
