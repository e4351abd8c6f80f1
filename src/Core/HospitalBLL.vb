Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    Public Class HospitalBLL

        ''' <summary>The hospitals that match the criteria, all of them when it is empty.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim hospitals As New List(Of HospitalDto)
            Dim sql As String = "SELECT mh_decimal FROM hospital WHERE TRUE"
            Dim index As Integer = 0
            For Each column As String In criteria.Keys
                sql &= " AND " & column & " = @p" & index
                index += 1
            Next
            For Each row As DataRow In DataAccess.GetDataTable(sql & " ORDER BY mh_code", criteria.Values.ToArray()).Rows
                Dim hospital As New HospitalDto
                hospital.HospitalDecimal = Convert.ToInt32(row("mh_decimal"))
                hospitals.Add(hospital)
            Next
            Return hospitals
        End Function

    End Class
End Namespace
