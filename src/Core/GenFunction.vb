Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Helpers shared by the module's pages: session check, error log, scripts, dates.</summary>
    Public Class GenFunction

        ''' <summary>Sends a request whose session holds no signed-in user to the sign-in page.</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                context.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl"), True)
            End If
        End Sub

        ''' <summary>Appends the text and the exception to the log file that the LogFile setting names.</summary>
        Public Sub AddToLogFile(ByVal text As String, ByVal ex As Exception, ByVal userCode As String, ByVal formName As String)
            Dim path As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            File.AppendAllText(path, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & userCode & " " & formName & " " & text & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        ''' <summary>Registers a script with the page's ScriptManager, wrapped in $(document).ready when addScriptTag is True.</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTag As Boolean)
            If addScriptTag Then
                script = "$(document).ready(function() {   " & script & "});"
            End If
            ScriptManager.RegisterClientScriptBlock(page, page.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), script, True)
        End Sub

        ''' <summary>Reads text written in the given format into value; False when it does not fit.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef value As DateTime, ByVal format As String) As Boolean
            Return DateTime.TryParseExact(text.Trim(), format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

    End Class

End Namespace
