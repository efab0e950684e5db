' Helpers that every page method of the dashboard creates: date parsing, the error log, the
' session check, date display and registering client script on a page.
Public Class GenFunction

    ''' <summary>
    ''' Parses text by the exact format. Returns False and leaves result as it was when the text
    ''' does not fit.
    ''' </summary>
    Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
        Dim parsed As Date
        If Not Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            Return False
        End If
        result = parsed
        Return True
    End Function

    ''' <summary>
    ''' Appends one line (time, message, exception text) to the day's log file in the folder that
    ''' the LogFolder appSetting names. Never throws.
    ''' </summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal s1 As String, ByVal s2 As String)
        Try
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("LogFolder"))
            Directory.CreateDirectory(folder)
            Dim exceptionText As String = If(ex Is Nothing, "", ex.GetType().Name & ": " & ex.Message)
            Dim line As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & message & vbTab & exceptionText
            File.AppendAllText(Path.Combine(folder, "Log_" & Date.Now.ToString("yyyyMMdd") & ".txt"), line.Replace(vbCr, " ").Replace(vbLf, " ") & Environment.NewLine)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Throws when there is no session or no user is signed in to it.
    ''' </summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context Is Nothing OrElse context.Session Is Nothing OrElse Convert.ToString(context.Session("UserCode")) = "" Then
            Throw New Exception("Session has expired. Please sign in again.")
        End If
    End Sub

    ''' <summary>
    ''' The date in the given format; "" for Nothing or DBNull.
    ''' </summary>
    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Registers a client script block on the page, wrapped in a jQuery ready handler when
    ''' addScriptTag is True, like the page's own private RunScript.
    ''' </summary>
    Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTag As Boolean)
        If addScriptTag Then
            script = "$(document).ready(function() {   " & script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), script, True)
    End Sub

End Class
