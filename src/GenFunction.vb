''' <summary>
''' These are the general functions that the pages share: date parsing, the error log and the
''' session check.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' This parses the text exactly in the given format and returns False when it does not fit.
    ''' </summary>
    Public Function ConvertToDate(ByVal DateText As String, ByRef DateValue As Date, ByVal DateFormat As String) As Boolean
        Return Date.TryParseExact(DateText, DateFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, DateValue)
    End Function

    ''' <summary>
    ''' This appends a dated line with the message, the user, the module and the exception's details
    ''' to App_Data/ErrorLog.txt.
    ''' </summary>
    Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal UserID As String, ByVal ModuleName As String)
        IO.File.AppendAllText(Hosting.HostingEnvironment.MapPath("~/App_Data/ErrorLog.txt"),
                              Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " | " & Message & " | " & UserID & " | " & ModuleName &
                              Environment.NewLine & ex.ToString & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' This sends a request with no signed-in user in its session to the sign-in page, with the
    ''' page's own address as ReturnUrl.
    ''' </summary>
    Public Sub CheckSession()
        Dim oContext As HttpContext = HttpContext.Current
        If oContext.Session("UserID") Is Nothing Then
            oContext.Response.Redirect(ConfigurationManager.AppSettings("LoginPage") & "?ReturnUrl=" & HttpUtility.UrlEncode(oContext.Request.RawUrl))
        End If
    End Sub
End Class
