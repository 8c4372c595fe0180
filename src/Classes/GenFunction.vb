Imports System.Globalization
Imports System.IO
Imports System.Web.Hosting
Imports System.Web.UI

''' <summary>
''' Functions every page of the site shares: the session check, date conversion, the log file and
''' script registration.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Sends a request whose session holds no UserCode to the sign-in page.
    ''' </summary>
    Public Sub CheckSession()
        Dim objContext As HttpContext = HttpContext.Current
        If objContext.Session Is Nothing OrElse objContext.Session("UserCode") Is Nothing Then
            objContext.Response.Redirect("~/Login.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Parses sDate in sFormat into dDate; text that does not parse raises a FormatException.
    ''' </summary>
    Public Sub ConvertToDate(ByVal sDate As String, ByRef dDate As Date, ByVal sFormat As String)
        dDate = Date.ParseExact(sDate, sFormat, CultureInfo.InvariantCulture)
    End Sub

    Public Function GetDateString(ByVal dDate As Date, ByVal sFormat As String) As String
        Return dDate.ToString(sFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Appends the message and the exception to the site's log file, App_Data/ErrorLog.txt.
    ''' </summary>
    Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sUser As String, ByVal sPage As String)
        Dim sFolder As String = HostingEnvironment.MapPath("~/App_Data")
        Directory.CreateDirectory(sFolder)
        File.AppendAllText(Path.Combine(sFolder, "ErrorLog.txt"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMessage & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Registers a script block for the page's response, as the page's own RunScript does: with the
    ''' flag set, the script runs once the document is ready.
    ''' </summary>
    Public Sub RunScript(ByVal objPage As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then Script = "$(document).ready(function() {   " & Script & "});"
        ScriptManager.RegisterClientScriptBlock(objPage, objPage.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
End Class
