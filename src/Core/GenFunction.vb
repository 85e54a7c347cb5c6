Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Helpers shared by the pages: the session check, the log file, page scripts and dates.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Sends a user with no store in the session to the sign-in page.
        ''' </summary>
        Public Sub CheckSession()
            If Trim(HttpContext.Current.Session("StoreCounter")) = "" Then
                HttpContext.Current.Response.Redirect("~/SignIn.aspx")
            End If
        End Sub

        ''' <summary>
        ''' Appends the message and the exception to App_Data/ErrorLog.txt under the application.
        ''' </summary>
        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strModule As String, ByVal strUser As String)
            Dim strFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data")
            IO.Directory.CreateDirectory(strFolder)
            IO.File.AppendAllText(IO.Path.Combine(strFolder, "ErrorLog.txt"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & strMessage & " " & strModule & " " & strUser & vbCrLf & If(ex Is Nothing, "", ex.ToString() & vbCrLf))
        End Sub

        ''' <summary>
        ''' Registers the script to run once the page, or the UpdatePanel postback, has loaded. Each
        ''' call gets its own key so that every script of one request runs, in the order given.
        ''' The flag is the callers' own; every script is registered either way.
        ''' </summary>
        Public Sub RunScript(ByVal objPage As Page, ByVal strScript As String, ByVal blnFlag As Boolean)
            ScriptManager.RegisterStartupScript(objPage, objPage.GetType(), Guid.NewGuid().ToString(), strScript, True)
        End Sub

        Public Function GetDateString(ByVal objDate As Object, ByVal strFormat As String) As String
            Return CDate(objDate).ToString(strFormat, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Parses strDate in strFormat into dtDate; False when it can't.
        ''' </summary>
        Public Function ConvertToDate(ByVal strDate As String, ByRef dtDate As Date, ByVal strFormat As String) As Boolean
            Return Date.TryParseExact(strDate, strFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtDate)
        End Function

    End Class

End Namespace
