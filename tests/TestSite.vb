Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The site that run.sh serves, driven as a browser would: forms with their hidden fields, page methods as JSON.</summary>
Public Class TestSite
    Public Const Root As String = "http://127.0.0.1:8080/"
    Private ReadOnly client As HttpClient
    Public Html As String = ""

    ''' <summary>Puts the database back to the seed, so each test starts from the same data.</summary>
    Public Sub New()
        Using conn As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("LabResult").ConnectionString)
            conn.Open()
            Dim tables = String.Join(", ", Query("SELECT tablename FROM pg_tables WHERE schemaname = 'public'").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
            Using cmd As New Npgsql.NpgsqlCommand("TRUNCATE " & tables & " RESTART IDENTITY CASCADE; ALTER SEQUENCE sample_no_seq RESTART; " &
                                                 File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "db", "seed.sql")), conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Root)}
    End Sub

    Public Shared Function Query(ByVal sql As String) As DataTable
        Dim table As New DataTable
        Using conn As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("LabResult").ConnectionString),
              adapter As New Npgsql.NpgsqlDataAdapter(sql, conn)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Public Shared Sub Execute(ByVal sql As String)
        Query(sql)
    End Sub

    Public Function [Get](ByVal path As String) As String
        Html = client.GetStringAsync(path).Result
        Return Html
    End Function

    ''' <summary>Signs in through the sign-in stand-in and lands on the dashboard.</summary>
    Public Function SignIn(Optional ByVal user As String = "labuser", Optional ByVal password As String = "lab123") As String
        [Get]("Login.aspx")
        Return Post("Login.aspx", "txtUserName", user, "txtPassword", password, "btnLogin", "Sign in")
    End Function

    ''' <summary>Posts the last page's form back as the browser would, with the given names and values
    ''' set (a name of the page's content may drop its ctl00$DoctorContentPlaceHolder$ prefix; Nothing drops it).</summary>
    Public Function Post(ByVal path As String, ByVal ParamArray pairs() As String) As String
        Dim form As Dictionary(Of String, String) = Fields(Html)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            Dim name As String = If(pairs(i).Contains("$") OrElse pairs(i).StartsWith("__") OrElse path <> "SampleCollection.aspx", pairs(i), "ctl00$DoctorContentPlaceHolder$" & pairs(i))
            If pairs(i + 1) Is Nothing Then form.Remove(name) Else form(name) = pairs(i + 1)
        Next
        Dim body As String = String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value)))
        Dim response = client.PostAsync(path, New StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")).Result
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    ''' <summary>Posts the dashboard back as the hidden button named by id does (__doPostBack).</summary>
    Public Function PostBack(ByVal id As String, ByVal ParamArray pairs() As String) As String
        Return Post("SampleCollection.aspx", pairs.Concat({"__EVENTTARGET", "ctl00$DoctorContentPlaceHolder$" & id}).ToArray())
    End Function

    ''' <summary>Ticks the bills of those numbers in the bill list and posts btdummy, as GetCheckedItems does.</summary>
    Public Function TickBills(ByVal ParamArray billNos() As String) As String
        Dim pairs As New List(Of String)
        For Each m As Match In Regex.Matches(Html, "name=""(ctl00\$DoctorContentPlaceHolder\$RptBillDetails\$ctl\d+\$)hidBillNo"" [^>]*value=""(\d+)""")
            If billNos.Contains(m.Groups(2).Value) Then pairs.AddRange({m.Groups(1).Value & "chkItems", "on"})
        Next
        Return Post("SampleCollection.aspx", pairs.Concat({"ctl00$DoctorContentPlaceHolder$btdummy", "text"}).ToArray())
    End Function

    Public Function PageMethod(ByVal name As String, ByVal data As Object) As Object
        Dim json As New JavaScriptSerializer
        Dim response = client.PostAsync("SampleCollection.aspx/" & name, New StringContent(json.Serialize(data), Encoding.UTF8, "application/json")).Result
        Dim body As String = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, body)
        Return json.Deserialize(Of Dictionary(Of String, Object))(body)("d")
    End Function

    ''' <summary>The bill numbers the bill list shows.</summary>
    Public Function BillNumbers() As String()
        Return Regex.Matches(Html, "hidBillNo_\d+"" type=""hidden"" value=""(\d+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>The text of the element whose id ends with id.</summary>
    Public Function Text(ByVal id As String) As String
        Return Regex.Match(Html, "id=""(DoctorContentPlaceHolder_)?" & id & """[^>]*>([^<]*)<").Groups(2).Value.Trim()
    End Function

    ''' <summary>The rows of the tests table as text, each test line followed by its generate box: [x] ticked, [ ] not,
    ''' [-] disabled.</summary>
    Public Function TestRows() As String()
        Dim table As String = Regex.Match(Html, "id=""tblBillDetails"".*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(table, "<tr.*?</tr>", RegexOptions.Singleline).Cast(Of Match).Skip(1).Select(
            Function(row) Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(row.Value, "<[^>]+>", " ")), "\s+", " ").Trim() &
                If(Not row.Value.Contains("ChkGenSlno_"), "", If(Regex.IsMatch(row.Value, "ChkGenSlno_\d+"" type=""checkbox"" disabled"), " [-]",
                   If(Regex.IsMatch(row.Value, "ChkGenSlno_\d+"" type=""checkbox"" checked"), " [x]", " [ ]")))).ToArray()
    End Function

    Private Shared Function Fields(ByVal page As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(page, "<input[^>]*>")
            Dim tag As String = m.Value
            Dim name As String = Attribute(tag, "name")
            Dim type As String = If(Attribute(tag, "type"), "text").ToLower()
            If name Is Nothing OrElse tag.Contains("disabled") OrElse {"submit", "button", "image"}.Contains(type) Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not tag.Contains("checked") Then Continue For
            form(name) = If(Attribute(tag, "value"), If(type = "checkbox", "on", ""))
        Next
        Return form
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=(""([^""]*)""|'([^']*)')")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value), Nothing)
    End Function
End Class
