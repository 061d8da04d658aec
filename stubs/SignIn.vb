' Stand-in for the CRM's sign-in, which is not part of this code: a plain form that opens a session
' for the office code typed (Session("HoCode")) and goes on to the Agent Mapping page. It checks no
' user or password. web.config serves it at ~/SignIn.axd.
Imports System.Web
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim officeCode As String = context.Request.Form("HoCode")
        If String.IsNullOrEmpty(officeCode) Then
            context.Response.ContentType = "text/html"
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body>" &
                                   "<p>Sign-in stand-in: no CRM sign-in here.</p><form method=""post"">" &
                                   "<label>Office code <input name=""HoCode"" /></label> <input type=""submit"" value=""Sign in"" />" &
                                   "</form></body></html>")
        Else
            context.Session("HoCode") = officeCode
            context.Response.Redirect("~/CRM/CRMAgents.aspx")
        End If
    End Sub
End Class
