Namespace Cylaza.Sysatro.CAS.Core
    Public Class GenFunction
        ''' <summary>Runs the script in the browser after this request, a full or a partial postback.</summary>
        ''' <param name="onReady">True: not before the page is ready.</param>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal onReady As Boolean)
            If onReady Then script = "$(function () { " & script & " });"
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString("N"), script, True)
        End Sub

        ''' <summary>Appends a dated line to the log file that web.config names ("LogFile").</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal detail As String)
            Dim path As String = Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            File.AppendAllText(path, String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} | {2} | {3} | {4}{5}", Now, message, ex, source, detail, Environment.NewLine))
        End Sub

        ''' <summary>Sends a user who has not signed in to the sign-in page that web.config names ("LoginUrl").</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If Convert.ToString(context.Session("UserCode")) = "" Then
                context.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub
    End Class
End Namespace
