Namespace Cylaza.Sysatro.CAS.Core

    Public Class GenFunction

        'Sends a visitor with no signed-in user to the sign-in page and ends the request.
        Public Sub CheckSession()
            Dim ctx As HttpContext = HttpContext.Current
            If ctx.Session("UserCode") Is Nothing Then
                ' The raw URL goes along encoded as ReturnUrl so the sign-in page can send the
                ' user back, and True ends the request so no more page code runs.
                ctx.Response.Redirect(FormsAuthentication.LoginUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(ctx.Request.RawUrl), True)
            End If
        End Sub

        Public Function ConvertToDate(ByVal sText As String, ByRef dResult As Date, ByVal sFormat As String) As Boolean
            ' Parsing must match sFormat exactly under the invariant culture: with "dd/MM/yyyy",
            ' 15/12/2026 gives True, while 2026-12-15 gives False and leaves dResult at Date's
            ' default.
            Return Date.TryParseExact(sText, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dResult)
        End Function

        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sPar1 As String, ByVal sPar2 As String)
            Dim sFolder As String = HttpContext.Current.Server.MapPath("~/App_Data")
            Directory.CreateDirectory(sFolder)
            ' Each entry is one line holding a timestamp, the message and the full exception text,
            ' appended to App_Data/Error.log.
            File.AppendAllText(Path.Combine(sFolder, "Error.log"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMessage & " " & ex.ToString() & vbCrLf)
        End Sub

    End Class

End Namespace
