Namespace Cylaza.Sysatro.CAS.Core

    Public Class MenuBLL

        ''' <summary>The menu rows the user has rights to in the hospital and module, of the type and position
        ''' given ("MM" side menu, "TM" top menu, "" any), in group order.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal position As String) As DataTable
            Return Db.Table("SELECT m.menu_id AS ""MenuId"", m.menu_name AS ""MenuName"", m.menu_url AS ""MenuUrl"", m.group_id AS ""MenuGroupId"", g.group_name AS ""MenuGroup"", " &
                "m.report_code AS ""ReportCode"", m.module AS ""Module"", m.wmc_toolbutton AS ""WMC_TOOLBUTTON"", m.cmenu_uniqueid AS ""CMENU_UNIQUEID"" " &
                "FROM menu m JOIN user_menu u ON u.menu_id = m.menu_id LEFT JOIN menu_group g ON g.group_id = m.group_id " &
                "WHERE u.ho_code = @p0 AND u.user_code = @p1 AND m.module = @p2 AND m.menu_type = @p3 AND (@p4 = '' OR m.menu_position = @p4) " &
                "ORDER BY m.group_id, m.menu_id", hoCode, userCode, moduleCode, menuType, position)
        End Function

        Public Function GetModuleName(ByVal moduleCode As String) As DataTable
            Return Db.Table("SELECT modl_name AS ""MODL_NAME"" FROM module WHERE modl_code = @p0", moduleCode)
        End Function

    End Class

End Namespace
