Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Npgsql

''' <summary>
''' A browser's session with the Agent Mapping page that run.sh serves at CRM_URL: it keeps the
''' session cookie and posts the form back with the view state of the last response.
''' </summary>
Public Class Browser
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {
        .BaseAddress = New Uri(Environment.GetEnvironmentVariable("CRM_URL"))}
    Public Html As String
    ''' <summary>Click posts back as the UpdatePanel does, answered by a delta of the page.</summary>
    Public InPanel As Boolean

    Public Sub New(signIn As Boolean)
        If signIn Then client.PostAsync("/SignIn.axd", New FormUrlEncodedContent({New KeyValuePair(Of String, String)("HoCode", "HO1")})).Wait()
    End Sub

    Public Function Open() As HttpResponseMessage
        Dim response As HttpResponseMessage = client.GetAsync("/CRM/CRMAgents.aspx").Result
        Html = response.Content.ReadAsStringAsync().Result
        Return response
    End Function

    ''' <summary>
    ''' Posts the form back as a click on the input whose name ends with "$" &amp; button, with every
    ''' text and hidden input of the last response and the given values ("hdnGroup", "1", ...) over
    ''' them.
    ''' </summary>
    Public Sub Click(button As String, ParamArray values As String())
        Dim form As New Dictionary(Of String, String)
        Dim clicked As Dictionary(Of String, String) = Nothing
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim attrs As New Dictionary(Of String, String)
            For Each attr As Match In Regex.Matches(input.Value, "([\w-]+)=""([^""]*)""")
                attrs(attr.Groups(1).Value) = WebUtility.HtmlDecode(attr.Groups(2).Value)
            Next
            If Not attrs.ContainsKey("name") Then Continue For
            If attrs("name").EndsWith("$" & button) Then clicked = attrs
            If attrs("type") = "hidden" OrElse attrs("type") = "text" Then form(attrs("name")) = If(attrs.ContainsKey("value"), attrs("value"), "")
        Next
        For i As Integer = 0 To values.Length - 1 Step 2
            Dim id As String = "$" & values(i)
            form(form.Keys.First(Function(name) name.EndsWith(id))) = values(i + 1)
        Next
        Select Case clicked("type")
            Case "button"
                form("__EVENTTARGET") = clicked("name")
            Case "image"
                form(clicked("name") & ".x") = "1"
                form(clicked("name") & ".y") = "1"
            Case Else
                form(clicked("name")) = clicked("value")
        End Select
        If InPanel Then form("ctl00$ScriptManager1") = "ctl00$ContentPlaceHolder1$UpdatePanel2|" & clicked("name")
        Dim request As New HttpRequestMessage(HttpMethod.Post, "/CRM/CRMAgents.aspx") With {.Content = New FormUrlEncodedContent(form)}
        If InPanel Then request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Html = client.SendAsync(request).Result.Content.ReadAsStringAsync().Result
    End Sub

    ''' <summary>Calls a page method with paramData and gives back what it answers ("d").</summary>
    Public Function PageMethod(name As String, paramData As Object) As Object
        Dim serializer As New JavaScriptSerializer
        Dim body As New StringContent(serializer.Serialize(New With {paramData}), Encoding.UTF8, "application/json")
        Dim answer As String = client.PostAsync("/CRM/CRMAgents.aspx/" & name, body).Result.Content.ReadAsStringAsync().Result
        Return CType(serializer.DeserializeObject(answer), Dictionary(Of String, Object))("d")
    End Function

    ''' <summary>The agent codes of the editing list, in order.</summary>
    Public Function ListedAgents() As String()
        Return Regex.Matches(Html, "name=""[^""]*\$hidUsCode""[^>]*value=""([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>Runs SQL on the test database (CRM_DB).</summary>
    Public Shared Function Sql(statement As String) As Object
        Using con As New NpgsqlConnection(Environment.GetEnvironmentVariable("CRM_DB"))
            con.Open()
            Return New NpgsqlCommand(statement, con).ExecuteScalar()
        End Using
    End Function

    ''' <summary>Empties the database, then adds the agents A1 anna smith, A2 O'Brien and A3 john DOE,
    ''' the groups 1 Billing and 2 tech support, and the mappings given as SQL values.</summary>
    Public Shared Sub Seed(Optional mappings As String = Nothing)
        Sql("TRUNCATE crm_agent_mapping, crm_agents, crm_agent_groups;" &
            "INSERT INTO crm_agents VALUES ('A1', 'anna smith'), ('A2', 'O''Brien'), ('A3', 'john DOE');" &
            "INSERT INTO crm_agent_groups VALUES (1, 'Billing'), (2, 'tech support');" &
            If(mappings Is Nothing, "", "INSERT INTO crm_agent_mapping VALUES " & mappings))
    End Sub

    ''' <summary>The mappings in the database as "group:agent", in order.</summary>
    Public Shared Function Mappings() As String
        Return Convert.ToString(Sql("SELECT string_agg(sg_code || ':' || us_code, ' ' ORDER BY sg_code, us_code) FROM crm_agent_mapping"))
    End Function
End Class
