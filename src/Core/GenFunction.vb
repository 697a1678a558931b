Imports System.IO

Namespace Cylaza.Sysatro.CAS.Core

    Public Class GenFunction

        ''' <summary>Sends a request with no signed-in user to the sign-in page and ends it.</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                context.Response.Redirect(ConfigurationManager.AppSettings("LoginPage"), True)
            End If
        End Sub

        Public Sub RunScript(ByVal page As Control, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
            If addScriptTag Then
                ' With addScriptTag the script waits for jQuery's document ready, so elements such
                ' as the alert box exist before it runs. The script element itself always comes
                ' from the final True argument of RegisterClientScriptBlock.
                Script = "$(document).ready(function() {   " & Script & "});"
            End If
            ' ScriptManager keeps one block per type and key. The Rnd value varies the key between
            ' calls made within the same second.
            ScriptManager.RegisterClientScriptBlock(page, page.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal details As String)
            ' Each entry is one line of timestamp, message, source and details, followed by the
            ' exception text. The file path is the LogFile setting mapped from the application
            ' root.
            File.AppendAllText(Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile")),
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & " " & source & " " & details & Environment.NewLine & ex.ToString & Environment.NewLine)
        End Sub

    End Class

End Namespace
