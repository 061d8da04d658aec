' Builds the server control tree for an agent-mapping screen that sits inside the CRM master page.
' The page has a load message, an update panel holding hidden fields and hidden buttons, a "No
' Data Found" notice and a back button, plus an entry box with group and agent inputs, a repeater
' that lists mapped agents with delete buttons, and Save and Close buttons. The first constructor
' call loads three shared fields: the page's string resource and its file dependencies.
' FrameworkInitialize then points the page at that resource and calls __BuildControlTree, which
' registers two content templates whose builder methods nest the other builders. The static markup
' between controls is cut from that resource by offset and length.
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class crm_crmagents_aspx
        Inherits Global.CRM_CRMAgents

        ''' <summary>
        ''' Shared across every instance of the page, and set to True once the first constructor has
        ''' filled the two fields below, so later requests reuse them.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' The page's string resource, read once and later handed to SetStringResourcePointer;
        ''' every CreateResourceBasedLiteralControl call slices its markup from it.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' The wrapped list of file dependencies, built once in the constructor and attached to
        ''' each instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' The constructor sets the virtual path and fills the shared resource and dependency
        ''' fields once, which FrameworkInitialize relies on since it runs after construction.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/CRM/CRMAgents.aspx"
            ' Only the first construction pays for reading the resource and wrapping the
            ' dependency list; every later instance skips straight to the script timeout.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(7) allocates eight slots, indices 0 through 7, one for each path
                ' assigned below; adding a dependency means raising this bound as well.
                Dim dependencies As String() = New String(7) {}
                dependencies(0) = "~/CRM/CRMAgents.aspx"
                dependencies(1) = "~/CRM/CRMHome.master"
                dependencies(2) = "~/CRM/CRMHome.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/CRM/CRMAgents.aspx.vb"
                ' The wrapped form is what AddWrappedFileDependencies expects in
                ' FrameworkInitialize, so the raw array is not kept.
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is measured in seconds and is set outside the guard, so every instance
            ' assigns it again on each request.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means handlers such as Page_Load are not wired up by method name, so
        ''' page events only run when they are attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Fills the "head" placeholder of the master page with nothing but a line break.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        ''' <summary>
        ''' Markup for the progress template, a message div that the UpdateProgress shows while an
        ''' asynchronous postback is running.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""divNormalMessage"">" & vbCrLf & "                Processing.. Please Wait..." & vbCrLf & "            </div>" & vbCrLf & "        "))
        End Sub

        ''' <summary>
        ''' No AssociatedUpdatePanelID is set, so this progress message shows for an asynchronous
        ''' postback from any update panel on the page.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivLoadMessage() As UpdateProgress
            Dim progress As New UpdateProgress()
            Me.divLoadMessage = progress
            progress.TemplateControl = Me
            progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control2))
            progress.ID = "divLoadMessage"
            Return progress
        End Function

        ''' <summary>
        ''' Starts with the value "0" on first render; after a postback the posted value replaces
        ''' it.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnSlno() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            Me.hdnSlno = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnSlno"
            hidden.Value = "0"
            Return hidden
        End Function

        ''' <summary>
        ''' Rendered with display:none, so the user never sees or clicks it; its ServerClick is
        ''' registered below as an asynchronous trigger for UpdatePanel2.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnEditDisp() As HtmlInputButton
            Dim button As New HtmlInputButton()
            Me.btnEditDisp = button
            CType(button, IAttributeAccessor).SetAttribute("type", "button")
            button.ID = "btnEditDisp"
            CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return button
        End Function

        ''' <summary>
        ''' Like btnEditDisp this button is hidden by inline style, but it has no trigger of its
        ''' own.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtndispAgents() As HtmlInputButton
            Dim button As New HtmlInputButton()
            Me.btndispAgents = button
            CType(button, IAttributeAccessor).SetAttribute("type", "button")
            button.ID = "btndispAgents"
            CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return button
        End Function

        ''' <summary>
        ''' Also hidden by inline style, with no trigger registered for it.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnlist() As HtmlInputButton
            Dim button As New HtmlInputButton()
            Me.btnlist = button
            CType(button, IAttributeAccessor).SetAttribute("type", "button")
            button.ID = "btnlist"
            CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return button
        End Function

        ''' <summary>
        ''' Visible=False keeps this div out of the rendered HTML altogether, unlike the
        ''' display:none divs, so server code must set Visible to True before "No Data Found !" can
        ''' appear.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlinfodiv() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.infodiv = div
            CType(div, IAttributeAccessor).SetAttribute("class", "cssNoContent")
            div.ID = "infodiv"
            div.Visible = False
            CType(div, IAttributeAccessor).SetAttribute("style", "margin-top: 59px;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        No Data Found !" & vbCrLf & "                    "))
            Return div
        End Function

        ''' <summary>
        ''' The width is 64 percent of its container; the image path is application-relative through
        ''' the "~" prefix.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlimbtnback() As ImageButton
            Dim button As New ImageButton()
            Me.imbtnback = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "imbtnback"
            button.Width = New Unit(64.0R, UnitType.Percentage)
            button.ToolTip = "Back"
            button.ImageUrl = "~/CRM/img/MoveBack.png"
            button.CssClass = "NewButton "
            Return button
        End Function

        ''' <summary>
        ''' A fixed 450px-high scrolling div whose only child is whitespace, so any rows it shows
        ''' must be added to it later.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlCRMIssueDtls() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.CRMIssueDtls = div
            div.ID = "CRMIssueDtls"
            CType(div, IAttributeAccessor).SetAttribute("style", "height: 450px; overflow: auto;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            Return div
        End Function

        ''' <summary>
        ''' Rendered but hidden by display:none, with a negative top margin that pulls it up over
        ''' the content above it.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivBackground() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.divBackground = div
            div.ID = "divBackground"
            CType(div, IAttributeAccessor).SetAttribute("class", "BGDiv")
            CType(div, IAttributeAccessor).SetAttribute("style", "display: none; height: 680px; margin-top: -48%;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            Return div
        End Function

        ''' <summary>
        ''' Heading of the entry box, holding the static text "Agent Mapping".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivTitle() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.divTitle = div
            CType(div, IAttributeAccessor).SetAttribute("class", "crmtitle CRMColor")
            div.ID = "divTitle"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                Agent Mapping" & vbCrLf & "                            "))
            Return div
        End Function

        ''' <summary>
        ''' The "Mandatory" class and MaxLength 100 only shape the rendered input; nothing here
        ''' checks the posted length.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltxtgroup() As HtmlInputText
            Dim text As New HtmlInputText()
            Me.txtgroup = text
            CType(text, IAttributeAccessor).SetAttribute("type", "text")
            CType(text, IAttributeAccessor).SetAttribute("class", "NewText Mandatory")
            text.ID = "txtgroup"
            CType(text, IAttributeAccessor).SetAttribute("style", "width: 47%")
            text.MaxLength = 100
            Return text
        End Function

        ''' <summary>
        ''' Hidden field with no initial value, placed right after the group text box in the entry
        ''' box.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnGroup() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            Me.hdnGroup = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnGroup"
            Return hidden
        End Function

        ''' <summary>
        ''' Both Name and ID are set, and autocomplete is off so the browser does not offer its own
        ''' suggestions in this box.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltxtAgents() As HtmlInputText
            Dim text As New HtmlInputText()
            Me.txtAgents = text
            CType(text, IAttributeAccessor).SetAttribute("type", "text")
            text.Name = "txtAgents"
            text.ID = "txtAgents"
            CType(text, IAttributeAccessor).SetAttribute("style", "width: 47%;")
            CType(text, IAttributeAccessor).SetAttribute("autocomplete", "off")
            Return text
        End Function

        ''' <summary>
        ''' Hidden field with no initial value, placed right after the agents text box.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnAgentcode() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            Me.hdnAgentcode = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnAgentcode"
            Return hidden
        End Function

        ''' <summary>
        ''' Hidden with display:none; it carries the command name "AddRow", and it is not inside the
        ''' repeater, so that command does not reach the repeater's ItemCommand.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlimgAdd() As ImageButton
            Dim button As New ImageButton()
            Me.imgAdd = button
            button.ApplyStyleSheetSkin(Me)
            button.ImageUrl = "../Img/OK.png"
            CType(button, IAttributeAccessor).SetAttribute("Style", "padding: 2px; display: none;")
            button.CommandName = "AddRow"
            button.CssClass = "NewButton"
            button.ID = "imgAdd"
            button.ToolTip = "Add Item"
            Return button
        End Function

        ''' <summary>
        ''' Heading above the agent repeater, showing the text "Agents".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldiv1() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.div1 = div
            CType(div, IAttributeAccessor).SetAttribute("class", "crmAgenttitle CRMColor")
            div.ID = "div1"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                    Agents" & vbCrLf & "                                                "))
            Return div
        End Function

        ''' <summary>
        ''' The repeater header is one resource slice: 878 characters from offset 0, the first of
        ''' the contiguous slices used in this class.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 878, True))
        End Sub

        ''' <summary>
        ''' Two static strings and one data-bound string render in the order static 0, bound 0,
        ''' static 1, which opens a table row, writes the row number and then opens the second cell.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                                        <tr style=""color: black;"">" & vbCrLf & "                                                            <td>" & vbCrLf & "                                                                ")
            literal.SetStaticString(1, vbCrLf & "                                                            </td>" & vbCrLf & "                                                            <td style=""width: 10%;"">" & vbCrLf & "                                                                ")
            AddHandler literal.DataBinding, AddressOf Me.__DataBind__control6
            Return literal
        End Function

        ''' <summary>
        ''' Runs when the repeater item binds; the binding container is the RepeaterItem, so this
        ''' literal must stay inside the ItemTemplate.
        ''' </summary>
        Public Sub __DataBind__control6(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(literal.BindingContainer, RepeaterItem)
            ' ItemIndex is zero-based, so the third row (index 2) shows "3".
            literal.SetDataBoundString(0, Convert.ToString(container.ItemIndex + 1, CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' The ID "slnohidden" is repeated in every row; each RepeaterItem is its own naming
        ''' container, so the rendered client IDs still differ.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "slnohidden"
            AddHandler hidden.DataBinding, AddressOf Me.__DataBinding__control7
            Return hidden
        End Function

        ''' <summary>
        ''' Stores the same one-based row number that the row literal displays.
        ''' </summary>
        Public Sub __DataBinding__control7(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim hidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(hidden.BindingContainer, RepeaterItem)
            hidden.Value = Convert.ToString(container.ItemIndex + 1, CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Surrounds the agent name with whitespace only: static 0, then the name, then static 1.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                                                ")
            literal.SetStaticString(1, vbCrLf & "                                                                ")
            AddHandler literal.DataBinding, AddressOf Me.__DataBind__control8
            Return literal
        End Function

        Public Sub __DataBind__control8(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(literal.BindingContainer, RepeaterItem)
            ' DataItem is indexed late-bound by column name, so each bound item must expose an
            ' "AgentName" entry, or binding fails for that row.
            literal.SetDataBoundString(0, Convert.ToString(container.DataItem("AgentName"), CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' Hidden copy of the agent name for each row, under the repeated ID "hidUsname".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hidUsname"
            AddHandler hidden.DataBinding, AddressOf Me.__DataBinding__control9
            Return hidden
        End Function

        ''' <summary>
        ''' Uses the same "AgentName" lookup as the visible literal, so the hidden value matches the
        ''' displayed text.
        ''' </summary>
        Public Sub __DataBinding__control9(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim hidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(hidden.BindingContainer, RepeaterItem)
            hidden.Value = Convert.ToString(container.DataItem("AgentName"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Hidden agent code for each row, under the repeated ID "hidUsCode".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hidUsCode"
            AddHandler hidden.DataBinding, AddressOf Me.__DataBinding__control10
            Return hidden
        End Function

        ''' <summary>
        ''' Reads the "AgentCode" column of the row's data item; a missing column fails in the same
        ''' way as "AgentName".
        ''' </summary>
        Public Sub __DataBinding__control10(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim hidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            container = CType(hidden.BindingContainer, RepeaterItem)
            hidden.Value = Convert.ToString(container.DataItem("AgentCode"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' The delete button inside each repeater row, under the repeated ID "btnDelete".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As ImageButton
            Dim button As New ImageButton()
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btnDelete"
            button.ImageUrl = "../Img/Clear.png"
            CType(button, IAttributeAccessor).SetAttribute("Style", "padding: 1px; margin-top: 1px;")
            ' A command from a control inside a repeater item bubbles up to the Repeater's
            ' ItemCommand, where the command name "Delete" and the argument set below are
            ' available.
            button.CommandName = "Delete"
            button.CssClass = "NewButton"
            button.ToolTip = "Delete"
            AddHandler button.DataBinding, AddressOf Me.__DataBinding__control11
            Return button
        End Function

        ''' <summary>
        ''' Runs at item binding and sets the argument the delete command carries.
        ''' </summary>
        Public Sub __DataBinding__control11(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim button As ImageButton = CType(sender, ImageButton)
            container = CType(button.BindingContainer, RepeaterItem)
            ' The argument is the one-based row number, the same as the slnohidden value, so for
            ' the first row it is "1", not ItemIndex 0.
            button.CommandArgument = Convert.ToString(container.ItemIndex + 1, CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Builds one repeater row in a fixed order: the row start with its number, slnohidden, the
        ''' name literal, hidUsname, hidUsCode, a resource slice, the delete button, and the closing
        ''' cell and row markup.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control5(ByVal __ctrl As Control)
            Dim rowStart As DataBoundLiteralControl = Me.__BuildControl__control6()
            Dim slnoHidden As HtmlInputHidden
            Dim nameLiteral As DataBoundLiteralControl
            Dim nameHidden, codeHidden As HtmlInputHidden
            Dim deleteButton As ImageButton
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(rowStart)
            slnoHidden = Me.__BuildControl__control7()
            parser.AddParsedSubObject(slnoHidden)
            nameLiteral = Me.__BuildControl__control8()
            parser.AddParsedSubObject(nameLiteral)
            nameHidden = Me.__BuildControl__control9()
            parser.AddParsedSubObject(nameHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                                "))
            codeHidden = Me.__BuildControl__control10()
            parser.AddParsedSubObject(codeHidden)
            ' The second slice starts at 878, where the header slice ended, and takes 384
            ' characters; changing any earlier length would shift every later offset.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(878, 384, True))
            deleteButton = Me.__BuildControl__control11()
            parser.AddParsedSubObject(deleteButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                            </td>" & vbCrLf & "                                                        </tr>" & vbCrLf & "                                                    "))
        End Sub

        ''' <summary>
        ''' The footer closes the table whose opening is in the header slice, so header and footer
        ''' must be edited together.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control12(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                        </table>" & vbCrLf & "                                                    "))
        End Sub

        ''' <summary>
        ''' The header, item and footer templates are delegates to the builders above; item rows
        ''' exist only after the repeater is data-bound.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlrptAgent() As Repeater
            Dim rpt As New Repeater()
            Me.rptAgent = rpt
            rpt.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control4))
            rpt.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control5))
            rpt.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control12))
            rpt.ID = "rptAgent"
            Return rpt
        End Function

        ''' <summary>
        ''' This button's Click is registered as an asynchronous trigger of UpdatePanel2, so
        ''' pressing it refreshes that panel instead of posting the whole page.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnSave() As Button
            Dim button As New Button()
            Me.btnSave = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btnSave"
            button.CssClass = "NewButton"
            button.Text = " Save "
            button.ToolTip = "Save"
            CType(button, IAttributeAccessor).SetAttribute("Style", "margin-right: 5px; width: 60px;")
            Return button
        End Function

        ''' <summary>
        ''' No trigger is registered for this button, and it sits inside the panel's content.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtClose() As Button
            Dim button As New Button()
            Me.btClose = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btClose"
            button.CssClass = "NewButton"
            button.Text = "Close"
            button.ToolTip = "Close"
            CType(button, IAttributeAccessor).SetAttribute("Style", "margin-right: 16%; width: 60px; cursor: pointer;")
            Return button
        End Function

        ''' <summary>
        ''' Builds the entry box, hidden by display:none: a title, the group text and hidden field,
        ''' the agents text and hidden field, the add button, the agents title, the repeater, then
        ''' Save and Close, with resource slices between them.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlAddIssueDiv() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.AddIssueDiv = div
            div.ID = "AddIssueDiv"
            CType(div, IAttributeAccessor).SetAttribute("class", "LGShadow LGBorder EntryDiv")
            ' display:none keeps the box rendered but hidden, so the server-side controls inside
            ' it still post back and keep their state.
            CType(div, IAttributeAccessor).SetAttribute("style", "width: 50%; height: 350px; min-height: 35%; overflow-y: auto; margin-top: -34%; display: none")
            Dim titleDiv As HtmlGenericControl
            Dim closeButton As Button
            Dim groupText As HtmlInputText
            Dim groupHidden As HtmlInputHidden
            Dim agentsText As HtmlInputText
            Dim agentCodeHidden As HtmlInputHidden
            Dim addButton As ImageButton
            Dim agentsTitleDiv As HtmlGenericControl
            Dim agentRepeater As Repeater
            Dim saveButton As Button
            Dim parser As IParserAccessor = div
            ' The slices continue in a chain: 1262+424=1686, 1686+434=2120, 2120+351=2471,
            ' 2471+376=2847, 2847+492=3339.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1262, 424, True))
            titleDiv = Me.__BuildControldivTitle()
            parser.AddParsedSubObject(titleDiv)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1686, 434, True))
            groupText = Me.__BuildControltxtgroup()
            parser.AddParsedSubObject(groupText)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            groupHidden = Me.__BuildControlhdnGroup()
            parser.AddParsedSubObject(groupHidden)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2120, 351, True))
            agentsText = Me.__BuildControltxtAgents()
            parser.AddParsedSubObject(agentsText)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            agentCodeHidden = Me.__BuildControlhdnAgentcode()
            parser.AddParsedSubObject(agentCodeHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            addButton = Me.__BuildControlimgAdd()
            parser.AddParsedSubObject(addButton)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2471, 376, True))
            agentsTitleDiv = Me.__BuildControldiv1()
            parser.AddParsedSubObject(agentsTitleDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                "))
            agentRepeater = Me.__BuildControlrptAgent()
            parser.AddParsedSubObject(agentRepeater)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2847, 492, True))
            saveButton = Me.__BuildControlbtnSave()
            parser.AddParsedSubObject(saveButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            closeButton = Me.__BuildControlbtClose()
            parser.AddParsedSubObject(closeButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                                        </td>" & vbCrLf & vbCrLf & "                                    </tr>" & vbCrLf & vbCrLf & "                                </table>" & vbCrLf & "                            </div>" & vbCrLf & "                        "))
            Return div
        End Function

        ''' <summary>
        ''' Builds the panel's inner content div: the hidden slno field, the three hidden buttons,
        ''' the info div, the back button, the details div, the background div and the entry box, in
        ''' that order.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivContent() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Me.divContent = div
            div.TemplateControl = Me
            div.ID = "divContent"
            Dim slnoHidden As HtmlInputHidden
            Dim editButton, dispAgentsButton, listButton As HtmlInputButton
            Dim infoDivControl As HtmlGenericControl
            Dim backButton As ImageButton
            Dim issueDetailsDiv, backgroundDiv, addIssueDivControl As HtmlGenericControl
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            slnoHidden = Me.__BuildControlhdnSlno()
            parser.AddParsedSubObject(slnoHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            editButton = Me.__BuildControlbtnEditDisp()
            parser.AddParsedSubObject(editButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            dispAgentsButton = Me.__BuildControlbtndispAgents()
            parser.AddParsedSubObject(dispAgentsButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            listButton = Me.__BuildControlbtnlist()
            parser.AddParsedSubObject(listButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            infoDivControl = Me.__BuildControlinfodiv()
            parser.AddParsedSubObject(infoDivControl)
            ' The slices carry on at 3339 for 550 characters, then 3889 for 701, ending at 4590,
            ' where the main content slice begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3339, 550, True))
            backButton = Me.__BuildControlimbtnback()
            parser.AddParsedSubObject(backButton)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3889, 701, True))
            issueDetailsDiv = Me.__BuildControlCRMIssueDtls()
            parser.AddParsedSubObject(issueDetailsDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            backgroundDiv = Me.__BuildControldivBackground()
            parser.AddParsedSubObject(backgroundDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            addIssueDivControl = Me.__BuildControlAddIssueDiv()
            parser.AddParsedSubObject(addIssueDivControl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </div>" & vbCrLf & "                "))
            Return div
        End Function

        ''' <summary>
        ''' Content template of UpdatePanel2: a styled wrapper around divContent, followed by the
        ''' plain HTML confirmation div "divcancel".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control3(ByVal __ctrl As Control)
            Dim contentDiv As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class="" LGShadow "" style=""margin-top: 20px; height: 525px; width: 100%;"">" & vbCrLf & "                "))
            contentDiv = Me.__BuildControldivContent()
            parser.AddParsedSubObject(contentDiv)
            ' divcancel is literal markup, not a server control, so server code cannot reach it,
            ' and it starts hidden by display:none.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            </div>" & vbCrLf & "            <div id=""divcancel"" style=""display: none; font-size: 14px;"">" & vbCrLf & "                Are you sure want to delete?" & vbCrLf & "            </div>" & vbCrLf & "        "))
        End Sub

        ''' <summary>
        ''' ControlID must match the ID given to the hidden edit button; renaming either breaks the
        ''' trigger.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control14() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            trigger.ControlID = "btnEditDisp"
            trigger.EventName = "ServerClick"
            Return trigger
        End Function

        ''' <summary>
        ''' The event name "Click" matches the Button's server event, whereas the HTML input button
        ''' uses "ServerClick".
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            trigger.ControlID = "btnSave"
            trigger.EventName = "Click"
            Return trigger
        End Function

        ''' <summary>
        ''' Adds both asynchronous triggers to the panel's trigger collection, edit first and then
        ''' save.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control13(ByVal __ctrl As UpdatePanelTriggerCollection)
            Dim editTrigger As AsyncPostBackTrigger = Me.__BuildControl__control14()
            __ctrl.Add(editTrigger)
            Dim saveTrigger As AsyncPostBackTrigger = Me.__BuildControl__control15()
            __ctrl.Add(saveTrigger)
        End Sub

        ''' <summary>
        ''' UpdateMode is not set, so the panel keeps its default mode.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel2() As UpdatePanel
            Dim panel As New UpdatePanel()
            Me.UpdatePanel2 = panel
            panel.TemplateControl = Me
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control3))
            panel.ID = "UpdatePanel2"
            ' The triggers are added as the panel is built, before the template is instantiated,
            ' and they refer to controls by ID string.
            Me.__BuildControl__control13(panel.Triggers)
            Return panel
        End Function

        ''' <summary>
        ''' Fills "ContentPlaceHolder1": a large static slice, then the progress message, then the
        ''' update panel.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent2(ByVal __ctrl As Control)
            Dim progress As UpdateProgress
            Dim panel As UpdatePanel
            Dim parser As IParserAccessor = __ctrl
            ' The largest slice takes 9829 characters from offset 4590, ending at 14419, and comes
            ' after every slice used in the nested builders.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4590, 9829, True))
            progress = Me.__BuildControldivLoadMessage()
            parser.AddParsedSubObject(progress)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            panel = Me.__BuildControlUpdatePanel2()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        ''' <summary>
        ''' Sets page-level options, then registers the two content templates under the placeholder
        ''' names the master page must define.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As crm_crmagents_aspx)
            __ctrl.Title = ""
            __ctrl.MasterPageFile = "~/CRM/CRMHome.master"
            ' Event validation is off, so posted values are not checked against the values the
            ' server registered when rendering.
            __ctrl.EnableEventValidation = False
            ' Culture is set before any template is registered or instantiated, so
            ' culture-sensitive formatting such as the row numbers uses it.
            Me.InitializeCulture()
            Me.AddContentTemplate("head", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Me.AddContentTemplate("ContentPlaceHolder1", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent2)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        ''' <summary>
        ''' The order matters: the string resource pointer must be set before building the tree,
        ''' because the builders slice markup from it by offset.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource was loaded by the constructor, so it is already present here on every
            ' instance.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation for the posted form, query string and cookies, even
            ' though event validation is off.
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed number, so every instance of this page class reports the same value.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -887406129
        End Function

        ''' <summary>
        ''' Passes the request straight to the base page, which runs the usual page lifecycle.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
