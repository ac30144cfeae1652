Namespace Cylaza.Mediware.CAS.Core

    Public Class GenFunction

        ' The sign-in part of the application fills the session; a request without a user is refused.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            ' A missing UserCode key converts to an empty string, so an absent and an empty user
            ' are both refused.
            If context.Session Is Nothing OrElse Convert.ToString(context.Session("UserCode")) = "" Then
                context.Response.StatusCode = 401
                context.Response.Write("Session expired. Sign in again.")
                ' Response.End stops the request here, so code after CheckSession runs only for a
                ' signed-in user.
                context.Response.End()
            End If
        End Sub

        ' Startup scripts are rendered one after another: each ends its statement.
        Public Sub RunScript(ByVal page As Page, ByVal script As String, Optional ByVal addScriptTags As Boolean = True)
            ' A new Guid as key means every call adds its own script instead of replacing one
            ' registered earlier under the same key.
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script & ";", addScriptTags)
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception)
            ' Each entry is the sortable timestamp and message on one line, then the full
            ' exception text with its stack trace.
            File.AppendAllText(Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "error.log"), Date.Now.ToString("s") & " " & message & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            ' The text must match the format exactly under invariant culture; on failure it
            ' returns False and value is set to Date.MinValue.
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        Public Function GetClientIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class AssemblyInfo
        Public Shared Function GetVersionNumber() As String
            Return GetType(AssemblyInfo).Assembly.GetName().Version.ToString()
        End Function
    End Class

End Namespace
