Namespace Cylaza.Sysatro.CAS.Core
    Public Class VisitBLL

        ''' <summary>The closing reasons, all of them when the code is "".</summary>
        Public Function GetClosingReason(ByVal reasonCode As String) As DataTable
            Return DataAccess.GetDataTable(
                "SELECT rs_code, rsc_desc FROM closingreason WHERE @p0 = '' OR rs_code = @p0 ORDER BY rs_code", reasonCode)
        End Function

    End Class
End Namespace
