Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web

''' <summary>
''' The general helpers that the pages call: the session check, date parsing and formatting, client
''' script registration and the error log.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Sends a visitor whose session has no user code to the sign-in page (the setting SignInUrl),
    ''' which returns to the requested page once the visitor has signed in.
    ''' </summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If String.IsNullOrEmpty(CStr(context.Session("UserCode"))) Then
            context.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
        End If
    End Sub

    ''' <summary>Parses the text exactly in the given format; False for an empty or malformed text.</summary>
    Public Function ConvertToDate(text As String, ByRef value As DateTime, format As String) As Boolean
        Return DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    ''' <summary>Registers the script so that it runs once the form has been rendered.</summary>
    Public Sub RunScript(page As Page, script As String, addTags As Boolean)
        ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, addTags)
    End Sub

    ''' <summary>Appends the message and the exception to the log file named by the setting LogFile.</summary>
    Public Sub AddToLogFile(message As String, ex As Exception, source As String, detail As String)
        File.AppendAllText(HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile")), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & " " & source & " " & detail & vbCrLf & ex.ToString() & vbCrLf)
    End Sub

    ''' <summary>Writes a date value in the given format; an empty text for no date.</summary>
    Public Function GetDateString(value As Object, format As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
    End Function
End Class
