Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Public Class GenFunction

    ''' <summary>
    ''' addScriptTag only wraps the script in a jQuery ready handler, so the page must load jQuery.
    ''' The final True argument is what always adds the script tags.
    ''' </summary>
    Public Sub RunScript(ByVal page As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If (addScriptTag) Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' The key joins the current second with a random Single, so two scripts registered in the
        ' same second still get different keys and neither is dropped as a duplicate.
        ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub

    ''' <summary>
    ''' Parses with InvariantCulture and needs the exact format, so AM/PM must read "AM" or "PM". On
    ''' failure dte keeps its earlier value and the result is False.
    ''' </summary>
    Public Function ConvertToDate(ByVal strDate As String, ByRef dte As DateTime, ByVal format As String) As Boolean
        Dim parsed As DateTime
        If DateTime.TryParseExact(strDate, format, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            dte = parsed
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Appends one timestamped line to App_Data/ErrorLog.txt and creates the folder if needed.
    ''' Convert.ToString writes the exception's full text, or nothing when ex is Nothing.
    ''' </summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal str1 As String, ByVal str2 As String)
        Dim logFolder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
        Directory.CreateDirectory(logFolder)
        File.AppendAllText(Path.Combine(logFolder, "ErrorLog.txt"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & " " & Convert.ToString(ex) & " " & str1 & " " & str2 & Environment.NewLine)
    End Sub

End Class
