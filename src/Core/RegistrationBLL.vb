Namespace Cylaza.Sysatro.CAS.Core
    Public Class RegistrationBLL

        ''' <summary>The hospital's OP parameters.</summary>
        Public Function GetParamData(ByVal hoCode As String) As DataTable
            ' An empty table when the hospital has no opparameter row. opn_visitclosedays can be
            ' NULL, as one test sets it.
            Return DataAccess.GetDataTable("SELECT opn_visitclosedays FROM opparameter WHERE mh_code = @p0", hoCode)
        End Function

    End Class
End Namespace
