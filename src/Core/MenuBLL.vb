Namespace Cylaza.Sysatro.CAS.Core
    Public Class MenuBLL

        ''' <summary>The rights that the user holds in that hospital and module.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String,
                                        ByVal moduleName As String, ByVal menuType As String, ByVal menuCode As String) As DataTable
            ' One row per right the user holds in that hospital and module, so an empty table
            ' means none. Hospital, user and module bind to @p0, @p1 and @p2 in that order.
            Return DataAccess.GetDataTable(
                "SELECT cmenu_uniqueid FROM usermenu WHERE mh_code = @p0 AND us_code = @p1 AND cmenu_module = @p2",
                hoCode, userCode, moduleName)
        End Function

    End Class
End Namespace
