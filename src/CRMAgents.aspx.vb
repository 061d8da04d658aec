' Manages which CRM agents belong to which group from a web page: a read-only HTML table lists the
' existing group–agent pairs, and a modal lets the user pick a group and build a list of agents
' before saving. Two page methods serve client script: LoadAjax returns HTML suggestion lists for
' agents or groups, and LoadAjaxDel removes one pair. The working list of agents lives only in the
' repeater, so every add or delete rebuilds a DataTable from each item's hidden inputs, changes it
' and binds it back. The add, delete, load and save handlers call dispDiv so the modal is visible
' again after the postback.
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class CRM_CRMAgents
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents divLoadMessage As System.Web.UI.UpdateProgress
    Protected WithEvents hdnSlno As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnEditDisp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btndispAgents As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnlist As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents infodiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imbtnback As System.Web.UI.WebControls.ImageButton
    Protected WithEvents CRMIssueDtls As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divBackground As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtgroup As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnGroup As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAgents As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnAgentcode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgAdd As System.Web.UI.WebControls.ImageButton
    Protected WithEvents div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rptAgent As System.Web.UI.WebControls.Repeater
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btClose As System.Web.UI.WebControls.Button
    Protected WithEvents AddIssueDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divContent As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel2 As System.Web.UI.UpdatePanel

    ''' <summary>
    ''' Created anew with each page instance, so once per request; the Shared web methods cannot
    ''' reach them and build their own GenFunction and CrmBLL.
    ''' </summary>
    Dim _genFun As New GenFunction
    Dim _crmBll As New Cylaza.Mediware.CAS.Domain.CrmBLL

