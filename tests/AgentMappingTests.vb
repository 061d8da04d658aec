Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Each job of the Agent Mapping page through the page as the host serves it, then the rules that
''' the jobs rest on. Each test makes its own data (Browser.Seed).
''' </summary>
Public Class AgentMappingTests
    ''' <summary>
    ''' Matches only the literal ShowError call text that the page writes, so the message must be
    ''' given exactly as it appears there, quotes included.
    ''' </summary>
    Private Shared Function Warned(b As Browser, message As String) As Boolean
        Return b.Html.Contains("ShowError('Warning','" & message & "')")
    End Function

    ''' <summary>Whether the response's script shows the dialog and its background by ids the page has.</summary>
    Private Shared Function DialogShown(b As Browser) As Boolean
        ' Takes the ids of every $('#id').show() call, in order. Exactly two must be found, the
        ' dialog first and then its background. EndsWith accepts both the plain client id and the
        ' id with the master page's prefix that RunScript writes on Mono, and each id must also be
        ' an element of the response.
        Dim ids As String() = Regex.Matches(b.Html, "\$\('#(\w+)'\)\.show\(\)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        Return ids.Length = 2 AndAlso ids(0).EndsWith("_AddIssueDiv") AndAlso ids(1).EndsWith("_divBackground") AndAlso
               ids.All(Function(id) b.Html.Contains("id=""" & id & """"))
    End Function

    Private Shared Function ChooseGroup(name As String, code As String) As Browser
        ' Open must come first: Click builds its form from the inputs of the last response, view
        ' state included.
        Dim b As New Browser(True)
        b.Open()
        ' The group is chosen by name and hidden code together, as the lookup fills them in the
        ' browser.
        b.Click("btndispAgents", "txtgroup", name, "hdnGroup", code)
        Return b
    End Function

    <Fact>
    Sub WithoutASessionThePageGoesToSignInAndItsMethodsRefuse()
        Browser.Seed("(1, 'A1')")
        Dim b As New Browser(False)
        ' AllowAutoRedirect is off, so the 302 to sign-in comes back as it is rather than as the
        ' sign-in page.
        Dim response = b.Open()
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/SignIn.axd", response.Headers.Location.OriginalString)
        Assert.Contains("Session Expired", CStr(b.PageMethod("LoadAjax", New With {.Type = "Agents", .sFilter = "an"})))
        ' The delete answers 0 and, as the next line shows, the seeded mapping stays.
        Assert.Equal(0, b.PageMethod("LoadAjaxDel", New With {.SGCode = "1", .USCode = "A1"}))
        Assert.Equal("1:A1", Browser.Mappings())
    End Sub

    <Fact>
    Sub TheOverviewShowsEveryMappingEncodedOrNoDataFound()
        Browser.Seed()
        Dim b As New Browser(True)
        b.Open()
        Assert.Contains(">No Data Found</div>", b.Html)
        Assert.True(Warned(b, "No Data Found"))
        ' Lower case and "&" check two things at once: the overview shows "r&d" as "R&amp;D" and
        ' "TOM & jerry" as "Tom &amp; Jerry".
        Browser.Sql("INSERT INTO crm_agent_groups VALUES (3, 'r&d'); INSERT INTO crm_agents VALUES ('A4', 'TOM & jerry');" &
                    "INSERT INTO crm_agent_mapping VALUES (3, 'A4'), (1, 'A1')")
        b.Open()
        Assert.DoesNotContain("No Data Found", b.Html)
        ' The mapping's row carries its group and agent codes on the delete image, which the
        ' overview's delete reads.
        Assert.Matches("BILLING\s*</td>\s*<td[^>]*>\s*Anna Smith\s*</td>[^<]*<td[^>]*>\s*<img [^>]*data-SGCODE='1' data-USCODE='A1'>", b.Html)
        Assert.Matches("R&amp;D\s*</td>\s*<td[^>]*>\s*Tom &amp; Jerry\s*</td>", b.Html)
    End Sub

    <Fact>
    Sub LookingUpAGroupAndChoosingItListsItsAgents()
        Browser.Seed("(1, 'A1'), (1, 'A3'), (2, 'A2')")
        ' "ILL" finds "Billing" because the match is by position anywhere in the upper-cased name.
        Assert.Contains("InsertGroup('Billing','1')",
                        CStr(New Browser(True).PageMethod("LoadAjax", New With {.Type = "Group", .sFilter = "ILL"})))
        Dim b As Browser = ChooseGroup("Billing", "1")
        ' Only group 1's agents, ordered by name: anna smith (A1), then john DOE (A3); A2 belongs
        ' to group 2.
        Assert.Equal({"A1", "A3"}, b.ListedAgents())
    End Sub

    <Fact>
    Sub LookingUpAnAgentAndChoosingItAddsItToTheList()
        Browser.Seed("(1, 'A1')")
        Assert.Contains("InsertAgents('john DOE','A3')", CStr(New Browser(True).PageMethod("LoadAjax", New With {.Type = "Agents", .sFilter = "doe"})))
        Dim b As Browser = ChooseGroup("Billing", "1")
        b.Click("imgAdd", "txtAgents", "john DOE", "hdnAgentcode", "A3")
        Assert.Equal({"A1", "A3"}, b.ListedAgents())
    End Sub

    <Fact>
    Sub RemovingARowDropsItAndKeepsTheOthers()
        Browser.Seed("(1, 'A1'), (1, 'A2'), (1, 'A3')")
        Dim b As Browser = ChooseGroup("Billing", "1")
        Dim before As String() = b.ListedAgents()
        ' Row names count from ctl01, so ctl02 is the second of three rows, and A1 and A3 must
        ' remain.
        b.Click("ctl02$btnDelete")
        Assert.Equal({before(0), before(2)}, b.ListedAgents())
    End Sub

    <Fact>
    Sub SavingMakesTheListTheGroupsAgentsAndLeavesOtherGroups()
        Browser.Seed("(1, 'A1'), (2, 'A1'), (2, 'A3')")
        Dim b As Browser = ChooseGroup("Billing", "1")
        b.Click("imgAdd", "txtAgents", "O'Brien", "hdnAgentcode", "A2")
        ' The list is A1 then A2, so deleting row ctl01 leaves only A2.
        b.Click("ctl01$btnDelete")
        b.Click("btnSave")
        Assert.Contains("ShowError('Info','Data Saved Successfully')", b.Html)
        ' Group 1 now holds just A2, while group 2's A1 and A3 are untouched.
        Assert.Equal("1:A2 2:A1 2:A3", Browser.Mappings())
        Assert.Empty(b.ListedAgents())
        ' After saving, the list is empty and hdnGroup has no value, so a second save needs a new
        ' group.
        Assert.DoesNotMatch("\$hdnGroup""[^>]*value=""[^""]", b.Html)
    End Sub

    <Fact>
    Sub DeletingFromTheOverviewRemovesThatMappingOnly()
        Browser.Seed("(1, 'A1'), (1, 'A2'), (2, 'A1')")
        Dim b As New Browser(True)
        b.Open()
        Assert.Equal(1, b.PageMethod("LoadAjaxDel", New With {.SGCode = "1", .USCode = "A1"}))
        Assert.Equal("1:A2 2:A1", Browser.Mappings())
        b.Click("btnlist")
        Assert.DoesNotContain("data-SGCODE='1' data-USCODE='A1'", b.Html)
        Assert.Contains("data-SGCODE='1' data-USCODE='A2'", b.Html)
    End Sub

    <Fact>
    Sub TheDialogOpensFromThePageAndStaysAfterEachCommandUntilClose()
        Browser.Seed("(1, 'A1')")
        Dim b As New Browser(True)
        b.Open()
        Assert.Contains("onclick=""ShowDialog();""", b.Html)
        ' The page's script finds by the end of their ids elements that the page has.
        For Each name As Match In Regex.Matches(b.Html, "Sel\('(\w+)'\)")
            ' The \w* allows the master page's prefix that Mono puts before ContentPlaceHolder1_.
            Assert.Matches("id=""\w*ContentPlaceHolder1_" & name.Groups(1).Value & """", b.Html)
        Next
        Assert.False(DialogShown(b))
        b.Click("btndispAgents", "txtgroup", "Billing", "hdnGroup", "1")
        Assert.True(DialogShown(b))
        b.Click("btClose")
        Assert.False(DialogShown(b))
        b.InPanel = True
        b.Click("imgAdd", "txtAgents", "O'Brien", "hdnAgentcode", "A2")
        ' "|updatePanel|" shows a partial delta came back, and the dialog must still be reopened
        ' by it.
        Assert.Contains("|updatePanel|", b.Html)
        Assert.True(DialogShown(b))
    End Sub

    <Fact>
    Sub ErrorsAreLoggedAndTheLookupAnswers0()
        Dim log As String = Path.Combine(Environment.GetEnvironmentVariable("CRM_SITE"), "App_Data", "CRM.log")
        ' Only text written after this length is searched, so entries from earlier runs cannot
        ' pass the test.
        Dim before As Long = If(File.Exists(log), New FileInfo(log).Length, 0)
        ' With no sFilter the lookup fails, logs the error and answers "0".
        Assert.Equal("0", New Browser(True).PageMethod("LoadAjax", New With {.Type = "Agents"}))
        Assert.Contains("Method : LoadAjax", File.ReadAllText(log).Substring(CInt(before)))
    End Sub

    <Fact>
    Sub LookupsMatchAnywhereInAnyCaseWithQuotesAndShowTheMatchEncoded()
        Browser.Seed()
        Browser.Sql("INSERT INTO crm_agents VALUES ('A4', 'Tom & Jerry')")
        Dim b As New Browser(True)
        Dim agents = Function(filter As String) CStr(b.PageMethod("LoadAjax", New With {.Type = "Agents", .sFilter = filter}))
        Dim found As String = agents("o'b")
        ' The match is HTML-encoded inside the red span, and A3's "john DOE" does not contain
        ' "o'b".
        Assert.Contains("<span style='color:red'>o&#39;b</span>rien", found)
        Assert.DoesNotContain("A3", found)
        Assert.Contains("Tom <span style='color:red'>&amp;</span> Jerry", agents("&"))
        ' No match and an unknown Type both answer an empty string.
        Assert.Equal("", agents("zzz"))
        Assert.Equal("", CStr(b.PageMethod("LoadAjax", New With {.Type = "Other", .sFilter = "a"})))
    End Sub

    <Fact>
    Sub AddingIsRefusedWithoutAGroupOrAnAgentAndTwice()
        Browser.Seed("(1, 'A1')")
        Dim b As New Browser(True)
        b.Open()
        ' No group has been chosen yet, so the add is refused and the list stays empty.
        b.Click("imgAdd", "txtAgents", "anna smith", "hdnAgentcode", "A1")
        Assert.True(Warned(b, "Please enter a valid Group Name"))
        Assert.Empty(b.ListedAgents())
        b.Click("btndispAgents", "txtgroup", "Billing", "hdnGroup", "1")
        b.Click("imgAdd", "txtAgents", "", "hdnAgentcode", "")
        Assert.True(Warned(b, "Please enter a valid Agent Name"))
        ' A1 is already listed from group 1's seeded mapping, so adding it again is refused.
        b.Click("imgAdd", "txtAgents", "anna smith", "hdnAgentcode", "A1")
        Assert.True(Warned(b, "Agent already added"))
        Assert.Equal({"A1"}, b.ListedAgents())
    End Sub

    <Fact>
    Sub SavingIsRefusedWithoutAGroupOrAgents()
        Browser.Seed("(1, 'A1')")
        Dim b As New Browser(True)
        b.Open()
        b.Click("btnSave")
        Assert.True(Warned(b, "Please enter a valid Group Name"))
        b.Click("btndispAgents", "txtgroup", "tech support", "hdnGroup", "2")
        ' Group 2 has no mappings, so its list is empty and saving is refused.
        b.Click("btnSave")
        Assert.True(Warned(b, "Please select atleast one agent"))
        Assert.Equal("1:A1", Browser.Mappings())
    End Sub
End Class
