Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Helpers for the page: a session check, date parsing and formatting, script registration,
    ''' file logging and the client address. The class has no fields, so no state is kept between
    ''' calls.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>Sends a session that has no hospital or user to the sign-in.</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            ' A missing hospital or a missing user both lead to the sign-in. Redirect with one
            ' argument also ends the response, so the caller's code after CheckSession does not
            ' run for such a session.
            If context.Session("HoCode") Is Nothing OrElse context.Session("UserCode") Is Nothing Then
                context.Response.Redirect("~/Login.aspx")
            End If
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef result As DateTime, ByVal format As String) As Boolean
            ' The text must match format exactly under the invariant culture. Text in another
            ' layout, such as year first against "dd/MM/yyyy", returns False and leaves result at
            ' DateTime's default.
            Return DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function

        ''' <summary>
        ''' Registers a script that runs after a full or an async postback: as a startup script (after
        ''' the form's controls) when startup is True, else as a client script block.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal startup As Boolean)
            ' Each call gets a fresh key, so two scripts registered in one request never share a
            ' key and neither is dropped as a duplicate.
            Dim key As String = Guid.NewGuid().ToString()
            If startup Then
                ' ScriptManager is used rather than ClientScript so the script also reaches the
                ' browser after a partial postback. The final True wraps it in script tags.
                ScriptManager.RegisterStartupScript(page, page.GetType(), key, script, True)
            Else
                ScriptManager.RegisterClientScriptBlock(page, page.GetType(), key, script, True)
            End If
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal data As String)
            Dim path As String = HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            ' LogFile is a virtual path mapped to disk. Its folder is created first because
            ' AppendAllText creates the file but not missing folders.
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path))
            ' ex.ToString() is called, so ex must not be Nothing. The source and data arguments
            ' are not written.
            File.AppendAllText(path, DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & message & vbCrLf & ex.ToString() & vbCrLf)
        End Sub

        Public Function GetClientIPAddress() As String
            Dim request As HttpRequest = HttpContext.Current.Request
            Dim forwarded As String = request.ServerVariables("HTTP_X_FORWARDED_FOR")
            If Not String.IsNullOrEmpty(forwarded) Then
                ' The forwarded header can hold a list with the client first, so "a, b" yields
                ' "a".
                Return forwarded.Split(","c)(0).Trim()
            End If
            ' Without the header, this is the address of the direct connection.
            Return request.UserHostAddress
        End Function

        Public Function GetDateString(ByVal value As DateTime, ByVal format As String) As String
            ' Under the invariant culture a "/" in format stays a slash instead of becoming the
            ' server culture's date separator.
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

    End Class
End Namespace
