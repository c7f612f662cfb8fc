Imports System.Net
Imports System.Text

''' <summary>
''' A browser signed in as one account: it keeps its session cookie, follows no redirect, and posts
''' the page's form back as a browser would, with the given fields changed.
''' </summary>
Public Class Browser

    Private ReadOnly Site As Site
    Private ReadOnly Client As HttpClient
    Public Response As HttpResponseMessage
    Public Html As String = ""

    Public Const PagePath As String = "/admin/users/Default.aspx"

    Public Sub New(ByVal Site As Site, ByVal UserID As String)
        Me.Site = Site
        Client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
        Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(UserID & ":x")))
    End Sub

    Public Function Open() As Browser
        Return Take(Client.GetAsync(Site.Url & PagePath).Result)
    End Function

    ''' <summary>
    ''' Posts the form with __EVENTTARGET and __EVENTARGUMENT set, and each name/value pair of Fields
    ''' changed or added (a name given twice posts both values).
    ''' </summary>
    Public Function PostBack(ByVal Target As String, ByVal Argument As String, ParamArray Fields() As String) As Browser
        Dim Form As Dictionary(Of String, String) = FormFields()
        Form("__EVENTTARGET") = Target
        Form("__EVENTARGUMENT") = Argument
        Dim Posted As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Form.Remove(Fields(i))
            Posted.Add(New KeyValuePair(Of String, String)(Fields(i), Fields(i + 1)))
        Next
        Return Take(Client.PostAsync(Site.Url & PagePath, New FormUrlEncodedContent(Form.Concat(Posted))).Result)
    End Function

    ''' <summary>
    ''' Posts back the link whose text is Text, as clicking it would.
    ''' </summary>
    Public Function Click(ByVal Text As String, ParamArray Fields() As String) As Browser
        Return ClickIn(Html, Text, Fields)
    End Function

    ''' <summary>
    ''' Posts back the menu item or link whose text is Text, in the grid row of the account.
    ''' </summary>
    Public Function RowClick(ByVal UserID As String, ByVal Text As String, ParamArray Fields() As String) As Browser
        Return ClickIn(Row(UserID), Text, Fields)
    End Function

    ''' <summary>
    ''' The HTML of the account's grid row; "" when the grid does not show it.
    ''' </summary>
    Public Function Row(ByVal UserID As String) As String
        Return Regex.Match(Html, "<tr id=""RadGrid1_ctl00_i\d+""(?:(?!</tr>).)*value=""" & UserID & """(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
    End Function

    Private Function ClickIn(ByVal Scope As String, ByVal Text As String, ByVal Fields() As String) As Browser
        Dim Link As Match = Regex.Match(Scope, "__doPostBack\(&#39;([^&]*)&#39;,&#39;([^&]*)&#39;\)""[^>]*>(?:<[^>]*>)*" & Regex.Escape(Text) & "<")
        Assert.True(Link.Success, "No postback link " & Text)
        Return PostBack(Link.Groups(1).Value, Link.Groups(2).Value, Fields)
    End Function

    ''' <summary>
    ''' The form's fields as a browser would post them: hidden and text inputs, checked checkboxes,
    ''' and each select's selected option.
    ''' </summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim Form As New Dictionary(Of String, String)
        For Each Input As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim Name As String = Attribute(Input.Value, "name"), Type As String = Attribute(Input.Value, "type")
            If Name <> "" AndAlso (Type <> "checkbox" OrElse Input.Value.Contains("checked")) AndAlso Type <> "submit" Then
                Form(Name) = WebUtility.HtmlDecode(Attribute(Input.Value, "value"))
            End If
        Next
        For Each SelectTag As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim Options As MatchCollection = Regex.Matches(SelectTag.Groups(2).Value, "<option[^>]*>")
            Dim Chosen As String = Options.Cast(Of Match).Select(Function(o) o.Value).FirstOrDefault(Function(o) o.Contains("selected"))
            If Chosen Is Nothing AndAlso Options.Count > 0 Then Chosen = Options(0).Value
            If Chosen IsNot Nothing AndAlso Not SelectTag.Groups(1).Value.Contains("disabled") Then
                Form(Attribute(SelectTag.Groups(1).Value, "name")) = WebUtility.HtmlDecode(Attribute(Chosen, "value"))
            End If
        Next
        Return Form
    End Function

    ''' <summary>
    ''' The UserIDs of the grid's rows, in order.
    ''' </summary>
    Public Function Accounts() As String()
        Return Regex.Matches(Html, "name=""RadGrid1\$sel"" value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Function Attribute(ByVal Tag As String, ByVal Name As String) As String
        Return Regex.Match(Tag, "\s" & Name & "=""([^""]*)""").Groups(1).Value
    End Function

    Private Function Take(ByVal Answer As HttpResponseMessage) As Browser
        Response = Answer
        Html = Answer.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    ''' <summary>
    ''' Where a redirect sends the browser; "" when the response is not a redirect.
    ''' </summary>
    Public ReadOnly Property Location As String
        Get
            Return If(Response.Headers.Location Is Nothing, "", Response.Headers.Location.OriginalString)
        End Get
    End Property

End Class
