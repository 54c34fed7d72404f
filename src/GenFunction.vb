Imports System.Globalization
Imports System.IO
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Common functions of the pages: session check, date conversion, logging and client scripts.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Sends a user with no signed-in session to the sign-in page, with the address to come back
        ''' to, and ends the request.
        ''' </summary>
        Public Sub CheckSession()
            Dim ctx As HttpContext = HttpContext.Current
            If ctx.Session("UserCode") Is Nothing Then
                ctx.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(ctx.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>
        ''' Parses vText in exactly the format vFormat. Returns False, and leaves vDate as it was, when
        ''' the text does not parse.
        ''' </summary>
        Public Function ConvertToDate(ByVal vText As String, ByRef vDate As Date, ByVal vFormat As String) As Boolean
            Dim vParsed As Date
            If Not Date.TryParseExact(vText, vFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, vParsed) Then
                Return False
            End If
            vDate = vParsed
            Return True
        End Function

        ''' <summary>
        ''' The date in a DataRow field in the format vFormat, or an empty string for DBNull.
        ''' </summary>
        Public Function GetDateString(ByVal vValue As Object, ByVal vFormat As String) As String
            If IsDBNull(vValue) Then
                Return ""
            End If
            Return CDate(vValue).ToString(vFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends the time, the message, the page and user given, and the exception to
        ''' App_Data/ErrorLog.txt.
        ''' </summary>
        Public Sub AddToLogFile(ByVal vMessage As String, ByVal ex As Exception, ByVal vPage As String, ByVal vUser As String)
            Dim vPath As String = HttpContext.Current.Server.MapPath("~/App_Data/ErrorLog.txt")
            File.AppendAllText(vPath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & vMessage & " | " & vPage & " | " & vUser & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Registers vScript to run in the browser after a full page load or an UpdatePanel async
        ''' postback. vHasScriptTags tells whether vScript already carries its own script tags.
        ''' </summary>
        Public Sub RunScript(ByVal vPage As Page, ByVal vScript As String, ByVal vHasScriptTags As Boolean)
            ScriptManager.RegisterStartupScript(vPage, vPage.GetType(), vScript, vScript, Not vHasScriptTags)
        End Sub

    End Class
End Namespace
