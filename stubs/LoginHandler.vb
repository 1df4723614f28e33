' Sign-in stand-in: the product's sign-in is not part of this code. This handler, mapped at
' ~/Login.aspx in web.config, fills what the sign-in fills, Session("UserCode") and
' Session("HoCode"), from the request; it checks no password. With no UserCode it shows a
' two-field form; with one it sends the browser back to ReturnUrl.
Imports System.Web.SessionState

Public Class LoginHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim returnUrl As String = If(context.Request("ReturnUrl"), "")
        If Not returnUrl.StartsWith("/") OrElse returnUrl.StartsWith("//") Then
            returnUrl = VirtualPathUtility.ToAbsolute("~/Billing/BillingNewRegistration.aspx")
        End If
        Dim userCode As String = context.Request("UserCode")
        If String.IsNullOrEmpty(userCode) Then
            context.Response.ContentType = "text/html"
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body><form method=""post"">" &
                "<p>User code <input name=""UserCode"" /></p><p>Hospital code <input name=""HoCode"" /></p>" &
                "<input type=""hidden"" name=""ReturnUrl"" value=""" & HttpUtility.HtmlAttributeEncode(returnUrl) & """ />" &
                "<input type=""submit"" value=""Sign in"" /></form></body></html>")
            Return
        End If
        context.Session("UserCode") = userCode
        context.Session("HoCode") = If(context.Request("HoCode"), "")
        context.Response.Redirect(returnUrl, False)
    End Sub

End Class
