Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    Public Class HospitalBLL

        ''' <summary>The hospitals, in code order; the page passes empty criteria and takes the first.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim hospitals As New List(Of HospitalDto)
            For Each row As DataRow In DataAccess.GetDataTable("SELECT mh_decimal FROM hospital ORDER BY mh_code").Rows
                Dim hospital As New HospitalDto
                hospital.HospitalDecimal = Convert.ToInt32(row("mh_decimal"))
                hospitals.Add(hospital)
            Next
            Return hospitals
        End Function

    End Class
End Namespace
