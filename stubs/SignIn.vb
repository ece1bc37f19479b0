' Stand-in for the larger program's sign-in page, which is not part of this project. It takes a user
' code and a hospital code, keeps them in the session as UserCode and HoCode, and returns to the page
' that GenFunction.CheckSession sent the visitor from. It checks no password.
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
        Dim returnUrl As String = If(context.Request("ReturnUrl"), "")
        If Not returnUrl.StartsWith("/") Then returnUrl = "/EMR/SpectaclePrescription.aspx"
        Dim userCode As String = context.Request.Form("UserCode"), hoCode As String = context.Request.Form("HoCode")
        If Not String.IsNullOrEmpty(userCode) AndAlso Not String.IsNullOrEmpty(hoCode) Then
            context.Session("UserCode") = userCode
            context.Session("HoCode") = hoCode
            context.Response.Redirect(returnUrl)
            Return
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body><form method=""post"">" &
            "<input type=""hidden"" name=""ReturnUrl"" value=""" & HttpUtility.HtmlAttributeEncode(returnUrl) & """ />" &
            "<label>User code <input name=""UserCode"" /></label> <label>Hospital code <input name=""HoCode"" /></label> " &
            "<input type=""submit"" value=""Sign in"" /></form></body></html>")
    End Sub
End Class
