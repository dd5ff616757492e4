Imports System.IO
Imports System.Web.Security

Public Class GenFunction

    ' Sends a request without a portal session to the sign-in page, which comes back to it after.
    Public Sub CheckPortalSession()
        Dim ctx As HttpContext = HttpContext.Current
        ' A missing session key gives Nothing, which counts as empty here and triggers the
        ' redirect.
        If String.IsNullOrEmpty(ctx.Session("PortalUserCode")) Then
            ' RawUrl is encoded so its own query string, such as Mode, survives inside ReturnUrl.
            ' Passing True ends the response, so the rest of the page does not run.
            ctx.Response.Redirect(FormsAuthentication.LoginUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(ctx.Request.RawUrl), True)
        End If
    End Sub

    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal detail As String)
        ' Any failure while writing the log is swallowed, so logging never throws back into its
        ' caller.
        Try
            File.AppendAllText(HttpContext.Current.Server.MapPath("~/App_Data/error.log"), String.Join(" | ", Now.ToString("yyyy-MM-dd HH:mm:ss"), message, Convert.ToString(ex), source, detail) & Environment.NewLine)
        Catch
        End Try
    End Sub

    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
        ' Nothing and DBNull give an empty string. Any other value goes through CDate, which
        ' throws if it is not a date.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return CDate(value).ToString(format)
    End Function

End Class
