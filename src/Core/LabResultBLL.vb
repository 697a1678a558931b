Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core

    Public Class LabResultBLL

        ''' <summary>The hospital's default lab outlet code; Nothing where it has none.</summary>
        Public Function GetLabOutLet(ByVal hoCode As String) As String
            ' The default outlet is the lab_outlet row flagged is_default, and only the first
            ' returned row is read.
            Dim dt As DataTable = Db.Table("SELECT ou_code FROM lab_outlet WHERE ho_code = @p0 AND is_default", hoCode)
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)("ou_code")
        End Function

        Public Function GetBillCounters(ByVal hoCode As String) As DataTable
            ' Rows are sorted by outlet and then counter. The dashboard shows its counter error
            ' when no row carries the default outlet's code.
            Return Db.Table("SELECT ou_code AS ""OU_CODE"", lbc_counter AS ""LBC_COUNTER"" FROM lab_bill_counter WHERE ho_code = @p0 ORDER BY ou_code, lbc_counter", hoCode)
        End Function

        ''' <summary>The back-days parameter of the hospital's default lab; 0 where it has none.</summary>
        Public Function GetLabBackdaysParameter(ByVal hoCode As String) As Integer
            Dim dt As DataTable = Db.Table("SELECT backdays FROM lab_outlet WHERE ho_code = @p0 AND is_default", hoCode)
            If dt.Rows.Count = 0 Then Return 0
            ' The value is the number of days the From date goes back. With backdays 3, the From
            ' date is today minus 3 days.
            Return dt.Rows(0)("backdays")
        End Function

        Public Function GetLabParameter(ByVal hoCode As String, ByVal lbCode As String) As LABParameterSettingDTO
            Dim dto As New LABParameterSettingDTO
            ' GroupwiseView stays Nothing when no outlet matches both codes. A value of 'Y'
            ' switches sample receipt to its group-wise page.
            Dim dt As DataTable = Db.Table("SELECT groupwise_view FROM lab_outlet WHERE ho_code = @p0 AND ou_code = @p1", hoCode, lbCode)
            If dt.Rows.Count > 0 Then dto.GroupwiseView = dt.Rows(0)("groupwise_view")
            Return dto
        End Function

    End Class

End Namespace
