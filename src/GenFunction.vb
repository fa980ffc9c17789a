''' <summary>
''' Shared helpers of the EMR pages: the session check and the error log.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Sends a visitor with nobody signed in (no Session("UserCode")) to the sign-in page, which
    ''' returns to this page afterwards.
    ''' </summary>
    Public Sub CheckSession()
        Dim oContext As HttpContext = HttpContext.Current
        If Convert.ToString(oContext.Session("UserCode")) = "" Then
            oContext.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(oContext.Request.RawUrl), False)
            oContext.ApplicationInstance.CompleteRequest()
        End If
    End Sub

    ''' <summary>
    ''' Appends the message and the exception to the day's log file in the folder of the setting
    ''' LogFolder (a relative folder is taken from the application's base folder).
    ''' </summary>
    Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, Optional ByVal sModule As String = "", Optional ByVal sDetail As String = "")
        Dim sFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, System.Configuration.ConfigurationManager.AppSettings("LogFolder"))
        Directory.CreateDirectory(sFolder)
        File.AppendAllText(Path.Combine(sFolder, "EMR_" & Date.Now.ToString("yyyyMMdd") & ".log"),
                           Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & sMessage & " " & sModule & " " & sDetail & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub

End Class
