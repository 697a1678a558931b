Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core

    Public Class HospitalBLL
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim args As New List(Of Object)
            Dim list As New List(Of HospitalDto)
            ' ToWhere numbers each value by its index in args, so args must start empty to line up
            ' with Db.Table's p0, p1 binding. For example, Add("ho_code", "=", "H01") gives "
            ' WHERE ho_code = @p0" with args {"H01"}. With no conditions, every hospital is
            ' returned.
            For Each row As DataRow In Db.Table("SELECT * FROM hospital" & criteria.ToWhere(args) & " ORDER BY ho_code", args.ToArray).Rows
                ' Each column is converted to its property's type on assignment, so every mapped
                ' column must hold a non-NULL value. ho_code is used only for ordering and is not
                ' copied.
                list.Add(New HospitalDto With {.HospitalName = row("ho_name"), .HospitalAddress1 = row("ho_address1"), .HospitalAddress2 = row("ho_address2"),
                    .HospitalAddress3 = row("ho_address3"), .HospitalAddress4 = row("ho_address4"), .CentralHospital = row("central_hospital"),
                    .UserLoginValidityIntervel = row("login_validity_interval")})
            Next
            Return list
        End Function
    End Class

    Public Class MultiHospitalBLL
        Public Function RetrieveAsDt(ByVal criteria As Criteria) As DataTable
            Dim args As New List(Of Object)
            ' The aliases rename the columns for the callers that read this table. No ORDER BY is
            ' given, so rows come back in the database's order.
            Return Db.Table("SELECT mh_code AS ""MH_Code"", mh_name AS ""MultiHospitalName"", mh_address1 AS ""MultiAddress1"", mh_address2 AS ""MultiAddress2"", " &
                "mh_address3 AS ""MultiAddress3"", mh_address4 AS ""MultiAddress4"" FROM multi_hospital" & criteria.ToWhere(args), args.ToArray)
        End Function
    End Class

End Namespace
