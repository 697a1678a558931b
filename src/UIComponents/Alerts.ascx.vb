''' <summary>The message box of the page, with the ShowError(title, message) script that shows it, and a ping that
''' keeps the session alive every PingInterval minutes.</summary>
Public Class Alerts
    Inherits UserControl

    Public Property PingInterval As Integer
        Get
            Return IIf(ViewState("PingInterval") Is Nothing, 0, ViewState("PingInterval"))
        End Get
        Set(ByVal value As Integer)
            ViewState("PingInterval") = value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.Write("<div id='divAlert' class='AlertBox' style='display:none'><b></b><p></p><input type='button' value='OK' onclick=""$('#divAlert').hide();"" /></div>")
        writer.Write("<script>function ShowError(title, message) { $('#divAlert b').text(title); $('#divAlert p').text(message); $('#divAlert').show(); }")
        If PingInterval > 0 Then
            writer.Write("setInterval(function () { $.get(window.location.href); }, " & PingInterval * 60000 & ");")
        End If
        writer.Write("</script>")
    End Sub

End Class

Namespace ASP
    Public Class uicomponents_alerts_ascx
        Inherits Alerts
    End Class
End Namespace
