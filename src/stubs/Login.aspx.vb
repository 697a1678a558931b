' Stand-in for the hospital system's sign-in, which belongs to another module. Given ?UserCode= it reads that
' user's hospital, name and doctor, fills the session and sends the user to the Lab Result dashboard.
Public Class stubs_Login
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Session.Clear()
        Dim dt As DataTable = Cylaza.Sysatro.CAS.Core.Db.Table("SELECT ho_code, user_name, do_code FROM users WHERE user_code = @p0", "" & Request.QueryString("UserCode"))
        If dt.Rows.Count = 0 Then
            Response.Write("Unknown user. Sign in with Login.aspx?UserCode= and a user code.")
            Return
        End If
        Session("HoCode") = dt.Rows(0)("ho_code")
        Session("UserCode") = Request.QueryString("UserCode")
        Session("UserName") = dt.Rows(0)("user_name")
        Session("DoCode") = dt.Rows(0)("do_code").ToString
        Response.Redirect("~/LabResult/LabDashBoard.aspx")
    End Sub

End Class
