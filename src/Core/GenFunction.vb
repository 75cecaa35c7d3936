Namespace Cylaza.Mediware.CAS.Core

    Public Class GenFunction

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            ' The invariant culture keeps separators and month names independent of the server's
            ' regional settings.
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            ' Accepts only text in exactly this format; on failure it returns False and leaves
            ' value at the default Date, e.g. month 31 fails "dd/MM/yyyy".
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        ''' <summary>Appends the message and the exception to the log file named by the LogFile setting.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal moduleName As String)
            ' MapPath needs a current request, so logging works only during one; the directory is
            ' created when missing and each entry starts with a sortable timestamp.
            Dim path As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path))
            File.AppendAllText(path, Date.Now.ToString("s") & " " & message & Environment.NewLine & If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub

        ''' <summary>Registers a client script block, inside document.ready when addScriptTag is set.</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTag As Boolean)
            If addScriptTag Then
                script = "$(document).ready(function() {   " & script & "});"
            End If
            ' A new Guid key on each call lets several blocks register in one response, since a
            ' repeated type and key would be ignored.
            ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        End Sub

    End Class

End Namespace
