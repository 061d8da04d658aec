Imports System.Configuration
Imports System.IO
Imports System.Web
Imports System.Web.UI

''' <summary>
''' What the CRM pages share: the check for a CRM session, the error log and scripts for the browser.
''' </summary>
Public Class GenFunction
    Private Shared ReadOnly logLock As New Object

    ''' <summary>
    ''' Sends a request with no CRM session (no office code in Session("HoCode")) to the sign-in page
    ''' that the setting SignInUrl names.
    ''' </summary>
    Public Sub CheckCRMSession()
        If HttpContext.Current.Session("HoCode") Is Nothing Then
            HttpContext.Current.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl"))
        End If
    End Sub

    ''' <summary>The same check for page methods, which can't be sent on: it throws instead.</summary>
    Public Sub CheckSession()
        If HttpContext.Current.Session("HoCode") Is Nothing Then
            Throw New HttpException(401, "Session Expired")
        End If
    End Sub

    ''' <summary>
    ''' Appends the message, the user and page where given, and the exception to the log file that the
    ''' setting LogFile names.
    ''' </summary>
    Public Sub AddToLogFile(message As String, ex As Exception, userName As String, pageName As String)
        Dim entry As String = String.Join(" | ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), message, userName, pageName) &
                              Environment.NewLine & Convert.ToString(ex) & Environment.NewLine
        SyncLock logLock
            File.AppendAllText(HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile")), entry)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Registers a script to run in the browser when the response arrives, after a full or a partial
    ''' (UpdatePanel) postback alike. Each call registers a script of its own, so every script of a
    ''' request runs, in turn. With afterLoad the script waits until the page has loaded.
    ''' </summary>
    Public Sub RunScript(page As Page, script As String, afterLoad As Boolean)
        ' Scripts name elements by ASP.NET 4's client ids (ContentPlaceHolder1_AddIssueDiv); Mono puts the
        ' master page's id before them (ctl00_ContentPlaceHolder1_AddIssueDiv).
        If page.Master IsNot Nothing Then script = script.Replace("#ContentPlaceHolder1_", "#" & page.Master.FindControl("ContentPlaceHolder1").ClientID & "_")
        If afterLoad Then script = "$(function () { " & script & " });"
        ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
    End Sub
End Class
