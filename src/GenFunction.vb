Imports System.Globalization
Imports System.IO

''' <summary>Helpers that the pages share: scripts, dates, the error log, the session check.</summary>
Public Class GenFunction

    ''' <summary>Registers a script on the page, in full and partial postbacks alike; addScriptTag runs it once the document is ready.</summary>
    Public Sub RunScript(ByVal page As Page, ByVal script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            script = "$(document).ready(function() {   " & script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
    End Sub

    ''' <summary>Parses text in exactly that format into value; says whether it could.</summary>
    Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
        Return Date.TryParseExact(text.Trim(), format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
        Return value.ToString(format, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Appends a dated line with the message, the user and page when given, and the exception to App_Data/ErrorLog.txt (a redirect's ThreadAbortException is no failure and is left out).</summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal pageName As String)
        If TypeOf ex Is Threading.ThreadAbortException Then Return ' a redirect ending the request, not a failure
        Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
        Directory.CreateDirectory(folder)
        Dim line As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message
        If userCode <> "" Then line &= " User : " & userCode
        If pageName <> "" Then line &= " Page : " & pageName
        If ex IsNot Nothing Then line &= Environment.NewLine & ex.ToString()
        SyncLock GetType(GenFunction)
            File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), line & Environment.NewLine)
        End SyncLock
    End Sub

    ''' <summary>Sends a request that has not signed in (no Session("UserCode")) to the sign-in page, which brings it back.</summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session Is Nothing OrElse context.Session("UserCode") Is Nothing Then
            context.Response.Redirect(VirtualPathUtility.ToAbsolute("~/Login.aspx") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
        End If
    End Sub

End Class