#Region "Init Functions/Methods..."
    ''' <summary>
    ''' The CRM session check runs on every request, postbacks included; the mapping table is built
    ''' only on the first load, and later refreshes go through btnlist.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim genFunc As New GenFunction
        genFunc.CheckCRMSession()
        If Not IsPostBack Then
            Call FillAgentsRepeater()
        End If
    End Sub
    ''' <summary>
    ''' Loads the agents already mapped to the selected group into the editable repeater. Val turns
    ''' an empty or non-numeric hdnGroup into 0, so with no group chosen the lookup is made for code
    ''' 0. When no rows come back, binding Nothing clears any items the repeater showed before.
    ''' </summary>
    Public Sub fillagentRepeater()
        Try

            Dim tb As DataTable
            tb = _crmBll.GetMappedAgents(Val(hdnGroup.Value.Trim()))
            If tb.Rows.Count > 0 Then
                rptAgent.DataSource = tb
                rptAgent.DataBind()
            Else
                rptAgent.DataSource = Nothing
                rptAgent.DataBind()

            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the repeater keeps whatever it showed before
            ' the call.
            Dim genfunc As New GenFunction
            genfunc.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Called from client script as a page method. paramData must hold "Type" ("Agents" or "Group")
    ''' and "sFilter"; a missing key throws and ends in the catch. Returns an HTML list of clickable
    ''' suggestions, an empty string when nothing matches or the type is neither value, a
    ''' session-expired item when Session("HoCode") is missing, and "0" after a logged exception.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadAjax(paramData As Dictionary(Of String, String)) As String
        Dim resultTable As New DataTable
        Dim htmlrow As New StringBuilder
        htmlrow.Append("")
        Try
            ' The session test comes before the type is read, so an expired session gives the same
            ' message for either lookup.
            If IsNothing(HttpContext.Current.Session("HoCode")) Then
                htmlrow.AppendLine("<Ul>")
                htmlrow.AppendLine("<li><a><span style='color:red'>Session Expired</span></a></li>")
                htmlrow.AppendLine("</Ul>")
                Return htmlrow.ToString
            End If

            Select Case paramData("Type")
                Case "Agents"
                    Dim objCrmBll As New CrmBLL
                    ' The filter is upper-cased and each single quote doubled only for the lookup;
                    ' the raw filter is kept for highlighting, so matches are shown against what
                    ' the user typed.
                    resultTable = objCrmBll.LoadAgents(paramData("sFilter").ToUpper.Replace("'", "''"))
                    If resultTable.Rows.Count > 0 Then
                        htmlrow.AppendLine("<Ul>")
                    End If
                    For Each row As DataRow In resultTable.Rows
                        ' Each item calls InsertAgents with the display name and the code. Both
                        ' pass through JsArg because they sit inside a single-quoted JavaScript
                        ' string inside a double-quoted onclick attribute; the visible text is
                        ' encoded by HighlightMatch.
                        htmlrow.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertAgents('" & JsArg(row("USC_NAME")) & "','" & JsArg(row("US_CODE")) & "');"">" & HighlightMatch(row("USC_NAME").ToString, paramData("sFilter").ToString) & "</a></li>")
                    Next
                    If resultTable.Rows.Count > 0 Then
                        htmlrow.AppendLine("</Ul>")
                    End If
                Case "Group"
                    Dim objCrmBll As New CrmBLL
                    resultTable = objCrmBll.LoadGroups(paramData("sFilter").ToUpper.Replace("'", "''"))
                    If resultTable.Rows.Count > 0 Then
                        htmlrow.AppendLine("<Ul>")
                    End If
                    For Each row As DataRow In resultTable.Rows
                        htmlrow.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertGroup('" & JsArg(row("SGC_DESC")) & "','" & JsArg(row("SG_CODE")) & "');"">" & HighlightMatch(row("SGC_DESC").ToString, paramData("sFilter").ToString) & "</a></li>")
                    Next
                    If resultTable.Rows.Count > 0 Then
                        htmlrow.AppendLine("</Ul>")
                    End If

            End Select

            Return htmlrow.ToString
        Catch ex As Exception
            Dim genfunc As New GenFunction
            genfunc.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The function returns String, so this Integer reaches the client as the text "0".
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Encodes for JavaScript first and HTML second. The browser removes the HTML layer when it
    ''' reads the attribute and only then parses the script, so the JavaScript layer must be the
    ''' inner one; a double quote, for instance, becomes \" and then \&amp;quot;. Convert.ToString
    ''' turns DBNull into an empty string.
    ''' </summary>
    Private Shared Function JsArg(value As Object) As String
        Return HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    ''' <summary>
    ''' Returns text HTML-encoded with every case-insensitive, non-overlapping occurrence of filter
    ''' wrapped in a red span. Regex.Escape makes characters such as . or ( match literally. pos
    ''' marks the end of the last match, so the plain text between matches is copied exactly once.
    ''' Example: text "Banana", filter "AN" matches at 1 and 3, giving "B", two spans holding "AN",
    ''' then "a".
    ''' </summary>
    Private Shared Function HighlightMatch(text As String, filter As String) As String
        Dim sb As New StringBuilder
        Dim pos As Integer = 0
        ' An empty filter skips the loop and the whole text is returned encoded, without
        ' highlighting.
        If filter.Length > 0 Then
            For Each m As Match In Regex.Matches(text, Regex.Escape(filter), RegexOptions.IgnoreCase)
                sb.Append(HttpUtility.HtmlEncode(text.Substring(pos, m.Index - pos)))
                ' The span shows the filter as typed, not the matched slice, so matched letters
                ' take the filter's casing, as in the "BANANa" above.
                sb.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(filter)).Append("</span>")
                pos = m.Index + m.Length
            Next
        End If
        ' Appends whatever follows the last match, or the whole text when nothing matched.
        sb.Append(HttpUtility.HtmlEncode(text.Substring(pos)))
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Writes a plain HTML table into CRMIssueDtls; rptAgent is not touched. LoadAgentsDetails(0)
    ''' supplies the rows, and each shows a running serial number, the group name upper-cased, the
    ''' agent name in proper case and a delete image. A DBNull in any shown column becomes an empty
    ''' cell.
    ''' </summary>
    Public Sub FillAgentsRepeater()
        Dim tb As New DataTable
        Dim sbr As New StringBuilder
        Try

            tb = _crmBll.LoadAgentsDetails(0)
            If tb.Rows.Count > 0 Then
                sbr.AppendLine("<table style ='width:100%;margin-top:0px;' class='table' >")

                sbr.AppendLine("<thead class='theadstyle CRMColor'>")
                sbr.AppendLine("<tr style='height:30px'>")

                sbr.AppendLine("<td style='width:10% ;text-align:center '>")
                sbr.AppendLine("<b>Sl#</b>")
                sbr.AppendLine("</td>")


                sbr.AppendLine("<td style='width:40% '>")
                sbr.AppendLine("<b>Group Name</b>")
                sbr.AppendLine("</td>")

                sbr.AppendLine("<td style='width:40% '>")
                sbr.AppendLine("<b>Agent</b>")
                sbr.AppendLine("</td>")

                sbr.AppendLine("<td  style='width:5% '>")
                sbr.AppendLine("</td>")
                sbr.AppendLine("<td style='width: 5%;'>")
                sbr.AppendLine("</td>")

                sbr.AppendLine("</tr>")
                sbr.AppendLine("</thead>")
                sbr.AppendLine("<tbody>")
                Dim slno As Integer = 0
                For Each row As DataRow In tb.Rows


                    sbr.AppendLine("<tr>")

                    sbr.AppendLine("<td style='width:10%;' class='crmtd1 CrmTdBorder'>")
                    slno = slno + 1
                    ' slno is incremented before it is written, so numbering starts at 1 and
                    ' follows the order of the returned rows.
                    sbr.AppendLine(slno)
                    sbr.AppendLine("</td>")


                    sbr.AppendLine("<td style='width: 40%;' class='CrmTdBorder'>")
                    sbr.AppendLine(HttpUtility.HtmlEncode(StrConv(If(Not IsDBNull(row("SGC_DESC")), row("SGC_DESC"), ""), VbStrConv.Uppercase)))
                    sbr.AppendLine("</td>")

                    sbr.AppendLine("<td style='width: 40%;' class='CrmTdBorder'>")
                    sbr.AppendLine(HttpUtility.HtmlEncode(StrConv(If(Not IsDBNull(row("USC_NAME")), row("USC_NAME"), ""), VbStrConv.ProperCase)))
                    sbr.AppendLine("</td>")

                    sbr.AppendLine("<td style='width: 5%;' class='CrmTdBorder'>")
                    ' The image carries the group and agent codes in data-SGCODE and data-USCODE,
                    ' the same pair LoadAjaxDel takes as SGCode and USCode. The codes are
                    ' HTML-encoded because they sit inside single-quoted attributes.
                    sbr.AppendLine(" <img id='btndel' runat='server'  src='../img/Clear.png' alt='Delete' Style='padding: 1px; margin-top: 1px;cursor:pointer;float: right;'  class='NewButton delbtn' data-SGCODE='" & HttpUtility.HtmlEncode(Convert.ToString(If(Not IsDBNull(row("SG_CODE")), row("SG_CODE"), ""))) & "' data-USCODE='" & HttpUtility.HtmlEncode(Convert.ToString(If(Not IsDBNull(row("US_CODE")), row("US_CODE"), ""))) & "'>")

                    sbr.AppendLine("</td>")


                    sbr.AppendLine("<td style='width: 5%;' class='CrmTdBorder'>")
                    sbr.AppendLine("   ")
                    sbr.AppendLine("</td>")
                    sbr.AppendLine("</tr>")
                Next
                sbr.AppendLine("</tbody>")

                sbr.AppendLine("</table>")

                CRMIssueDtls.InnerHtml = sbr.ToString
            Else
                ' An empty result replaces any earlier table with this text and also raises a
                ' warning on the client.
                CRMIssueDtls.InnerHtml = "No Data Found"
                _genFun.RunScript(Me, "ShowError('Warning','No Data Found')", True)
            End If
        Catch ex As Exception
            Dim genfunc As New GenFunction
            genfunc.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Handles commands raised from inside the repeater. The repeater keeps no data source across
    ''' postbacks, so both commands rebuild a two-column table from the hidUsname and hidUsCode
    ''' inputs of each item, in item order, change it and bind it back.
    ''' </summary>
    Protected Sub rptAgent_ItemCommand(source As System.Object, e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptAgent.ItemCommand
        Try
            Dim isduplicate As Integer
            Dim dr As DataRow
            Dim dtk, dtt As Integer
            Dim tb As New DataTable
            tb.Columns.Add("AgentName")
            tb.Columns.Add("AgentCode")
            Select Case e.CommandName
                Case "AddRow"
                    ' Controls(0) of a repeater with a header template is the header item, so
                    ' these are the agent box and code in the header row, not the page-level
                    ' txtAgents and hdnAgentcode that imgAdd_Click uses.
                    Dim headerAgents As HtmlInputText = rptAgent.Controls(0).Controls(0).FindControl("txtAgents")
                    Dim headerAgentcode As HtmlInputHidden = rptAgent.Controls(0).Controls(0).FindControl("hdnAgentcode")

                    ' Only the hidden code is tested; a typed name with no chosen code is refused,
                    ' while the name itself may be empty.
                    If headerAgentcode.Value.Trim.Length = 0 Then
                        _genFun.RunScript(Me, "ShowError('Warning','Agent  Cannot be Empty');", False)
                        headerAgents.Focus()
                        dispDiv()
                        Exit Sub
                    End If

                    tb.Clear()
                    For dtk = 0 To rptAgent.Items.Count - 1
                        dr = tb.NewRow
                        dr.Item("AgentName") = DirectCast(rptAgent.Items(dtk).FindControl("hidUsname"), HtmlInputHidden).Value
                        dr.Item("AgentCode") = DirectCast(rptAgent.Items(dtk).FindControl("hidUsCode"), HtmlInputHidden).Value
                        tb.Rows.Add(dr)
                    Next

                    ' Any row with the same code stops the add, so this path never adds a code
                    ' already in the list.
                    isduplicate = tb.Select("AgentCode='" & headerAgentcode.Value & "'").Count

                    If isduplicate <> 0 Then
                        _genFun.RunScript(Me, "ShowError('Warning','Already added');", False)
                        headerAgents.Focus()
                        dispDiv()
                        Exit Sub
                    End If
                    ' The new agent goes last; AcceptChanges marks every row unchanged before the
                    ' table becomes the data source.
                    dr = tb.NewRow
                    dr.Item("AgentName") = headerAgents.Value
                    dr.Item("AgentCode") = headerAgentcode.Value
                    tb.Rows.Add(dr)
                    tb.AcceptChanges()
                    rptAgent.DataSource = tb
                    rptAgent.DataBind()

                ' Keeps each item whose slnohidden value differs from the command argument, so
                ' every item whose value equals it drops out; when none matches, the list is
                ' rebound unchanged.
                Case "Delete"
                    tb.Clear()
                    For dtt = 0 To rptAgent.Items.Count - 1
                        If e.CommandArgument <> (CType(rptAgent.Items(dtt).FindControl("slnohidden"), HtmlInputHidden)).Value Then
                            dr = tb.NewRow
                            dr.Item("AgentName") = (CType(rptAgent.Items(dtt).FindControl("hidUsname"), HtmlInputHidden)).Value
                            dr.Item("AgentCode") = (CType(rptAgent.Items(dtt).FindControl("hidUsCode"), HtmlInputHidden)).Value
                            tb.Rows.Add(dr)
                        End If

                    Next
                    tb.AcceptChanges()
                    rptAgent.DataSource = tb
                    rptAgent.DataBind()
            End Select
            ' Reached only when neither command exited early; the early exits show the modal
            ' themselves.
            dispDiv()
        Catch ex As Exception

            _genFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    ''' <summary>
    ''' Adds the agent picked in the page-level txtAgents and hdnAgentcode to the repeater. A group
    ''' code must be chosen first and the agent must have a code; an agent whose code is already
    ''' listed is refused with a warning.
    ''' </summary>
    Protected Sub imgAdd_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgAdd.Click
        Dim dr As DataRow
        Dim dtk As Integer
        Dim tb As New DataTable
        Dim isduplicate As Integer

        Try
            tb.Columns.Add("AgentName")
            tb.Columns.Add("AgentCode")
            If hdnGroup.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Please enter a valid Group Name');", False)
                dispDiv()
                txtgroup.Focus()
                Exit Sub
            End If
            If hdnAgentcode.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Please enter a valid Agent Name');", False)
                dispDiv()
                txtAgents.Focus()
                Exit Sub
            End If


            ' Same rebuild as in rptAgent_ItemCommand, since the current list exists only in the
            ' items' hidden inputs.
            tb.Clear()
            For dtk = 0 To rptAgent.Items.Count - 1
                dr = tb.NewRow
                dr.Item("AgentName") = DirectCast(rptAgent.Items(dtk).FindControl("hidUsname"), HtmlInputHidden).Value
                dr.Item("AgentCode") = DirectCast(rptAgent.Items(dtk).FindControl("hidUsCode"), HtmlInputHidden).Value
                tb.Rows.Add(dr)
            Next

            isduplicate = tb.Select("AgentCode='" & hdnAgentcode.Value & "'").Count

            If isduplicate <> 0 Then
                _genFun.RunScript(Me, "ShowError('Warning','Agent already added');", False)
                dispDiv()
                txtAgents.Focus()
                Exit Sub
            End If
            ' The display name is taken from the text box as it reads at the time of the click,
            ' the code from the hidden field.
            dr = tb.NewRow
            dr.Item("AgentName") = txtAgents.Value
            dr.Item("AgentCode") = hdnAgentcode.Value
            tb.Rows.Add(dr)
            tb.AcceptChanges()
            rptAgent.DataSource = tb
            rptAgent.DataBind()
            dispDiv()
            ' Only the agent fields are cleared, so the group stays selected for the next pick.
            txtAgents.Value = ""
            hdnAgentcode.Value = ""
        Catch ex As Exception

            _genFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    ''' <summary>
    ''' Loads the chosen group's saved agents into the repeater, replacing any additions not yet
    ''' saved, then shows the modal.
    ''' </summary>
    Protected Sub btndispAgents_ServerClick(sender As Object, e As System.EventArgs) Handles btndispAgents.ServerClick

        'Repeater header and full data load
        Call fillagentRepeater()
        dispDiv()
    End Sub
    ''' <summary>
    ''' Page method that removes one group–agent pair. paramData must hold SGCode and USCode, and
    ''' Val turns a non-numeric SGCode into 0. Returns 1 when DelCRMAgentMapping returns without
    ''' throwing and 0 after a logged exception, a missing key included; the result of the delete
    ''' call itself is not inspected.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadAjaxDel(paramData As Dictionary(Of String, String)) As Integer

        Dim objCRMAgentsDto As New Cylaza.Mediware.CAS.Core.CRMAgentsMappingDto()
        Dim objCRMBLL As Cylaza.Mediware.CAS.Domain.CrmBLL = New Cylaza.Mediware.CAS.Domain.CrmBLL()

        Dim objCRMAgent As Cylaza.Mediware.CAS.Core.CRMAgents
        Dim lstCRMAgents As New List(Of Cylaza.Mediware.CAS.Core.CRMAgents)
        Dim genFunc = New GenFunction()
        Dim ret As Integer
        Dim SgrpCode As Integer = 0
        Dim UsCode As String = ""
        Try
            genFunc.CheckSession()

            SgrpCode = Val(paramData("SGCode"))

            UsCode = paramData("USCode")

            With objCRMAgentsDto
                .SGCode = SgrpCode


                ' The DTO takes a list of agents, so the single code is wrapped in a one-element
                ' list.
                objCRMAgent = New Cylaza.Mediware.CAS.Core.CRMAgents
                objCRMAgent.crmAgents = UsCode

                lstCRMAgents.Add(objCRMAgent)
                .CRMAgents = lstCRMAgents
            End With
            objCRMBLL.DelCRMAgentMapping(objCRMAgentsDto)
            ret = 1
        Catch ex As Exception
            genFunc.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ret = 0
        End Try


        Return ret
    End Function
    ''' <summary>
    ''' Sends the group code and the codes of all agents now in the repeater to SaveCRMAgentMapping
    ''' with MODE "S". A group and at least one listed agent are required. On success the group
    ''' fields and the repeater are cleared for the next group; on failure the list stays for
    ''' another try.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As System.EventArgs) Handles btnSave.Click
        Dim objCRMAgentsDto As Cylaza.Mediware.CAS.Core.CRMAgentsMappingDto
        Dim objCRMBll As Cylaza.Mediware.CAS.Domain.CrmBLL
        Dim objCRMAgent As Cylaza.Mediware.CAS.Core.CRMAgents
        Dim lstCRMAgents As List(Of Cylaza.Mediware.CAS.Core.CRMAgents)
        Dim dtk As Integer
        Try
            objCRMAgentsDto = New Cylaza.Mediware.CAS.Core.CRMAgentsMappingDto()
            objCRMBll = New Cylaza.Mediware.CAS.Domain.CrmBLL
            lstCRMAgents = New List(Of Cylaza.Mediware.CAS.Core.CRMAgents)

            If hdnGroup.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Please enter a valid Group Name');", False)
                dispDiv()
                Exit Sub
            End If

            With objCRMAgentsDto
                .SGCode = hdnGroup.Value
                .MODE = "S"
                If rptAgent.Items.Count > 0 Then

                    For dtk = 0 To rptAgent.Items.Count - 1
                        objCRMAgent = New Cylaza.Mediware.CAS.Core.CRMAgents
                        ' Only the codes are sent; the names in hidUsname serve display alone.
                        objCRMAgent.crmAgents = (CType(rptAgent.Items(dtk).FindControl("hidUsCode"), HtmlInputHidden)).Value
                        lstCRMAgents.Add(objCRMAgent)
                    Next

                Else
                    _genFun.RunScript(Me, "ShowError('Warning','Please select atleast one agent');", False)
                    dispDiv()
                    Exit Sub

                End If

                .CRMAgents = lstCRMAgents
            End With
            Dim data As String = ""

            data = objCRMBll.SaveCRMAgentMapping(objCRMAgentsDto)

            ' The returned string is converted to Boolean, so it must be "True"/"False" or numeric
            ' text. Anything else throws, is logged and is shown as an error on saving.
            If data Then
                txtgroup.Value = String.Empty
                hdnGroup.Value = ""
                _genFun.RunScript(Me, "ShowError('Info','Data Saved Successfully');", False)
                dispDiv()
                ' Binding an empty table removes every item, so a second save cannot resend the
                ' old list.
                rptAgent.DataSource = New DataTable
                rptAgent.DataBind()

            Else
                _genFun.RunScript(Me, "ShowError('Error','Error on Saving');", True)
                dispDiv()
            End If
            dispDiv()
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','Error on Saving');", True)
            dispDiv()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the modal and its backdrop through client script. The selectors use the client ids
    ''' these controls get inside ContentPlaceHolder1, so they match only while that naming holds.
    ''' </summary>
    Private Sub dispDiv()
        _genFun.RunScript(Me, " $('#ContentPlaceHolder1_AddIssueDiv').show();" & _
                       "$('#ContentPlaceHolder1_divBackground').show();", True)
    End Sub
#End Region
    ''' <summary>
    ''' Rebuilds the mapping table on demand, since Page_Load builds it only on the first request.
    ''' </summary>
    Protected Sub btnlist_ServerClick(sender As Object, e As EventArgs) Handles btnlist.ServerClick
        Call FillAgentsRepeater()
    End Sub
End Class
