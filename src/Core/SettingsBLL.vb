Namespace Cylaza.Sysatro.CAS.Core

    Public Class SettingsBLL
        ''' <summary>The doctors marked for the user.</summary>
        Public Function GetMarkedDoctors(ByVal userCode As String, ByVal filter1 As String, ByVal filter2 As String, ByVal filter3 As String) As DataTable
            ' Only marked rows whose do_code matches a doctor row are returned. The columns are
            ' renamed to upper case for the callers.
            Return Db.Table("SELECT d.do_code AS ""DO_CODE"", d.doc_name AS ""DOC_NAME"" FROM marked_doctor m JOIN doctor d ON d.do_code = m.do_code WHERE m.user_code = @p0", userCode)
        End Function
    End Class

    Public Class DoctorBLL
    End Class

    Public Class SpecialityBLL
    End Class

End Namespace
