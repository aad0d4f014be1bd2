Namespace Cylaza.Sysatro.CAS.Core
    Public Class MenuBLL
        ''' <summary>The menu rights (CMENU_UNIQUEID) that the user holds in a module, of one menu type; condition is added SQL, empty for none.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String,
                                        ByVal moduleCode As String, ByVal menuType As String, ByVal condition As String) As DataTable
            Return DBHelper.GetTable("SELECT m.cmenu_uniqueid FROM usermenu m JOIN users u ON u.us_code = m.us_code " &
                                     "WHERE m.ho_code = @p0 AND m.us_code = @p1 AND u.usc_name = @p2 AND m.cmenu_module = @p3 AND m.cmenu_type = @p4" &
                                     DBHelper.Where(condition, "AND"), hoCode, userCode, userName, moduleCode, menuType)
        End Function
    End Class
End Namespace
